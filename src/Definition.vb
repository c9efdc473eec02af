' Holds the shared state and fixed text data for a Word add-in that works on Japanese patent,
' design and trademark filings. Mutable fields carry the Word application, document and selection,
' track-changes settings, colour choices and one range per part of a filing, so procedures in
' other modules read and write the same values. Boolean busy flags and ActHook record which
' handler is running, so that events raised by the add-in's own edits can be told apart from user
' actions. Constant character classes and read-only word lists hold the literal text its searches
' use: section headings, particles, connectives and fragments to strip from terms.
Imports System.Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Partial Module Definition
    ''' <summary>
    ''' Perform, マルチ処理 and 画面分割更新 are compile-time constants, so switching one needs a rebuild
    ''' rather than a runtime setting.
    ''' </summary>
    Friend Const Perform = True
    Friend Const マルチ処理 = False
    Friend Const 画面分割更新 = False
    Friend ColorSetting変更あった As Boolean = False
    ''' <summary>
    ''' Created when the module loads, so it is never Nothing and can be filled by name without a
    ''' prior check.
    ''' </summary>
    Friend InitialColor As New Dictionary(Of String, WdColor)
    Friend EmbEnglish As WdColor, EmbNumeric As WdColor, EmbBracket As WdColor, EmbKeyword As WdColor, EmbWarning As WdColor, EmbError As WdColor, EmbSubError As WdColor, ClaimError As WdColor, ClaimWarning As WdColor, ClaimKeyword As WdColor, MagicSelectColor As WdColor
    ''' <summary>
    ''' The Replace colours come in three sets for the same four roles (own frame, own font, other
    ''' frames, other fonts): a plain set and WhiteBack and BlackBack variants.
    ''' </summary>
    Friend ReplaceMyFrame As WdColor, ReplaceMyFont As WdColor, ReplaceOtherFrames As WdColor, ReplaceOtherFonts As WdColor
    Friend WhiteBackReplaceMyFrame As WdColor, WhiteBackReplaceMyFont As WdColor, WhiteBackReplaceOtherFrames As WdColor, WhiteBackReplaceOtherFonts As WdColor
    Friend BlackBackReplaceMyFrame As WdColor, BlackBackReplaceMyFont As WdColor, BlackBackReplaceOtherFrames As WdColor, BlackBackReplaceOtherFonts As WdColor
    'ユーザー定義関数
    Friend Const rColor = "rColor" 'RGB Color
    Friend Const OneDriveFolderPath = "\OneDrive - Example Office"
    Friend TempRevision As Boolean
    Friend Register() As List
    Friend RegisterMaxLength As Integer
    Friend GoMagicReplace As Boolean
    Friend PBActivate As Boolean 'PeriodBarの有効・無効　キータッチでONになる
    Friend Ribbon As Boolean
    Friend objApp As Word.Application
    Friend objDoc As Word.Document
    Friend ActiveDocName As String
    Friend objSelect As Word.Selection
    ''' <summary>
    ''' Holds two pairs of the same two settings, plain and Ex-prefixed, so one pair can keep
    ''' earlier values while the other tracks the current ones.
    ''' </summary>
    Friend trackRevision As Boolean, showRevision As Boolean, ExtrackRevision As Boolean, ExshowRevision As Boolean
    Friend scrollPosition As Integer
    Friend Undo As Word.UndoRecord
    Friend NumberOfClaims As Integer
    Friend RunAssist As Boolean
    ''' <summary>
    ''' The last two entries begin with vbCr, so they match only where the text follows a paragraph
    ''' break, not in mid-line.
    ''' </summary>
    Friend ReadOnly ブロック終了判定文字群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() _
        {"特許願", "実用新案登録願", "意匠願", "商標願", "意見書", "手続補正書", "要約書", "特許請求の範囲", "実用新案登録の範囲", "請求の範囲", vbCr & "（意見", vbCr & "（補正"})
    Friend テンプレート書類名() As Keyword
    Friend 特許文献リスト() As Keyword
    Friend 願書範囲 As 文書範囲
    Friend 明細書範囲 As 文書範囲
    Friend 明細書前段範囲 As 文書範囲
    Friend 実施形態範囲 As 文書範囲
    Friend 課題解決手段範囲 As 文書範囲
    Friend 産業上の利用可能性範囲 As 文書範囲
    Friend 符号の説明範囲 As 文書範囲
    Friend 要約書範囲 As 文書範囲
    Friend 課題範囲 As 文書範囲
    Friend クレーム範囲 As 文書範囲
    Friend 明細書とクレームと要約書範囲 As 文書範囲
    Friend クレーム文字 As String
    Friend FormBack As Byte
    Friend Currng As Word.Range
    Friend 図面文字() As String
    Friend IndexOfDrawings As String
    Friend Position As System.Drawing.Point
    Friend 最終挿入符号 As String '最後に手動(Form)で挿入した符号の記録 最新符号が前なら０の処理ができる
    Friend 最終挿入位置 As Integer
    Friend 前回と同じ As Boolean
    Friend MagicReplaceLoopCounter As Integer
    Friend MagicSelectStartPosition As Integer
    Friend MagicSelectEndPosition As Integer
    Friend RestoreOriginalText As String
    Friend ClaimDeleteCounter As Integer
    Friend ClickSelectionStart As Integer
    Friend ClickSelectionEnd As Integer
    Friend RunForm As Boolean = False
    Friend RunMagicSelect As Boolean = False
    ''' <summary>
    ''' These guard flags all start False and share the pattern described on BusyComp below: set
    ''' while a handler runs, checked to skip the events that its own edits trigger.
    ''' </summary>
    Friend BusyMagicReplace As Boolean = False
    Friend BusyComp As Boolean = False 'Compositionイベントの多重実行を避けるフラグ
    Friend BusyUndo As Boolean = False '[Compositionイベント→Undo→SelectionChangeイベントの実行]の多重実行を避けるフラグ
    Friend BusyBackandForth As Boolean = False
    Friend BusySelectChange As Boolean = False 'SelectionChangeイベントの多重実行を避けるフラグ'一応プログラム冒頭で管理
    Friend BusyNav As Boolean = False 'といかけボックスによって発生した移動成分のSelectionChangeイベントの場合にtrue
    Friend IgnoreWindowselectchange As Boolean = False
    Friend LeftClicked As Boolean = False
    Friend BusyOpenClose As Boolean = False
    Friend SkipDocChange As Boolean = False
    Friend BusyRemoveShading As Boolean = False
    Friend マークボタンChecked As Boolean, 自動保存ボタンChecked As Boolean
    Friend CopyDoc As Document, ResetDoc As Document, TempFullPath As String, RevivalFullPath As String, ClipBoardData As String, クリップボードの文字列の長さ As Integer, マルチマルチ As Integer
    Friend KeyBufferEnable As Boolean = False
    ''' <summary>
    ''' Declared without a size, so it stays Nothing until it is sized; KeyCounter starts at 0 and
    ''' KeyBufferEnable at False.
    ''' </summary>
    Friend KeyBuffer() As Byte
    Friend KeyCounter As Integer = 0
    Friend 自動全角 As Boolean
    Friend 自動半角 As Boolean
    Friend PreArrow As Integer
    ''' <summary>
    ''' Shift_JIS stores full-width characters in two bytes and ASCII in one, so byte counts taken
    ''' with this encoding differ from String.Length for mixed text.
    ''' </summary>
    Friend Encode_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    '変換した文字コード
    Friend 一つ前の選択位置 As Integer
    Friend 選択位置 As Integer
    Friend 一つ前の選択位置を処理する As Boolean
    Friend おすすめ As FormPROおすすめ
    Friend おすすめする As Boolean
    Friend まだ抽選していない As Boolean
    Friend Description As String = "", PreDescriptionThisaddin As String = "", DescriptionThisaddin As String = "", PreDescriptionAssist As String = "", NoRevDescription As String = "", RunAssisted As Boolean = False
    Friend MagicSelectLabel As Form件数
    Friend ShortWindow As Form小ウィンドウ
    Friend LargeWindow As Form大ウィンドウ
    Friend WindowIncrease As Boolean = True
    Friend ActiveWindowHandle As IntPtr
    ''' <summary>
    ''' ActHook holds one of these three values and starts at ActHookNothing (0).
    ''' </summary>
    Friend Const ActHookNothing = 0, ActHookInThisaddin = 1, ActHookInMain = 2
    Friend ActHook As Integer = 0
    Friend objKeyhook As KeyHook
    Friend objMousehook As MouseHook
    Friend objInit As Init
    ''' <summary>
    ''' Every one of these flags defaults to False.
    ''' </summary>
    Friend 管理パラメータ取得中 As Boolean, キーワードリスト取得中 As Boolean, event3 As Boolean, event4 As Boolean, event5 As Boolean, 書類範囲取得中 As Boolean, 図面文字取得中 As Boolean, クレーム範囲取得中 As Boolean, 見出し範囲取得中 As Boolean, eventE As Boolean, eventF As Boolean, eventG As Boolean
    ''' <summary>
    ''' The bracket ranges work by code point, so [一-鶴] covers every ideograph from 一 through 鶴
    ''' inclusive and nothing past 鶴.
    ''' </summary>
    Friend Const 正規ひらがな = "[ぁ-ん]"
    Friend Const 正規漢字 = "[一-鶴]"
    Friend Const 正規かな漢字 = "[ぁ-ん一-鶴]"
    ''' <summary>
    ''' The long-vowel mark ー lies outside the katakana range ァ-ヴ, so it is listed separately.
    ''' </summary>
    Friend Const 正規カナ = "[ァ-ヴー]"
    Friend Const 正規漢字カナ = "[一-鶴ァ-ヴー]"
    ''' <summary>
    ''' Full-width ０-９ and ASCII 0-9 are different code points, so both ranges are listed; the
    ''' classes below do the same for Latin letters and add Greek Α-Ω and α-ω.
    ''' </summary>
    Friend Const 正規漢字カナ数字 = "[一-鶴ァ-ヴ０-９0-9ー]"
    Friend Const 正規漢字カナひらがな = "[一-鶴ァ-ヴぁ-んー]"
    Friend Const 正規漢字カナひらがな括弧 = "[一-鶴ァ-ヴぁ-んー）\)]"
    Friend Const 正規白色着色 = "[一-鶴ァ-ヴぁ-んー、。，]"
    Friend Const 正規漢字カナひらがな英字 = "[一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ωー]"
    Friend Const 正規漢字カナひらがな英字数字 = "[一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]"
    Friend Const 正規漢字カナ英字数字 = "[一-鶴ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー－]"
    Friend Const 正規漢字数字 = "[一-鶴０-９0-9]"
    Friend Const 正規括弧 = "[（）＜＞『』「」［］)(<>]"
    Friend Const 正規カナ英字数字 = "[ァ-ヴＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9ー]"
    Friend Const 正規ギリシャ文字 = "[Α-Ωα-ω]"
    Friend Const 正規連用形名詞化 = "[いきしちひみりぎじえけせねめれげぜ]"
    Friend Const 正規サ変名詞 = "[さしすせそざじずぜぞ]"
    ''' <summary>
    ''' Matches exactly one space, either ASCII or the full-width ideographic space
    ''' ChrW(&amp;H3000S), and captures it as a group.
    ''' </summary>
    Friend Const 正規検索空白 = "([ " & ChrW(&H3000S) & "]{1})"
    ''' <summary>
    ''' Matches a run of one or more full-width digits, letters, slashes, hyphens or periods.
    ''' </summary>
    Friend Const 正規半角変換withFind = "[０-９ａ-ｚＡ-Ｚ／－．]{1,}"
    Friend Const AnyWord = "[一-鶴ァ-ヴぁ-んＡ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"
    Friend Const 正規ので結合 = "[時間中内状外側方部本材そこあめ上下]の"
    Friend Const 半角英数記号 = "[A-Za-z0-9\,\.\'\]\[\)\(]" 'おおかたの文章は恐らく下記文字のみを用いる
    Friend Const 正特殊結合文字 = "[ァ-ヴ部像具法器置体域路材板口]"
    ''' <summary>
    ''' The leading * stands for any run of text, as in Word's wildcard Find, followed by one of the
    ''' listed ending characters and である.
    ''' </summary>
    Friend Const 正である結合 = "*[ァ-ヴ部像具法器置体域路材板口]である"
    Friend Const 正として結合 = "*[ァ-ヴ部像具法器置体域路材板口]として"
    Friend Const 正としての結合 = "*[ァ-ヴ部像具法器置体域路材板口]としての"
    ''' <summary>
    ''' Two characters in sequence: a closing mark, space, tab or break, then a vertical tab or
    ''' carriage return. For example, 。 followed by vbCr matches, but 。 followed by another letter
    ''' does not.
    ''' </summary>
    Friend Const 正規段落末尾前方検索 = "[。>＞)）】」\] " & ChrW(&H3000S) & vbVerticalTab & vbCr & "][" & vbVerticalTab & vbCr & "]"
    Friend Const 正規段落末尾後方検索 = "[。>＞)）】」\]" & vbVerticalTab & vbCr & "]"
    ''' <summary>
    ''' A single whitespace-like character: space, full-width space, vertical tab, carriage return,
    ''' tab or form feed.
    ''' </summary>
    Friend Const 正規クレーム末尾 = "[ " & ChrW(&H3000S) & vbVerticalTab & vbCr & vbTab & vbFormFeed & "]"
    Friend Const 参照符号とくっつけない1字 = "図第"
    ''' <summary>
    ''' Holds three endings separated by @ rather than a list or a bracket class.
    ''' </summary>
    Friend Const 語尾検索 = "である。@であって、@であり、"
    ''' <summary>
    ''' A plain string, not a bracket class; the next constant wraps the same characters in brackets
    ''' and adds letter and digit ranges.
    ''' </summary>
    Friend Const 切断1字逆検索 = vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。" & ChrW(&H3000S) & "】■"
    Friend Const 正規切断1字逆検索英字数字 = "[" & vbCr & "てにをとただではがぐらびするなたういくつむやへも記該、。" & ChrW(&H3000S) & "】■Ａ-Ｚａ-ｚA-Za-zΑ-Ωα-ω０-９0-9]"
    Friend Const 超切断1字逆検索 = vbCr & ChrW(&H3000S) & "記該、。】【"
    Friend Const 切断1字順検索 = "にへをとではがだ、■（("
    ''' <summary>
    ''' Two-character items run together with no separator, for example の前, ごと, から, まで, and so on
    ''' through 前記 (20 characters, 10 items).
    ''' </summary>
    Friend Const 切断2字順検索 = "の前ごとからまでよりするしてさせのう前記"
    Friend Const 区切り助詞 = "よとにへをではがだ、の■"
    Friend Const いらない右1字 = "外内中上下毎時以用側等の"
    Friend Const いらない右2字 = "近傍付近の外の内の他の中以下以上未満以外以内内側外側周り回り含む寄りの間上側下側右側左側上方下方右方左方内部外部乃至同士"
    ''' <summary>
    ''' Prefixes run together with no separator and of different lengths, such as 各々の (3), 第１の (3)
    ''' and 他の (2), so the string cannot be split at a fixed width.
    ''' </summary>
    Friend Const 接頭語リスト = "各々の第１の第２の第３の第４の第５の第６の第７の第８の第９の複数の所定の第一の第二の第三の第四の第五の第六の第七の第八の第九の他の"

    ''' <summary>
    ''' Array.AsReadOnly wraps the array, so callers can read and enumerate these lists but any
    ''' attempt to set an element throws NotSupportedException.
    ''' </summary>
    Friend ReadOnly 部分一致で削除する文字群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"変形例", "実施形態", "実施の形態", "本考案の", "本発明の", "請求項", "超え", "越え", "左右２つ", "左右２個", "個の", "つの", "左右の", "両側の", "同様の", "一対の", "係る", "場合の", "方向の", "前の", "後の", "ないし", "それぞれ", "れる", "ＤＤ日", "ＭＭ月", "ＹＹＹＹ年", "特表", "乃至", "元年", "当たり", "場合", "各", "結ぶ", "繋ぐ", "反対の", "いて", "にて", "って", "じて", "えた", "えて", "した", "しい", "して", "する", "れた", "れて", "れる", "がる", "げる", "から", "まで", "すでに", "につき", "あたり", "当たり", "同じ", "所定電位の", "略", "含む", "とき", "予め", "１対$１", "１対$１", "その後", "或いは", "行う", "示す", "めの", "Ｈレベル", "Ｌレベル", "出願", "意見書"})

    Friend ReadOnly 符号の前にあったとき完全一致で削除する文字群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"請求項", "変形例", "文献", "引例", "実施形態", "実施の形態", "約", "横", "縦", "疑似的", "速度", "高度", "硬度", "角度", "加速度", "引用商標", "民集", "符号", "実用新案", "実案", "実登", "特許", "実開平", "特開平", "特開", "審査基準", "審査便覧", "左右", "上下", "前後", "昭和", "大正", "平成", "令和", "引用文献", "引用特許", "特許文献", "非特許文献", "国際出願番号", "国際出願", "最高裁昭和", "引用意匠", "構成要件", "特表", "特願", "実願", "意願", "商願", "例", "以下", "分析", "理由", "ＩＰＸ", "構成"})

    Friend ReadOnly 抽出辞書 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"学習済みモデル", "増やし目領域", "減らし目領域", "指の腹領域", "コ字", "コの字状溝", "吊りワイヤ", "学習済みモデル", "押込みロッド", "ＤⅠＰスイッチ", "ＤＡ変換器", "ＡＤ変換器", "Ｄ／Ａ変換器", "Ａ／Ｄ変換器", "Ｄ／Ａコンバータ", "Ａ／Ｄコンバータ", "断面Ｕ字", "お知らせタブ", "お知らせバー", "お知らせボタン", "月ボタン", "戻るボタン", "進むボタン", "かご"})

    Friend ReadOnly 先頭の削除する文字 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"図示例の", "実施例の", "実施形態の", "本発明の", "月分の", "表示される", "例えば", "その", "ＯＮ状態の", "ＯＦＦ状態の", "他部の", "一部の", "全部の", "各色の", "少なくとも一つの", "以下となる", "に記載の", "記載の", "略", "化", "含む", "とき", "応じた", "予め", "一対の", "１対$１", "その後", "或いは", "有する", "行う", "対する", "示す", "めの", "の", "該", "各", "関わらず"})

    Friend ReadOnly 末尾の削除する文字 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"の少なく", "少なく", "のいずれか", "いずれか", "の１つ", "の一つ", "の各々", "のいずれか一方", "のいずれか他方"})

    Friend ReadOnly 接続詞群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"しかし", "また", "そこで", "ここで", "すなわち", "ただし", "なお", "続いて", "まず", "次に", "さらに", "更に", "即ち", "但し", "尚", "具体的には", "より具体的には", "その結果", "例えば", "たとえば", "逆に", "一方", "その後", "したがって", "従って", "上述のように", "上述したように", "以上のように", "特に", "さらになお", "図は", "図では", "このとき", "図においては", "図において", "図の場合", "図に示すように", "この場合", "その場合", "。", "ここでは", "よって", "図に戻り", "そして", "ところで", "そのため", "はじめに", "は", "では", "図と図は"})

    ''' <summary>
    ''' Each entry here is exactly one character.
    ''' </summary>
    Friend ReadOnly 一文字削除 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"略", "化", "第", "の"})

    Friend ReadOnly 削除する請求項文字 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"請求項"})

    ''' <summary>
    ''' The heading lists mix bracketed Japanese headings with English prefixes such as What is cl
    ''' and DETAILED DESCRIPTION, and each value is a prefix rather than a full heading.
    ''' </summary>
    Friend ReadOnly クレーム先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【書類名】請求の範囲", "【書類名】特許請求の範囲", "【請求の範囲】", "【特許請求の範囲】", "What is cl", "【書類名】実用新案登録請求の範囲"})

    Friend ReadOnly 実施形態先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【発明を実施する", "【発明の実施", "DETAILED DESCRIPTION", "【考案を実施する"})

    Friend ReadOnly 明細書先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【書類名】明細書"})

    Friend ReadOnly 課題を解決するための手段先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【課題を解決"})

    Friend ReadOnly 産業上の利用可能性先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【産業上の利用可能性】"})

    Friend ReadOnly 符号の説明先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【符号の説明】"})

    Friend ReadOnly 課題先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【課題】"})

    Friend ReadOnly 要約書先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【書類名】要約書"})

    Friend ReadOnly 願書先頭群 As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = Array.AsReadOnly(New String() {"【書類名】特許願", "【書類名】実用新案登録願"})

    ''' <summary>
    ''' A single ending character, which may also be a carriage return.
    ''' </summary>
    Friend Const 正規末尾識別文字 = "[るむただういな、" & vbCr & "]"
    Friend Const 左側で分離させる文字 = "[記該各略第至]"
    Friend Const 一般名称 = "回路@Ｌレベル@Ｈレベル@装置@波長@画像"
    Friend 末尾の削除する文字withSquare() As String '当初Arrayだが起動時に後方末尾削減文字群を足す
    ''' <summary>
    ''' The same characters as 正規サ変名詞, but as a plain string without brackets.
    ''' </summary>
    Friend Const サ行変格名詞 = "さしすせそざじずぜぞ"
    Friend Const 正規修飾句結合名詞の右1字 = "[部]"
    Friend Const 明細書先頭 = "【書類名】明細書"
    Friend Const キーワード分割文字 = "てにをはの"
    ''' <summary>
    ''' 全角変換 and 仮記号削除 are fixed at True at compile time.
    ''' </summary>
    Friend Const 全角変換 = True
    Friend Const 仮記号削除 = True
    Friend Const オートコレクト保留字数 = 4
    Friend Const UpperLimitWord = 100       'マジック選択する単語数の上限
End Module
