''' <summary>
''' A low-level keyboard hook (SetWindowsHookEx with WH_KEYBOARD_LL) that raises KeyPressed for
''' each key press. Off Windows there is no user32, so hooking and unhooking are skipped.
''' </summary>
Public Class KeyboardListener

    Public Structure KBDLLHOOKSTRUCT
        Public vkCode As Integer
        Public scanCode As Integer
        Public flags As Integer
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure

    Public Event KeyPressed(ByVal Hookstruct As KBDLLHOOKSTRUCT)

    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
    ' Kept in a field so the collector does not free the callback while the hook is set.
    Private HookProc As LowLevelKeyboardProc
    Private HookHandle As IntPtr = IntPtr.Zero

    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As IntPtr) As Boolean
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hHook As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
    Private Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (ByVal lpModuleName As String) As IntPtr
    Public Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Short

    Public Sub HookKeyboard()
        If System.Environment.OSVersion.Platform <> System.PlatformID.Win32NT Then Exit Sub
        HookProc = AddressOf KeyboardProc
        HookHandle = SetWindowsHookEx(WH_KEYBOARD_LL, HookProc, GetModuleHandle(Process.GetCurrentProcess.MainModule.ModuleName), 0)
    End Sub

    Public Sub UnhookKeyboard()
        If HookHandle = IntPtr.Zero Then Exit Sub
        UnhookWindowsHookEx(HookHandle)
        HookHandle = IntPtr.Zero
    End Sub

    Private Function KeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
        If nCode >= 0 AndAlso (wParam.ToInt32 = WM_KEYDOWN OrElse wParam.ToInt32 = WM_SYSKEYDOWN) Then
            RaiseEvent KeyPressed(lParam)
        End If
        Return CallNextHookEx(HookHandle, nCode, wParam, lParam)
    End Function

End Class
