' Sets up the page and paragraph layout of the Word document held in objDoc, and runs
' find-and-replace or find-and-colour passes over it through Word's Find object. Every search
' routine switches off objDoc.TrackRevisions before its Find and switches it back on afterwards,
' so edits and colour changes are not recorded as revisions. The two Like patterns here are tested
' against the single character that follows a fuzzy match, to decide the warning colour for that
' match. Find settings such as search text, replacement text and colour are cleared after each
' pass, so a later pass does not pick them up.
Imports Microsoft.Office.Interop.Word

Partial Module Definition
    ''' <summary>
    ''' Like pattern for one hiragana or katakana character, or the long-vowel mark ー.
    ''' </summary>
    Friend Const 正規ひらがなカナ As String = "[ぁ-んァ-ヴー]"
    ''' <summary>
    ''' Like pattern for one full-width or half-width Latin letter, Greek letter or digit.
    ''' </summary>
    Friend Const 正規英字数字 As String = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"

    ''' <summary>
    ''' Any argument other than "縦" or "横" skips both orientation branches and gets only the shared
    ''' settings. The empty Catch means that a failing setting silently skips every step after it.
    ''' </summary>
    Friend Sub レイアウトを規定されたものにする(Optional レイアウトの向き As String = "縦")
        Try
            If レイアウトの向き = "縦" Then

                '全ページを縦に
                objDoc.Range().PageSetup.Orientation = WdOrientation.wdOrientPortrait

                ' Sets text flow to horizontal across the whole range, in the "縦" case only.
                objDoc.Range().Orientation = WdTextOrientation.wdTextOrientationHorizontal

            End If

            ' The whole document gets 12 pt font whichever orientation is requested.
            objDoc.Range().Font.Size = 12

            'ページ設定
            With objDoc.PageSetup

                'ページ設定
                .LineNumbering.Active = 0           '行番号なしにする

                ' The section setup is forced to portrait on every call. In the "横" case,
                ' landscape is applied afterwards only through objSelect.
                .Orientation = WdOrientation.wdOrientPortrait     'すべて縦
                .TopMargin = objApp.MillimetersToPoints(20)   '上20mm
                .BottomMargin = objApp.MillimetersToPoints(15)     '下15mm
                .LeftMargin = objApp.MillimetersToPoints(20) '左20mm
                .RightMargin = objApp.MillimetersToPoints(20)    '右20mm
                .Gutter = objApp.MillimetersToPoints(0)         'とじしろを0mm
                ' HeaderDistance and FooterDistance are assigned again further down, so the 10 mm
                ' values are the ones that stay.
                .HeaderDistance = objApp.MillimetersToPoints(15)
                .FooterDistance = objApp.MillimetersToPoints(17.5)
                ' 210 × 297 mm is A4.
                .PageWidth = objApp.MillimetersToPoints(210)     '用紙の幅は210mm
                .PageHeight = objApp.MillimetersToPoints(297)    '用紙の高さは297mm
                .HeaderDistance = objApp.MillimetersToPoints(10)       'ヘッダーは端から10mm
                .FooterDistance = objApp.MillimetersToPoints(10)       'フッターは端から10mm
                .FirstPageTray = WdPaperTray.wdPrinterDefaultBin
                .OtherPagesTray = WdPaperTray.wdPrinterDefaultBin
                .SectionStart = WdSectionStart.wdSectionNewPage
                .OddAndEvenPagesHeaderFooter = 0
                .DifferentFirstPageHeaderFooter = 0
                .VerticalAlignment = WdVerticalAlignment.wdAlignVerticalTop
                .SuppressEndnotes = 0
                .MirrorMargins = 0
                .TwoPagesOnOne = False
                .BookFoldPrinting = False
                .BookFoldRevPrinting = False
                .BookFoldPrintingSheets = 1
                .GutterPos = WdGutterStyle.wdGutterPosLeft
                ' Line-grid layout only has an effect on paragraphs whose DisableLineHeightGrid is
                ' False, which is the "縦" branch below.
                .LayoutMode = WdLayoutMode.wdLayoutModeLineGrid

            End With

            '段落設定
            With objDoc.Range().ParagraphFormat

                ' These paragraph settings apply to every paragraph, because the target is
                ' objDoc.Range(), not a selection.
                .SpaceBeforeAuto = 0
                .SpaceAfterAuto = 0
                .FarEastLineBreakControl = 0
                .WordWrap = True
                .HangingPunctuation = 0
                .HalfWidthPunctuationOnTopOfLine = 0
                .AddSpaceBetweenFarEastAndAlpha = True
                .AddSpaceBetweenFarEastAndDigit = True
                .LeftIndent = objApp.MillimetersToPoints(0)
                .RightIndent = objApp.MillimetersToPoints(0)
                .SpaceBefore = 0
                .SpaceBeforeAuto = 0
                .SpaceAfter = 0
                .SpaceAfterAuto = 0
                .Alignment = WdParagraphAlignment.wdAlignParagraphJustify
                .WidowControl = 0
                .KeepWithNext = 0
                .KeepTogether = 0
                .PageBreakBefore = 0
                .NoLineNumber = 0
                .Hyphenation = True
                .FirstLineIndent = objApp.MillimetersToPoints(0)
                .OutlineLevel = WdOutlineLevel.wdOutlineLevelBodyText
                .CharacterUnitLeftIndent = 0
                .CharacterUnitRightIndent = 0
                .CharacterUnitFirstLineIndent = 0
                .LineUnitBefore = 0
                .LineUnitAfter = 0
                .MirrorIndents = 0
                .TextboxTightWrap = WdTextboxTightWrap.wdTightNone
                .AutoAdjustRightIndent = 0

                .FarEastLineBreakControl = 0
                .WordWrap = True
                .HangingPunctuation = 0
                .HalfWidthPunctuationOnTopOfLine = 0
                .AddSpaceBetweenFarEastAndAlpha = True
                .AddSpaceBetweenFarEastAndDigit = True

                .BaseLineAlignment = WdBaselineAlignment.wdBaselineAlignAuto

                ' "横" frees lines from the grid and allows them to grow from a 0.7 pt minimum. Any
                ' other value fixes every line at exactly 14.8 pt on the grid.
                If レイアウトの向き = "横" Then
                    .DisableLineHeightGrid = True
                    .LineSpacingRule = WdLineSpacing.wdLineSpaceAtLeast
                    .LineSpacing = 0.7

                    ' The vertical text flow and landscape page are set through objSelect, so they
                    ' reach only what objSelect covers.
                    objSelect.Orientation = WdTextOrientation.wdTextOrientationVerticalFarEast
                    objSelect.PageSetup.Orientation = WdOrientation.wdOrientLandscape
                Else
                    .DisableLineHeightGrid = False
                    .LineSpacingRule = WdLineSpacing.wdLineSpaceExactly
                    .LineSpacing = 14.8

                End If


            End With

            '自動書式設定
            With objDoc.Range().ListFormat
                ' Strips paragraph numbering from every paragraph, turning numbered lists into
                ' plain text.
                .RemoveNumbers(NumberType:=WdNumberType.wdNumberParagraph)

            End With

            'オートフォーマット設定
            With objApp.Options
                ' These are application-wide Options, so they affect Word itself and not just
                ' objDoc.
                .AutoFormatAsYouTypeApplyBulletedLists = False      '箇条書き設定の無効化
                .AutoFormatAsYouTypeApplyNumberedLists = False      '段落番号の無効化
                .TabIndentKey = False                               '行頭でのTab＆BackSpaceキーによる段落インデント設定の無効化

            End With
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Returns False only when the start range cannot be obtained or the Find throws. A pass that
    ''' matches nothing still returns True, because the result of Execute is not checked.
    ''' </summary>
    Friend Function ReplaceWild(ByRef Before As String, ByRef After As String) As Boolean
        Dim objRange As Range
        Dim bolTrackRevisions As Boolean

        Try

            ' A collapsed range at the document start; with wdFindContinue, the replace-all wraps
            ' and covers the whole document.
            objRange = objDoc.Range(0, 0)

            If objRange Is Nothing Then
                Return False
            Else

                ' The original flag is remembered so that the Finally block restores it even after
                ' the early Return False or an exception.
                bolTrackRevisions = objDoc.TrackRevisions
                If bolTrackRevisions Then
                    objDoc.TrackRevisions = False
                End If


                With objRange.Find

                    'サーチ実行検索文字列、置換文字列をセット
                    .ClearFormatting()
                    .Replacement.ClearFormatting()
                    .Text = Before
                    .Replacement.Text = After

                    'サーチ条件セット
                    .Format = False
                    .Forward = True
                    .Wrap = WdFindWrap.wdFindContinue
                    .MatchFuzzy = False
                    ' Before uses Word wildcard syntax, and After may refer to its groups, e.g.
                    ' \1.
                    .MatchWildcards = True

                    'サーチ(パラメータは全部入力しないと駄目)
                    .Execute(Replace:=WdReplace.wdReplaceAll)

                    '置換条件クリア
                    .Text = ""
                    .Replacement.Text = ""

                End With

            End If

        Catch

            Return False

        Finally

            If bolTrackRevisions Then
                objDoc.TrackRevisions = True
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Same wildcard replace as ReplaceWild but limited to objrng. Nothing is a no-op, and every
    ''' failure is swallowed, with no result returned.
    ''' </summary>
    Friend Sub ReplaceWildRng(ByRef Before As String, ByRef After As String, ByRef objrng As Range)

        If objrng Is Nothing Then
            Return
        End If

        Dim objRange As Range
        Dim bolTrackRevisions As Boolean

        Try

            ' A fresh Range over the same span is searched, so Find's redefinition of the range on
            ' a match does not move the caller's objrng.
            objRange = objDoc.Range(objrng.Start, objrng.End)

            bolTrackRevisions = objDoc.TrackRevisions
            If bolTrackRevisions Then
                objDoc.TrackRevisions = False
            End If


            ' The inner Try lets a failing Find fall through to the TrackRevisions restore below.
            Try
                With objRange.Find

                    'サーチ実行検索文字列、置換文字列をセット
                    .ClearFormatting()
                    .Replacement.ClearFormatting()
                    .Text = Before
                    .Replacement.Text = After


                    'サーチ条件セット
                    .Format = False
                    .Forward = True
                    ' wdFindStop keeps the replace-all inside the given span instead of wrapping
                    ' to the rest of the document.
                    .Wrap = WdFindWrap.wdFindStop
                    .MatchFuzzy = False
                    .MatchWildcards = True

                    'サーチ(パラメータは全部入力しないと駄目)
                    .Execute(Replace:=WdReplace.wdReplaceAll)

                    '置換条件クリア
                    .Text = ""
                    .Replacement.Text = ""

                End With

            Catch
            End Try

            If bolTrackRevisions Then
                objDoc.TrackRevisions = True
            End If

        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Colours each fuzzy match of 名称 inside 文書範囲 according to what follows it in the text. On
    ''' Error Resume Next means a failing statement is skipped rather than ending the sub.
    ''' </summary>
    Friend Sub ReplaceFuzzyBeforeColortoAfterColor(ByRef 名称 As String, ByRef 符号 As String, ByVal 文書範囲 As Definition.文書範囲)
        '文字の置き換え関数（NearestPhrase用）
        On Error Resume Next

        ' A range of 0 to 0 is treated as "no range" and nothing is coloured.
        If (文書範囲.開始 = 0 AndAlso 文書範囲.終了 = 0) OrElse IsNothing(文書範囲) Then Return


        Dim objRange As Range
        Dim bolTrackRevisions As Boolean

        objRange = objDoc.Range(文書範囲.開始, 文書範囲.終了)
        If objRange Is Nothing Then
            Return
        End If
        bolTrackRevisions = objDoc.TrackRevisions
        If bolTrackRevisions Then
            objDoc.TrackRevisions = False
        End If

        With objRange.Find

            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = 名称
            .Format = True

            .Forward = True
            .Wrap = WdFindWrap.wdFindStop
            .MatchWildcards = False
            ' MatchFuzzy is Word's Japanese fuzzy matching, so a hit may differ from 名称 in kana
            ' form or width.
            .MatchFuzzy = True

            Dim 終了位置 As Integer, 色 As WdColor, 文字列 As String, i As Integer, 名称符号 As String
            ' Each successful Execute moves objRange onto the next match. The end checks keep the
            ' colouring within 開始..終了 even though the search range itself can change.
            Do While .Execute
                終了位置 = objRange.End
                If 終了位置 > 文書範囲.終了 Then Exit Do
                If 終了位置 < 文書範囲.開始 Then Continue Do

                色 = objRange.Font.Color

                ' A match immediately followed by 符号 counts as a full hit. Example: 名称 "歯車" and 符号
                ' "10" match when the text after the hit reads "10".
                If objDoc.Range(終了位置, 終了位置 + Len(符号)).Text = 符号 Then
                    objRange.Font.Color = EmbKeyword
                    名称符号 = 名称 & 符号
                    ' Positions come from the string 名称 & 符号 laid from objRange.Start, so they
                    ' reach past the match into 符号. With "歯車10", i = 3 and i = 4 colour Start+2
                    ' and Start+3, the two digits that follow.
                    For i = 1 To Len(名称符号)
                        If Mid(名称符号, i, 1) Like 正規数字 Then
                            objDoc.Range(objRange.Start + i - 1, objRange.Start + i).Font.Color = EmbNumeric
                        End If
                        If Mid(名称符号, i, 1) Like 正規英字 Then
                            objDoc.Range(objRange.Start + i - 1, objRange.Start + i).Font.Color = EmbEnglish
                        End If

                    Next

                ElseIf 色 <> EmbKeyword Then


                    文字列 = objDoc.Range(終了位置, 終了位置 + 1).Text

                    ' A match followed by kana, e.g. "の", is coloured EmbError and also handed to
                    ' Assist.不検出色を着色する with its span.
                    If 文字列 Like 正規ひらがなカナ Then
                        objRange.Font.Color = EmbError
                        Assist.不検出色を着色する(objRange.Start, objRange.End)

                    ElseIf 文字列 Like 正規英字数字 Then

                        ' A following Latin letter or digit gives EmbWarning, but never overwrites
                        ' a match already coloured EmbError.
                        If 色 <> EmbError Then

                            objRange.Font.Color = EmbWarning

                        End If
                    End If
                End If

            Loop
        End With

        If bolTrackRevisions Then
            objDoc.TrackRevisions = True
        End If

    End Sub

    ''' <summary>
    ''' Colours every fuzzy match of Word in the span with setColor through a format-only
    ''' replace-all. When the positions are omitted, Nothing for an Integer is 0, so the range is
    ''' objDoc.Range(0, 0).
    ''' </summary>
    Friend Sub ReplaceFuzzyOnlyColor(ByRef Word As String, setColor As WdColor, Optional StartPosition As Integer = Nothing, Optional EndPosition As Integer = Nothing)

        On Error Resume Next

        Dim objRange As Range
        Dim bolTrackRevisions As Boolean
        objRange = objDoc.Range(StartPosition, EndPosition)

        If objRange Is Nothing Then
            Return
        End If

        bolTrackRevisions = objDoc.TrackRevisions
        If bolTrackRevisions Then
            objDoc.TrackRevisions = False
        End If


        With objRange.Find

            'サーチ実行検索文字列、置換文字列、色をセット
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = Word
            .Replacement.Font.Color = setColor

            'サーチ条件セット
            .Format = True
            .Forward = True
            .Wrap = WdFindWrap.wdFindStop
            .MatchWildcards = False
            .MatchFuzzy = True

            'サーチ(パラメータは全部入力しないと駄目)
            .Execute(Replace:=WdReplace.wdReplaceAll)
            ' Turns off format matching and resets both colours to automatic, so a later Find on
            ' the same settings does not search for or apply setColor.
            .Format = False


            .Font.Color = WdColor.wdColorAutomatic
            .Replacement.Font.Color = WdColor.wdColorAutomatic

            '置換条件クリア
            .Text = ""
            .Replacement.Text = ""

        End With

        If bolTrackRevisions Then
            objDoc.TrackRevisions = True
        End If


    End Sub

    ''' <summary>
    ''' Same as ReplaceFuzzyOnlyColor, but Word is a wildcard pattern rather than a fuzzy phrase.
    ''' </summary>
    Friend Sub ReplaceWildColor(ByRef Word As String, setColor As WdColor, Optional StartPosition As Integer = Nothing, Optional EndPosition As Integer = Nothing)

        On Error Resume Next

        Dim objRange As Range
        Dim bolTrackRevisions As Boolean

        objRange = objDoc.Range(StartPosition, EndPosition)

        If objRange Is Nothing Then
            Return
        End If

        bolTrackRevisions = objDoc.TrackRevisions
        If bolTrackRevisions Then
            objDoc.TrackRevisions = False
        End If


        With objRange.Find

            'サーチ実行検索文字列、置換文字列、色をセット
            .ClearFormatting()
            .Replacement.ClearFormatting()
            .Text = Word
            .Replacement.Font.Color = setColor

            'サーチ条件セット
            .Format = True
            .Forward = True
            .Wrap = WdFindWrap.wdFindStop
            .MatchFuzzy = False
            .MatchWildcards = True

            'サーチ(パラメータは全部入力しないと駄目)
            .Execute(Replace:=WdReplace.wdReplaceAll)

            ' Clears format matching and colours again, as in ReplaceFuzzyOnlyColor, before
            ' resetting the text.
            .Format = False


            .Font.Color = WdColor.wdColorAutomatic
            .Replacement.Font.Color = WdColor.wdColorAutomatic

            '置換条件クリア
            .Text = ""
            .Replacement.Text = ""

        End With

        If bolTrackRevisions Then
            objDoc.TrackRevisions = True
        End If


    End Sub
End Module
