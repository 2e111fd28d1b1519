Imports System.IO
Imports System.Media


Module mTempoSound

    Public player As SoundPlayer = Nothing

    Sub PlaySound(ByVal waveFile As Stream)


        ' Only one click plays at a time. The previous player is stopped and disposed before a new
        ' one is made.
        If Not player Is Nothing Then
            StopSound()
        End If


        player = New SoundPlayer(waveFile)

        player.Play()

    End Sub

    Private Sub StopSound()

        ' Stop the sound playing

        ' by releasing, disposing, and setting to Nothing

        If Not (player Is Nothing) Then

            player.Stop()

            player.Dispose()

            player = Nothing

        End If

    End Sub

End Module
