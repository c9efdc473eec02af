' Stand-in for the Windows API functions that the add-in and its own hooks call (user32 and
' kernel32 through NativeMethods). It keeps the state Windows would keep: the window that has the
' focus, the keys held down, the caret, and the installed thread hooks. Key and mouse input that
' the host performs goes through the installed hooks first, as Windows hands it on; what no hook
' swallows is handed to the focused window's handler.
Imports System.Runtime.InteropServices

Public NotInheritable Class NativeMethods

    Public Delegate Function HookProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr

    Public Const WH_KEYBOARD As Integer = 2
    Public Const WH_MOUSE As Integer = 7
    Public Const HC_ACTION As Integer = 0
    Public Const KEYEVENTF_KEYUP As Integer = 2
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_LBUTTONUP As Integer = &H202
    Public Const WM_LBUTTONDBLCLK As Integer = &H203

    ''' <summary>The structure a WH_MOUSE hook receives in lParam.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure MOUSEHOOKSTRUCT
        Public pt As System.Drawing.Point
        Public hwnd As IntPtr
        Public wHitTestCode As Integer
        Public dwExtraInfo As IntPtr
    End Structure

    Private Class Hook
        Public Id As Integer
        Public Proc As HookProc
        Public Handle As IntPtr
    End Class

    Private Shared ReadOnly gate As New Object()
    Private Shared ReadOnly hooks As New List(Of Hook)
    Private Shared nextHandle As Integer = &H1000
    Private Shared ReadOnly keysDown As New HashSet(Of Integer)
    Private Shared focus As IntPtr = IntPtr.Zero
    Private Shared caret As System.Drawing.Point

    ''' <summary>Host side: the window that has the keyboard focus (GetFocus answers it).</summary>
    Public Shared Property FocusWindow As IntPtr
        Get
            SyncLock gate
                Return focus
            End SyncLock
        End Get
        Set(value As IntPtr)
            SyncLock gate
                focus = value
            End SyncLock
        End Set
    End Property

    ''' <summary>Host side: what the focused window does with a key that no hook swallowed
    ''' (vk, key down, the character the key types or Nothing).</summary>
    Public Shared Property KeyTarget As Action(Of Integer, Boolean, Char)

    ''' <summary>Host side: sets the caret position in client coordinates of the focused window.</summary>
    Public Shared Sub SetCaret(pt As System.Drawing.Point)
        SyncLock gate
            caret = pt
        End SyncLock
    End Sub

    Public Shared Function GetFocus() As IntPtr
        ' A form of the add-in that has focus is the focused window; else the host's Word window.
        Dim f = System.Windows.Forms.Form.ActiveForm
        If f IsNot Nothing AndAlso f.ContainsFocus Then Return f.Handle
        Return FocusWindow
    End Function

    Public Shared Function GetKeyState(nVirtKey As Integer) As Short
        SyncLock gate
            Return If(keysDown.Contains(nVirtKey), CShort(&HFF80S), 0S)
        End SyncLock
    End Function

    Public Shared Function GetCurrentThreadId() As Integer
        Return 1
    End Function

    Public Shared Function SetWindowsHookEx(idHook As Integer, lpfn As HookProc, hMod As IntPtr, dwThreadId As Integer) As IntPtr
        SyncLock gate
            nextHandle += 1
            Dim h As New Hook With {.Id = idHook, .Proc = lpfn, .Handle = New IntPtr(nextHandle)}
            ' The last installed hook is called first.
            hooks.Insert(0, h)
            Return h.Handle
        End SyncLock
    End Function

    Public Shared Function UnhookWindowsHookEx(hhk As IntPtr) As Boolean
        SyncLock gate
            Return hooks.RemoveAll(Function(h) h.Handle = hhk) > 0
        End SyncLock
    End Function

    ''' <summary>Calls the next hook in the chain after hhk; 0 when there is none.</summary>
    Public Shared Function CallNextHookEx(hhk As IntPtr, nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        Dim nxt As Hook = Nothing
        SyncLock gate
            Dim i = hooks.FindIndex(Function(h) h.Handle = hhk)
            If i >= 0 Then
                Dim id = hooks(i).Id
                nxt = hooks.Skip(i + 1).FirstOrDefault(Function(h) h.Id = id)
            End If
        End SyncLock
        If nxt Is Nothing Then Return IntPtr.Zero
        Return nxt.Proc(nCode, wParam, lParam)
    End Function

    ''' <summary>Host side: how many hooks of the kind idHook are installed.</summary>
    Public Shared Function HookCount(idHook As Integer) As Integer
        SyncLock gate
            Return hooks.Where(Function(h) h.Id = idHook).Count()
        End SyncLock
    End Function

    Private Shared Function FirstHook(id As Integer) As Hook
        SyncLock gate
            Return hooks.FirstOrDefault(Function(h) h.Id = id)
        End SyncLock
    End Function

    Private Shared pendingChar As New Dictionary(Of Integer, Char)

    ''' <summary>Synthesizes a key stroke as Windows does: the keyboard hooks see it first, and
    ''' what they do not swallow reaches the focused window.</summary>
    Public Shared Sub keybd_event(bVk As Byte, bScan As Byte, dwFlags As Integer, dwExtraInfo As IntPtr)
        Dim ch As Char = Nothing
        SyncLock gate
            If pendingChar.ContainsKey(bVk) Then ch = pendingChar(bVk)
        End SyncLock
        SendKey(bVk, (dwFlags And KEYEVENTF_KEYUP) = 0, ch)
    End Sub

    ''' <summary>Host side: a key press or release at the keyboard. Returns True when a hook
    ''' swallowed it.</summary>
    Public Shared Function SendKey(vk As Integer, down As Boolean, Optional ch As Char = Nothing) As Boolean
        SyncLock gate
            If down Then keysDown.Add(vk) Else keysDown.Remove(vk)
            If ch <> Nothing Then pendingChar(vk) = ch
        End SyncLock
        Dim h = FirstHook(WH_KEYBOARD)
        ' lParam: repeat count 1; bit 31 set for a release (the transition state).
        Dim lParam As Long = 1 Or If(down, 0L, &H80000000L) Or If(down, 0L, &H40000000L)
        Dim swallowed = h IsNot Nothing AndAlso h.Proc(HC_ACTION, New IntPtr(vk), New IntPtr(lParam)) <> IntPtr.Zero
        If Not swallowed Then KeyTarget?.Invoke(vk, down, ch)
        Return swallowed
    End Function

    ''' <summary>Host side: a mouse message at a screen point. Returns True when a hook
    ''' swallowed it.</summary>
    Public Shared Function SendMouse(message As Integer, pt As System.Drawing.Point) As Boolean
        Dim h = FirstHook(WH_MOUSE)
        If h Is Nothing Then Return False
        Dim info As New MOUSEHOOKSTRUCT With {.pt = pt, .hwnd = FocusWindow}
        Dim p = Marshal.AllocHGlobal(Marshal.SizeOf(info))
        Try
            Marshal.StructureToPtr(info, p, False)
            Return h.Proc(HC_ACTION, New IntPtr(message), p) <> IntPtr.Zero
        Finally
            Marshal.FreeHGlobal(p)
        End Try
    End Function

    Public Shared Function GetCaretPos(ByRef lpPoint As System.Drawing.Point) As Boolean
        SyncLock gate
            lpPoint = caret
        End SyncLock
        Return True
    End Function

    Public Shared Function ClientToScreen(hWnd As IntPtr, ByRef lpPoint As System.Drawing.Point) As Boolean
        Return True
    End Function

    Public Shared Function GetForegroundWindow() As IntPtr
        Return GetFocus()
    End Function

End Class
