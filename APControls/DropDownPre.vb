Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' A text field with a list of preset values to choose from, chosen by its name: colors for a
''' "...Color"/"...Background" field, encodings for "...Encoding", link targets for "...Target...".
''' Any other text may be typed. SelectedValue is the text.
''' </summary>
Public Class DropDownPre
    Inherits ComboBox

    Public Sub New()
        IsEditable = True
    End Sub

    Public Shadows Property SelectedValue As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Protected Overrides Sub OnInitialized(ByVal e As EventArgs)
        MyBase.OnInitialized(e)
        Dim presets As IEnumerable(Of String) = {}
        If Name.EndsWith("Color") OrElse Name.EndsWith("Background") Then
            presets = GetType(Colors).GetProperties().Select(Function(p) p.Name)
        ElseIf Name.EndsWith("Encoding") Then
            presets = System.Text.Encoding.GetEncodings().Select(Function(enc) enc.Name).OrderBy(Function(n) n)
        ElseIf Name.Contains("Target") Then
            presets = {"_blank", "_self", "_parent", "_top"}
        End If
        For Each preset As String In presets
            Items.Add(preset)
        Next
    End Sub
End Class
