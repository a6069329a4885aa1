Namespace Global.OfficeMessengerVoice

    ''' <summary>
    ''' Plays the messenger's alert sounds.
    ''' </summary>
    Public Class SoundClass

        ''' <summary>
        ''' Plays a WAV file without waiting for it to end. A missing file throws here, to the caller.
        ''' </summary>
        Public Sub PlaySoundFile(ByVal path As String)
            Dim player As New System.Media.SoundPlayer(path)
            player.Load()
            player.Play()
        End Sub
    End Class
End Namespace
