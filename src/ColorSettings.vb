' Lets the user view, change and reset the 19 highlight colors that the rest of the program reads
' from shared variables such as EmbKeyword, ClaimError and the WhiteBack/BlackBack replace colors.
' The list box index selects which variable is in play, and three handlers all depend on that same
' index order: the selection handler shows the current and initial colors, the apply button opens
' a color dialog and stores a new value, and the initial-color button restores the value from
' InitialColor. Every accepted change is written to the current variable and saved at once through
' SaveSetting under "Editor"/"rColor", using the variable's name as the key. The shared flag
' ColorSetting変更あった is cleared on load and set only when a stored value really changes.
Imports Word = Microsoft.Office.Interop.Word

Public Class ColorSettings
    ''' <summary>
    ''' Fills the category list and selects the first entry. The position of each entry is the index
    ''' that the Select Case blocks in the other handlers test, so inserting, removing or reordering
    ''' an item here needs the same change in all three Select Case blocks.
    ''' </summary>
    Private Sub ColorSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clears the change flag each time the form opens. Only the apply and reset handlers set
        ' it back to True, and only when a stored value actually differs, so at close it tells
        ' whether any color changed while this form was open.
        Definition.ColorSetting変更あった = False
        ' Suspends repainting while the 19 items are added, so the list redraws once at EndUpdate
        ' instead of after each Add.
        ListBox1.BeginUpdate()
        ListBox1.Items.Add("名称と符号が一致")
        ListBox1.Items.Add("名称と符号のセットが１つだけ（警告）")
        ListBox1.Items.Add("符号なし（実施形態）")
        ListBox1.Items.Add("符号なし（実施形態以外）")
        ListBox1.Items.Add("英字")
        ListBox1.Items.Add("数字")
        ListBox1.Items.Add("括弧")
        ListBox1.Items.Add("正常（クレーム）")
        ListBox1.Items.Add("関連箇所の前記誤り（クレーム）")
        ListBox1.Items.Add("前記誤り（クレーム）")
        ListBox1.Items.Add("クリック選択")
        ListBox1.Items.Add("クリック置換自フレーム（白背景）")
        ListBox1.Items.Add("クリック置換自文字（白背景）")
        ListBox1.Items.Add("クリック置換他フレーム（白背景）")
        ListBox1.Items.Add("クリック置換他文字（白背景）")
        ListBox1.Items.Add("クリック置換自フレーム（黒背景）")
        ListBox1.Items.Add("クリック置換自文字（黒背景）")
        ListBox1.Items.Add("クリック置換他フレーム（黒背景）")
        ListBox1.Items.Add("クリック置換他文字（黒背景）")
        ' Selecting index 0 fires SelectedIndexChanged, which fills both color buttons for the
        ' first category before the form is shown. It also means the other handlers never start
        ' with SelectedIndex at -1.
        ListBox1.SelectedIndex = 0
        ListBox1.EndUpdate()
    End Sub

    ''' <summary>
    ''' Shows the selected category's text in 色説明 and paints two swatches: 適用色ボタン gets the value
    ''' currently in use, and 初期色ボタン gets the value returned by InitialColor for the same key. Both
    ''' are stored as Win32 integers, so FromWin32 turns them into a .NET Color for display.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        ' The index comes straight from the list. This works because Load always selects an item
        ' and the code never clears the selection.
        Dim p As Integer = ListBox1.SelectedIndex
        色説明.Text = ListBox1.Items(p).ToString
        ' Each case pairs one shared variable with the InitialColor key spelled the same as that
        ' variable. The string key must match the name InitialColor expects, or the initial swatch
        ' shows the wrong value.
        Select Case p
            Case 0 'name=sign
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbKeyword)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbKeyword"))
            Case 1 '+name OR sign
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbWarning)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbWarning"))
            Case 2 'NoSignEmbodyment
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbError)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbError"))
            Case 3 'NoSignSubEmbodyment
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbSubError)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbSubError"))
            Case 4 'english
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbEnglish)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbEnglish"))
            Case 5 'numeric
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbNumeric)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbNumeric"))
            Case 6 'bracket
                適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbBracket)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("EmbBracket"))
            Case 7 'ClaimKeyword
                適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimKeyword)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("ClaimKeyword"))
            Case 8 'ClaimWarning
                適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimWarning)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("ClaimWarning"))
            Case 9 'ClaimError
                適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimError)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("ClaimError"))
            ' Index 10 is the single click-selection color. The two groups of four after it are
            ' arranged the same way, first for a white background (11 to 14) and then for a black
            ' background (15 to 18).
            Case 10 'MagicSelectColor
                適用色ボタン.BackColor = ColorTranslator.FromWin32(MagicSelectColor)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("MagicSelectColor"))
            Case 11 'WhiteBackReplaceMyFrame
                適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceMyFrame)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("WhiteBackReplaceMyFrame"))
            Case 12 'WhiteBackReplaceMyFont
                適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceMyFont)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("WhiteBackReplaceMyFont"))
            Case 13 'WhiteBackReplaceOtherFrames
                適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceOtherFrames)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("WhiteBackReplaceOtherFrames"))
            Case 14 'WhiteBackReplaceOtherFonts
                適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceOtherFonts)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("WhiteBackReplaceOtherFonts"))
            Case 15 'BlackBackReplaceMyFrame
                適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceMyFrame)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("BlackBackReplaceMyFrame"))
            Case 16 'BlackBackReplaceMyFont
                適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceMyFont)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("BlackBackReplaceMyFont"))
            Case 17 'BlackBackReplaceOtherFrames
                適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceOtherFrames)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("BlackBackReplaceOtherFrames"))
            ' The last index is 18, which matches the 19 items added in Load. An index outside 0
            ' to 18 falls through with no case, so both swatches keep their previous colors.
            Case 18 'BlackBackReplaceOtherFonts
                適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceOtherFonts)
                初期色ボタン.BackColor = ColorTranslator.FromWin32(InitialColor("BlackBackReplaceOtherFonts"))
        End Select
    End Sub

    ''' <summary>
    ''' Packs a .NET Color into the Win32 integer layout, with red in the low byte, green in the
    ''' middle byte and blue in the high byte, which is the layout FromWin32 reads back. Alpha is
    ''' dropped. Example: R=255, G=128, B=0 gives 255 + 128*256 + 0 = 33023.
    ''' </summary>
    Private Function GetwdColor(C As Color) As Word.WdColor
        ' Each channel is widened with CInt before multiplying, because a Byte operand could not
        ' hold B*65536. The Integer result is returned as a WdColor value.
        Return CInt(C.R) + CInt(C.G) * 256 + CInt(C.B) * 65536
    End Function

    ''' <summary>
    ''' Lets the user pick a new color for the selected category. The choice is shown on the swatch,
    ''' converted with GetwdColor, stored in the matching shared variable and saved at once, so
    ''' there is no separate save step when the form closes.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles 適用色ボタン.Click
        Dim p As Integer = ListBox1.SelectedIndex
        ' The Using block disposes the dialog on every exit path, including the Exit Sub
        ' statements inside the Select Case below.
        Using ColorDialog As New ColorDialog
            ' The dialog opens on the color currently shown on the swatch, which the selection
            ' handler set from the stored value.
            ColorDialog.Color = 適用色ボタン.BackColor
            ColorDialog.AllowFullOpen = True
            ' Dithered colors are allowed, but GetwdColor keeps only R, G and B, so whatever the
            ' dialog returns is reduced to those three bytes before it is stored.
            ColorDialog.SolidColorOnly = False
            ' If the dialog is cancelled, nothing changes: the swatch, the variable, the flag and
            ' the saved setting all stay as they were.
            If ColorDialog.ShowDialog() = DialogResult.OK Then
                適用色ボタン.BackColor = ColorDialog.Color
                ' The swatch is updated before this conversion, so it shows the picked color even
                ' when the branch below exits early.
                Dim wd As Word.WdColor = GetwdColor(ColorDialog.Color)
                ' The cases follow the list order from Load. Each case compares, sets the flag,
                ' assigns the variable and saves it, in that order.
                Select Case p
                    Case 0 'name=sign
                        ' If the picked color equals the stored value, the handler exits at once.
                        ' The flag stays as it is and nothing is written to settings, so picking
                        ' the same color again does not count as a change.
                        If EmbKeyword = wd Then Exit Sub
                        ' The flag is set only after the equality check, so it becomes True only
                        ' for a real change. It is never reset here, so once any category changes
                        ' it stays True until the next load.
                        ColorSetting変更あった = True
                        EmbKeyword = wd
                        ' The value is saved as the decimal text of the integer, under the section
                        ' "rColor" of the application "Editor", with the variable's own name as
                        ' the key. Whatever reads these settings back must use the same key
                        ' spelling.
                        SaveSetting("Editor", "rColor", "EmbKeyword", CStr(CInt(wd)))
                    Case 1 '+name OR sign
                        If EmbWarning = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbWarning = wd
                        SaveSetting("Editor", "rColor", "EmbWarning", CStr(CInt(wd)))
                    Case 2 'NoSignEmbodyment
                        If EmbError = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbError = wd
                        SaveSetting("Editor", "rColor", "EmbError", CStr(CInt(wd)))
                    Case 3 'NoSignSubEmbodyment
                        If EmbSubError = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbSubError = wd
                        SaveSetting("Editor", "rColor", "EmbSubError", CStr(CInt(wd)))
                    Case 4 'english
                        If EmbEnglish = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbEnglish = wd
                        SaveSetting("Editor", "rColor", "EmbEnglish", CStr(CInt(wd)))
                    Case 5 'numeric
                        If EmbNumeric = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbNumeric = wd
                        SaveSetting("Editor", "rColor", "EmbNumeric", CStr(CInt(wd)))
                    Case 6 'bracket
                        If EmbBracket = wd Then Exit Sub
                        ColorSetting変更あった = True
                        EmbBracket = wd
                        SaveSetting("Editor", "rColor", "EmbBracket", CStr(CInt(wd)))
                    Case 7 'ClaimKeyword
                        If ClaimKeyword = wd Then Exit Sub
                        ColorSetting変更あった = True
                        ClaimKeyword = wd
                        SaveSetting("Editor", "rColor", "ClaimKeyword", CStr(CInt(wd)))
                    Case 8 'ClaimWarning
                        If ClaimWarning = wd Then Exit Sub
                        ColorSetting変更あった = True
                        ClaimWarning = wd
                        SaveSetting("Editor", "rColor", "ClaimWarning", CStr(CInt(wd)))
                    Case 9 'ClaimError
                        If ClaimError = wd Then Exit Sub
                        ColorSetting変更あった = True
                        ClaimError = wd
                        SaveSetting("Editor", "rColor", "ClaimError", CStr(CInt(wd)))
                    Case 10 'MagicSelectColor
                        If MagicSelectColor = wd Then Exit Sub
                        ColorSetting変更あった = True
                        MagicSelectColor = wd
                        ' The click-selection color follows the same pattern: an unchanged pick
                        ' returns early, and a new pick sets the flag, the variable and the saved
                        ' setting.
                        SaveSetting("Editor", "rColor", "MagicSelectColor", CStr(CInt(wd)))
                    Case 11 'WhiteBackReplaceMyFrame
                        If WhiteBackReplaceMyFrame = wd Then Exit Sub
                        ColorSetting変更あった = True
                        WhiteBackReplaceMyFrame = wd
                        SaveSetting("Editor", "rColor", "WhiteBackReplaceMyFrame", CStr(CInt(wd)))
                    Case 12 'WhiteBackReplaceMyFont
                        If WhiteBackReplaceMyFont = wd Then Exit Sub
                        ColorSetting変更あった = True
                        WhiteBackReplaceMyFont = wd
                        SaveSetting("Editor", "rColor", "WhiteBackReplaceMyFont", CStr(CInt(wd)))
                    Case 13 'WhiteBackReplaceOtherFrames
                        If WhiteBackReplaceOtherFrames = wd Then Exit Sub
                        ColorSetting変更あった = True
                        WhiteBackReplaceOtherFrames = wd
                        SaveSetting("Editor", "rColor", "WhiteBackReplaceOtherFrames", CStr(CInt(wd)))
                    Case 14 'WhiteBackReplaceOtherFonts
                        If WhiteBackReplaceOtherFonts = wd Then Exit Sub
                        ColorSetting変更あった = True
                        WhiteBackReplaceOtherFonts = wd
                        SaveSetting("Editor", "rColor", "WhiteBackReplaceOtherFonts", CStr(CInt(wd)))
                    Case 15 'BlackBackReplaceMyFrame
                        If BlackBackReplaceMyFrame = wd Then Exit Sub
                        ColorSetting変更あった = True
                        BlackBackReplaceMyFrame = wd
                        SaveSetting("Editor", "rColor", "BlackBackReplaceMyFrame", CStr(CInt(wd)))
                    Case 16 'BlackBackReplaceMyFont
                        If BlackBackReplaceMyFont = wd Then Exit Sub
                        ColorSetting変更あった = True
                        BlackBackReplaceMyFont = wd
                        SaveSetting("Editor", "rColor", "BlackBackReplaceMyFont", CStr(CInt(wd)))
                    Case 17 'BlackBackReplaceOtherFrames
                        If BlackBackReplaceOtherFrames = wd Then Exit Sub
                        ColorSetting変更あった = True
                        BlackBackReplaceOtherFrames = wd
                        SaveSetting("Editor", "rColor", "BlackBackReplaceOtherFrames", CStr(CInt(wd)))
                    Case 18 'BlackBackReplaceOtherFonts
                        If BlackBackReplaceOtherFonts = wd Then Exit Sub
                        ColorSetting変更あった = True
                        BlackBackReplaceOtherFonts = wd
                        ' This is the last category. Apart from its key and variable it matches
                        ' the other cases, so the store and the save happen right after a valid
                        ' pick.
                        SaveSetting("Editor", "rColor", "BlackBackReplaceOtherFonts", CStr(CInt(wd)))
                End Select
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Restores the selected category to the value from InitialColor and saves it. 初期色ボタン only
    ''' shows that value; clicking it is what applies it. Nothing happens when the stored value
    ''' already equals the initial one.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles 初期色ボタン.Click
        ' The index is read directly from the list each time, and the case order matches the list
        ' order from Load.
        Select Case ListBox1.SelectedIndex
            Case 0 'name=sign
                ' InitialColor is called twice for the same key, once to compare and once to
                ' assign, so both calls must return the same value for the check to make sense.
                If EmbKeyword <> InitialColor("EmbKeyword") Then
                    ColorSetting変更あった = True
                    EmbKeyword = InitialColor("EmbKeyword")
                    ' The value is written under the same key the apply handler uses, so the next
                    ' read of that key returns the initial color. The swatch is refreshed
                    ' afterwards so it matches the restored value.
                    SaveSetting("Editor", "rColor", "EmbKeyword", CInt(EmbKeyword))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbKeyword)
                End If
            Case 1 '+name OR sign
                If EmbWarning <> InitialColor("EmbWarning") Then
                    ColorSetting変更あった = True
                    EmbWarning = InitialColor("EmbWarning")
                    ' The remaining cases convert the value with CStr before saving. The key,
                    ' section and application name match the apply handler for the same index.
                    SaveSetting("Editor", "rColor", "EmbWarning", CStr(EmbWarning))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbWarning)
                End If
            Case 2 'NoSignEmbodyment
                If EmbError <> InitialColor("EmbError") Then
                    ColorSetting変更あった = True
                    EmbError = InitialColor("EmbError")
                    SaveSetting("Editor", "rColor", "EmbError", CStr(EmbError))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbError)
                End If
            Case 3 'NoSignSubEmbodyment
                If EmbSubError <> InitialColor("EmbSubError") Then
                    ColorSetting変更あった = True
                    EmbSubError = InitialColor("EmbSubError")
                    SaveSetting("Editor", "rColor", "EmbSubError", CStr(EmbSubError))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbSubError)
                End If
            Case 4 'english
                If EmbEnglish <> InitialColor("EmbEnglish") Then
                    ColorSetting変更あった = True
                    EmbEnglish = InitialColor("EmbEnglish")
                    SaveSetting("Editor", "rColor", "EmbEnglish", CStr(EmbEnglish))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbEnglish)
                End If
            Case 5 'numeric
                If EmbNumeric <> InitialColor("EmbNumeric") Then
                    ColorSetting変更あった = True
                    EmbNumeric = InitialColor("EmbNumeric")
                    SaveSetting("Editor", "rColor", "EmbNumeric", CStr(EmbNumeric))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbNumeric)
                End If
            Case 6 'bracket
                If EmbBracket <> InitialColor("EmbBracket") Then
                    ColorSetting変更あった = True
                    EmbBracket = InitialColor("EmbBracket")
                    SaveSetting("Editor", "rColor", "EmbBracket", CStr(EmbBracket))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(EmbBracket)
                End If
            Case 7 'ClaimKeyword
                If ClaimKeyword <> InitialColor("ClaimKeyword") Then
                    ColorSetting変更あった = True
                    ClaimKeyword = InitialColor("ClaimKeyword")
                    SaveSetting("Editor", "rColor", "ClaimKeyword", CStr(ClaimKeyword))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimKeyword)
                End If
            Case 8 'ClaimWarning
                If ClaimWarning <> InitialColor("ClaimWarning") Then
                    ColorSetting変更あった = True
                    ClaimWarning = InitialColor("ClaimWarning")
                    SaveSetting("Editor", "rColor", "ClaimWarning", CStr(ClaimWarning))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimWarning)
                End If
            Case 9 'ClaimError
                If ClaimError <> InitialColor("ClaimError") Then
                    ColorSetting変更あった = True
                    ClaimError = InitialColor("ClaimError")
                    SaveSetting("Editor", "rColor", "ClaimError", CStr(ClaimError))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(ClaimError)
                End If
            Case 10 'MagicSelectColor
                If MagicSelectColor <> InitialColor("MagicSelectColor") Then
                    ColorSetting変更あった = True
                    MagicSelectColor = InitialColor("MagicSelectColor")
                    SaveSetting("Editor", "rColor", "MagicSelectColor", CStr(MagicSelectColor))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(MagicSelectColor)
                End If
            Case 11 'WhiteBackReplaceMyFrame
                If WhiteBackReplaceMyFrame <> InitialColor("WhiteBackReplaceMyFrame") Then
                    ColorSetting変更あった = True
                    WhiteBackReplaceMyFrame = InitialColor("WhiteBackReplaceMyFrame")
                    SaveSetting("Editor", "rColor", "WhiteBackReplaceMyFrame", CStr(WhiteBackReplaceMyFrame))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceMyFrame)
                End If
            Case 12 'WhiteBackReplaceMyFont
                If WhiteBackReplaceMyFont <> InitialColor("WhiteBackReplaceMyFont") Then
                    ColorSetting変更あった = True
                    WhiteBackReplaceMyFont = InitialColor("WhiteBackReplaceMyFont")
                    SaveSetting("Editor", "rColor", "WhiteBackReplaceMyFont", CStr(WhiteBackReplaceMyFont))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceMyFont)
                End If
            Case 13 'WhiteBackReplaceOtherFrames
                If WhiteBackReplaceOtherFrames <> InitialColor("WhiteBackReplaceOtherFrames") Then
                    ColorSetting変更あった = True
                    WhiteBackReplaceOtherFrames = InitialColor("WhiteBackReplaceOtherFrames")
                    SaveSetting("Editor", "rColor", "WhiteBackReplaceOtherFrames", CStr(WhiteBackReplaceOtherFrames))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceOtherFrames)
                End If
            Case 14 'WhiteBackReplaceOtherFonts
                If WhiteBackReplaceOtherFonts <> InitialColor("WhiteBackReplaceOtherFonts") Then
                    ColorSetting変更あった = True
                    WhiteBackReplaceOtherFonts = InitialColor("WhiteBackReplaceOtherFonts")
                    SaveSetting("Editor", "rColor", "WhiteBackReplaceOtherFonts", CStr(WhiteBackReplaceOtherFonts))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(WhiteBackReplaceOtherFonts)
                End If
            Case 15 'BlackBackReplaceMyFrame
                If BlackBackReplaceMyFrame <> InitialColor("BlackBackReplaceMyFrame") Then
                    ColorSetting変更あった = True
                    BlackBackReplaceMyFrame = InitialColor("BlackBackReplaceMyFrame")
                    SaveSetting("Editor", "rColor", "BlackBackReplaceMyFrame", CStr(BlackBackReplaceMyFrame))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceMyFrame)
                End If
            Case 16 'BlackBackReplaceMyFont
                If BlackBackReplaceMyFont <> InitialColor("BlackBackReplaceMyFont") Then
                    ColorSetting変更あった = True
                    BlackBackReplaceMyFont = InitialColor("BlackBackReplaceMyFont")
                    SaveSetting("Editor", "rColor", "BlackBackReplaceMyFont", CStr(BlackBackReplaceMyFont))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceMyFont)
                End If
            Case 17 'BlackBackReplaceOtherFrames
                If BlackBackReplaceOtherFrames <> InitialColor("BlackBackReplaceOtherFrames") Then
                    ColorSetting変更あった = True
                    BlackBackReplaceOtherFrames = InitialColor("BlackBackReplaceOtherFrames")
                    SaveSetting("Editor", "rColor", "BlackBackReplaceOtherFrames", CStr(BlackBackReplaceOtherFrames))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceOtherFrames)
                End If
            Case 18 'BlackBackReplaceOtherFonts
                If BlackBackReplaceOtherFonts <> InitialColor("BlackBackReplaceOtherFonts") Then
                    ColorSetting変更あった = True
                    BlackBackReplaceOtherFonts = InitialColor("BlackBackReplaceOtherFonts")
                    ' This is the last reset case. Like the others, it changes the flag, variable,
                    ' saved setting and swatch only when the current value differs from the
                    ' initial one.
                    SaveSetting("Editor", "rColor", "BlackBackReplaceOtherFonts", CStr(BlackBackReplaceOtherFonts))
                    適用色ボタン.BackColor = ColorTranslator.FromWin32(BlackBackReplaceOtherFonts)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Closes the form. Every change was already stored and saved when it was made, so closing
    ''' discards nothing, and the change flag keeps the value reached during this session.
    ''' </summary>
    Private Sub Button1_Click_2(sender As Object, e As EventArgs) Handles 終了.Click
        Me.Close()
    End Sub

End Class
