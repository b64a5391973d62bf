Imports System.Runtime.InteropServices

''' <summary>
''' Low-level keyboard hook: raises KeyPressed with the virtual-key code of each key pressed
''' anywhere on the desktop, between StartListen and StopListen.
''' </summary>
Public Class clsKeyboardHook
    Private Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hhk As IntPtr) As Boolean
    Private Declare Function CallNextHookEx Lib "user32" (ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WM_KEYDOWN As Integer = &H100

    Public Event KeyPressed(ByVal code As Integer)

    ' Kept in a field so the delegate is not collected while the hook holds it.
    Private _Proc As LowLevelKeyboardProc = AddressOf HookProc
    Private _Hook As IntPtr = IntPtr.Zero

    Public Sub StartListen()
        If _Hook = IntPtr.Zero Then
            _Hook = SetWindowsHookEx(WH_KEYBOARD_LL, _Proc, Marshal.GetHINSTANCE(GetType(clsKeyboardHook).Module), 0)
        End If
    End Sub

    Public Sub StopListen()
        If _Hook <> IntPtr.Zero Then
            UnhookWindowsHookEx(_Hook)
            _Hook = IntPtr.Zero
        End If
    End Sub

    Private Function HookProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
        If nCode >= 0 AndAlso wParam.ToInt32 = WM_KEYDOWN Then
            ' The first field of KBDLLHOOKSTRUCT is the virtual-key code.
            RaiseEvent KeyPressed(Marshal.ReadInt32(lParam))
        End If
        Return CallNextHookEx(_Hook, nCode, wParam, lParam)
    End Function
End Class
