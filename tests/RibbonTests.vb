' The ribbon commands, clicked through the host on specification documents.
' Controls of the PRO layout are clicked in a second start with the same HOME (the first start
' turns assist on); controls that only the admin layout shows begin behind the licence check
' (behind=NAME, in the tests' own start BehindTheCheck, raises their Click).
Imports System.IO
Imports System.Text

''' <summary>
''' Runs of one HostRun share its HOME and so its settings, while a new HostRun starts empty;
''' documents are written into that HostRun's Work folder.
''' </summary>
Public Class RibbonTests

    ''' <summary>
    ''' Each element becomes one paragraph, and the trailing vbLf ends the last one. Tests build
    ''' their documents from this text with Replace, so the offsets in select= and click-at= depend
    ''' on its exact characters.
    ''' </summary>
    Private Shared ReadOnly Spec As String = String.Join(vbLf,
        "【発明の名称】搬送装置", "【技術分野】", "【０００１】", "本発明は、物品を搬送する搬送装置に関する。",
        "【発明を実施するための形態】", "【０００２】",
        "搬送装置１は、本体１０と、駆動モータ２０と、ベルト３０とを備える。本体１０は、フレーム１１を有する。駆動モータ２０は、ベルト３０を駆動する。ローラは、ベルトを支持する。",
        "【符号の説明】", "【０００３】", "１　搬送装置", "１０　本体", "２０　駆動モータ", "３０　ベルト") & vbLf

    ''' <summary>Writes a document (a paragraph a line) into the run's folder.</summary>
    Private Shared Function Write(h As HostRun, name As String, text As String) As String
        Dim p = Path.Combine(h.Work, name)
        ' UTF8Encoding(False) writes no byte order mark, so the file begins directly with the
        ' document's first character.
        File.WriteAllText(p, text, New UTF8Encoding(False))
        Return p
    End Function

    ''' <summary>A run whose first start turned assist on, so the next start has the PRO layout.</summary>
    Private Shared Function Pro(h As HostRun, name As String, text As String) As String
        Dim d = Write(h, name, text)
        ' The output of this run is discarded; only the settings it leaves under h.Home matter, so
        ' later runs must use the same HostRun to get the PRO layout.
        h.Run(d, "click=アシストボタン2")
        Return d
    End Function

    Private Shared Function Lines(out As String) As String()
        ' Carriage returns are dropped before splitting on line feeds, so CRLF and LF output give
        ' the same lines; an empty string gives one empty line.
        Return out.Replace(vbCr, "").Split(vbLf(0))
    End Function

    ''' <summary>The printed paragraphs (without their formatting runs) of the state printed last.</summary>
    Private Shared Function Text(out As String) As String
        ' LastIndexOf picks the final state when a run printed several; without a "== documents
        ' ==" marker, i is -1 and Substring throws.
        Dim i = out.LastIndexOf("== documents ==")
        ' Paragraphs are printed with a two-space indent and their formatting runs with four, so
        ' the second test drops the runs; an empty paragraph still passes as "  ".
        Return String.Join(vbLf, Lines(out.Substring(i)).Where(Function(l) l.StartsWith("  ") AndAlso Not l.StartsWith("    ")))
    End Function

    Private Shared Function Desktop(h As HostRun, name As String) As String
        ' The Desktop is looked for under this run's HOME, because HostRun sets HOME for the host
        ' process.
        Return Path.Combine(h.Home, "Desktop", name)
    End Function

    ' ---- C. toggles and one-time conversions ----

    <Fact>
    Public Sub AutoWidthConvertsWholeDocumentThenKeepsConvertingTyping()
        Dim h As New HostRun()
        Dim d = Write(h, "w.doc", Spec.Replace("フレーム１１を", "フレーム１１とabc12を"))
        ' click-at=160 places the caret where the typed xy1。 shows up, right after ベルトを支持する。, so
        ' the second assertion checks conversion of typing, not of the whole-document pass.
        Dim out = h.Run(d, "click=アシストボタン2", "click=自動全角ボタン", "click-at=160", "type=xy1。", "key=Enter")
        Assert.Contains("フレーム１１とａｂｃ１２を有する", out)
        Assert.Contains("ベルトを支持する。ｘｙ１。", out)
        Assert.Contains("自動全角ボタン [x]", out)
    End Sub

    <Fact>
    Public Sub AutoWidthConvertsSelectionOnlyAndTogglesAreExclusive()
        Dim h As New HostRun()
        Dim d = Write(h, "w.doc", Spec.Replace("フレーム１１を", "フレーム１１とabc12を").Replace("物品を", "物品xyzを"))
        ' abc12 (119-124) is selected; xyz outside the selection keeps its half width.
        Dim out = h.Run(d, "click=アシストボタン2", "select=119-124", "click=自動全角ボタン", "print", "click=自動半角ボタン")
        ' Cutting before the last "== ribbon ==" keeps only the state printed by "print", before
        ' 自動半角ボタン is clicked.
        Dim first = out.Substring(0, out.LastIndexOf("== ribbon =="))
        Assert.Contains("フレーム１１とａｂｃ１２を", Text(first))
        Assert.Contains("物品xyzを", Text(first))
        Assert.Contains("自動全角ボタン [x]", first)
        ' After 自動半角ボタン is clicked, 自動全角ボタン is printed cleared, which is the exclusivity being
        ' tested.
        Assert.Contains("自動全角ボタン [ ] ""全角""" & vbLf & "    自動半角ボタン [x]", out.Replace(vbCr, ""))
        ' Off: a second click clears the toggle.
        out = New HostRun().Run(d, "click=アシストボタン2", "click=自動半角ボタン", "click=自動半角ボタン")
        Assert.Contains("自動半角ボタン [ ]", out)
    End Sub

    <Fact>
    Public Sub AutoHalfWidthConvertsTheSelectionOnly()
        Dim h As New HostRun()
        ' ＡＢＣ１２ (116-121) is selected; the full-width signs before and after it stay.
        Dim d = Write(h, "w.doc", Spec.Replace("フレーム１１を", "フレーム１１とＡＢＣ１２を"))
        Dim out = h.Run(d, "click=アシストボタン2", "select=116-121", "click=自動半角ボタン")
        Assert.Contains("搬送装置１は、本体１０と、駆動モータ２０と、ベルト３０とを備える。本体１０は、フレーム１１とABC12を有する。駆動モータ２０は", Text(out))
    End Sub

    <Fact>
    Public Sub OneTimeConversionBehindTheCheck()
        Dim h As New HostRun()
        Dim d = Write(h, "w.doc", Spec.Replace("フレーム１１を", "フレーム１１とabc12を"))
        ' No second start is needed: behind= raises the Click directly, although the control stays
        ' hidden.
        Dim out = h.Run(d, "click=アシストボタン2", "behind=半角英数ボタン")
        Assert.Contains("搬送装置1は、本体10と、駆動モータ20と、ベルト30とを備える。本体10は、フレーム11とabc12を", Text(out))
        ' The full-width signs expected next show that the first run's half-width conversion did
        ' not reach the file.
        out = New HostRun().Run(d, "select=116-121", "behind=全角ボタン")
        Assert.Contains("フレーム１１とａｂｃ１２を有する", Text(out))
        ' Without behind=, the host refuses the click on the hidden control.
        Assert.Contains("[host] refused: 全角ボタン is hidden", h.Run(d, "click=全角ボタン"))
    End Sub

    <Fact>
    Public Sub ParagraphPackingRemovesTheEmptyParagraph()
        Dim h As New HostRun()
        Dim d = Pro(h, "d.doc", Spec.Replace("に関する。" & vbLf, "に関する。" & vbLf & vbLf))
        ' Before packing, the empty paragraph prints as a bare two-space line.
        Assert.Contains("に関する。" & vbLf & "  " & vbLf, Text(h.Run(d)))
        Dim out = h.Run(d, "click=重複改行削除ボタン")
        Assert.Contains("に関する。" & vbLf & "  【発明を実施するための形態】", Text(out))
        Assert.Contains("重複改行削除ボタン [x]", out)
    End Sub

    ' ---- D. ribbon commands ----

    ''' <summary>Signs in half-width digits.</summary>
    Private Shared Function HalfWidthDigits(text As String) As String
        ' Full-width digits sit at a fixed distance of &HFEE0 from ASCII in Unicode: '１' (U+FF11)
        ' minus &HFEE0 gives U+0031 '1'. Every other character is kept.
        Return String.Concat(text.Select(Function(c) If(c >= "０"c AndAlso c <= "９"c, ChrW(AscW(c) - &HFEE0), c)))
    End Function

    <Fact>
    Public Sub SignTableInEachLayout()
        Dim h As New HostRun()
        ' Sign 12 now names two elements (本体 and 蓋), and 本体 carries two signs (10、12). This lets
        ' each layout show how it treats a sign shared by different names.
        Dim d = Pro(h, "s.doc", HalfWidthDigits(Spec).Replace("本体10は、フレーム11を有する。", "本体10、12は、フレーム11を有する。本体10、12は、蓋12を有する。蓋12は開く。"))
        ' 縦分解型 (the default): one sign a line, the two lines sharing sign 12 marked red.
        Dim out = h.Run(d, "click-at=0", "click=符号一覧ボタン")
        Assert.StartsWith("  【符号の説明】" & vbLf & "  1･･･搬送装置" & vbLf & "  10･･･本体" & vbLf & "  11･･･フレーム" & vbLf & "  12･･･本体" & vbLf & "  12･･･蓋" & vbLf & "  20･･･駆動モータ" & vbLf & "  30･･･ベルト", Text(out))
        Assert.Contains("  12･･･本体" & vbLf & "    [35-43) color=wdColorRed", out.Replace(vbCr, ""))
        Assert.Contains("  12･･･蓋" & vbLf & "    [43-50) color=wdColorRed", out.Replace(vbCr, ""))
        ' The layout buttons are clicked in the same run as the table command, and 縦型 merges the
        ' signs of one name into a single line, 10、12･･･本体.
        out = h.Run(d, "click=縦型ボタン", "click-at=0", "click=符号一覧ボタン")
        Assert.StartsWith("  【符号の説明】" & vbLf & "  1･･･搬送装置" & vbLf & "  10、12･･･本体" & vbLf & "  11･･･フレーム" & vbLf & "  12･･･蓋", Text(out))
        Assert.Contains("縦分解型ボタン [ ] ""縦分解型""" & vbLf & "    縦型ボタン [x]", out.Replace(vbCr, ""))
        out = h.Run(d, "click=横型ボタン", "click-at=0", "click=符号一覧ボタン")
        ' 横型 joins all pairs with 、 into one paragraph and follows it with an empty one.
        Assert.StartsWith("  【符号の説明】" & vbLf & "  1･･･搬送装置、10、12･･･本体、11･･･フレーム、12･･･蓋、20･･･駆動モータ、30･･･ベルト" & vbLf & "  " & vbLf, Text(out))
        out = h.Run(d, "click=符号のみボタン", "click-at=0", "click=符号一覧ボタン")
        ' 符号のみ writes the signs alone, still one a line and with 12 twice, directly followed by
        ' the document's own first paragraph.
        Assert.StartsWith("  【符号の説明】" & vbLf & "  1" & vbLf & "  10" & vbLf & "  11" & vbLf & "  12" & vbLf & "  12" & vbLf & "  20" & vbLf & "  30" & vbLf & "  【発明の名称】", Text(out))
    End Sub

    <Fact>
    Public Sub SignTableWithFullWidthSigns()
        Dim h As New HostRun()
        Dim d = Pro(h, "f.doc", Spec.Replace("本体１０は、フレーム１１を有する。", "本体１０、１２は、フレーム１１を有する。蓋１２は開く。"))
        Dim out = h.Run(d, "click-at=0", "click=符号一覧ボタン").Replace(vbCr, "")
        Assert.StartsWith("  【符号の説明】" & vbLf & "  １･･･搬送装置" & vbLf & "  １０･･･本体" & vbLf & "  １１･･･フレーム" & vbLf & "  １２･･･本体", Text(out))
        ' The red runs sit at the same offsets as in the half-width test, because １２ and 12 are
        ' both two characters.
        Assert.Contains("  １２･･･本体" & vbLf & "    [35-43) color=wdColorRed", out)
        Assert.Contains("  １２･･･蓋" & vbLf & "    [43-50) color=wdColorRed", out)
    End Sub

    <Fact>
    Public Sub BackForwardAndAddSignOnKeywordsWithoutSign()
        Dim h As New HostRun()
        ' ベルト appears twice without its sign ３０: 125-128 and 159-162.
        Dim d = Write(h, "k.doc", Spec.Replace("フレーム１１を有する。", "フレーム１１を有する。プーリは、ベルトを支持する。"))
        Dim out = h.Run(d, "click=アシストボタン2", "click-at=0", "click=進むボタン", "print", "click=進むボタン", "print", "click=戻るボタン")
        ' Each "view:" line reports a selection; the first three belong to the two "print" actions
        ' and the final state.
        Dim sel = Lines(out).Where(Function(l) l.StartsWith("view:")).Select(Function(l) l.Substring(l.IndexOf("selection"))).ToList()
        ' Each 進む stops with an empty selection at the end of the next ベルト without a sign; 戻る
        ' returns to the first one.
        Assert.Equal({"selection [128-128)", "selection [162-162)", "selection [128-128)"}, sel.Take(3))
        ' This run has no アシストボタン2 click; the assist setting comes from the first run through the
        ' shared HOME. The shortcut keys reach the same commands as the buttons.
        out = h.Run(d, "click-at=170", "key=Shift+Alt+J", "print", "click-at=0", "key=Shift+Alt+K", "key=Shift+Alt+L")
        Assert.Contains("selection [162-162)", out)
        Assert.Contains("プーリは、ベルト３０を支持する。", Text(out))
        ' 符号付与 adds ３０ only at the keyword 進む reached, so the ベルト after ローラ keeps no sign.
        out = h.Run(d, "click-at=0", "click=進むボタン", "click=符号付与ボタン")
        Assert.Contains("プーリは、ベルト３０を支持する。駆動モータ２０は、ベルト３０を駆動する。ローラは、ベルトを支持する。", Text(out))
    End Sub

    <Fact>
    Public Sub ParagraphNumbersPresentAreRemoved()
        Dim h As New HostRun()
        ' Every 【０００n】 paragraph is removed, so 【技術分野】 is followed directly by the text.
        Dim out = h.Run(Write(h, "n.doc", Spec), "click=アシストボタン2", "click=段落番号ボタン")
        Assert.DoesNotContain("【０００", Text(out))
        Assert.Contains("  【技術分野】" & vbLf & "  本発明は", Text(out))
    End Sub

    <Fact>
    Public Sub BackgroundLayoutHeaderFooterAndWindows()
        Dim h As New HostRun()
        Dim d = Pro(h, "v.doc", Spec)
        ' Pro made this the second start, so these PRO-layout buttons are shown and can be
        ' clicked.
        Dim out = h.Run(d, "click=ヘッダーフッターボタン", "click=背景色ボタン", "click=レイアウトボタン", "click=ウィンド分割ボタン").Replace(vbCr, "")
        Assert.Contains("header (primary, wdAlignParagraphLeft):" & vbLf & "  " & d, out)
        Assert.Contains("footer (primary, wdAlignParagraphCenter):" & vbLf & "  1/1", out)
        Assert.Contains("background: fill wdColorWhite", out)
        Assert.Contains("page setup: wdOrientLandscape, text wdTextOrientationVerticalFarEast", out)
        Assert.Contains("windows: 2 (wdTiled)", out)
        ' A second click switches back; the fourth window is the last one.
        out = h.Run(d, "click=背景色ボタン", "click=背景色ボタン", "click=レイアウトボタン", "click=レイアウトボタン",
                    "click=ウィンド分割ボタン", "click=ウィンド分割ボタン", "click=ウィンド分割ボタン", "click=ウィンド分割ボタン")
        Assert.Contains("background: fill wdColorBlack", out)
        Assert.Contains("page setup: wdOrientPortrait, text wdTextOrientationHorizontal", out)
        Assert.Contains("windows: 3 (wdTiled)", out)
    End Sub

    <Fact>
    Public Sub TemplatesBehindTheCheckUseAttorneySettings()
        Dim h As New HostRun()
        ' A document of one empty paragraph, so the text printed afterwards is the template alone.
        Dim d = Write(h, "t.doc", vbLf)
        Dim out = Text(h.Run(d, "behind=特許明細書ボタン"))
        Assert.StartsWith("  【書類名】明細書" & vbLf & "  【発明の名称】" & vbLf & "  【技術分野】" & vbLf & "  　本発明は、■に関する。", out)
        Assert.Contains("  【符号の説明】" & vbLf & "  ⇟【書類名】特許請求の範囲" & vbLf & "  【請求項１】" & vbLf & "  ⇟【書類名】要約書", out)
        ' Without attorney settings the fields stay ■ and no phone or payment line is written.
        out = Text(h.Run(d, "behind=特許願書ボタン"))
        Assert.Contains("  【代理人】" & vbLf & "  　　【識別番号】　　　　■" & vbLf & "  　　【弁理士】" & vbLf & "  　　【氏名又は名称】　　■" & vbLf & "  【手数料の表示】" & vbLf & "  　　【納付金額】　　　　１４０００", out)
        ' Writing values.xml in the Mono registry folder under HOME sets the attorney values (Id,
        ' Name, Tel, Payment, BankNumber) that the next run reads, as the following assertion
        ' shows.
        Dim reg = Path.Combine(h.Home, ".mono", "registry", "CurrentUser", "software", "vb and vba program settings", "editor", "attorney")
        Directory.CreateDirectory(reg)
        File.WriteAllText(Path.Combine(reg, "values.xml"), "<values><value name=""Id"" type=""string"">123456789</value><value name=""Name"" type=""string"">特許　太郎</value>" &
            "<value name=""Tel"" type=""string"">03-1234-5678</value><value name=""Payment"" type=""string"">Bank</value><value name=""BankNumber"" type=""string"">0001234</value></values>")
        out = Text(h.Run(d, "behind=特許願書ボタン"))
        Assert.Contains("  　　【識別番号】　　　　123456789" & vbLf & "  　　【弁理士】" & vbLf & "  　　【氏名又は名称】　　特許　太郎" & vbLf & "  　　【電話番号】　　　　03-1234-5678" & vbLf & "  【手数料の表示】" & vbLf & "  　　【振替番号】　　　　0001234", out)
        ' Replacing the file keeps only Payment=CreditCard, so the other fields fall back to ■.
        File.WriteAllText(Path.Combine(reg, "values.xml"), "<values><value name=""Payment"" type=""string"">CreditCard</value></values>")
        ' Although 実案願書 runs first, the printed text starts with the 明細書 template.
        out = Text(h.Run(d, "behind=実案願書ボタン", "behind=実案明細書ボタン"))
        Assert.StartsWith("  【書類名】明細書" & vbLf & "  【考案の名称】", out)
        Assert.Contains("  【書類名】　　　　　　　実用新案登録願", out)
        Assert.Contains("  【手数料の表示】" & vbLf & "  　　【指定立替納付】" & vbLf & "  　　【納付金額】　　　　■２３０００", out)
    End Sub

    <Fact>
    Public Sub AttributeClearRecreatesAndSavesTheDocument()
        Dim h As New HostRun()
        Dim d = Write(h, "a.doc", Spec)
        Dim out = h.Run(d, "behind=属性クリアボタン")
        Assert.Contains("[dialog] WordAddIn1: 総編集時間等の属性情報の削除が完了しました。", out)
        ' A zip-based file starts with "PK", so a first byte of 'P' shows the document was saved
        ' in that format rather than as the plain text Write produced.
        Assert.Equal(AscW("P"c), File.ReadAllBytes(d)(0))
        Assert.Contains("ローラは、ベルトを支持する。", Text(h.Run(d)))
    End Sub

    <Fact>
    Public Sub AutoSaveBacksUpTypingAndRevivalOpensTheBackup()
        Dim h As New HostRun()
        Dim d = Write(h, "b.doc", Spec)
        Dim tmp = Environment.GetEnvironmentVariable("TMPDIR")
        ' ProcessStartInfo copies the current environment, so the host's temporary files land
        ' under this run's HOME; the previous value is restored in Finally.
        Environment.SetEnvironmentVariable("TMPDIR", h.Home)
        Try
            Dim out = h.Run(d, "click=アシストボタン2", "behind=自動保存ボタン", "click-at=154", "type=終わり。", "key=Enter", "behind=復活ボタン")
            Assert.True(File.Exists(Desktop(h, "PatentBoothRestoredDocument.docx")))
            Dim revived = out.Substring(out.IndexOf("-- " & Desktop(h, "PatentBoothRestoredDocument.docx") & " (active)"))
            Assert.Contains("ベルトを支持する。終わり。", revived)
            ' Never on: nothing is backed up, and 復活 says so.
            Dim h2 As New HostRun()
            ' Each HostRun gets its own TMPDIR, so a backup left by h cannot be found by h2's 復活.
            Environment.SetEnvironmentVariable("TMPDIR", h2.Home)
            out = h2.Run(Write(h2, "b.doc", Spec), "click=アシストボタン2", "click-at=154", "type=終わり。", "key=Enter", "behind=復活ボタン")
            Assert.Contains("[dialog] WordAddIn1: バックアップファイルが保存されていません", out)
            ' Revived right after 自動保存 is turned on: the backup holds the document, not an empty one.
            Dim h3 As New HostRun()
            Environment.SetEnvironmentVariable("TMPDIR", h3.Home)
            out = h3.Run(Write(h3, "b.doc", Spec), "click=アシストボタン2", "behind=自動保存ボタン", "behind=復活ボタン")
            Assert.Contains("ベルトを支持する。", out.Substring(out.IndexOf("-- " & Desktop(h3, "PatentBoothRestoredDocument.docx") & " (active)")))
        Finally
            Environment.SetEnvironmentVariable("TMPDIR", tmp)
        End Try
    End Sub

    <Fact>
    Public Sub FilingCopyGoesToTheDesktopUnderAFreeName()
        Dim h As New HostRun()
        ' Saving twice in one run makes the second save find ForUpload.htm taken and write
        ' ForUpload(1).htm, which then becomes the active document.
        Dim out = h.Run(Write(h, "u.doc", Spec), "behind=出願ファイル保存ボタン", "behind=出願ファイル保存ボタン")
        Dim html = File.ReadAllText(Desktop(h, "ForUpload.htm"), Encoding.GetEncoding("Shift_JIS"))
        Assert.Contains("<p class=MsoNormal>【発明の名称】搬送装置</p>", html)
        Assert.True(File.Exists(Desktop(h, "ForUpload(1).htm")))
        Assert.Contains("-- " & Desktop(h, "ForUpload(1).htm") & " (active)", out)
        Assert.Contains("view: wdPrintView", out)
    End Sub

    <Fact>
    Public Sub AcceptAllAndUnderlineFromRevisions()
        Dim h As New HostRun()
        Dim d = Write(h, "r.doc", Spec)
        ' 、物 (30-32) deleted and 新 typed under track changes, a comment on 40-42; then 本体１０と、 deleted after 新.
        Dim out = h.Run(d, "click=アシストボタン2", "track=on", "select=30-32", "key=Delete", "select=40-42", "comment=要確認", "behind=全文承諾ボタン")
        Assert.Contains("  本発明は品を搬送する", Text(out))
        ' A tracked deletion prints as "size=12 del" (see the last assertion below), so its
        ' absence means the deletion was accepted.
        Assert.DoesNotContain("size=12 del", out)
        Assert.DoesNotContain("comment [", out)
        out = New HostRun().Run(d, "click=アシストボタン2", "track=on", "select=30-32", "key=Delete", "click-at=60", "type=新", "select=78-84", "key=Delete", "behind=変更履歴から下線ボタン").Replace(vbCr, "")
        ' 変更履歴から下線 opens a new document, 文書1, with the changes applied; the source document before
        ' it keeps its tracked deletion.
        Dim copy = out.Substring(out.IndexOf("-- 文書1"))
        Assert.Contains("  本発明は品を搬送する搬送装置に関する。" & vbLf & "    [26-29) size=12" & vbLf & "    [29-31) underline=wdUnderlineSingle", copy)
        Assert.Contains("  【発明を実施するための形新態】" & vbLf & "    [46-58) size=12" & vbLf & "    [58-59) underline=wdUnderlineSingle", copy)
        Assert.Contains("  搬送装置１は、駆動モータ２０と、ベルト３０とを備える。", copy)
        Assert.Contains("    [75-76) underline=wdUnderlineSingle size=12" & vbLf & "    [76-77) color=wdColorRose underline=wdUnderlineSingle", copy)
        Assert.Contains("    [30-32) size=12 del", out.Substring(0, out.IndexOf("-- 文書1")))
        ' A deletion at the start of the document: the character after it is underlined.
        out = New HostRun().Run(d, "click=アシストボタン2", "track=on", "select=0-1", "key=Delete", "behind=変更履歴から下線ボタン").Replace(vbCr, "")
        ' The copy has track changes off.
        Assert.Contains("-- 文書1" & vbLf & "document 文書1 (modified), track changes off" & vbLf & "  発明の名称】搬送装置" & vbLf & "    [0-1) underline=wdUnderlineSingle", out)
    End Sub

    <Fact>
    Public Sub ClearFormattingRemovesTheColours()
        Dim h As New HostRun()
        Dim d = Write(h, "c.doc", Spec)
        Assert.Contains("color=", h.Run(d, "click=アシストボタン2"))
        Dim out = h.Run(d, "behind=書式クリアボタン")
        Dim doc = out.Substring(out.LastIndexOf("== documents =="))
        Assert.DoesNotContain("color=", doc)
        ' After clearing, the long paragraph is one size=12 run with no colour.
        Assert.Contains("    [70-155) size=12", doc)
    End Sub

    <Fact>
    Public Sub PatentAndDesignFilesWithTheDrawingsPicked()
        Dim h As New HostRun()
        Dim d = Write(h, "p.doc", "【書類名】明細書" & vbLf & Spec.Replace("【発明を実施するための形態】",
            "【図面の簡単な説明】" & vbLf & "　　【図１】搬送装置の斜視図である。" & vbLf & "　　【図２】搬送装置の側面図である。" & vbLf & "【発明を実施するための形態】"))
        For Each n In {"図1.png", "図2.png"}
            ' Empty image files are enough, since the assertions check only their names in IMG
            ' SRC.
            File.WriteAllBytes(Path.Combine(h.Work, n), {})
        Next
        Dim fig = Function(n As String) Path.Combine(h.Work, n)
        ' files= lists 図2.png first, yet the HTML pairs 【図１】 with 図1.png.
        Dim out = h.Run(d, "behind=特許出願ファイル出力ボタン", "files=" & fig("図2.png") & ";" & fig("図1.png"))
        Assert.Contains("[dialog] WordAddIn1: 出願ソフト読み込み用ファイルを作成しました", out)
        Dim html = File.ReadAllText(Path.Combine(h.Work, "PatentApplication.htm"), Encoding.GetEncoding("Shift_JIS"))
        Assert.Contains("<p class=MsoNormal>【発明の名称】搬送装置</p>", html)
        Assert.Contains("【書類名】図面<br>" & vbCr & "【図１】<br>" & vbCr & "<IMG SRC=""図1.png"" ><br>" & vbCr & "【図２】<br>" & vbCr & "<IMG SRC=""図2.png"" ><br>", html)
        ' One image for two 【図n】 lines gives the count-mismatch dialog.
        out = h.Run(d, "behind=特許出願ファイル出力ボタン", "files=" & fig("図1.png"))
        Assert.Contains("[dialog] WordAddIn1: 図面の画像ファイルの数と明細書の図面の数が一致しません。", out)
        ' This document has no figure list and no files= action, so no figure numbers are found.
        out = h.Run(Write(h, "q.doc", Spec), "behind=特許出願ファイル出力ボタン")
        Assert.Contains("[dialog] WordAddIn1: 【図面の説明】から図番を取得できませんでした。", out)
        ' A design document names its views (【正面図】, 【背面図】) after 【書類名】図面, and the images are
        ' matched to them in files= order.
        Dim g = Write(h, "g.doc", "【書類名】意匠登録願" & vbLf & "【意匠に係る物品】椅子" & vbLf & "【書類名】図面" & vbLf & "【正面図】" & vbLf & "【背面図】" & vbLf)
        out = h.Run(g, "behind=意匠出願ファイル出力ボタン", "files=" & fig("図1.png") & ";" & fig("図2.png"))
        html = File.ReadAllText(Path.Combine(h.Work, "DesignApplication.htm"), Encoding.GetEncoding("Shift_JIS"))
        Assert.Contains("【正面図】<br>" & vbCr & "<IMG SRC=""図1.png"" ><br>" & vbCr & "【背面図】<br>" & vbCr & "<IMG SRC=""図2.png"" ><br>", html)
        out = h.Run(g, "behind=意匠出願ファイル出力ボタン", "files=" & fig("図1.png"))
        Assert.Contains("[dialog] WordAddIn1: 図面の画像ファイルの数と明細書の図面の数が一致しません。", out)
        ' The patent document d has no 【書類名】図面 paragraph, so the design command stops with this
        ' dialog.
        Assert.Contains("[dialog] WordAddIn1: 【書類名】図面の欄、又はそれに続く図題を検出できませんでした。", h.Run(d, "behind=意匠出願ファイル出力ボタン"))
    End Sub

End Class
