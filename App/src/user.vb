' Holds the signed-in user's identity and permissions as shared state that the whole program can
' see. Setting UserID also records it in options.LastUser as text. The two forbidden lists are
' shared instances, so items added through the getters are seen by every reader until a setter
' replaces the list.
Imports System.Data.OleDb
Imports System.Security

Public Class user
    ''' <summary>
    ''' Starts as True, so code that reads this before any user is set sees full rights.
    ''' </summary>
    Private Shared _Administrator As Boolean = True
    Public Shared Property Administrator() As Boolean
        Get
            Return _Administrator
        End Get
        Set(ByVal value As Boolean)
            _Administrator = value
        End Set
    End Property
    Private Shared _userID As Guid
    Public Shared Property UserID() As Guid
        Get
            Return _userID
        End Get
        Set(ByVal value As Guid)
            ' Written before the field, so if this assignment throws, UserID keeps its old value.
            options.LastUser = value.ToString
            _userID = value
        End Set
    End Property
    Private Shared _UserName As String
    Public Shared Property UserName() As String
        Get
            ' Trimmed on every read while the stored text keeps its spaces. An unset name reads as
            ' an empty string.
            Return Trim(_UserName)
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property
    Private Shared _UserGroupID As Guid
    Public Shared Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal value As Guid)
            _UserGroupID = value
        End Set
    End Property

    Private Shared _PrivateItem As Boolean
    Public Shared Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal value As Boolean)
            _PrivateItem = value
        End Set
    End Property
    Private Shared _CanAddFavorites As Boolean
    Public Shared Property CanAddFavorites() As Boolean
        Get
            Return _CanAddFavorites
        End Get
        Set(ByVal value As Boolean)
            _CanAddFavorites = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list rather than Nothing.
    ''' </summary>
    Private Shared _ForBiddenWords As New List(Of String)
    Public Shared Property ForBiddenWords() As List(Of String)
        Get
            Return _ForBiddenWords
        End Get
        Set(ByVal value As List(Of String))
            ' Replaces the shared instance, so references taken earlier still point at the old
            ' list.
            _ForBiddenWords = value
        End Set
    End Property
    Private Shared _ForBiddenWebsites As New List(Of String)
    Public Shared Property ForBiddenWebsites() As List(Of String)
        Get
            Return _ForBiddenWebsites
        End Get
        Set(ByVal value As List(Of String))
            _ForBiddenWebsites = value
        End Set
    End Property
    Private Shared _ForbiddenIsAllowed As Boolean
    Public Shared Property ForbiddenIsAllowed() As Boolean
        Get
            Return _ForbiddenIsAllowed
        End Get
        Set(ByVal value As Boolean)
            _ForbiddenIsAllowed = value
        End Set
    End Property
    Private Shared _EveryThingExceptThis As Boolean
    Public Shared Property EveryThingExceptThis() As Boolean
        Get
            Return _EveryThingExceptThis
        End Get
        Set(ByVal value As Boolean)
            _EveryThingExceptThis = value
        End Set
    End Property
End Class
