' A master-detail control that pairs a grid of multiple searches with a grid of the favorites
' linked to the selected search, using MultipleSearch_To_Search records as the links. The
' constructor gives each grid its data object, and the Favorites query joins the link table so
' every favorite row carries its link's ID and Sequence. Selecting a search refilters the
' favorites grid by MultipeSearchID. Add, remove and reorder write link records through
' ClsMultipleSearch_To_Search, then call ResetList and rebind with the same filter. All of these
' read DataGridMultipleSearch.SelectValue as the current search.
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Partial Public Class Ctrl_MultipeSearchToSearch
    Inherits UserControl
#Region "Properties"
    Public Property IdealHeight As Integer
    Public Property IdealWidht As Integer
#End Region
    Public Sub New()
        InitializeComponent()
        Dim Favorites As Crm.ClsFavorites
        Dim Search As New ClsMultipleSearch
        DataGridMultipleSearch.MultipleSearch = Search
        Favorites = New Crm.ClsFavorites
        ' The "*" from the join brings in MultipleSearch_To_SearchID and Sequence, which
        ' CommandUp, CommandDown, BtnRemoveFavorites_Click and resetView's sort depend on.
        Favorites.SqlSpecial = "SELECT Favorites.FavoriteID  As FavoriteID,MultipleSearch_To_Search.Sequence as Sequence,  * FROM Favorites INNER JOIN MultipleSearch_To_Search ON Favorites.FavoriteID = MultipleSearch_To_Search.FavoriteID"
        ' Favorites is assigned here, before the master grid's first row is selected, so the
        ' favorites grid already has its data object when it is filtered.
        DataGridFavorites.Favorites = Favorites
        DataGridMultipleSearch.BindData()
        DataGridMultipleSearch.SelectFirstRow()
        DataGridFavorites.BindData()
    End Sub
    Private Sub DataGridMultipleSearch_SelectionChanged(ByVal PersonID As Guid) Handles DataGridMultipleSearch.SelectionChanged
        ' The favorites filter uses the selected search's GUID text in quotes, and every rebind in
        ' this class repeats the same filter.
        DataGridFavorites.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
        DataGridFavorites.SelectFirstRow()
        ' The selected search ID is stored under the key "DataGridFavorites" as a default value on
        ' the favorites grid.
        DataGridFavorites.DefaulValues("DataGridFavorites") = (Trim(DataGridMultipleSearch.SelectValue.ToString))
    End Sub
    ''' <summary>
    ''' Opens the favorites picker modally, owned by the containing window. Nothing is written
    ''' unless the picker returns ReturnOk.
    ''' </summary>
    Private Sub BtnAddFavorites_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnAddFavorites.Click
        Dim selFavorites As New ScrFavoritesSelection
        selFavorites.Favorites.GridEditInvisible()
        selFavorites.Owner = Window.GetWindow(Me)
        selFavorites.ShowDialog()
        If selFavorites.ReturnOk Then
            Dim FavoriteSearch As New ClsMultipleSearch_To_Search
            FavoriteSearch.FavoriteID = selFavorites.FavoriteID
            FavoriteSearch.MultipeSearchID = DataGridMultipleSearch.SelectValue
            FavoriteSearch.AddNew()
            ' ResetList comes before the rebind so the new link appears in the filtered view.
            DataGridFavorites.Favorites.ResetList()
            DataGridFavorites.BindDataFilter(" MultipeSearchID = '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
            DataGridFavorites.SelectFirstRow()
            ' This selects the last row of the view, for example index 3 when 4 favorites are
            ' shown.
            DataGridFavorites.SelectRow(DataGridFavorites.DvwFavorites.Count - 1)
        End If
    End Sub
    Private Sub BtnRemoveFavorites_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnRemoveFavorites.Click
        Dim idfavorite As Guid = DataGridFavorites.SelectValue
        Dim idsearch As Guid = DataGridMultipleSearch.SelectValue
        Dim favsearch As New ClsMultipleSearch_To_Search
        ' Looks up the link that has both the selected favorite and the selected search. Only the
        ' first match is deleted, and nothing changes when there is no match.
        Dim dvw As DataView = favsearch.GetListMultipleSearch_To_Search("FavoriteID  =   {guid {" & idfavorite.ToString & "}} And  MultipeSearchID  = {guid {" & idsearch.ToString & "}}")
        If dvw.Count > 0 Then
            favsearch.Fetch(dvw(0)("MultipleSearch_To_SearchID"))
            favsearch.Delete()
            DataGridFavorites.Favorites.ResetList()
            DataGridFavorites.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
            DataGridFavorites.SelectFirstRow()
        End If
    End Sub
    Private Sub CtrlMM_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
    End Sub
    ''' <summary>
    ''' Does the same as the picker path, but takes the favorite ID from the grid's event and
    ''' selects the first row instead of the last.
    ''' </summary>
    Private Sub DataGridFavorites_AddNew(ByVal FavoriteID As System.Guid) Handles DataGridFavorites.AddNew
        Dim FavoriteSearch As New ClsMultipleSearch_To_Search
        FavoriteSearch.FavoriteID = FavoriteID
        FavoriteSearch.MultipeSearchID = DataGridMultipleSearch.SelectValue
        FavoriteSearch.AddNew()
        DataGridFavorites.Favorites.ResetList()
        DataGridFavorites.BindDataFilter(" MultipeSearchID = '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
        DataGridFavorites.SelectFirstRow()
    End Sub
    ''' <summary>
    ''' Swaps the Sequence of the selected link with the row above it. For example, rows with
    ''' Sequence 10 and 20 become 20 and 10, and the sort in resetView then moves the selected row
    ''' up. The top row is left unchanged.
    ''' </summary>
    Public Sub CommandUp()
        Dim rowview As DataRowView = DataGridFavorites.LstFavorites.SelectedItem
        Dim index As Integer = DataGridFavorites.LstFavorites.SelectedIndex
        If rowview Is Nothing Then Exit Sub
        For x = 0 To DataGridFavorites.DvwFavorites.Count - 1
            If DataGridFavorites.DvwFavorites(x)("MultipleSearch_To_SearchID") = rowview("MultipleSearch_To_SearchID") Then
                If x <> 0 Then
                    Dim seq1 As Long = DataGridFavorites.DvwFavorites(x)("Sequence")
                    Dim seq2 As Long = DataGridFavorites.DvwFavorites(x - 1)("Sequence")

                    Dim idseq1 As Guid = DataGridFavorites.DvwFavorites(x)("MultipleSearch_To_SearchID")
                    Dim idseq2 As Guid = DataGridFavorites.DvwFavorites(x - 1)("MultipleSearch_To_SearchID")
                    Dim cls As New ClsMultipleSearch_To_Search
                    ' One object is reused, and Fetch reloads it before the second Update.
                    cls.Fetch(idseq1)
                    cls.Sequence = seq2
                    cls.Update()
                    cls.Fetch(idseq2)

                    cls.Sequence = seq1
                    cls.Update()
                    resetView(False)
                    DataGridFavorites.SelectRow(index - 1)
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirrors CommandUp, swapping with the next row instead. The last row is left unchanged.
    ''' </summary>
    Public Sub CommandDown()
        Dim rowview As DataRowView = DataGridFavorites.LstFavorites.SelectedItem
        Dim index As Integer = DataGridFavorites.LstFavorites.SelectedIndex
        If rowview Is Nothing Then Exit Sub

        For x = 0 To DataGridFavorites.DvwFavorites.Count - 1
            If DataGridFavorites.DvwFavorites(x)("MultipleSearch_To_SearchID") = rowview("MultipleSearch_To_SearchID") Then
                If x <> DataGridFavorites.DvwFavorites.Count - 1 Then
                    Dim seq1 As Long = DataGridFavorites.DvwFavorites(x)("Sequence")
                    Dim seq2 As Long = DataGridFavorites.DvwFavorites(x + 1)("Sequence")

                    Dim idseq1 As Guid = DataGridFavorites.DvwFavorites(x)("MultipleSearch_To_SearchID")
                    Dim idseq2 As Guid = DataGridFavorites.DvwFavorites(x + 1)("MultipleSearch_To_SearchID")
                    Dim cls As New ClsMultipleSearch_To_Search
                    cls.Fetch(idseq1)
                    cls.Sequence = seq2
                    cls.Update()
                    cls.Fetch(idseq2)

                    cls.Sequence = seq1
                    cls.Update()
                    resetView(False)
                    DataGridFavorites.SelectRow(index + 1)
                    Exit For
                End If
            End If
        Next
    End Sub
    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub
    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    Public Sub resetView(ByVal SelectFirst As Boolean)
        DataGridFavorites.BindDataFilter(" MultipeSearchID =  '" & Trim(DataGridMultipleSearch.SelectValue.ToString) & "'")
        ' The sort is set after the rebind so the rows stay in Sequence order. Both move commands
        ' depend on this for the swap to show.
        DataGridFavorites.DvwFavorites.Sort = "Sequence"
        If SelectFirst Then
            DataGridFavorites.SelectFirstRow()
        End If
    End Sub
End Class
