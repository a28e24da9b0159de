' Stand-in for XNA Framework 3.1 audio (Microsoft.Xna.Framework.Audio): silent. No audio file is read;
' a cue only keeps its state.
Namespace Microsoft.Xna.Framework.Audio

    ''' <summary>
    ''' Any name gives a fresh cue in this stub; XNA's GetCue throws for a cue name the sound bank
    ''' lacks.
    ''' </summary>
    Public Enum AudioStopOptions
        AsAuthored
        Immediate
    End Enum

    Public Class AudioEngine
        Public Sub New(settingsFile As String)
        End Sub

        Public Sub Update()
        End Sub
    End Class

    Public Class WaveBank
        Public Sub New(engine As AudioEngine, waveBankFile As String)
        End Sub

        Public Sub New(engine As AudioEngine, streamingWaveBankFile As String, offset As Integer, packetSize As Short)
        End Sub
    End Class

    Public Class SoundBank
        Public Sub New(engine As AudioEngine, soundBankFile As String)
        End Sub

        Public Function GetCue(name As String) As Cue
            Return New Cue()
        End Function
    End Class

    Public Class Cue
        Public IsPlaying, IsStopped As Boolean

        Public Sub Play()
            IsPlaying = True
            IsStopped = False
        End Sub

        Public Sub [Stop](options As AudioStopOptions)
            IsPlaying = False
            IsStopped = True
        End Sub

        Public Sub SetVariable(name As String, value As Single)
        End Sub
    End Class

End Namespace
