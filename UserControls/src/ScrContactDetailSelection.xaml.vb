Imports System.Windows.Input

''' <summary>
''' Pick-list window. The caller reads ReturnOk and ContactDetailID after it is hidden, and Hide
''' rather than Close keeps both readable.
''' </summary>
Public Class ScrContactDetailSelection
    Inherits System.Windows.Window
 
    ''' <summary>
    ''' The connection string is set before the layout is applied. This overload doesn't call Load
    ''' or collapse Rmatagrid.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)

        ' Dit aanroep is vereist voor het ontwerp van de Windows Form Designer.
        InitializeComponent()
        Me.ContactDetail.ConnectionString = ConnectionString
        Me.ContactDetail.LayoutSelectionScreen()
        ' Voeg code voor initialisatie toe na de aanroep van InitializeComponent().

    End Sub
    Public Sub New()

        ' Dit aanroep is vereist voor het ontwerp van de Windows Form Designer.
        InitializeComponent()
        ' Only this overload loads the list. Rmatagrid is collapsed after Load and before the
        ' layout is applied.
        Me.ContactDetail.Load()

        Me.ContactDetail.Rmatagrid.Visibility = Windows.Visibility.Collapsed

       
        Me.ContactDetail.LayoutSelectionScreen()
        ' Voeg code voor initialisatie toe na de aanroep van InitializeComponent().

    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        Me.OkClick()

    End Sub
    Public Sub OkClick()
        

        ' Without a selection, OK does nothing: the window stays open and ReturnOk and
        ' ContactDetailID keep their values. Enter and item clicks go through the same check.
        If ContactDetail.IsItemSelected = True Then
            ContactDetailID = ContactDetail.GetContactDetailID()
            ReturnOk = True
            Me.Hide()
        End If


    End Sub
    ''' <summary>
    ''' Used to return to the presentation screen, you want whether the return button is pressed by USER!
    ''' </summary>
    ''' <remarks>Used in updating the status of the main presenation screen i.e. set focus to this record</remarks>
    Private _ReturnOk As Boolean

    ''' <summary>
    ''' Passes information between the userscontrol and the window so the main presentation framework/status of main form can be updated
    ''' </summary>
    ''' <remarks>Enables this class to access the updated ContactDetailID!</remarks>
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by main presentation framework to hand over the result of the selected item
    ''' </summary>
    ''' <remarks>Provides information to the user control to enable finding the record when activating the window</remarks>

    Private _ContactDetailID As New Guid

    ''' <summary>
    ''' Passes information between the userscontrol and the window so the main presentation framework/status of main form can be updated
    ''' </summary>
    ''' <remarks>Enables this class to access the updated ContactDetailID!</remarks>
    Public Property ContactDetailID() As Guid
        Get
            ' Holds Guid.Empty until OK is confirmed with a selected item.
            Return _ContactDetailID
        End Get
        Set(ByVal Value As Guid)
            _ContactDetailID = Value
        End Set
    End Property
    Public Sub Extrafilter(ByVal filter As String)
        ContactDetail.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        Me.CancelClick()
    End Sub
    Public Sub CancelClick()

        ' Cancel only clears ReturnOk. ContactDetailID keeps the value of an earlier OK, so
        ' callers check ReturnOk first.
        ReturnOk = False

        Me.Hide()


    End Sub
    Private Sub ContactDetail_ClickItem(ByVal ContactDetailID As System.Guid) Handles ContactDetail.ClickItem
        ' A click on an item confirms it. The ID is read again through GetContactDetailID, not
        ' taken from the event argument.
        Me.OkClick()
    End Sub
    Private Sub ScrConnectionsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The window height is the list's height plus 75, so 400 gives 475. If this throws,
            ' the height stays as it was.
            Me.Height = ContactDetail.ActualHeight + 75
        Catch

        End Try
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Key.Escape Then
            Me.CancelClick()
        End If

        If e.Key = Key.Return Then
            OkClick()
            'Return case/change focus.
        End If
    End Sub

    Private Sub Favorites_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles ContactDetail.SizeChanged
        Try
            ' Reapplied on every size change so the window keeps following the list after Loaded.
            Me.Height = ContactDetail.ActualHeight + 75
        Catch

        End Try
    End Sub

End Class
