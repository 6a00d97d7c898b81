Imports System.Runtime.InteropServices

Namespace Objects
Public Class MemoryManagement
    ''' <summary>
    ''' Collecting and finalizing first frees memory before the trim; -1 for both sizes asks Windows
    ''' to trim the working set as far as possible.
    ''' </summary>
    Public Shared Sub FlushMemory()

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        ' SetProcessWorkingSetSize is only called on the NT platform.
        If System.Environment.OSVersion.Platform = System.PlatformID.Win32NT Then
            SetProcessWorkingSetSize(System.Diagnostics.Process.GetCurrentProcess.Handle, New IntPtr(-1), New IntPtr(-1))
        End If
    End Sub

    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal process As IntPtr, _
           ByVal minimumWorkingSetSize As IntPtr, _
           ByVal maximumWorkingSetSize As IntPtr) As Integer

End Class
End Namespace
