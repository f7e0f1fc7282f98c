Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' The search box above a selection list: searchChanged gives the text as it is typed, EnterClick
''' the text when Enter is pressed, and the "A-Z" button (AlfabeticClick) asks for the whole list in
''' alphabetical order, clearing the text.
''' </summary>
Public Class SearchAlfabet
    Inherits UserControl

    Public Event searchChanged(ByVal text As String)
    Public Event AlfabeticClick()
    Public Event EnterClick(ByVal text As String)

    Private WithEvents TxtSearch As New TextBox
    Private WithEvents BtnAlfabet As New Button
    Private Clearing As Boolean

    Public Sub New()
        TxtSearch.VerticalContentAlignment = VerticalAlignment.Center
        BtnAlfabet.Content = "A-Z"
        BtnAlfabet.Margin = New Thickness(2, 0, 0, 0)
        BtnAlfabet.ToolTip = "Alphabetical"
        Dim panel As New DockPanel
        DockPanel.SetDock(BtnAlfabet, Dock.Right)
        panel.Children.Add(BtnAlfabet)
        panel.Children.Add(TxtSearch)
        Content = panel
        Focusable = True
        IsTabStop = False
    End Sub

    ''' <summary>Focus given to the box goes on to its text.</summary>
    Protected Overrides Sub OnGotKeyboardFocus(ByVal e As KeyboardFocusChangedEventArgs)
        MyBase.OnGotKeyboardFocus(e)
        If e.NewFocus Is Me Then TxtSearch.Focus()
    End Sub

    Public Sub setFocusText()
        TxtSearch.Focus()
        TxtSearch.SelectAll()
    End Sub

    Private Sub TxtSearch_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles TxtSearch.TextChanged
        If Not Clearing Then RaiseEvent searchChanged(TxtSearch.Text)
    End Sub

    Private Sub TxtSearch_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TxtSearch.KeyDown
        If e.Key = Key.Enter Then RaiseEvent EnterClick(TxtSearch.Text)
    End Sub

    Private Sub BtnAlfabet_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnAlfabet.Click
        Clearing = True
        TxtSearch.Text = ""
        Clearing = False
        RaiseEvent AlfabeticClick()
    End Sub
End Class
