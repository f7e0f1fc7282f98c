' Stand-in for System.Speech's SpeechSynthesizer, which Mono does not ship: a speech device is not
' rebuilt here. It keeps the texts that it was asked to speak, in order, and makes no sound.
' Compiled into 004_part and 005_UserControls (Friend, so that a project with the real System.Speech sees no clash).
Namespace Global.System.Speech.Synthesis
    Friend Class SpeechSynthesizer
        Public ReadOnly Spoken As New Collections.Generic.List(Of String)

        Public Sub SpeakAsync(ByVal textToSpeak As String)
            Spoken.Add(textToSpeak)
        End Sub
    End Class
End Namespace
