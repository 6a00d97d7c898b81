Imports System.Runtime.InteropServices
Imports System.Threading

Public Class Sound
    Private Declare Function sndPlaySound Lib "winmm.dll" _
       Alias "sndPlaySoundA" (ByVal lpszFileName As String, _
       ByVal uFlags As Integer) As Integer

    Private FileName As String = ""
    Public Enum SoundType
        buttonclick
    End Enum

    ''' <summary>
    ''' Playback runs on its own thread, so Play returns at once, and any start failure is
    ''' ignored.
    ''' </summary>
    Private Sub New(ByVal FileName As String)
        Me.FileName = FileName

        Try
            Dim t As New Thread(AddressOf PlaySoundThread)
            t.Start()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub PlaySoundThread()
        Try
            ' Flag 0 plays synchronously, which blocks only this worker thread. An empty file
            ' name plays nothing.
            If FileName <> "" Then sndPlaySound(FileName, &H0)
        Catch
        End Try
    End Sub
    Public Shared Sub Play(ByVal FileName As String)
        Dim s As New Sound(FileName)
    End Sub
End Class
