' Splits a text into candidate keyword tokens and returns them as an array of
' Definition.Extraction records. A first pass walks the input one character at a time into the
' string array ARY. It turns spaces, line breaks, some punctuation and brackets into the separator
' "、", then runs an ordered series of pattern rules that call the helper routines on the current
' slot JJ and the one or two slots before it. Inside tokens a "$" is used as a boundary marker
' that later rules test, strip or split on. A second pass copies each slot into Result, joins or
' reshapes tokens against the entries of 抽出辞書, and blanks tokens that fail the filters rather than
' removing them.
Imports System.Text.RegularExpressions

Partial Module Assist

    ''' <summary>
    ''' Result slots are indexed like ARY, so many hold an empty 抽出文字; callers must skip those. On
    ''' any exception the whole result is Nothing, not a partial array.
    ''' </summary>
    Private Function 明細書からキーワードを取得する(ByVal Words As String) As Definition.Extraction()

        Try
            ' These ten strings are passed to ForDebug on every character; CF1, CF2, CF3 and FA
            ' are reused later as scratch values in the second pass.
            Dim CF1 As String = ""
            Dim CF2 As String = ""
            Dim CF3 As String = ""
            Dim ES As String = ""
            Dim F1 As String = ""
            Dim F1A As String = ""
            Dim F2 As String = ""
            Dim FA As String = ""
            Dim FB As String = ""
            Dim FC As String = ""

            Dim ARY(0) As String
            ' JJ starts at 10, so the first character lands in slot 11 and the lookbacks ARY(JJ -
            ' 1) and ARY(JJ - 2) always index existing slots.
            Dim JJ As Integer = 10
            For i = 1 To Len(Words)
                JJ = JJ + 1
                ' Keeping 20 spare slots past JJ lets the rules below write ARY(JJ + 1) and
                ' advance JJ without another resize.
                ReDim Preserve ARY(JJ + 20)
                ARY(JJ) = Mid(Words, i, 1)
                ForDebug(ARY, JJ, CF1, CF2, CF3, ES, F1, F1A, F2, FA, FB, FC)

                ' StrConv to wide turns a half-width space into the full-width one, so both kinds
                ' of space become a separator, as do CR, を and the listed commas and full stop.
                If (StrConv(ARY(JJ), vbWide) = "　") OrElse (ARY(JJ) = vbCr) OrElse (ARY(JJ) Like "[を，,。]") Then
                    ARY(JJ) = "、"
                Else
                    If (ARY(JJ) Like "[（）＜＞『』「」［］)(<>]") Then
                        ARY(JJ) = "、"
                    End If

                    ' Splits off a trailing "の" that follows a digit. ARY(JJ) is tested with Right
                    ' and Left throughout because slots can hold more than one character.
                    If Right(ARY(JJ), 2) Like "[０-９0-9]の" Then
                        Dim CFX As String = "の"
                        Call 文字分解処理をする(CFX, ARY, JJ)
                        ARY(JJ) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                    End If

                    ' Each alternative pairs the previous token's last character with this token's
                    ' first character. Examples are two hiragana, katakana before kanji or
                    ' katakana, two alphanumerics, "第" before a digit, "お"/"ご" before kanji, two
                    ' dashes or slashes, or "$" with three capitals before a word. Any match calls
                    ' 合体処理をする2.
                    If (((Right(ARY(JJ - 1), 1) Like "[ぁ-ん]") AndAlso (Left(ARY(JJ), 1) Like "[ぁ-ん]")) OrElse
                        ((Right(ARY(JJ - 1), 1) Like "[ァ-ヴー]") AndAlso (Left(ARY(JJ), 1) Like "[一-鶴ァ-ヴー]")) OrElse
                        ((Right(ARY(JJ - 1), 1) Like "[一-鶴]") AndAlso (Left(ARY(JJ), 1) Like "[ぁ-んァ-ヴー]")) OrElse
                        ((Right(ARY(JJ - 1), 1) = "$") AndAlso (Left(ARY(JJ), 1) Like "[０-９0-9]")) OrElse
                        ((Right(ARY(JJ - 1), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]") AndAlso (Left(ARY(JJ), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")) OrElse
                        ((Right(ARY(JJ - 1), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]") AndAlso (Left(ARY(JJ), 1) Like "[ァ-ヴー]")) OrElse
                        ((Right(ARY(JJ - 1) & ARY(JJ), 2) Like "[一-鶴]し") AndAlso (Left(ARY(JJ - 1), 1) Like "[一-鶴]")) OrElse
                        ((ARY(JJ - 1) Like "[第]") AndAlso (Left(ARY(JJ), 1) Like "[０-９0-9]")) OrElse
                        ((ARY(JJ - 1) Like "[おご]") AndAlso (Left(ARY(JJ), 1) Like "[一-鶴]")) OrElse
                        ((StrConv(Right(ARY(JJ), 1), vbWide) Like "[－ー/／]") AndAlso (StrConv(Right(ARY(JJ - 1), 1), vbWide) Like "[－ー/／]")) OrElse
                        (Regex.IsMatch(ARY(JJ - 1) & ARY(JJ), "\$[A-ZＡ-Ｚ][A-ZＡ-Ｚ][A-ZＡ-Ｚ][一-鶴ァ-ヴー]"))) Then
                        Call 合体処理をする2(ARY, JJ)
                    End If

                    ' Pattern spread over the two previous slots, e.g. "第" + "1" + "の" followed by
                    ' a kanji; 合体処理をする3 is the variant that uses JJ - 2 as well.
                    If ((Right(ARY(JJ - 2) & ARY(JJ - 1), 3) Like "第[０-９0-9]の") AndAlso
                        (Left(ARY(JJ), 1) Like "[一-鶴ァ-ヴー]")) Then
                        Call 合体処理をする3(ARY, JJ)
                    End If

                    ' Example: "装置の" followed by "本" passes. "内の" or "上の" are excluded by the
                    ' listed characters, and so is any case where the token two slots back is the
                    ' separator.
                    If ((Right(ARY(JJ - 1), 2) Like "[一-鶴ァ-ヴー]の") AndAlso
                        (Left(ARY(JJ), 1) Like "[一-鶴ァ-ヴー]") AndAlso
                        (Not Right(ARY(JJ - 1), 2) Like "[時間中内状外側方部本材そこあめ上下]の") AndAlso
                        (ARY(JJ - 2) <> "、")) Then
                        Call 合体処理をする2(ARY, JJ)
                    End If

                    If ((Right(ARY(JJ - 1), 1) Like "[一-鶴ァ-ヴー]") AndAlso
                        (ARY(JJ) Like "*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")) Then
                        Dim CFX As String = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"
                        Call 記号を挟む2(CFX, ARY, JJ)
                    End If
                    ' Previous tokens that are exactly "及び" or "又は" are excluded, as are
                    ' three-letter codes like "A/B", so these keep no marker between them and the
                    ' preceding word.
                    If ((Right(ARY(JJ - 1), 1) Like "[一-鶴ァ-ヴー]") AndAlso
                        (Left(ARY(JJ), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]") AndAlso
                        (ARY(JJ - 1) <> "及び") AndAlso
                        (ARY(JJ - 1) <> "又は") AndAlso
                        (Not (ARY(JJ) Like "[Ａ-Ｚａ-ｚA-Za-z][Ａ-Ｚａ-ｚA-Za-z／/][Ａ-Ｚａ-ｚA-Za-z]"))) Then
                        Dim CFX As String = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"
                        Call 記号を挟む2(CFX, ARY, JJ)
                    End If
                    ' A previous token ending in one of the listed hiragana (i- and e-row sounds)
                    ' followed by an alphanumeric gets the same treatment as a word followed by a
                    ' letter or digit.
                    If ((Right(ARY(JJ - 1), 1) Like "[いきしちひみりぎじえけせねめれげぜ]") AndAlso
                        (Left(ARY(JJ), 1) Like "*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")) Then
                        Dim CFX As String = "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"
                        Call 記号を挟む2(CFX, ARY, JJ)
                    End If

                    ' "第" never keeps a marker directly after it.
                    ARY(JJ) = Replace(ARY(JJ), "第$", "第")

                    ' General rule: two word characters (kanji, katakana, Latin, Greek, digits,
                    ' dashes) side by side are merged, unless this token starts with 及, 又 or 第.
                    If (Not (Left(ARY(JJ), 1) Like "[及又第]")) AndAlso
                       ((Left(ARY(JJ), 1) Like "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]") AndAlso
                        (Right(ARY(JJ - 1), 1) Like "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]")) Then
                        ' Not merged: a marked token ending in a letter or digit followed by kanji
                        ' or kana, e.g. "部材$1" then "の". Otherwise Continue For skips every later
                        ' rule for this character.
                        If Not (((ARY(JJ - 1).Contains("$")) AndAlso (Right(ARY(JJ - 1), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")) AndAlso
                            ((Left(ARY(JJ), 1) Like "[一-鶴ァ-ヴぁ-んー]"))) Then
                            Call 合体処理をする2(ARY, JJ)
                            Continue For
                        End If
                    End If

                    ' Example: "1" then "、" then "2" are combined over three slots, unless the
                    ' current token holds a code of three letters followed by a digit.
                    If ((Right(ARY(JJ - 2) & ARY(JJ - 1), 2) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9][、]") And
                        (Left(ARY(JJ), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]") And
                        (Not ARY(JJ) Like "*[Ａ-Ｚａ-ｚA-Za-z][Ａ-Ｚａ-ｚA-Za-z／/][Ａ-Ｚａ-ｚA-Za-z][０-９0-9]*")) Then
                        Call 合体処理をする3(ARY, JJ)
                    End If

                    If ((Right(ARY(JJ - 2) & ARY(JJ - 1), 2) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]／") AndAlso
                        (Left(ARY(JJ), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]")) Then
                        Call 合体処理をする3(ARY, JJ)
                    End If

                    If ((Right(ARY(JJ - 2), 1) Like "[一-鶴]") AndAlso
                        (Left(ARY(JJ - 1), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]") AndAlso
                        (Right(ARY(JJ - 1), 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]")) AndAlso
                       (Left(ARY(JJ), 1) Like "[一-鶴]") Then
                        Call 合体処理をする3(ARY, JJ)
                    End If

                    ' A trailing or leading "$" (see also below) is dropped, so a marker only
                    ' stays between two characters.
                    If (Right(ARY(JJ), 1) = "$") Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 1)
                    End If

                    ' Tokens holding a three-capital code followed by a digit, e.g. "ABC1", are
                    ' handed to 記号を挟む2A with the digit class.
                    If (ARY(JJ) Like "*[Ａ-ＺA-Z][Ａ-ＺA-Z／/][Ａ-ＺA-Z][０-９0-9]*") Then
                        Dim CFX As String = "[０-９0-9]"
                        Call 記号を挟む2A(CFX, ARY, JJ)
                    End If

                    ' A token ending in a conjunction is cut before it and a separator is pushed
                    ' into the next slot. Example: "装置及び" becomes "装置", ARY(JJ + 1) = "、", and JJ
                    ' moves up by one. The length test leaves a bare "及び" alone.
                    If (Right(ARY(JJ), 2) = "及び") AndAlso Len(ARY(JJ)) > 2 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 2)
                        JJ = JJ + 1 : ARY(JJ) = "、"
                    End If

                    If (Right(ARY(JJ), 2) = "又は") AndAlso Len(ARY(JJ)) > 2 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 2)
                        JJ = JJ + 1 : ARY(JJ) = "、"
                    End If

                    If (Right(ARY(JJ), 2) = "乃至") AndAlso Len(ARY(JJ)) > 2 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 2)
                        JJ = JJ + 1 : ARY(JJ) = "、"
                    End If

                    If (Right(ARY(JJ), 3) = "或いは") AndAlso Len(ARY(JJ)) > 3 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 3)
                        JJ = JJ + 1 : ARY(JJ) = "、"
                    End If

                    ' A token starting with a conjunction is kept whole only after "第" plus a
                    ' digit, so "第1及び" survives for the rule near the end; otherwise the
                    ' conjunction is cut off.
                    If (Left(ARY(JJ), 2) = "及び") Then
                        If (ARY(JJ - 1) Like "第[０-９0-9]") Then
                            Call 合体処理をする2(ARY, JJ)
                        Else
                            ARY(JJ) = Right(ARY(JJ), Len(ARY(JJ)) - 2)
                        End If
                    End If

                    If (Left(ARY(JJ), 2) = "又は") Then
                        If (ARY(JJ - 1) Like "第[０-９0-9]") Then
                            Call 合体処理をする2(ARY, JJ)
                        Else
                            ARY(JJ) = Right(ARY(JJ), Len(ARY(JJ)) - 2)
                        End If
                    End If

                    If (Left(ARY(JJ), 2) = "乃至") Then
                        If (ARY(JJ - 1) Like "第[０-９0-9]") Then
                            Call 合体処理をする2(ARY, JJ)
                        Else
                            ARY(JJ) = Right(ARY(JJ), Len(ARY(JJ)) - 2)
                        End If
                    End If

                    If (Left(ARY(JJ), 1) = "$") Then
                        ARY(JJ) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                    End If

                    ' Merges a token ending in kanji onto a previous token that contains kanji.
                    ' This is skipped when the previous token ends in a listed particle, kana,
                    ' separator, letter or digit, ends with a listed "〜の" or "うち", or when this
                    ' token starts with 及, 又 or 第.
                    If ((ARY(JJ - 1) Like "*[一-鶴]*") AndAlso
                        (Right(ARY(JJ - 1), 1) Like "[" & vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。　】■Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" = False) AndAlso
                        (Not (Right(ARY(JJ - 1), 2) Like "[時間中内状外側方部本材そこあめ上下]の")) AndAlso
                        (Not (Right(ARY(JJ - 1), 2).Equals("うち", StringComparison.Ordinal))) AndAlso
                        (Not (Left(ARY(JJ), 1) Like "[及又第]")) AndAlso
                        Right(ARY(JJ), 1) Like "[一-鶴]") Then
                        Call 合体処理をする2(ARY, JJ)
                    End If

                    ' "用" directly after a word is always attached to it.
                    If ((Left(ARY(JJ), 1) = "用") AndAlso (Right(ARY(JJ - 1), 1) Like "[一-鶴ァ-ヴぁ-んー]")) Then
                        Call 合体処理をする2(ARY, JJ)
                    End If

                    ' Example: "$ABC部材$1" becomes "ABC部材$1"; only the marker in front of the
                    ' three-letter code is removed.
                    If (Regex.IsMatch(ARY(JJ), "\$[A-ZＡ-Ｚ][A-ZＡ-Ｚ/／][A-ZＡ-Ｚ].*\$[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]")) Then
                        ARY(JJ) = Regex.Replace(ARY(JJ), "\$([A-ZＡ-Ｚ][A-ZＡ-Ｚ/／][A-ZＡ-Ｚ])", "$1")
                    End If

                    If Regex.IsMatch(Right(ARY(JJ), 1), "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]") Then
                        If Regex.IsMatch(ARY(JJ - 1) & ARY(JJ), "\$[A-ZＡ-Ｚ][A-ZＡ-Ｚ/／][A-ZＡ-Ｚ][一-鶴ァ-ヴー]") Then
                            Call 合体処理をする2(ARY, JJ)
                        End If
                    End If

                    ' The token is moved one slot right without its first character, leaving an
                    ' empty slot at JJ, and JJ follows it. The "、" and "の"-prefix rules below use
                    ' the same shift.
                    If (ARY(JJ) Like "*[$]*[の]*[$]*") Then
                        Dim CFX As String = "の"
                        Call 文字分解処理をする(CFX, ARY, JJ)
                        ARY(JJ + 1) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                        ARY(JJ) = "" : JJ = JJ + 1
                    End If

                    If (ARY(JJ) Like "*[$]*[、]*[$]*") Then
                        Dim CFX As String = "、"
                        Call 文字分解処理をする(CFX, ARY, JJ)
                        ARY(JJ + 1) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                        ARY(JJ) = "" : JJ = JJ + 1
                    End If

                    If (ARY(JJ) Like "*[$]*[$]*") Then
                        Dim CFX As String = "[一-鶴ァ-ヴぁ-んー]"
                        Call 文字分解処理をする2(CFX, ARY, JJ)
                    End If

                    If (Left(ARY(JJ), 2) Like "の[一-鶴ァ-ヴー]") Then
                        Dim CFX As String = "の"
                        Call 文字分解処理をする(CFX, ARY, JJ)
                        ARY(JJ + 1) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                        ARY(JJ) = "" : JJ = JJ + 1
                    End If

                    ' Same shift, and "等の" + word also drops the last character of the previous
                    ' token.
                    If (ARY(JJ) Like "*等の[一-鶴ァ-ヴー]") Then
                        Dim CFX As String = "の"
                        Call 文字分解処理をする(CFX, ARY, JJ)
                        ARY(JJ + 1) = Right(ARY(JJ), Len(ARY(JJ)) - 1)
                        ARY(JJ - 1) = Left(ARY(JJ - 1), Len(ARY(JJ - 1)) - 1)
                        ARY(JJ) = "" : JJ = JJ + 1
                    End If

                    ' A marked token ending in one of these two-character positional or relational
                    ' words has those two characters trimmed.
                    If (InStr(ARY(JJ), "$") > 0) AndAlso
                       InStr(1, "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士", Right(ARY(JJ), 2)) > 0 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 2)
                    End If

                    If (InStr(ARY(JJ), "$") > 0) AndAlso
                       InStr(1, "外内中上下毎時以用側等の", Right(ARY(JJ), 1)) > 0 Then
                        ARY(JJ) = Left(ARY(JJ), Len(ARY(JJ)) - 1)
                    End If

                    ' Example: "部材$12本", with a digit before a final kanji, loses every "$" and
                    ' becomes "部材12本".
                    If (Len(ARY(JJ)) > 1) AndAlso
                       ((Mid(ARY(JJ), Len(ARY(JJ)) - 1, 1) Like "[０-９0-9]") And
                        (Right(ARY(JJ), 1) Like "[一-鶴ァ-ヴぁ-んー]")) Then
                        ARY(JJ) = Replace(ARY(JJ), "$", "")
                    End If

                    ' Joins "第1及び" with "第2", and "第1又は" with "第2" below, into one token.
                    If ((ARY(JJ - 1) & ARY(JJ)) Like "第[０-９0-9]及び第[０-９0-9]") Then
                        Call 合体処理をする2(ARY, JJ)
                    End If

                    If ((ARY(JJ - 1) & ARY(JJ)) Like "第[０-９0-9]又は第[０-９0-9]") Then
                        Call 合体処理をする2(ARY, JJ)
                    End If
                End If
            Next

            ' UBound includes the spare slots past the last JJ; their empty entries are dropped by
            ' the length check below.
            Dim UBoundJJ As Integer = UBound(ARY)
            Dim Result(UBoundJJ) As Definition.Extraction
            For i = 1 To UBoundJJ

                ' Example: "1～3" becomes "1、3" when the tilde sits between letters or digits.
                If ARY(i) Like "*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]*[～]*[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]" Then
                    ARY(i) = Replace(ARY(i), "～", "、")
                End If

                Result(i).抽出文字 = LTrim(ARY(i))
                Result(i).件数 = 1

                ' Empty slots keep 件数 = 1 but an empty 抽出文字.
                If Len(Result(i).抽出文字) = 0 Then Continue For

                ' Without a marker, if this token plus the next one (cut at any "$") contains a
                ' dictionary entry, the next token is absorbed. Raising i skips the absorbed slot.
                If (i <> UBoundJJ) AndAlso (Not Result(i).抽出文字.Contains("$")) Then
                    Dim B4ハナレフラグ As Boolean = False
                    CF1 = Result(i).抽出文字 & ARY(i + 1)
                    Dim B4IA As Integer = InStr(1, CF1, "$")
                    If B4IA > 0 Then
                        CF1 = Left(CF1, B4IA - 1)
                    End If
                    For Each B4HW In 抽出辞書
                        If CF1.Contains(B4HW) Then
                            Result(i).抽出文字 = Result(i).抽出文字 & ARY(i + 1)
                            ARY(i + 1) = ""
                            i = i + 1
                            B4ハナレフラグ = True
                            Exit For
                        End If
                    Next
                    If B4ハナレフラグ = True Then
                        Continue For
                    End If

                End If

                ' Here the part before the first "$" must equal a dictionary entry exactly; first
                ' two tokens are tried, then three, and i skips every absorbed slot.
                If (i <> UBoundJJ) AndAlso (Not Result(i).抽出文字.Contains("$")) Then
                    Dim B4ハナレフラグ As Boolean = False
                    CF1 = Result(i).抽出文字 + ARY(i + 1)
                    If CF1.Contains("$") AndAlso (Left(CF1, 1).Equals("$", StringComparison.Ordinal) = False) Then
                        Dim B4IA As Integer = InStr(CF1, "$")
                        Dim B4A As String = Left(CF1, B4IA - 1)
                        CF2 = Right(CF1, Len(CF1) - B4IA)
                        For Each B4HW In 抽出辞書
                            If B4A.Equals(B4HW, StringComparison.Ordinal) Then
                                Result(i).抽出文字 = CF1
                                ARY(i + 1) = ""
                                i = i + 1
                                B4ハナレフラグ = True
                                Exit For
                            End If
                        Next
                        If B4ハナレフラグ = True Then Continue For
                    End If

                    CF1 = Result(i).抽出文字 & ARY(i + 1) & ARY(i + 2)
                    If CF1.Contains("$") AndAlso (Left(CF1, 1) <> "$") Then
                        Dim B4IA As Integer = InStr(CF1, "$")
                        Dim B4A As String = Left(CF1, B4IA - 1)
                        CF2 = Right(CF1, Len(CF1) - B4IA)
                        For Each B4HW In 抽出辞書
                            If B4A.Equals(B4HW, StringComparison.Ordinal) Then
                                Result(i).抽出文字 = CF1
                                ARY(i + 1) = ""
                                ARY(i + 2) = ""
                                i = i + 2
                                B4ハナレフラグ = True
                                Exit For
                            End If
                        Next
                        If B4ハナレフラグ = True Then Continue For
                    End If
                End If

                ' Tokens with no kanji, katakana, letter or digit, or only one character long, are
                ' blanked.
                If (Not (Result(i).抽出文字 Like "*[一-鶴ァ-ヴ０-９0-9Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω]*")) OrElse (Len(Result(i).抽出文字) = 1) Then
                    Result(i).抽出文字 = ""

                Else
                    ' The "$" position is taken before 削除文字を削除する runs and is reused for B4B
                    ' afterwards.
                    Dim B4HE As Integer = InStr(1, Result(i).抽出文字, "$")
                    If B4HE > 0 Then
                        Result(i).抽出文字 = 削除文字を削除する(Result(i).抽出文字)

                        If Left(Result(i).抽出文字, 1).Equals("$", StringComparison.Ordinal) Then
                            Result(i).抽出文字 = ""
                            Continue For
                        End If

                        Dim B4B As String = Left(Result(i).抽出文字, B4HE - 1)

                        ' Example: "図$3" is discarded; a marker after 年, 月, 日, 巻, 号, 頁, 対, 第 or 図
                        ' is not kept as a keyword.
                        If (Right(B4B, 1) Like "[年月日巻号頁対第図]") Then
                            Result(i).抽出文字 = "" : Continue For

                        ElseIf (Right(B4B, 1) Like "[約略]") AndAlso
                               (Len(B4B) >= 2) AndAlso
                               (Mid(B4B, Len(B4B) - 1, 1) Like "[ぁ-んァ-ヴー]") Then
                            Result(i).抽出文字 = "" : Continue For

                        ElseIf (Len(B4B) >= 3) AndAlso
                               (Right(B4B, 2).Equals("構成", StringComparison.Ordinal)) AndAlso
                               (Mid(B4B, Len(B4B) - 2, 1) Like "[ぁ-んァ-ヴー]") Then
                            Result(i).抽出文字 = "" : Continue For
                        End If

                        ' For the first entry preceded by "$" the marker is removed and the search
                        ' stops. Otherwise the first "、" + entry segment is cut out for each
                        ' entry.
                        For Each B4HW In 抽出辞書
                            If String.IsNullOrEmpty(B4HW) = False Then
                                If (Result(i).抽出文字.Contains("$" & B4HW)) Then
                                    Result(i).抽出文字 = Replace(Result(i).抽出文字, "$" + B4HW, B4HW)
                                    Exit For
                                Else
                                    Dim B4LA As Integer = InStr(1, Result(i).抽出文字, "、" & B4HW)
                                    Dim B4LB As Integer = Len(Result(i).抽出文字)

                                    If B4LA > 0 Then
                                        For i1 = B4LA + 1 To Len(Result(i).抽出文字)
                                            If Mid(Result(i).抽出文字, i1, 1) = "、" Then
                                                B4LB = i1 - 1
                                                Exit For
                                            End If
                                        Next

                                        ' Example: token "部$1、AB2", entry "AB": B4LA = 4, B4LB =
                                        ' 7, B4W = "AB2". The token becomes "部$1" and a new record
                                        ' "AB$2" is appended.
                                        Dim B4W As String = Mid(Result(i).抽出文字, B4LA + 1, B4LB - B4LA)

                                        Dim B4LEFT As String = Left(B4W, Len(B4HW))
                                        Dim B4RIGHT As String = Right(B4W, Len(B4W) - Len(B4HW))
                                        Result(i).抽出文字 = Left(Result(i).抽出文字, B4LA - 1) & Right(Result(i).抽出文字, Len(Result(i).抽出文字) - B4LB)
                                        ' Appended records lie past the loop bound, which VB
                                        ' computes once, so they skip every filter above.
                                        Dim B4UB As Integer = UBound(Result) + 1
                                        ReDim Preserve Result(B4UB)
                                        Result(B4UB).抽出文字 = B4LEFT & "$" & B4RIGHT
                                        Result(B4UB).件数 = 1
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Comparisons use the full-width forms, so a half-width "ABC" in the text
                    ' matches a full-width entry. The reshaped "entry$rest" stores the full-width
                    ' text.
                    If (Left(Result(i).抽出文字, 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]") AndAlso (Result(i).抽出文字.Contains("$") = False) Then
                        CF1 = StrConv(ARY(i - 1), vbWide)
                        CF2 = StrConv(Result(i).抽出文字, vbWide)
                        For Each FA In 抽出辞書
                            ' When the previous raw token is exactly an entry, the pair is rebuilt
                            ' from the untrimmed ARY values into the previous record, and this one
                            ' is blanked.
                            If CF1.Equals(FA, StringComparison.Ordinal) Then
                                Result(i - 1).抽出文字 = ARY(i - 1) & "$" & ARY(i)
                                Result(i).抽出文字 = ""
                                Exit For
                            End If
                            If Left(CF2, Len(FA)).Equals(FA, StringComparison.Ordinal) Then
                                CF3 = Right(CF2, Len(CF2) - Len(FA))
                                If (String.IsNullOrEmpty(CF3) = False) AndAlso
                               (Left(CF3, 1) Like "[Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]") Then
                                    Result(i).抽出文字 = FA & "$" & CF3
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

            Next

            ' Slot 0 is never filled by the loop; blanked records stay in place.
            Return Result

        Catch ex As Exception
            Return Nothing

        End Try

    End Function

End Module
