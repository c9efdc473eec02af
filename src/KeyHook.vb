''' <summary>
''' The keyboard hook of the Word window's thread (WH_KEYBOARD; wParam is the virtual key, bit 31 of
''' lParam is set on release, bit 30 on an auto-repeated press). What the user types goes on to Word,
''' and its assist is posted when the key is released, so it runs once Word has handled the key.
''' The copy, cut and paste keys and the ribbon's shortcuts are taken from Word and run by the
''' add-in; an open pick list takes its arrows, Enter and Escape; keys typed while the add-in edits
''' are buffered and replayed after (KeyBufferStart, KeyBufferStop). What the IME commits comes as
''' VK_PROCESSKEY and can not be replayed, so it always goes on to Word.
''' </summary>
Friend Class KeyHook
    Private ReadOnly HookProcedure As NativeMethods.HookProc
    Private ReadOnly hHook As IntPtr
    ' Runs the posted handlers on the hook's thread, after the key has been handled; its window is
    ' made in New, on that thread.
    Private ReadOnly 投函先 As New Control
    ' Keys whose press was taken from Word: their release is taken too.
    Private ReadOnly 取ったキー As New HashSet(Of Keys)

    Friend Sub New()
        HookProcedure = AddressOf KeyboardProc
        投函先.CreateControl()
        hHook = NativeMethods.SetWindowsHookEx(NativeMethods.WH_KEYBOARD, HookProcedure, IntPtr.Zero, NativeMethods.GetCurrentThreadId())
    End Sub

    Friend Sub UnHook()
        NativeMethods.UnhookWindowsHookEx(hHook)
        投函先.Dispose()
    End Sub

    Friend Shared Sub KeyBufferStart()
        KeyBufferEnable = True
    End Sub

    ''' <summary>
    ''' Ends buffering and types the buffered keys, then key unless it is Keys.None, as the user
    ''' would: they pass the hook again and reach Word once each.
    ''' </summary>
    Friend Shared Sub KeyBufferStop(key As Keys)
        KeyBufferEnable = False
        Dim Count As Integer = KeyCounter
        KeyCounter = 0
        For i As Integer = 0 To Count - 1
            キーを打つ(KeyBuffer(i))
        Next
        If key <> Keys.None Then キーを打つ(CByte(key))
    End Sub

    Private Shared Sub キーを打つ(vk As Byte)
        NativeMethods.keybd_event(vk, 0, 0, IntPtr.Zero)
        NativeMethods.keybd_event(vk, 0, NativeMethods.KEYEVENTF_KEYUP, IntPtr.Zero)
    End Sub

    Private Function KeyboardProc(nCode As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
        If nCode = NativeMethods.HC_ACTION Then
            Dim Key As Keys = CType(wParam.ToInt32(), Keys)
            Try
                If (lParam.ToInt64() And &H80000000L) <> 0 Then
                    If 離した(Key) Then Return New IntPtr(1)
                ElseIf 押した(Key, (lParam.ToInt64() And &H40000000L) <> 0) Then
                    Return New IntPtr(1)
                End If
            Catch
            End Try
        End If
        Return NativeMethods.CallNextHookEx(hHook, nCode, wParam, lParam)
    End Function

    ''' <summary>
    ''' A key press. Returns True when the key is taken from Word.
    ''' </summary>
    Private Function 押した(Key As Keys, Repeated As Boolean) As Boolean
        If RunForm AndAlso 選択リストを操作する(Key) Then Return 取る(Key)
        If KeyBufferEnable AndAlso Key <> Keys.ProcessKey AndAlso Not 修飾キーである(Key) Then
            ReDim Preserve KeyBuffer(KeyCounter)
            KeyBuffer(KeyCounter) = CByte(Key)
            KeyCounter += 1
            Return 取る(Key)
        End If
        If Not RunAssist OrElse ActiveWindowHandle <> NativeMethods.GetFocus() Then Return False
        ' Where the caret was before the key: 削除中処理, DoAssist and 矢印を処理する compare with it.
        If Not Repeated Then 一つ前の選択位置 = objSelect.End
        Dim Handler As Action = Nothing
        If 押されている(Keys.ControlKey) AndAlso Not 押されている(Keys.Menu) Then
            Select Case Key
                Case Keys.C : Handler = AddressOf コピー
                Case Keys.X : Handler = AddressOf 切り取り
                Case Keys.V
                    Handler = Sub()
                                  書式削除貼付け()
                                  貼付けの際に着色する()
                              End Sub
            End Select
        ElseIf 押されている(Keys.ShiftKey) AndAlso 押されている(Keys.Menu) Then
            ' The shortcuts that the ribbon's ScreenTips name: the same work as those buttons.
            Select Case Key
                Case Keys.J : Handler = AddressOf BackwardKeyword
                Case Keys.K : Handler = AddressOf ForwardKeyword
                Case Keys.L : Handler = AddressOf AddSign
                Case Keys.R : Handler = AddressOf マジック置換を開始する
            End Select
        End If
        If Handler Is Nothing Then Return False
        投函先.BeginInvoke(Sub()
                            KeyBufferStart()
                            Handler()
                            KeyBufferStop(Keys.None)
                        End Sub)
        Return 取る(Key)
    End Function

    ''' <summary>
    ''' A key release. Word has handled the key by now, so the assist for it is posted.
    ''' </summary>
    Private Function 離した(Key As Keys) As Boolean
        If 取ったキー.Remove(Key) Then Return True
        If Not RunAssist OrElse ActiveWindowHandle <> NativeMethods.GetFocus() OrElse 押されている(Keys.ControlKey) OrElse 押されている(Keys.Menu) Then Return False
        Select Case Key
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Back, Keys.Delete, Keys.Return, Keys.Space, Keys.ProcessKey,
                 Keys.D0 To Keys.Z, Keys.NumPad0 To Keys.Divide, Keys.Oem1 To Keys.Oem102
                投函先.BeginInvoke(Sub() アシストする(Key))
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Runs after Word has handled Key, unless the add-in is busy: an arrow goes to 矢印を処理する,
    ''' a deletion to 削除中処理, a typed character, space or Enter to the assist, or while magic
    ''' replace runs to DoReplace.
    ''' </summary>
    Private Shared Sub アシストする(Key As Keys)
        If RunForm OrElse KeyBufferEnable OrElse BusyComp OrElse BusyUndo OrElse BusyMagicReplace OrElse BusyRemoveShading OrElse BusyBackandForth OrElse BusySelectChange OrElse IgnoreWindowselectchange Then Return
        選択位置 = objSelect.End
        Select Case Key
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                矢印を処理する(Key)
                Return
        End Select
        KeyBufferStart()
        If Key = Keys.Back OrElse Key = Keys.Delete Then
            削除中処理()
        ElseIf RunMagicReplace Then
            DoReplace(Key = Keys.Return)
        Else
            ' Typing makes the next arrow recolour what was typed, unless the assist has done it.
            PreArrow = 0
            Globals.Ribbons.Ribbon1.アシスト実行()
        End If
        KeyBufferStop(Keys.None)
    End Sub

    ''' <summary>
    ''' Alt+Shift+R starts magic replace on the selection, as a double-click does.
    ''' </summary>
    Private Shared Sub マジック置換を開始する()
        If Not マークボタンChecked OrElse RunMagicReplace OrElse BusyRemoveShading Then Return
        MagicSelect.MagicSelectEnd()
        GoMagicReplace = True
        MagicReplace.StartMagicReplace()
        GoMagicReplace = False
    End Sub

    ''' <summary>
    ''' While a pick list (UseShortForm, UseLargeForm) is open: the arrows move its choice, Enter
    ''' closes it with the choice, Escape without one. Any other key but a modifier closes it without
    ''' a choice and goes on. Returns True when the list took the key.
    ''' </summary>
    Private Shared Function 選択リストを操作する(Key As Keys) As Boolean
        Dim List As ListBox = Nothing
        If ShortWindow IsNot Nothing AndAlso ShortWindow.Visible Then List = ShortWindow.ListBox1
        If LargeWindow IsNot Nothing AndAlso LargeWindow.Visible Then List = LargeWindow.ListBox1
        If List Is Nothing OrElse 修飾キーである(Key) Then Return False
        Select Case Key
            Case Keys.Up, Keys.Down
                Dim i As Integer = List.SelectedIndex + If(Key = Keys.Down, 1, -1)
                If 0 <= i AndAlso i < List.Items.Count Then List.SelectedIndex = i
            Case Keys.Return
                List.FindForm().DialogResult = DialogResult.OK
            Case Else
                List.ClearSelected()
                List.FindForm().DialogResult = DialogResult.Cancel
                Return Key = Keys.Escape
        End Select
        Return True
    End Function

    Private Function 取る(Key As Keys) As Boolean
        取ったキー.Add(Key)
        Return True
    End Function

    Private Shared Function 押されている(Key As Keys) As Boolean
        Return (NativeMethods.GetKeyState(Key) And &H8000) <> 0
    End Function

    Private Shared Function 修飾キーである(Key As Keys) As Boolean
        Return Key = Keys.ShiftKey OrElse Key = Keys.ControlKey OrElse Key = Keys.Menu
    End Function
End Class
