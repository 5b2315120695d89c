''' <summary>
''' The actions that have a sound of their own.
''' </summary>
Public Enum AnimationType
    Blink
    Explode
    FadeOut
    SinkIn
    SlideOff
    SuckIn
    Left
    Right
    Rotate
    FastDown
    EndGame
    Pause
    [Error]
End Enum

''' <summary>
''' The sound of one action. Player stays Nothing when the action's file is missing.
''' </summary>
Public Class FallingBlocksSoundPlayer
    Public Animationtype As AnimationType
    Public Player As MciPlayer
End Class

''' <summary>
''' Plays one sound file through winmm's MCI, opened once under its own alias.
''' </summary>
Public Class MciPlayer
    Private _alias As String

    Public Sub New(ByVal file As String, ByVal [alias] As String)
        _alias = [alias]
        ' The path is wrapped in quotes so MCI reads a path containing spaces as one argument.
        mciSendString("open " & """" & file & """" & " alias " & _alias, Nothing, 0, IntPtr.Zero)
    End Sub

    Public Sub PlayFromStart()
        mciSendString("play " & _alias & " from 0", Nothing, 0, IntPtr.Zero)
    End Sub

    <System.Runtime.InteropServices.DllImport("winmm.dll", EntryPoint:="mciSendString")> _
    Private Shared Function mciSendString(ByVal strCommand As String, ByVal strReturn As System.Text.StringBuilder, ByVal iReturnLength As Integer, ByVal hwndCallback As IntPtr) As Integer
    End Function
End Class
