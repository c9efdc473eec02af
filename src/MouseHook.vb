''' <summary>
''' The mouse hook of the Word window's thread (WH_MOUSE; lParam points to a MOUSEHOOKSTRUCT). It
''' records what ThisAddIn's selection and double-click handlers read: LeftClicked on a left
''' press, the caret before the click (一つ前の選択位置), and on release the selection that a later
''' double-click inside it puts back (ClickSelectionStart, ClickSelectionEnd).
''' </summary>
Friend Class MouseHook
    Private ReadOnly HookProcedure As NativeMethods.HookProc
    Private ReadOnly hHook As IntPtr

    Friend Sub New()
        HookProcedure = AddressOf MouseProc
        hHook = NativeMethods.SetWindowsHookEx(NativeMethods.WH_MOUSE, HookProcedure, IntPtr.Zero, NativeMethods.GetCurrentThreadId())
    End Sub

    Friend Sub UnHook()
        NativeMethods.UnhookWindowsHookEx(hHook)
    End Sub

    Private Function MouseProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If nCode = NativeMethods.HC_ACTION AndAlso RunAssist Then
            Try
                Select Case wParam.ToInt32()
                    Case NativeMethods.WM_LBUTTONDOWN
                        LeftClicked = True
                        一つ前の選択位置 = objSelect.End
                    Case NativeMethods.WM_LBUTTONUP
                        ' A click inside the recorded selection keeps it, so that the double-click
                        ' it begins replaces that selection; anything else is recorded anew.
                        If objSelect.Start < ClickSelectionStart OrElse ClickSelectionEnd < objSelect.End Then
                            ClickSelectionStart = objSelect.Start
                            ClickSelectionEnd = objSelect.End
                        End If
                End Select
            Catch
            End Try
        End If
        Return NativeMethods.CallNextHookEx(hHook, nCode, wParam, lParam)
    End Function
End Class
