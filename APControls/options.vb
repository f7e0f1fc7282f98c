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

    Public lstOptions As New List(Of ClsOptionsDialog)
    Public SelectIndex As Integer = -1

    Private WithEvents LstChoices As New ListBox With {.Margin = New Thickness(4)}
    Private WithEvents BtnOk As New Button With {.Content = "OK", .Width = 75, .Margin = New Thickness(4), .IsDefault = True}
    Private ReadOnly BtnCancel As New Button With {.Content = "Cancel", .Width = 75, .Margin = New Thickness(4), .IsCancel = True}

    Public Sub New()
        Title = "Choose"
        Width = 280
        SizeToContent = SizeToContent.Height
        WindowStartupLocation = WindowStartupLocation.CenterOwner
        Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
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
        LstChoices.Items.Clear()
        For Each opt As ClsOptionsDialog In lstOptions
            Dim line As New StackPanel With {.Orientation = Orientation.Horizontal}
            Dim icon As New Image With {.Width = 24, .Height = 24, .Margin = New Thickness(0, 0, 6, 0)}
            Try
                icon.Source = New BitmapImage(New Uri("./Resources/" & opt.IconFile & ".png", UriKind.Relative))
            Catch
            End Try
            line.Children.Add(icon)
            line.Children.Add(New TextBlock With {.Text = opt.Item, .VerticalAlignment = VerticalAlignment.Center})
            LstChoices.Items.Add(line)
        Next
        If LstChoices.Items.Count > 0 Then LstChoices.SelectedIndex = 0
    End Sub

    Private Sub Choose() Handles BtnOk.Click, LstChoices.MouseDoubleClick
        If LstChoices.SelectedIndex < 0 Then Exit Sub
        SelectIndex = LstChoices.SelectedIndex
        DialogResult = True
    End Sub
End Class
