Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic

Partial Module Definition


#Region "定型書式検査関数群"

    '*********************************************************************************************
    '
    ' 管理パラメータを取得する(bool)
    '
    ' 機能          : アクティブな文書においてマクロを起動するためのパラメータを取得する。
    '
    ' 返り値        :
    '
    ' 機能説明      : マクロ起動に必要なパラメータを取得して保存する。
    '
    ' 備考          :
    '
    '*********************************************************************************************
    Friend Async Sub 管理パラメータを取得する(Optional ByVal 並列処理する As Boolean = True)

        ' Each old value is captured before any lookup runs, and every Catch below writes its
        ' snapshot back. A lookup that throws therefore leaves the previous range or text in place
        ' rather than a default or half-built value.
        Dim 旧明細書範囲             As 文書範囲 = 明細書範囲
        Dim 旧明細書前段範囲           As 文書範囲 = 明細書前段範囲
        Dim 旧課題解決手段範囲          As 文書範囲 = 課題解決手段範囲
        Dim 旧実施形態範囲            As 文書範囲 = 実施形態範囲
        Dim 旧クレーム範囲           As 文書範囲 = クレーム範囲
        Dim 旧要約書範囲             As 文書範囲 = 要約書範囲
        Dim 旧願書範囲              As 文書範囲 = 願書範囲
        Dim 旧符号の説明範囲          As 文書範囲 = 符号の説明範囲
        Dim 旧産業上の利用可能性範囲      As 文書範囲 = 産業上の利用可能性範囲
        Dim 旧課題範囲              As 文書範囲 = 課題範囲
        Dim 図面の説明文字          As String() = 図面文字
        Dim 旧クレーム文字           As String = クレーム文字

        ' In the parallel path the work is split into four Task.Run groups. Each group raises its
        ' own busy flag on entry and lowers it on exit, so a later call can see which groups are
        ' still running.
        If 並列処理する Then
            ' If any group's flag is still set, or eventE is True, nothing is started and every
            ' range keeps its current value. The call is simply dropped, not queued or retried.
            If 書類範囲取得中 = False AndAlso 図面文字取得中 = False AndAlso クレーム範囲取得中 = False AndAlso 見出し範囲取得中 = False AndAlso eventE = False Then
                Dim t1 = Task.Run(Sub()
                                      書類範囲取得中 = True
                                      ' The 書類名 list is read once and shared by the three
                                      ' 書類範囲を取得する calls in this task. It may be Nothing, and any
                                      ' exception that follows from it lands in the matching
                                      ' Catch.
                                      Dim 書類名 As 書類名() = 書類名リストを取得する()

                                      Try
                                          明細書範囲 = 書類範囲を取得する("", 書類名, True)
                                      Catch
                                          明細書範囲 = 旧明細書範囲
                                      End Try
                                      Try
                                          願書範囲 = 書類範囲を取得する("", 書類名, False)
                                      Catch
                                          願書範囲 = 旧願書範囲
                                      End Try
                                      Try
                                          要約書範囲 = 書類範囲を取得する("", 書類名, False)
                                      Catch
                                          要約書範囲 = 旧要約書範囲
                                      End Try

                                      ' 実施形態範囲 must be computed before 明細書前段範囲, because
                                      ' 明細書前段範囲を取得する reads both 明細書範囲 and 実施形態範囲 from the module
                                      ' fields set just above.
                                      Try
                                          実施形態範囲 = 実施形態範囲を取得する()
                                      Catch
                                          実施形態範囲 = 旧実施形態範囲
                                      End Try
                                      Try
                                          明細書前段範囲 = 明細書前段範囲を取得する()
                                      Catch
                                          明細書前段範囲 = 旧明細書前段範囲
                                      End Try
                                      書類範囲取得中 = False
                                  End Sub)

                Dim t2 = Task.Run(Sub()
                                      図面文字取得中 = True
                                      ' On failure the drawing text array taken at entry is put
                                      ' back.
                                      Try
                                          図面文字 = 図面の説明文字を取得する()
                                      Catch
                                          図面文字 = 図面の説明文字
                                      End Try
                                      図面文字取得中 = False
                                  End Sub)

                Dim t3 = Task.Run(Sub()
                                      クレーム範囲取得中 = True
                                      Try
                                          クレーム範囲 = クレーム範囲を取得する()
                                      Catch
                                          クレーム範囲 = 旧クレーム範囲
                                      End Try
                                      クレーム範囲取得中 = False
                                  End Sub)

                ' Each heading range here runs from the end of its heading line to just before the
                ' next heading, as found by 文書範囲を取得する and 次の項目名.
                Dim t4 = Task.Run(Sub()
                                      見出し範囲取得中 = True
                                      Try
                                          課題解決手段範囲 = 文書範囲を取得する(Definition.課題を解決するための手段先頭群)
                                      Catch
                                          課題解決手段範囲 = 旧課題解決手段範囲
                                      End Try
                                      Try
                                          産業上の利用可能性範囲 = 文書範囲を取得する(Definition.産業上の利用可能性先頭群)
                                      Catch
                                          産業上の利用可能性範囲 = 旧産業上の利用可能性範囲
                                      End Try
                                      Try
                                          符号の説明範囲 = 文書範囲を取得する(Definition.符号の説明先頭群)
                                      Catch
                                          符号の説明範囲 = 旧符号の説明範囲
                                      End Try
                                      Try
                                          課題範囲 = 文書範囲を取得する(Definition.課題先頭群)
                                      Catch
                                          課題範囲 = 旧課題範囲
                                      End Try
                                      見出し範囲取得中 = False
                                  End Sub)


                ' WhenAll waits for all four groups, and ConfigureAwait(False) lets the rest run
                ' on a pool thread. Because this is an Async Sub, a caller cannot await it: the
                ' call returns at this Await and the fields are filled in afterwards.
                Dim tasks As Task() = {t1, t2, t3, t4}
                Await Task.WhenAll(tasks).ConfigureAwait(False)
            End If
        Else
            ' The serial path ignores the busy flags and eventE and runs the same lookups on the
            ' calling thread, one after another.
            Dim 書類名 As 書類名() = 書類名リストを取得する()
            Try
                明細書範囲 = 書類範囲を取得する("", 書類名, True)
            Catch
                明細書範囲 = 旧明細書範囲
            End Try
            Try
                要約書範囲 = 書類範囲を取得する("", 書類名, False)
            Catch
                要約書範囲 = 旧要約書範囲
            End Try
            Try
                願書範囲 = 書類範囲を取得する("", 書類名, False)
            Catch
                願書範囲 = 旧願書範囲
            End Try

            ' As in the parallel path, 実施形態範囲 is computed before 明細書前段範囲, which derives its end
            ' from it.
            Try
                実施形態範囲 = 実施形態範囲を取得する()
            Catch
                実施形態範囲 = 旧実施形態範囲
            End Try
            Try
                明細書前段範囲 = 明細書前段範囲を取得する()
            Catch
                明細書前段範囲 = 旧明細書前段範囲
            End Try
            Try
                クレーム範囲 = クレーム範囲を取得する()
            Catch
                クレーム範囲 = 旧クレーム範囲
            End Try
            Try
                課題解決手段範囲 = 文書範囲を取得する(Definition.課題を解決するための手段先頭群)
            Catch
                課題解決手段範囲 = 旧課題解決手段範囲
            End Try
            Try
                産業上の利用可能性範囲 = 文書範囲を取得する(Definition.産業上の利用可能性先頭群)
            Catch
                産業上の利用可能性範囲 = 旧産業上の利用可能性範囲
            End Try
            Try
                符号の説明範囲 = 文書範囲を取得する(Definition.符号の説明先頭群)
            Catch
                符号の説明範囲 = 旧符号の説明範囲
            End Try
            Try
                課題範囲 = 文書範囲を取得する(Definition.課題先頭群)
            Catch
                課題範囲 = 旧課題範囲
            End Try
            ' 図面文字 comes last so that 図面の説明文字を取得する, which stops scanning at 実施形態範囲.開始, sees the
            ' value computed above.
            Try
                図面文字 = 図面の説明文字を取得する()
            Catch
                図面文字 = 図面の説明文字
            End Try

        End If

    End Sub

#End Region


    Friend Structure Extraction
        Friend 抽出文字 As String
        Friend 件数 As Integer
    End Structure

    Friend Structure Keyword
        Friend 名称 As String
        Friend 符号 As String
        Friend 重複 As Integer
        Friend key As Double
        Friend 距離 As Integer
    End Structure

    Friend Structure List
        Friend 名称 As String
        Friend 符号 As String
        Friend 名称と符号 As String
    End Structure

    Friend Structure Origin
        Friend 名称 As String
        Friend 符号 As String
    End Structure

    Friend Structure PaintPositions
        Friend 開始 As Integer
        Friend 終了 As Integer
    End Structure

    Friend Structure 図題
        Friend 名前 As String
        Friend 開始 As Integer
        Friend 終了 As Integer
    End Structure

    ''' <summary>
    ''' A span of character positions in the description text. The range functions return 開始 = 0 and
    ''' 終了 = 0 when the section is missing or its end does not lie past its start.
    ''' </summary>
    Friend Structure 文書範囲
        Friend 開始 As Integer
        Friend 終了 As Integer
    End Structure

    ''' <summary>
    ''' One 【書類名】 heading as found by 書類名リストを取得する. 開始位置 is the 1-based position of the label, 加工なし
    ''' is the heading line without its CR, and 書類名のみ is that line with the label and all full-width
    ''' and half-width spaces removed.
    ''' </summary>
    Friend Structure 書類名
        Friend 加工なし As String
        Friend 書類名のみ As String
        Friend 開始位置 As Integer
    End Structure

End Module

Module HighLight
    'Formを手動で非表示にした場合のイベント
    Friend Delegate Sub フォームを非表示にするEventHandler()
    Friend Event フォームを非表示にする As フォームを非表示にするEventHandler

    '*********************************************************************************************
    '
    ' シェーディングを削除する(WdColor)
    '
    ' 機能          : シェーディングを削除する
    '
    ' 返り値        :
    '
    ' 機能説明      : 
    '
    ' 備考          :
    '
    '*********************************************************************************************
    Friend Sub シェーディングを削除する(ByVal RemoveHighLightColor As Word.WdColor)
        ' BusyRemoveShading blocks re-entry: a call made while another is still clearing returns
        ' at once and clears nothing.
        If BusyRemoveShading = False Then
            Dim rng               As Word.Range = objDoc.Range
            If rng IsNot Nothing Then
                ' The flag is raised only once a document range exists. Because the Catch below is
                ' empty, the flag is lowered again even when Find throws.
                BusyRemoveShading = True     ' 関数であると設定する
                Try
                    With rng.Find
                        '検索設定をクリア
                        .ClearFormatting()
                        .Replacement.ClearFormatting()

                        ' An empty search text with Format set to True makes Find match by
                        ' formatting alone, here any run whose background pattern colour equals
                        ' RemoveHighLightColor.
                        .Text = ""
                        .Replacement.Text = ""

                        ' 背景色を設定
                        .Font.Shading.BackgroundPatternColor = RemoveHighLightColor

                        ' 実行
                        .Format = True
                        .Forward = True
                        ' wdFindStop ends the search at the end of the document instead of
                        ' wrapping to the start, which is what lets the While loop terminate. Each
                        ' successful Execute moves rng onto the match, which is reset to automatic
                        ' and collapsed to its end so the next Execute searches from after it.
                        .Wrap = Word.WdFindWrap.wdFindStop
                        .MatchWildcards = False
                        .MatchFuzzy = True

                        '再帰検索
                        While (.Execute())
                            ' シェーディング属性を削除
                            rng.Font.Shading.BackgroundPatternColor = Word.WdColor.wdColorAutomatic

                            ' タイトル範囲を更新してループ
                            rng.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
                        End While

                    End With
                    ' Once clearing has finished, MagicSelectLabel is hidden if it exists; an
                    ' exception earlier in the Try skips this step.
                    If IsNothing(MagicSelectLabel) = False Then MagicSelectLabel.Visible = False
                Catch
                End Try
                BusyRemoveShading = False     ' 関数として再入を許可
            End If
        End If
    End Sub

    '*********************************************************************************************
    '
    ' シェーディングがある(WdColor)
    '
    ' 機能          : シェーディングがある
    '
    ' 返り値        :
    '
    ' 機能説明      : 
    '
    ' 備考          :
    '
    '*********************************************************************************************
    Friend Function シェーディングがある(ByVal ShadingColor As Word.WdColor) As Boolean
        ' Reports whether any text in the document carries the given background shading, stopping
        ' at the first match.
        Dim rng               As Word.Range
        Try
            ' An empty range at position 0, searched Forward with wdFindStop, covers the document
            ' from start to end. Only this local range moves; the selection is untouched.
            rng = objDoc.Range(0, 0)
            If rng Is Nothing Then Return False

            With rng.Find
                '検索設定をクリア
                .ClearFormatting()
                .Replacement.ClearFormatting()

                ' Only formatting is matched here, since the text is empty and Format is set to
                ' True below.
                .Text = ""

                ' 背景色を設定
                .Font.Shading.BackgroundPatternColor = ShadingColor

                ' 実行
                .Format = True
                .Forward = True
                .Wrap = Word.WdFindWrap.wdFindStop
                .MatchWildcards = False
                .MatchFuzzy = True
                '再帰検索
                Return .Execute()
            End With

        Catch
            ' Any exception from Word, including objDoc being Nothing, is reported as no shading
            ' found.
            Return False
        End Try
    End Function
End Module
