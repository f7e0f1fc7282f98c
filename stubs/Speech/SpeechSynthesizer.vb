' Stand-in for System.Speech's SpeechSynthesizer, which Mono does not ship: a speech device is not
' rebuilt here. It keeps the texts that its synthesizers were asked to speak, in order, in one shared
' list, and makes no sound. Compiled into App and UserControls where System.Speech is missing
' (not on Windows, where they reference System.Speech); Friend, so that a project referencing both sees
' no clash. App lets the tests read the list (InternalsVisibleTo in App.vbproj).
Namespace Global.System.Speech.Synthesis
    Friend Class SpeechSynthesizer
        Public Shared ReadOnly Spoken As New Collections.Generic.List(Of String)

        Public Sub SpeakAsync(ByVal textToSpeak As String)
            Spoken.Add(textToSpeak)
        End Sub

        ' Holds no device, so there is nothing to release.
        Public Sub Dispose()
        End Sub
    End Class
End Namespace
