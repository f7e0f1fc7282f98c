' Speaks text through one shared synthesizer without blocking the caller. Speak does so only when
' options.Sound is on and swallows any errors.
Imports System.Speech.Synthesis
Imports System.Speech
Imports System.Timers


Public Class speaker
    Shared synthesizer As New SpeechSynthesizer
    Public Shared Sub SpeakAlways(ByVal txt As String)

        synthesizer.SpeakAsync(txt)

    End Sub
    Public Shared Sub Speak(ByVal txt As String)
        Try
            If options.Sound Then
                synthesizer.SpeakAsync(txt)
            End If
        Catch

        End Try

    End Sub

End Class
