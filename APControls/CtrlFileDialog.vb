Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A text box for a path with a browse button beside it, which chooses a file or, when
''' IsDirectory is set, a folder.
''' </summary>
Public Class CtrlFileDialog
    Inherits UserControl

    ''' <summary>
    ''' TxtPath holds the path; Text, TextWrapping and MaxLength read and write it directly.
    ''' </summary>
    Private ReadOnly TxtPath As New TextBox
    Private WithEvents BtnBrowse As New Button

    Public Property IsDirectory As Boolean

    Public Sub New()
        TxtPath.VerticalContentAlignment = VerticalAlignment.Center
        BtnBrowse.Content = "..."
        BtnBrowse.Width = 24
        BtnBrowse.Margin = New Thickness(2, 0, 0, 0)
        Dim panel As New DockPanel
        ' The DockPanel fills the rest of its width with its last child. Adding the button docked
        ' right first lets TxtPath take all the width beside the 24-wide button; in the other
        ' order the button would fill it.
        DockPanel.SetDock(BtnBrowse, Dock.Right)
        panel.Children.Add(BtnBrowse)
        panel.Children.Add(TxtPath)
        Content = panel
        ' Tab skips the wrapper itself, but it can still take focus from code and hand it to the
        ' text box in OnGotKeyboardFocus.
        Focusable = True
        IsTabStop = False
    End Sub

    ''' <summary>Focus given to the box goes on to its text.</summary>
    Protected Overrides Sub OnGotKeyboardFocus(ByVal e As System.Windows.Input.KeyboardFocusChangedEventArgs)
        MyBase.OnGotKeyboardFocus(e)
        ' Focus events of the inner text box and button also reach this handler, so the check
        ' makes it act only when the wrapper itself got focus.
        If e.NewFocus Is Me Then TxtPath.Focus()
    End Sub

    Public Property Text As String
        Get
            Return TxtPath.Text
        End Get
        Set(ByVal value As String)
            TxtPath.Text = value
        End Set
    End Property

    Public Property TextWrapping As TextWrapping
        Get
            Return TxtPath.TextWrapping
        End Get
        Set(ByVal value As TextWrapping)
            TxtPath.TextWrapping = value
        End Set
    End Property

    Public Property MaxLength As Integer
        Get
            Return TxtPath.MaxLength
        End Get
        Set(ByVal value As Integer)
            TxtPath.MaxLength = value
        End Set
    End Property

    Private Sub BtnBrowse_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BtnBrowse.Click
        ' The current text seeds the starting folder or file. If the dialog is cancelled, Text is
        ' left unchanged.
        If IsDirectory Then
            Using dlg As New System.Windows.Forms.FolderBrowserDialog
                dlg.SelectedPath = Text
                If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Text = dlg.SelectedPath
            End Using
        Else
            Dim dlg As New Microsoft.Win32.OpenFileDialog
            dlg.FileName = Text
            ' ShowDialog returns a nullable Boolean, so only an explicit True (OK) takes the
            ' chosen file name.
            If dlg.ShowDialog(Window.GetWindow(Me)) = True Then Text = dlg.FileName
        End If
    End Sub
End Class
