Imports System.Runtime.InteropServices

''' <summary>
''' While in use, the next message box this thread opens is centred on the owner form: a CBT hook
''' moves the box as it is activated, then removes itself. The hook is a Windows one; elsewhere
''' the box keeps the place it is given.
''' </summary>
Friend Class clsCenteredMsgBox
    Implements IDisposable

    Private Delegate Function HookProc(code As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    Private Declare Unicode Function SetWindowsHookEx Lib "user32.dll" Alias "SetWindowsHookExW" (idHook As Integer, lpfn As HookProc, hMod As IntPtr, dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32.dll" (hhk As IntPtr) As Boolean
    Private Declare Function CallNextHookEx Lib "user32.dll" (hhk As IntPtr, code As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    Private Declare Function GetWindowRect Lib "user32.dll" (hWnd As IntPtr, ByRef rect As RECT) As Boolean
    Private Declare Function MoveWindow Lib "user32.dll" (hWnd As IntPtr, x As Integer, y As Integer, width As Integer, height As Integer, repaint As Boolean) As Boolean
    Private Declare Function GetCurrentThreadId Lib "kernel32.dll" () As Integer

    Private Structure RECT
        Public Left, Top, Right, Bottom As Integer
    End Structure

    Private Const WH_CBT As Integer = 5
    Private Const HCBT_ACTIVATE As Integer = 5

    Private ReadOnly _owner As Form
    Private ReadOnly _proc As HookProc
    Private _hook As IntPtr

    Public Sub New(owner As Form)
        _owner = owner
        _proc = AddressOf CbtProc
        If ixdevio.WinEnviron.isWindows Then _hook = SetWindowsHookEx(WH_CBT, _proc, IntPtr.Zero, GetCurrentThreadId())
    End Sub

    Private Function CbtProc(code As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If code = HCBT_ACTIVATE Then
            Dim box As RECT
            GetWindowRect(wParam, box)
            Dim width As Integer = box.Right - box.Left, height As Integer = box.Bottom - box.Top
            MoveWindow(wParam, _owner.Left + (_owner.Width - width) \ 2, _owner.Top + (_owner.Height - height) \ 2, width, height, False)
            Dispose()
        End If
        Return CallNextHookEx(IntPtr.Zero, code, wParam, lParam)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _hook <> IntPtr.Zero Then UnhookWindowsHookEx(_hook)
        _hook = IntPtr.Zero
    End Sub
End Class
