Option Strict On
Option Explicit On

Imports System.Media

Namespace AppController
''' <summary>
''' Each sub plays one embedded sound resource only when its flag is True, and otherwise does
''' nothing; the four subs differ only in which resource they hand to SoundPlayer.
''' </summary>
Public Module ApplicationSounds

    ''' <summary>
    ''' Play a sound
    ''' </summary>
    Public Sub PlaySoundSuccess(ByVal SoundEnabled As Boolean)

        If SoundEnabled Then
            ' Play returns without waiting for the sound to finish, so callers are not blocked.
            Dim playSound As New SoundPlayer(My.Resources.Success)
            playSound.Play()
        End If

    End Sub

    ''' <summary>
    ''' Play a sound
    ''' </summary>
    Public Sub PlaySoundSuccess2(ByVal SoundEnabled As Boolean)

        If SoundEnabled Then
            Dim playSound As New SoundPlayer(My.Resources.Success2)
            playSound.Play()
        End If

    End Sub

    ''' <summary>
    ''' Play a sound
    ''' </summary>
    Public Sub PlaySoundSuccess3(ByVal SoundEnabled As Boolean)

        If SoundEnabled Then
            Dim playSound As New SoundPlayer(My.Resources.Success3)
            playSound.Play()
        End If

    End Sub

    ''' <summary>
    ''' Play a sound
    ''' </summary>
    Public Sub PlaySoundFailure(ByVal SoundEnabled As Boolean)

        If SoundEnabled Then
            ' Same pattern with the Failure resource; a False flag skips loading the resource
            ' entirely.
            Dim playSound As New SoundPlayer(My.Resources.Failure)
            playSound.Play()
        End If

    End Sub


End Module
End Namespace
