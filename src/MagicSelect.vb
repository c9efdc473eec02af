' Shades every case-insensitive occurrence of the selected word in the Word document and shows a
' small floating form giving that selection's position among the matches and the total count.
' MagicSelectStart runs only when the Word window has focus and no assist is busy; it sets
' RunMagicSelect and stores the selection bounds. MagicSelectEnd removes the shading and clears
' that state. If MagicReplace is active, a start call ends MagicReplace instead of highlighting.
Imports System.Drawing
Imports System.Windows.Forms

Module MagicSelect

    Friend Sub MagicSelectStart()

        'アシスト実行中か、Word画面が選択されていない時は中止する（他のウインドウを操作していることがある）
        If ActiveWindowHandle <> NativeMethods.GetFocus() Or BusyNav Or RunMagicSelect Then Exit Sub

        'MagicReplace実行中の場合
        If MagicReplace.RunMagicReplace Then
            ' During MagicReplace this call only finishes that mode, and no highlighting is done.
            MagicReplace.OriginalRangeを再定義する()
            MagicReplace.EndMagicReplace()
            Exit Sub
        End If

        Dim SelectionStart As Integer = objSelect.Start
        Dim SelectionEnd As Integer = objSelect.End
        'テキスト画面で検索時かつCtrlキー使用時一瞬選択範囲を作る
        '選択した場合はStart、End、Lenが0になるので無視する

        Try
            アシスト実行の開始処理を行う()
            ' Clears shading left by an earlier run before new matches are painted.
            If シェーディングがある(MagicSelectColor) Then シェーディングを削除する(MagicSelectColor)
            Description = GetDescription() '文書全体を取得
            '①選択した文字列を変数に取得する
            If SelectionStart = 0 Or SelectionEnd >= Len(Description) - 1 Then
                アシスト実行の終了処理を行う()
                Exit Sub
            End If

            If SelectionStart = SelectionEnd Then 'カーソルのみ
                ' A bare cursor is handed over with this character class (kanji, katakana, Latin,
                ' Greek, digits, dashes); the length check below then decides whether to continue.
                MagicReplace.選択範囲を拡張する(SelectionStart, SelectionEnd, "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]")
            End If
            '全て検出された選択された文字列の文字数は1文字より多く、80文字より少ない
            If SelectionEnd - SelectionStart <= 1 Or SelectionEnd - SelectionStart > 80 Then
                アシスト実行の終了処理を行う()
                Exit Sub
            End If

            ' Mid is 1-based, hence the +1 on Word's 0-based position: start 10, end 14 takes
            ' characters 11 to 14.
            Dim SelectedWord As String = Mid(Description, SelectionStart + 1, SelectionEnd - SelectionStart) '選択された文字列

            '選択された文字列の個数を数える
            Dim intMatchCount As Integer = 文字の個数を調べる(Description, SelectedWord, False)

            ' MagicSelectEnd reads and resets these three values.
            RunMagicSelect = True
            MagicSelectStartPosition = SelectionStart
            MagicSelectEndPosition = SelectionEnd

            Dim SelectedString As String
            SelectedString = objDoc.Range(SelectionStart, SelectionEnd).Text 'ドキュメントから検索したいテキストを取得

            '同じテキストを検索し、シェーディングする
            Dim Paints(0) As PaintPositions

            Dim i As Integer = 1
            Dim intFoundPos As Integer
            Dim intStartDocPos As Integer = 1
            Dim intLastDocPos As Integer = Len(Description)
            Dim j As Integer = 0
            Do While i <= intLastDocPos
                ' intStartDocPos stays 1, so each search runs from i over the document text minus
                ' its final character.
                intFoundPos = InStr(i, Mid(Description, intStartDocPos, intLastDocPos - intStartDocPos), SelectedString, CompareMethod.Text)
                If intFoundPos = 0 Then
                    Exit Do
                Else
                    Dim Index As Integer = j
                    ReDim Preserve Paints(Index)
                    ' This converts the 1-based InStr hit to Word's 0-based range: a hit at 5 with
                    ' length 3 shades Range(4, 7).
                    Paints(Index).開始 = intFoundPos - 1
                    Paints(Index).終了 = intFoundPos + Len(SelectedString) - 1
                    j += 1
                    ' Restarting one character after the hit lets overlapping matches be found.
                    i = intFoundPos + 1
                End If
            Loop

            For Each PaintPosition As PaintPositions In Paints
                objDoc.Range(PaintPosition.開始, PaintPosition.終了).Font.Shading.BackgroundPatternColor = MagicSelectColor
            Next

            Dim StartString As String
            ' Counts matches lying wholly before the selection: two earlier matches give "3 / ".
            StartString = 文字の個数を調べる(Left(Description, SelectionStart), SelectedWord, False) + 1 & " / " ' "開始位置は何番目"
            Dim Label1String As String = StartString & intMatchCount

            '実行カーソル位置を調べて、マジックシェイプの位置は実行カーソルの真ん中だけ右上
            Position = Control.MousePosition
            ' Places the form 120 pixels above the mouse pointer.
            Position.Y = Position.Y - 120

            'マジックシェイプとして表示
            If MagicSelectLabel Is Nothing Then MagicSelectLabel = New Form件数
            With MagicSelectLabel

                '1つ検出の場合は赤に、複数の場合は黄色に
                If intMatchCount = 1 Then
                    .BackColor = Color.FromName("LightPink")
                Else
                    .BackColor = Color.FromName("PeachPuff")
                End If
                .Label1.Text = Label1String
                .Label2.Text = SelectedWord
                .StartPosition = FormStartPosition.Manual
                .Location = Position
                .Visible = True
            End With

        Catch
        End Try

        アシスト実行の終了処理を行う()
        Exit Sub
    End Sub

    Friend Sub MagicSelectEnd()

        ' Errors are skipped, so the state below is reset even if removing the shading fails.
        On Error Resume Next
        アシスト実行の開始処理を行う()

        シェーディングを削除する(MagicSelectColor)

        アシスト実行の終了処理を行う()

        MagicSelectStartPosition = 0
        MagicSelectEndPosition = 0
        RunMagicSelect = False

    End Sub

End Module
