' Colours parts of the Word document in objDoc by how the entries of a List array occur in the
' Description text. PaintColor drives the work. With no list it only colours digits, Latin and
' Greek letters and brackets by wildcard search. With a list it first paints each name-and-sign
' occurrence as keyword or warning, then collects name occurrences left unpainted and gives them
' an error colour, then optionally repaints letters and digits and repaints names ending in a
' letter. Track revisions is turned off around the painting and turned back on only if it was on.
Imports Word = Microsoft.Office.Interop.Word

Partial Module Assist

  Friend Sub PaintColor(ByVal StartPosition As Integer, ByVal EndPosition As Integer,
                        ByVal List() As List, ByVal 英字数字括弧も着色する As Boolean)
    'エラーが発生しても動作を継続
    On Error Resume Next
    If List Is Nothing Then
      If 英字数字括弧も着色する = True Then
        'トラック履歴を無効にする
        Dim d As Boolean = objDoc.TrackRevisions
        If d Then objDoc.TrackRevisions = False

        'マルチバイト文字となっているアルファベット、数字、括弧内の英字を適切に検索し表示
        Dim strWild As String = "[０-９0-9]"
        ' Each wildcard class covers both full-width and half-width forms and gets its own colour,
        ' applied in the order digits, letters, brackets.
        ReplaceWildColor(strWild, EmbNumeric, StartPosition, EndPosition)
        strWild = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
        ReplaceWildColor(strWild, EmbEnglish, StartPosition, EndPosition)
        strWild = "[（）＜＞『』「」［］)(<>]"
        ReplaceWildColor(strWild, EmbBracket, StartPosition, EndPosition)

        'トラック履歴を戻す
        If d Then objDoc.TrackRevisions = True
      End If
    Else
      '最初は何もしない
      If Len(Description) < 5 Then Exit Sub

      '開始位置が0だったら1にする
      If StartPosition = 0 Then StartPosition = 1
      ' StartPosition 0 is first raised to 1, so a request for 0 to 1 becomes 1 to 1 and stops
      ' here, as does any reversed range.
      If StartPosition >= EndPosition Then Exit Sub

      '全角組み込み文字列の色を変更
      Dim d As Boolean = objDoc.TrackRevisions
      If d Then objDoc.TrackRevisions = False
      適正色と警告色を表示する(StartPosition, EndPosition, List)

      ' This must run after 適正色と警告色を表示する, because the collector skips occurrences whose font is
      ' already EmbKeyword or EmbWarning.
      Dim 不検出色の表示箇所() As PaintPositions = 不検出色の表示箇所を取得する(StartPosition, EndPosition, List)
      If 不検出色の表示箇所 IsNot Nothing Then
        For Each row As PaintPositions In 不検出色の表示箇所
          不検出色を着色する(row.開始, row.終了)
        Next
      End If

      'マルチバイト文字となっているアルファベット、数字を適切に検索し表示
      If 英字数字括弧も着色する = True Then
        'マルチバイト文字となっているアルファベット、数字、括弧内の英字を適切に検索し表示
        Dim strWild As String = "[０-９0-9]"
        ReplaceWildColor(strWild, EmbNumeric, StartPosition, EndPosition)
        strWild = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]"
        ReplaceWildColor(strWild, EmbEnglish, StartPosition, EndPosition)
        strWild = "[（）＜＞『』「」［］)(<>]"
        ReplaceWildColor(strWild, EmbBracket, StartPosition, EndPosition)

        '半角英字を黒で表示(英語対応)
        英字の色を戻す(StartPosition, EndPosition, List)
      End If
      If d Then objDoc.TrackRevisions = True
    End If
  End Sub

  ''' <summary>
  ''' The comparisons are strict, so a span that begins exactly at a section's 開始 gets EmbError
  ''' rather than EmbSubError.
  ''' </summary>
  Friend Sub 不検出色を着色する(ByVal 開始 As Integer, ByVal 終了 As Integer)
    If (明細書前段範囲.開始 < 開始 AndAlso 終了 < 明細書前段範囲.終了) OrElse
       (産業上の利用可能性範囲.開始 < 開始 AndAlso 終了 < 産業上の利用可能性範囲.終了) OrElse
       (符号の説明範囲.開始 < 開始 AndAlso 終了 < 符号の説明範囲.終了) OrElse
       (課題範囲.開始 < 開始 AndAlso 終了 < 課題範囲.終了) Then
      objDoc.Range(開始, 終了).Font.Color = EmbSubError
    Else
      objDoc.Range(開始, 終了).Font.Color = EmbError
    End If
  End Sub

  Private Sub 適正色と警告色を表示する(ByVal 開始 As Integer, ByVal 終了 As Integer, ByVal List() As List)
    'エラーが発生しても動作を継続
    On Error Resume Next

    'リストが無かったら何もしない
    If List Is Nothing Then Exit Sub

    ' The slice includes both ends: 開始 10 and 終了 19 give 10 characters.
    Dim 対象文章 As String = Mid(Description, 開始, 終了 - 開始 + 1)

    For i = UBound(List) To 0 Step -1
      ' Entries whose 名称 ends in a letter are skipped here; 英字の色を戻す paints those.
      If String.IsNullOrEmpty(List(i).名称と符号) = False AndAlso 対象文章.Contains(List(i).名称) AndAlso
         Not List(i).名称 Like "*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]" Then
        Dim 正解の名称と符号 As String = List(i).名称と符号
        ' A 符号 such as "10、12" with 名称 "歯車" is painted as "歯車10" and "歯車12" separately, each with
        ' its own colour test.
        If InStr(List(i).符号, "、") > 0 Then
          Dim 符号分割配列 = Split(List(i).符号, "、")
          For j = 0 To UBound(符号分割配列)
            Dim バラの名称と符号 As String = List(i).名称 & 符号分割配列(j)

            Dim _color As Word.WdColor
            ' A result below 2 from 文字の個数を調べる picks EmbWarning; 2 or more picks EmbKeyword.
            If 文字の個数を調べる(Description, バラの名称と符号, True) < 2 Then
              _color = EmbWarning
            Else
              _color = EmbKeyword
            End If
            ChangeColor(開始, 終了, _color, バラの名称と符号)
          Next
        Else
          Dim _color As Word.WdColor
          If 文字の個数を調べる(Description, 正解の名称と符号, True) < 2 Then
            _color = EmbWarning
          Else
            _color = EmbKeyword
          End If
          ChangeColor(開始, 終了, _color, 正解の名称と符号)
        End If
      End If
    Next i
  End Sub

  Private Function 不検出色の表示箇所を取得する(ByVal 開始 As Integer, ByVal 終了 As Integer, ByVal List() As List) As PaintPositions()
    If List Is Nothing Then
      Return Nothing
    End If

    Dim 前回終了位置 As Integer = 0
    Dim 対象文章 As String = Mid(Description, 開始, 終了 - 開始 + 1)
    ' Hits are appended with ReDim Preserve, growing the array by one per accepted occurrence.
    Dim 不検出位置(0) As PaintPositions
    Dim 不検出索引 As Integer
    ' An exception ends the scan and the positions gathered so far are still returned.
    Try
      With objDoc
        For i = 1 To UBound(List)
          '初期開始位置は1
          Dim P_開始 As Integer = 1
          If String.IsNullOrEmpty(List(i).名称と符号) = False AndAlso
              String.IsNullOrEmpty(List(i).名称) = False AndAlso
              対象文章.Contains(List(i).名称) Then
            Do
              ' P_位置 is relative to the slice and is found case-insensitively.
              Dim P_位置 As Integer = InStr(P_開始, Mid(Description, 開始, 終了 - 開始), List(i).名称, vbTextCompare)
              If P_位置 = 0 Then Exit Do
              ' The sum above 6 keeps 着色していい from calling Mid with a start below 1, since it looks
              ' back six characters.
              If 開始 + P_位置 > 6 Then
                前回終了位置 = 開始 + P_位置 + Len(List(i).名称)
                ' Example: 開始 100, P_位置 3, name length 2 gives 前回終了位置 105, tests ranges 103–104
                ' and 102–103, and records 101 to 103.
                If .Range(前回終了位置 - 2, 前回終了位置 - 1).Font.Color <> EmbKeyword AndAlso
                  .Range(前回終了位置 - 2, 前回終了位置 - 1).Font.Color <> EmbWarning Then
                  If .Range(前回終了位置 - 3, 前回終了位置 - 2).Font.Color = Word.WdColor.wdColorAutomatic Then
                    If 着色していい(開始 + P_位置, List(i).名称と符号) Then
                      ReDim Preserve 不検出位置(不検出索引)
                      不検出位置(不検出索引).開始 = 開始 + P_位置 - 2
                      不検出位置(不検出索引).終了 = 前回終了位置 - 2
                      不検出索引 += 1
                    End If
                  End If
                End If
              End If
              ' The next search starts one character after the hit, so overlapping occurrences are
              ' also found; the loop ends on no hit or when P_開始 passes 終了.
              P_開始 = P_位置 + 1
            Loop While Not P_開始 > 終了
          End If
        Next i
      End With
    Catch

    End Try
    Return 不検出位置
  End Function

  ''' <summary>
  ''' MultiID and マルチ数 set a start and stride: UBound 9, MultiID 2, マルチ数 3 visits 8, 5, 2; the
  ''' defaults visit every index down to 1.
  ''' </summary>
  Friend Sub 英字の色を戻す(ByVal 開始 As Integer, ByVal 終了 As Integer, ByVal List() As List, Optional ByVal MultiID As Integer = 1, Optional ByVal マルチ数 As Integer = 1)
    'リストが無かったら何もしない
    If List Is Nothing Then Exit Sub

    'エラーが発生しても動作を継続
    Try
      Dim 対象文章 As String = Mid(Description, 開始, 終了 - 開始 + 1)

      'ほぼ0で実行するが、一応全ての「配列」についての処理
      For i = UBound(List) - MultiID + 1 To 1 Step -1 * マルチ数
        '検索物が「名称」に含まれており名称の後に記号がつく場合、空白文字の色を黒色に変更(英語対応)
        If List(i).名称 Like "*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]" AndAlso
              対象文章.Contains(List(i).名称) AndAlso
              String.IsNullOrEmpty(List(i).名称と符号) = False AndAlso
              String.IsNullOrEmpty(List(i).名称) = False Then
          If List(i).符号.Contains("、") Then
            Dim 符号分割配列 = Split(List(i).符号, "、")
            For j = 0 To UBound(符号分割配列)
              Dim バラの名称と符号 As String = List(i).名称 & 符号分割配列(j)

              If 対象文章.Contains(バラの名称と符号) Then
                Dim _color As Word.WdColor
                If 文字の個数を調べる(Description, バラの名称と符号, True) < 2 Then
                  _color = EmbWarning
                Else
                  _color = EmbKeyword
                End If
                ChangeColor(開始, 終了, _color, バラの名称と符号)
              End If
            Next
          Else
            Dim _color As Word.WdColor
            If 文字の個数を調べる(Description, List(i).名称と符号, True) < 2 Then
              _color = EmbWarning
            Else
              _color = EmbKeyword
            End If
            If InStr(Mid(Description, 開始, 終了 - 開始), List(i).名称と符号) <> 0 Then
              ' Only the 名称 is painted here, and only when the full 名称と符号 occurs in the slice.
              ChangeColor(開始, 終了, _color, List(i).名称)
            End If
          End If
        End If
      Next i
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Tests run in order and the first match decides: "図示しない" ending two characters before 先頭位置
  ''' refuses, a preceding "前記", "上記", "当該", "該" or hiragana allows, and objWord starting at 先頭位置 -
  ''' 1 refuses.
  ''' </summary>
  Private Function 着色していい(ByVal 先頭位置 As Integer, ByVal objWord As String) As Boolean
    If Mid(Description, 先頭位置 - 6, 5) = "図示しない" Then
      着色していい = False
    ElseIf Mid(Description, 先頭位置 - 3, 2) = "前記" Then
      着色していい = True
    ElseIf Mid(Description, 先頭位置 - 3, 2) = "上記" Then
      着色していい = True
    ElseIf Mid(Description, 先頭位置 - 3, 2) = "当該" Then
      着色していい = True
    ElseIf Mid(Description, 先頭位置 - 2, 1) = "該" Then
      着色していい = True
    ElseIf Mid(Description, 先頭位置 - 2, 1) Like "[ぁ-ん]" Then
      着色していい = True
    ElseIf Mid(Description, 先頭位置 - 1, Len(objWord)) = objWord Then
      着色していい = False
    Else
      着色していい = True
    End If
  End Function

  ''' <summary>
  ''' Returns the position of the last carriage return at or before Position, or 0 when there is
  ''' none.
  ''' </summary>
  Private Function 最後の改行に位置を合わせる(ByVal objString As String, ByVal Position As Integer) As Integer
    Return InStrRev(objString, vbCr, Position)
  End Function

End Module
