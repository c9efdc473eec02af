''' <summary>
''' The caret's point on the screen, where the pick lists (Form小ウィンドウ, Form大ウィンドウ) open.
''' </summary>
Module getCarret

    Friend Function GetCaret() As System.Drawing.Point
        Dim pt As System.Drawing.Point
        ' GetCaretPos gives the caret in the client coordinates of the window that has it.
        NativeMethods.GetCaretPos(pt)
        NativeMethods.ClientToScreen(NativeMethods.GetFocus(), pt)
        Return pt
    End Function

End Module
