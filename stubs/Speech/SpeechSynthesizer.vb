' Stand-in for System.Speech.Synthesis (Mono has none): speaks through Debian's espeak-ng.
Namespace System.Speech.Synthesis

    Public Enum SynthesizerState
        Ready
        Speaking
        Paused
    End Enum

    Public Class SpeechSynthesizer
        Implements IDisposable

        Private Speaker As Process

        ''' <summary>Speed from -10 to 10, 0 being normal.</summary>
        Public Property Rate As Integer

        ''' <summary>Loudness from 0 to 100.</summary>
        Public Property Volume As Integer = 100

        Public ReadOnly Property State As SynthesizerState
            Get
                Return If(Speaker Is Nothing OrElse Speaker.HasExited, SynthesizerState.Ready, SynthesizerState.Speaking)
            End Get
        End Property

        ''' <summary>Starts speaking the text and returns at once.</summary>
        Public Sub SpeakAsync(textToSpeak As String)
            Dim Info As New ProcessStartInfo("espeak-ng", String.Format("-s {0} -a {1} ""{2}""", 175 + Rate * 15, Volume * 2, textToSpeak.Replace("""", "'"))) With {.UseShellExecute = False}
            Speaker = Process.Start(Info)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
