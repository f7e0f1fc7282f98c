' Holds a set of web link entries in a DataView, loaded either from a stored contact and its
' detail records or from an XML string, and can write that set back as a contact. Each constructor
' first calls createViewStructure to build empty tables, then adds rows, then calls
' BuildGroupNameAndFind, which fills the distinct group list and takes the copy that Fetch
' searches. AddToContacts reads the loaded rows and the root fields (Title, DescriptionRoot, View,
' StartPage, UrlCloudWebSite) and creates or updates contact and detail records, asking the user
' at two points. Text read from XML passes through ConvertToWord, which changes it only after a
' non-empty Password element has been read.
Imports System.Xml
Imports APControls
Imports CommonLib
Imports System

''' <summary>
''' Tells the XML constructor how to read its first argument; only XMLString creates a reader there.
''' </summary>
Public Enum SourceXML
    EmbeddedFile = 1
    XMLString = 2
    localFile = 3
End Enum
Public Enum EFieldType
    [String] = 1
    Nummeric = 2
    Guid = 3
End Enum
Public Enum EOperatorAfter
    [And] = 1
    [Or] = 2
    [Nothing] = 3
End Enum
Public Enum EOperatorSQL
    [Is] = 1
    [IsNot] = 2
End Enum
Public Enum EWhereType
    Simple = 1
    InWhere = 2
    InWhere2 = 3
End Enum
Public Enum TypeControl
    WebBrowser = 1
    RssFeed = 2
    SearchPage = 3
    Map = 4
    CloudsApp = 5
    SearchPlus = 6
    Group = 7
End Enum
Public Class ClsWebCloud
    Public FileName As String
    Public CurrentLocation As SourceXML
    ''' <summary>
    ''' Main list with one row per link; createViewStructure replaces it, and GetListWebCloud
    ''' filters this same instance for every caller.
    ''' </summary>
    Public DvwWebCloud As New DataView
    ''' <summary>
    ''' Separate copy of the table used by Fetch, so Fetch's RowFilter never changes the filter on
    ''' DvwWebCloud; rows added after BuildGroupNameAndFind are not in it.
    ''' </summary>
    Private DvwFind As New DataView
    ''' <summary>
    ''' One row per group name, with case-insensitive de-duplication through lstGroups.
    ''' </summary>
    Private DvwGroups As New DataView
    Public Title As String = ""
    Public DescriptionRoot As String = ""
    Public WbGuid As String = ""
    Public Password As String = ""
    Public View As String = ""
    Public StartPage As String = ""
    Public ContactID As Guid
    Public HasError As Boolean
    Public ErrorMessage As String
    ''' <summary>
    ''' Upper-cased group names already put into DvwGroups.
    ''' </summary>
    Public lstGroups As New List(Of String)
    Private _ImageUrl As String = ""
    Private _Name As String = ""
    Private _Description As String = ""
    Private _GroupName As String = ""
    Private _Url As String = ""
    Private _UrlCloudWebSite As String = ""
    Private _Index As Integer
    Private Conversion As New clscode
    ''' <summary>
    ''' Becomes True when a non-empty Password element is read, and from then on makes ConvertToWord
    ''' run conversion.
    ''' </summary>
    Private Enscription As Boolean
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Clears the single-link fields; ImageUrl is emptied, so its getter then returns the default
    ''' image.
    ''' </summary>
    Public Function Zero()
        Url = ""
        Description = ""
        ImageUrl = ""
        Name = ""
    End Function
    ''' <summary>
    ''' Searches DvwFind by WebcloudID and copies only Url and Description; null columns leave the
    ''' cleared values. IDs are new Guids made at load time, so they only match rows of this
    ''' instance. Returns False and leaves the fields cleared when no row matches.
    ''' </summary>
    Public Function Fetch(ByVal webcloudID As Guid) As Boolean
        Zero()
        DvwFind.RowFilter = ""
        DvwFind.RowFilter = "WebcloudID = '" & webcloudID.ToString & "'"
        If DvwFind.Count > 0 Then
            If Not IsDBNull(DvwFind(0)("Url")) Then Url = DvwFind(0)("Url")
            If Not IsDBNull(DvwFind(0)("Description")) Then Description = DvwFind(0)("Description")
            Return True
        Else
            Return False
        End If
    End Function
    Public Function GetGroupName() As DataView
        Return DvwGroups
    End Function
    ''' <summary>
    ''' The filter stays on the shared view after the call, and AddToContacts imports only the rows
    ''' visible through it; an empty criteria string clears it.
    ''' </summary>
    Public Function GetListWebCloud(Optional ByVal Criteria As String = "") As DataView
        If Criteria = "" Then
            DvwWebCloud.RowFilter = ""
            Return DvwWebCloud
        Else
            DvwWebCloud.RowFilter = Criteria
            Return DvwWebCloud
        End If
    End Function
    ''' <summary>
    ''' Must run before any row is added; it discards earlier rows by replacing both views with
    ''' views over new empty tables.
    ''' </summary>
    Public Sub createViewStructure()
        Dim dtItems As New DataTable("WebCloud")
        dtItems.Columns.Add(New DataColumn("Name", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("ImageUrl", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("Description", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("GroupName", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("GroupsGroupName", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("Url", Type.GetType("System.String")))
        dtItems.Columns.Add(New DataColumn("Sequence", Type.GetType("System.Int32")))
        dtItems.Columns.Add(New DataColumn("WebcloudID", Type.GetType("System.Guid")))

        DvwWebCloud = dtItems.DefaultView

        Dim dtGroups As New DataTable("WebCloud")
        dtGroups.Columns.Add(New DataColumn("GroupName", Type.GetType("System.String")))

        DvwGroups = dtGroups.DefaultView
    End Sub
    ''' <summary>
    ''' The overwrite flag is True when a new contact is to be added and False after an existing
    ''' contact was updated in place.
    ''' </summary>
    Public Function AddToContacts()
        Dim contact As New ClsContacts
        Dim overwrite As Boolean
        Dim rowIndex As Integer
        overwrite = True
        ' Single quotes are doubled so a title such as O'Brien stays valid inside the filter
        ' expression.
        Dim dv As DataView = contact.GetListContacts("Name='" & Replace(Title, "'", "''") & "'")
        If dv.Count > 0 Then
            If clsMessageBox.MessageBoxYesNo("You have already a contact with this name: " & Title & ". Do you want to overwrite this contact?.", "Import Details") Then
                contact.Fetch(dv(0)("ContactId"))
                contact.Name = Title
                contact.Description = DescriptionRoot
                contact.ViewWebCloud = ViewTextToNumber(View)
                contact.Startpage = StartPage
                contact.CloudWebSite = UrlCloudWebSite
                contact.Update()
                overwrite = False
            Else
                ' Looks for a free numbered name. Example: with "News" and "News 1" taken, Title
                ' becomes "News 2". If all 100 are taken, Title stays as it is and the new contact
                ' gets the duplicate name.
                For i As Integer = 1 To 100
                    dv = contact.GetListContacts("Name='" & Replace(Title, "'", "''") & " " & Trim(i) & "'")
                    If dv.Count = 0 Then
                        Title = Title & " " & Trim(i)
                        Exit For
                    End If
                Next
            End If
        End If
        If overwrite Then
            contact.Name = Title
            contact.Description = DescriptionRoot
            contact.ViewWebCloud = ViewTextToNumber(View)
            contact.Startpage = StartPage
            contact.CloudWebSite = UrlCloudWebSite

            Dim group As New ClsGroups
            ' New contacts are put in the default group.
            contact.GroupId = group.GetDefaultID
            contact.AddNew()
        End If
        If clsMessageBox.MessageBoxYesNo("Do you want to import also the details.", "Import Details") Then
            ' The old details of an overwritten contact are replaced only when details are imported.
            If Not overwrite Then QueryNoView("Delete * from ContactDetail where ContactID = '" & contact.ContactID.ToString & "'", ConnectionDatabase)
            ' Each visible row becomes one detail record; DetailType is derived from the row's Url
            ' by CommonFunctions.adaptionUrl2, and Name and Url are read without a null check.
            For rowIndex = 0 To DvwWebCloud.Count - 1
                Dim cdetails As New ClsContactDetail
                cdetails.ContactID = contact.ContactID
                cdetails.Name = DvwWebCloud(rowIndex)("Name")
                If Not IsDBNull(DvwWebCloud(rowIndex)("GroupName")) Then cdetails.GroupName = DvwWebCloud(rowIndex)("GroupName")
                cdetails.DetailType = CommonFunctions.adaptionUrl2(DvwWebCloud(rowIndex)("Url"))
                If Not IsDBNull(DvwWebCloud(rowIndex)("Description")) Then cdetails.Description = DvwWebCloud(rowIndex)("Description")
                If Not IsDBNull(DvwWebCloud(rowIndex)("ImageUrl")) Then cdetails.ImageUrl = DvwWebCloud(rowIndex)("ImageUrl")
                cdetails.DetailUrl = DvwWebCloud(rowIndex)("Url")
                cdetails.AddNew()
            Next
        End If
        ' Marks the contact list for refreshing.
        Refresh.Refresh_Contacts = True
    End Function
    ''' <summary>
    ''' Maps a view name to its stored number; unknown text gives 0, the same as "Alfabet".
    ''' </summary>
    Public Function ViewTextToNumber(ByVal TextView As String) As Integer
        Select Case TextView.ToString
            Case "Alfabet"
                Return 0
            Case "Tree"
                Return 1
            Case "Block"
                Return 2
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Reverse of ViewTextToNumber that also sets the View field; out-of-range numbers such as 5
    ''' give "Alfabet".
    ''' </summary>
    Public Function ViewNumberToText(ByVal nummerview As Integer) As String
        Select Case nummerview
            Case 0
                View = "Alfabet"
            Case 1
                View = "Tree"
            Case 2
                View = "Block"
            Case Else
                View = "Alfabet"
        End Select
        Return View
    End Function
    ''' <summary>
    ''' Builds the list from a stored contact: the contact supplies the root fields and each detail
    ''' record becomes one row with a new WebcloudID.
    ''' </summary>
    Public Sub New(ByVal GDContactID As Guid)
        ContactID = GDContactID
        createViewStructure()
        Dim dvdetails As DataView
        Dim contact As New clsContacts
        Dim detail As New ClsContactDetail
        dvdetails = New DataView
        contact.Fetch(GDContactID)
        Title = contact.Name
        Description = contact.Description
        ' An empty stored start page is replaced by the fixed default page.
        If contact.Startpage = "" Then
            StartPage = "HTTP://WWW.CLOUDLINKS.EXAMPLE/cwdefault.html"
        Else
            StartPage = contact.Startpage
        End If
        UrlCloudWebSite = contact.CloudWebSite
        View = ViewNumberToText(contact.ViewWebCloud)
        dvdetails = detail.GetListContactDetail("ContactID = '" & GDContactID.ToString & "'")
        For rowIndex As Integer = 0 To dvdetails.Count - 1
            ' Each detail is fetched again by its ID, and details whose Fetch fails are skipped.
            If detail.Fetch(dvdetails(rowIndex)("ContactDetailID")) Then
                Dim drv As DataRowView = DvwWebCloud.AddNew
                drv("WebcloudID") = System.Guid.NewGuid
                drv("ImageUrl") = detail.ImageUrl
                drv("Name") = detail.Name
                ' Rows without a description get "General".
                If detail.Description = "" Then
                    drv("Description") = "General"
                Else
                    drv("Description") = detail.Description
                End If
                drv("Sequence") = detail.Sequence
                drv("GroupName") = detail.GroupName
                drv("GroupsGroupName") = detail.GroupName
                ' The stored Url and DetailType are combined into the row Url by
                ' CommonFunctions.adaptionUrl.
                drv("Url") = CommonFunctions.adaptionUrl(detail.DetailUrl, detail.DetailType)
                drv.EndEdit()
            End If
        Next
        BuildGroupNameAndFind()
    End Sub
    ''' <summary>
    ''' Streams the XML. Each WebCloud element starts a new row, each text node goes to the field
    ''' named by the last opened element, and each WebCloud end element commits the row. Example:
    ''' &lt;WebCloud&gt;&lt;Name&gt;A&lt;/Name&gt;&lt;Url&gt;u&lt;/Url&gt;&lt;/WebCloud&gt; gives
    ''' one row with Name "A" and Url "u". Any exception, including malformed XML, is caught into
    ''' HasError and ErrorMessage, and the rows read until then stay in the list.
    ''' </summary>
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        HasError = False
        Dim reader As XmlReader
        Dim rowIndex As Integer
        Try
            createViewStructure()
            Select Case source
                Case SourceXML.XMLString
                    reader = XmlReader.Create(New System.IO.StringReader(XmlFileName))
                    CurrentLocation = SourceXML.XMLString
                Case SourceXML.localFile
            End Select
            Using (reader)
                Dim currentField As String = ""
                Dim drv As DataRowView
                While (reader.Read())
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            currentField = reader.Name
                            If currentField = "WebCloud" Then
                                DvwWebCloud.AllowNew = True
                                drv = DvwWebCloud.AddNew
                                drv("WebcloudID") = System.Guid.NewGuid
                                rowIndex = rowIndex + 1
                            End If
                        Case XmlNodeType.Text
                            Select Case currentField
                                Case "StartPage"
                                    StartPage = ConvertToWord(reader.Value)
                                Case "Title"
                                    Me.Title = ConvertToWord(reader.Value)
                                Case "DescriptionRoot"
                                    Me.DescriptionRoot = ConvertToWord(reader.Value)
                                Case "WbGuid"
                                    ' WbGuid becomes the conversion key, so it must come before
                                    ' any converted field for those fields to use it.
                                    WbGuid = reader.Value
                                    Conversion.keyword = WbGuid
                                Case "Password"
                                    Password = reader.Value
                                    ' The raw text decides whether conversion starts; the stored
                                    ' Password is then itself passed through ConvertToWord, while
                                    ' fields read earlier keep the text as read.
                                    If Password <> "" Then
                                        Enscription = True
                                    End If
                                    Password = ConvertToWord(reader.Value)
                                Case "View"
                                    View = reader.Value
                                Case "ImageUrl"
                                    drv("ImageUrl") = ConvertToWord(reader.Value)
                                Case "Name"
                                    drv("Name") = ConvertToWord(reader.Value)
                                Case "Description"
                                    drv("Description") = ConvertToWord(reader.Value)
                                Case "GroupName"
                                    drv("GroupName") = ConvertToWord(reader.Value)
                                    ' The group name is written to both group columns.
                                    drv("GroupsGroupName") = ConvertToWord(reader.Value)
                                Case "Url"
                                    drv("Url") = ConvertToWord(reader.Value)
                            End Select
                        Case XmlNodeType.EndElement
                            If reader.Name = "WebCloud" Then
                                drv.EndEdit()
                            End If
                    End Select
                End While
            End Using
            BuildGroupNameAndFind()
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Walks every visible row and adds each group name once, comparing upper-cased text, so the
    ''' first spelling is kept. Example: "News", "NEWS", "Sport" give the two groups "News" and
    ''' "Sport". Exceptions go to HasError and ErrorMessage.
    ''' </summary>
    Public Sub BuildGroupNameAndFind()
        Dim drv As DataRowView
        Try
            lstGroups.Clear()
            For i As Integer = 0 To DvwWebCloud.Count - 1
                ' A null GroupName turns into an empty string here, so all rows without a group
                ' share one empty group.
                If Not lstGroups.Contains(DvwWebCloud(i)("GroupName").ToString.ToUpper) Then
                    drv = DvwGroups.AddNew
                    drv("GroupName") = DvwWebCloud(i)("GroupName")
                    drv.EndEdit()
                    lstGroups.Add(DvwWebCloud(i)("GroupName").ToString.ToUpper)
                End If
            Next
            ' Table.Copy copies every row of the table, whatever RowFilter is set on DvwWebCloud.
            DvwFind = DvwWebCloud.Table.Copy.DefaultView
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try
    End Sub
    Public Property ImageUrl() As String
        Get
            ' An empty value is replaced by the default icon URL, and the getter stores it.
            If _ImageUrl = "" Then
                _ImageUrl = "http://www.cloudlinks.example/Images/s_go.png"
            End If
            Return _ImageUrl
        End Get
        Set(ByVal Url As String)
            _ImageUrl = Url
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Word As String)
            _Name = Word
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Word As String)
            _Description = Word
        End Set
    End Property
    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal Word As String)
            _GroupName = Word
        End Set
    End Property
    Public Property Url() As String
        Get
            Return _Url
        End Get
        Set(ByVal Uri As String)
            _Url = Uri
        End Set
    End Property
    Public Property UrlCloudWebSite() As String
        Get
            Return _UrlCloudWebSite
        End Get
        Set(ByVal Word As String)
            _UrlCloudWebSite = Word
        End Set
    End Property
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal Number As Integer)
            _Index = Number
        End Set
    End Property
    ''' <summary>
    ''' Returns the text unchanged until Enscription is set; after that it returns
    ''' Conversion.CodeCalculationInvers of the text, using the key set from WbGuid.
    ''' </summary>
    Public Function ConvertToWord(ByVal Word As String) As String
        If Not Enscription Then
            Return Word
        End If
        Return Conversion.CodeCalculationInvers(Word)
    End Function
End Class
