''' <summary>
''' Copies records by Guid from one database to another. Each method inserts a record the target
''' lacks and updates one it already has, keyed by the source Guid.
''' </summary>
Public Class ExportBuisinessDataBase
    Sub New()
        MyBase.New()
    End Sub

    'Methode 
    '--------
    'Export Items From the First Database to the Second One

    'Clouds
    '------
    ''' <summary>
    ''' This Function export Clouds from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstClouds">A List Of GUId of clouds to save</param>
    ''' <param name="connectionfrom">Connection String that contain clouds to export</param>
    ''' <param name="ConnectionTo">Connection String who receive clound to export</param>
    ''' <remarks></remarks>
    Public Sub ExportClouds(ByVal LstClouds As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Reached from ExportMultipleLink for TypeLinkID 5.
        Dim oView As ClsClouds
        Dim oViewExist As ClsClouds
        Dim i As Integer
        'Add Group First

        oView = New ClsClouds
        oViewExist = New ClsClouds
        ' The source connection is set again on every pass because the previous pass left oView
        ' pointing at the target.
        For i = 0 To LstClouds.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            ' Ids missing from the source are skipped without notice, and an empty list does
            ' nothing.
            If oView.Fetch(LstClouds(i)) Then
                ' Runs before the record is written, so the target receives the group first.
                ExportGroups(Liston(oView.GroupID), connectionfrom, ConnectionTo)
                ' oView keeps the fetched values and is now written to the target. oViewExist only
                ' tests whether the id is already there.
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstClouds(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    ' Set only on the insert path, just before AddNew.
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'Favorites
    '---------
    ''' <summary>
    ''' This Function export Favorites from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstFavorites">A List Of GUId of Favorites to save</param>
    ''' <param name="connectionfrom">Connection String that contain Favorites to export</param>
    ''' <param name="ConnectionTo">Connection String who receive Favorites to export</param>
    ''' <remarks></remarks>
    Public Sub ExportFavorites(ByVal LstFavorites As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Same pattern as ExportClouds: group first, then update or insert under the same Guid.
        ' ExportMultipleLink calls this for TypeLinkID 1.
        Dim oView As ClsFavorites
        Dim oViewExist As ClsFavorites
        Dim i As Integer
        'Add Group First

        oView = New ClsFavorites
        oViewExist = New ClsFavorites
        For i = 0 To LstFavorites.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstFavorites(i)) Then
                ExportGroups(Liston(oView.GroupID), connectionfrom, ConnectionTo)
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstFavorites(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'Groups
    '------
    ''' <summary>
    ''' This Function export Groups from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstGroups">A List Of GUId of Groups to save</param>
    ''' <param name="connectionfrom">Connection String that contain Groups to export</param>
    ''' <param name="ConnectionTo">Connection String who receive Groups to export</param>
    ''' <remarks></remarks>
    Public Sub ExportGroups(ByVal LstGroups As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Groups have no parent to copy first. The other exports call this with a one-item list
        ' before writing their own record.
        Dim oView As ClsGroups
        Dim oViewExist As ClsGroups
        Dim i As Integer

        oView = New ClsGroups
        oViewExist = New ClsGroups
        For i = 0 To LstGroups.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstGroups(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstGroups(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'Map
    '---
    ''' <summary>
    ''' This Function export Map from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstMap">A List Of GUId of Map to save</param>
    ''' <param name="connectionfrom">Connection String that contain Map to export</param>
    ''' <param name="ConnectionTo">Connection String who receive Map to export</param>
    ''' <remarks></remarks>
    Public Sub ExportMap(ByVal LstMap As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' There is no group step here. ExportMultipleLink calls this for TypeLinkID 4.
        Dim oView As ClsMap
        Dim oViewExist As ClsMap
        Dim i As Integer

        oView = New ClsMap
        oViewExist = New ClsMap
        For i = 0 To LstMap.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstMap(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                ' Unlike the other exports, this is set before the branch, so it is also set when
                ' Update runs.
                oView.NoNewGuid = True
                If oViewExist.Fetch(LstMap(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'MultipleLink
    '------------
    ''' <summary>
    ''' This Function export MultipleLink from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstMultipleLink">A List Of GUId of MultipleLink to save</param>
    ''' <param name="connectionfrom">Connection String that contain MultipleLink to export</param>
    ''' <param name="ConnectionTo">Connection String who receive MultipleLink to export</param>
    ''' <remarks></remarks>
    Public Sub ExportMultipleLink(ByVal LstMultipleLink As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Copies the MultipleLink records first, then walks each one's link rows and copies both
        ' the rows and whatever they point to.
        Dim oView As ClsMultipleLink
        Dim oViewExist As ClsMultipleLink
        Dim i As Integer
        Dim j As Integer
        Dim rdlinks As DataView
        Dim oViewToLink As ClsMultipleLink_To_Link

        oView = New ClsMultipleLink
        oViewExist = New ClsMultipleLink
        For i = 0 To LstMultipleLink.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstMultipleLink(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstMultipleLink(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i

        'then add Link on MultipleLink
        Try
            For i = 0 To LstMultipleLink.Count - 1
                oViewToLink = New ClsMultipleLink_To_Link
                oViewToLink.ConnectionStringDatabase = connectionfrom
                ' The Guid is compared as quoted text.
                rdlinks = oViewToLink.GetListMultipleLink_To_Link("MultipleLinkID = '" & LstMultipleLink(i).ToString & "'")
                For j = 0 To rdlinks.Count - 1
                    Dim MultiplelinkTo As Guid
                    Dim Reference As Guid

                    ' Convert.ToString turns DBNull into an empty string, and New Guid then throws
                    ' FormatException, which the Catch below passes on to the caller.
                    MultiplelinkTo = New Guid(Convert.ToString(rdlinks(j)("MultipleToLinkID")))
                    ' The link row is copied before the record it references.
                    ExportMultipleLink_To_Link(Liston(MultiplelinkTo), connectionfrom, ConnectionTo)
                    Reference = New Guid(Convert.ToString(rdlinks(j)("ReferenceID")))
                    ' TypeLinkID picks the table that ReferenceID points into. Any value outside 1
                    ' to 5 copies only the link row.
                    Select Case CType(rdlinks(j)("TypeLinkID"), Integer)
                        Case 1 'Possible Link to Favorites
                            ' Each call repeats that export's group step, so a reference shared by
                            ' several link rows is fetched and updated once per row.
                            ExportFavorites(Liston(Reference), connectionfrom, ConnectionTo)
                        Case 2
                            ExportRssFeed(Liston(Reference), connectionfrom, ConnectionTo)
                        Case 3
                            ExportSearchRobots(Liston(Reference), connectionfrom, ConnectionTo)
                        Case 4
                            ExportMap(Liston(Reference), connectionfrom, ConnectionTo)
                        Case 5
                            ExportClouds(Liston(Reference), connectionfrom, ConnectionTo)
                    End Select
                Next j
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub

    'MultipleLink_To_Link
    '--------------------
    ''' <summary>
    ''' This Function export MultipleLink_To_Link from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstMultipleLink_To_Link">A List Of GUId of MultipleLink_To_Link to save</param>
    ''' <param name="connectionfrom">Connection String that contain MultipleLink_To_Link to export</param>
    ''' <param name="ConnectionTo">Connection String who receive MultipleLink_To_Link to export</param>
    ''' <remarks></remarks>
    Public Sub ExportMultipleLink_To_Link(ByVal LstMultipleLink_To_Link As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Copies link rows only. ExportMultipleLink calls it once per row with a one-item list.
        Dim oView As ClsMultipleLink_To_Link
        Dim oViewExist As ClsMultipleLink_To_Link
        Dim i As Integer


        oView = New ClsMultipleLink_To_Link
        oViewExist = New ClsMultipleLink_To_Link
        For i = 0 To LstMultipleLink_To_Link.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstMultipleLink_To_Link(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstMultipleLink_To_Link(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'MultipleSearch
    '--------------
    ''' <summary>
    ''' This Function export MultipleSearch from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstMultipleSearch">A List Of GUId of MultipleSearch to save</param>
    ''' <param name="connectionfrom">Connection String that contain MultipleSearch to export</param>
    ''' <param name="ConnectionTo">Connection String who receive MultipleSearch to export</param>
    ''' <remarks></remarks>
    Public Sub ExportMultipleSearch(ByVal LstMultipleSearch As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' No group step and no child rows; MultipleSearch_To_Search rows need their own call.
        Dim oView As ClsMultipleSearch
        Dim oViewExist As ClsMultipleSearch
        Dim i As Integer


        oView = New ClsMultipleSearch
        oViewExist = New ClsMultipleSearch
        For i = 0 To LstMultipleSearch.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstMultipleSearch(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstMultipleSearch(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'MultipleSearch_To_Search
    '------------------------
    ''' <summary>
    ''' This Function export MultipleSearch_To_Search from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstMultipleSearch_To_Search">A List Of GUId of MultipleSearch_To_Search to save</param>
    ''' <param name="connectionfrom">Connection String that contain MultipleSearch_To_Search to export</param>
    ''' <param name="ConnectionTo">Connection String who receive MultipleSearch_To_Search to export</param>
    ''' <remarks></remarks>
    Public Sub ExportMultipleSearch_To_Search(ByVal LstMultipleSearch_To_Search As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Same update-or-insert pattern, with no group step.
        Dim oView As ClsMultipleSearch_To_Search
        Dim oViewExist As ClsMultipleSearch_To_Search
        Dim i As Integer

        oView = New ClsMultipleSearch_To_Search
        oViewExist = New ClsMultipleSearch_To_Search
        For i = 0 To LstMultipleSearch_To_Search.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstMultipleSearch_To_Search(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstMultipleSearch_To_Search(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'RssFeed
    '-------
    ''' <summary>
    ''' This Function export RssFeed from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstRssFeed">A List Of GUId of RssFeed to save</param>
    ''' <param name="connectionfrom">Connection String that contain RssFeed to export</param>
    ''' <param name="ConnectionTo">Connection String who receive RssFeed to export</param>
    ''' <remarks></remarks>
    Public Sub ExportRssFeed(ByVal LstRssFeed As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Group first, then update or insert. ExportMultipleLink calls this for TypeLinkID 2.
        Dim oView As ClsRssFeed
        Dim oViewExist As ClsRssFeed
        Dim i As Integer

        oView = New ClsRssFeed
        oViewExist = New ClsRssFeed
        For i = 0 To LstRssFeed.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstRssFeed(i)) Then
                ExportGroups(Liston(oView.GroupID), connectionfrom, ConnectionTo)
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstRssFeed(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'Search
    '------
    ''' <summary>
    ''' This Function export Search from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstSearch">A List Of GUId of Search to save</param>
    ''' <param name="connectionfrom">Connection String that contain Search to export</param>
    ''' <param name="ConnectionTo">Connection String who receive Search to export</param>
    ''' <remarks></remarks>
    Public Sub ExportSearch(ByVal LstSearch As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' No group step, unlike ExportSearchRobots.
        Dim oView As ClsSearch
        Dim oViewExist As ClsSearch
        Dim i As Integer

        oView = New ClsSearch
        oViewExist = New ClsSearch
        For i = 0 To LstSearch.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstSearch(i)) Then
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstSearch(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'SearchRobots
    '------------
    ''' <summary>
    ''' This Function export SearchRobots from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstSearchRobots">A List Of GUId of SearchRobots to save</param>
    ''' <param name="connectionfrom">Connection String that contain SearchRobots to export</param>
    ''' <param name="ConnectionTo">Connection String who receive SearchRobots to export</param>
    ''' <remarks></remarks>
    Public Sub ExportSearchRobots(ByVal LstSearchRobots As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Group first. ExportMultipleLink reaches this for TypeLinkID 3.
        Dim oView As ClsSearchRobots
        Dim oViewExist As ClsSearchRobots
        Dim i As Integer

        oView = New ClsSearchRobots
        oViewExist = New ClsSearchRobots
        For i = 0 To LstSearchRobots.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstSearchRobots(i)) Then
                ExportGroups(Liston(oView.GroupID), connectionfrom, ConnectionTo)
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstSearchRobots(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    'WindowsProgram
    '--------------
    ''' <summary>
    ''' This Function export WindowsProgram from "connectionfrom" to "ConnectionTo"
    ''' </summary>
    ''' <param name="LstWindowsProgram">A List Of GUId of WindowsProgram to save</param>
    ''' <param name="connectionfrom">Connection String that contain WindowsProgram to export</param>
    ''' <param name="ConnectionTo">Connection String who receive WindowsProgram to export</param>
    ''' <remarks></remarks>
    Public Sub ExportWindowsProgram(ByVal LstWindowsProgram As Generic.List(Of Guid), ByVal connectionfrom As String, ByVal ConnectionTo As String)
        ' Group first, then update or insert.
        Dim oView As ClsWindowsProgram
        Dim oViewExist As ClsWindowsProgram
        Dim i As Integer

        oView = New ClsWindowsProgram
        oViewExist = New ClsWindowsProgram
        For i = 0 To LstWindowsProgram.Count - 1
            oView.ConnectionStringDatabase = connectionfrom
            If oView.Fetch(LstWindowsProgram(i)) Then
                ExportGroups(Liston(oView.GroupID), connectionfrom, ConnectionTo)
                oView.ConnectionStringDatabase = ConnectionTo
                oViewExist.ConnectionStringDatabase = ConnectionTo
                If oViewExist.Fetch(LstWindowsProgram(i)) Then 'Records exist, Update
                    oView.Update()
                Else 'Records not exist, Add
                    oView.NoNewGuid = True
                    oView.AddNew()
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Add a Single Guid on List
    ''' </summary>
    ''' <param name="gd">Guid to add on List</param>
    ''' <returns>A List with a single guid</returns>
    ''' <remarks></remarks>
    Public Function Liston(ByVal gd As Guid) As Generic.List(Of Guid)
        Dim lst As New Generic.List(Of Guid)
        lst.Add(gd)
        Return lst
    End Function
End Class
