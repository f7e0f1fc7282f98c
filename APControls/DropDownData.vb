Imports System.Data
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A list of the rows of a table with a button beside it (ButtonClicked) to maintain that table.
''' Init fills it from a DataView, showing one column and giving another as SelectedValue.
''' </summary>
Public Class DropDownData
    Inherits UserControl

    Public Event ButtonClicked()

    Private ReadOnly CmbData As New ComboBox
    Private WithEvents BtnEdit As New Button

    ''' <summary>Kept for the screens that set it; the list always shows whole rows.</summary>
    Public Property Integral As Boolean

    Public Sub New()
        CmbData.VerticalContentAlignment = VerticalAlignment.Center
        BtnEdit.Content = "..."
        BtnEdit.Width = 24
        BtnEdit.Margin = New Thickness(2, 0, 0, 0)
        Dim panel As New DockPanel
        DockPanel.SetDock(BtnEdit, Dock.Right)
        panel.Children.Add(BtnEdit)
        panel.Children.Add(CmbData)
        Content = panel
    End Sub

    ''' <summary>
    ''' Shows displayField of the rows and selects the row whose valueField equals selected
    ''' (compared as text, so a Guid, a number or its text all match).
    ''' </summary>
    Public Sub Init(ByVal data As DataView, ByVal displayField As String, ByVal valueField As String, ByVal selected As Object)
        CmbData.DisplayMemberPath = displayField
        CmbData.SelectedValuePath = valueField
        CmbData.ItemsSource = data
        CmbData.SelectedIndex = -1
        Dim wanted As String = If(selected Is Nothing, "", selected.ToString)
        For i As Integer = 0 To data.Count - 1
            If data(i)(valueField).ToString = wanted Then
                CmbData.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>The value of the chosen row as text; "" when none is chosen.</summary>
    Public ReadOnly Property SelectedValue As String
        Get
            If CmbData.SelectedValue Is Nothing Then Return ""
            Return CmbData.SelectedValue.ToString
        End Get
    End Property

    Public Property ButtonEnabled As Boolean
        Get
            Return BtnEdit.Visibility = Visibility.Visible
        End Get
        Set(ByVal value As Boolean)
            BtnEdit.Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
        End Set
    End Property

    Public Property IsEditable As Boolean
        Get
            Return CmbData.IsEditable
        End Get
        Set(ByVal value As Boolean)
            CmbData.IsEditable = value
        End Set
    End Property

    Public Property ItemStringFormat As String
        Get
            Return CmbData.ItemStringFormat
        End Get
        Set(ByVal value As String)
            CmbData.ItemStringFormat = value
        End Set
    End Property

    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnEdit.Click
        RaiseEvent ButtonClicked()
    End Sub
End Class
