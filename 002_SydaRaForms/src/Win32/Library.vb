' Lets a second launch hand over to a copy that is already running. LoadCurrentApplicationInstance
' looks for other processes with the same name and, if it finds one, restores that copy's main
' window when it is minimized and brings it to the front. It then returns True so the caller can
' quit. It returns False when no other copy is found or when any step throws.
Namespace Win32
Public Class Library
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Declare Function ShowWindowAsync Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    Private Declare Function IsIconic Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Private Const SW_HIDE As Integer = 0
    Private Const SW_SHOWNORMAL As Integer = 1
    Private Const SW_SHOWMINIMIZED As Integer = 2
    Private Const SW_SHOWMAXIMIZED As Integer = 3
    Private Const SW_SHOWNOACTIVATE As Integer = 4
    Private Const SW_RESTORE As Integer = 9
    Private Const SW_SHOWDEFAULT As Integer = 10
    Public Sub New()

    End Sub
    Public Shared Function LoadCurrentApplicationInstance() As Boolean

        Try
            Dim CurProcess As String = Process.GetCurrentProcess.ProcessName

            Dim AllProcess As Process() = Process.GetProcessesByName(CurProcess)


            If AllProcess.Length > 1 Then
                Dim Window As IntPtr
                Dim ThisProcess As Process = Process.GetCurrentProcess
                Dim i As Integer = 0
                ' GetProcessesByName includes this process, so index 1 is used when index 0 is
                ' this one; with three or more copies, only one of the others is picked.
                If AllProcess(0).Id = ThisProcess.Id Then i = 1
                Window = AllProcess(i).MainWindowHandle
                ' The window is restored first, so that a minimized window does not stay iconic
                ' when it is brought forward.
                If IsIconic(Window) Then
                    ShowWindowAsync(Window, SW_RESTORE)

                End If

                SetForegroundWindow(Window)

                Return True
            Else
                Return False


            End If
        Catch ex As System.Exception
            Trace.WriteLine("Failed to check for new instances of this application")
            Return False
        End Try

    End Function
End Class
End Namespace
