Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging

''' <summary>
''' A window asking the person to choose one of lstOptions (filled in by Fill). SelectIndex is the
''' index of the choice, -1 when the window is closed without one.
''' </summary>
Public Class options
    Inherits Window

    ''' <summary>
    ''' Callers add choices, call Fill, then show the window. LstChoices keeps the list's order, so
    ''' SelectIndex indexes lstOptions directly.
    ''' </summary>
    Public lstOptions As New List(Of ClsOptionsDialog)
    ''' <summary>
    ''' This stays -1 when the window is cancelled or closed, since only Choose sets it.
    ''' </summary>
    Public SelectIndex As Integer = -1

    Private WithEvents LstChoices As New ListBox
    Private WithEvents BtnOk As New Button
    Private ReadOnly BtnCancel As New Button

    Public Sub New()
        Title = "Choose"
        Width = 280
        ' The window keeps a fixed width and grows in height with the number of choices.
        SizeToContent = SizeToContent.Height
        WindowStartupLocation = WindowStartupLocation.CenterOwner
        LstChoices.Margin = New Thickness(4)
        BtnOk.Content = "OK"
        BtnOk.Width = 75
        BtnOk.Margin = New Thickness(4)
        BtnOk.IsDefault = True
        BtnCancel.Content = "Cancel"
        BtnCancel.Width = 75
        BtnCancel.Margin = New Thickness(4)
        ' IsDefault lets Enter click OK. IsCancel lets Escape close the window with a False result
        ' without any handler, leaving SelectIndex at -1.
        BtnCancel.IsCancel = True
        Dim buttons As New StackPanel
        buttons.Orientation = Orientation.Horizontal
        buttons.HorizontalAlignment = HorizontalAlignment.Right
        buttons.Children.Add(BtnOk)
        buttons.Children.Add(BtnCancel)
        Dim panel As New DockPanel
        DockPanel.SetDock(buttons, Dock.Bottom)
        panel.Children.Add(buttons)
        panel.Children.Add(LstChoices)
        Content = panel
    End Sub

    ''' <summary>Shows the options, each with its icon when the icon can be found.</summary>
    Public Sub Fill()
        ' Clearing first lets Fill be called again without doubling the lines. The items are
        ' panels, so their position is the only link back to lstOptions.
        LstChoices.Items.Clear()
        For Each opt As ClsOptionsDialog In lstOptions
            Dim line As New StackPanel
            line.Orientation = Orientation.Horizontal
            Dim icon As New Image
            icon.Width = 24
            icon.Height = 24
            icon.Margin = New Thickness(0, 0, 6, 0)
            Try
                ' If building the image fails, the icon stays empty and the line still shows its
                ' text.
                icon.Source = New BitmapImage(New Uri("./Resources/" & opt.IconFile & ".png", UriKind.Relative))
            Catch
            End Try
            line.Children.Add(icon)
            Dim caption As New TextBlock
            caption.Text = opt.Item
            caption.VerticalAlignment = VerticalAlignment.Center
            line.Children.Add(caption)
            LstChoices.Items.Add(line)
        Next
        ' Preselecting the first choice lets Enter pick it at once. With no choices, nothing is
        ' selected and OK does nothing.
        If LstChoices.Items.Count > 0 Then LstChoices.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' OK and a double-click on the list both take the selected line.
    ''' </summary>
    Private Sub Choose() Handles BtnOk.Click, LstChoices.MouseDoubleClick
        If LstChoices.SelectedIndex < 0 Then Exit Sub
        SelectIndex = LstChoices.SelectedIndex
        ' Setting DialogResult closes the modal window, and ShowDialog then returns True.
        DialogResult = True
    End Sub
End Class
