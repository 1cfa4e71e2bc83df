' Stand-in for System.Speech.Synthesis: Speak prints "Speak: <text>" on stdout and, when env SPEECH_ESPEAK=1 and
' /usr/bin/espeak-ng exists, also says the text through espeak-ng (waiting until it is spoken).
Imports System.Diagnostics
Imports System.IO

Namespace System.Speech.Synthesis

    Public Class SpeechSynthesizer
        Implements IDisposable

        Private Const ESpeak As String = "/usr/bin/espeak-ng"

        ''' <summary>0 to 100.</summary>
        Public Property Volume As Integer = 100

        Public Sub SetOutputToDefaultAudioDevice()
        End Sub

        Public Sub Speak(textToSpeak As String)
            Console.WriteLine("Speak: " & textToSpeak)
            Console.Out.Flush()
            If Environment.GetEnvironmentVariable("SPEECH_ESPEAK") = "1" AndAlso File.Exists(ESpeak) Then
                Dim psi As New ProcessStartInfo(ESpeak, "--stdin -a " & (Math.Max(0, Math.Min(100, Volume)) * 2).ToString())
                psi.UseShellExecute = False
                psi.RedirectStandardInput = True
                Using p As Process = Process.Start(psi)
                    p.StandardInput.WriteLine(textToSpeak)
                    p.StandardInput.Close()
                    p.WaitForExit()
                End Using
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
