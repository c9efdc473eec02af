' Runs a Word add-in ribbon. Button handlers run editing commands, insert application templates,
' toggle assist and mark modes, and store user choices with SaveSetting under the "Editor"
' application. Most handlers first point the shared objApp, objDoc and objSelect fields at the
' active document, then call Definition, Assist, MagicReplace or MagicSelect, which work on that
' shared state. ボタンのライセンスセット maps AuthModule.LoginStatus to the ribbon buttons that are shown.
' Mainによる初期設定をする, reached from the assist toggle, calls it once and also installs the key and
' mouse hooks tracked by ActHook. 終了処理 tears all of this down once: it raises close events for the
' helper windows, removes the hooks and quits Word.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Friend Class Main

    Private Sub ME_Load() Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Sets which ribbon buttons are visible for the current login tier and records whether that
    ''' tier counts as PRO. The assist and mark toggles are enabled for every tier. The Select
    ''' handles five known statuses. Any other status, and any exception while touching the ribbon,
    ''' falls back to the logged-out layout and resets LoginStatus to "deactive".
    ''' </summary>
    Friend Shared Sub ボタンのライセンスセット()
        ' Ordinal comparisons make this test case-sensitive. This method only ever sets PRO to
        ' True and never clears it. freeunregisterd gets the same buttons as free but is left out
        ' of this test, so it does not set PRO.
        If (AuthModule.LoginStatus.Equals("admin", StringComparison.Ordinal) OrElse AuthModule.LoginStatus.Equals("heavy", StringComparison.Ordinal) OrElse AuthModule.LoginStatus.Equals("payv1", StringComparison.Ordinal) OrElse AuthModule.LoginStatus.Equals("free", StringComparison.Ordinal)) Then
            AuthModule.PRO = True
        End If
        ' Every branch below assigns the same list of ribbon members. A button added to the ribbon
        ' needs a line in each case, in Case Else and in the Catch, or it keeps whatever
        ' visibility it had before.
        With Globals.Ribbons.Ribbon1
            Try
                .アシストボタン1.Enabled = True
                .マークボタン1.Enabled = True
                .アシストボタン2.Enabled = True
                .マークボタン2.Enabled = True
                Select Case AuthModule.LoginStatus
                    ' admin is the only tier that shows every button, including the four template
                    ' buttons, 自動保存ボタン, 復活ボタン and both filing-output buttons.
                    Case "admin"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = True
                        .文連結ボタン.Visible = True
                        .重複改行削除ボタン.Visible = True
                        .符号一覧ボタン.Visible = True
                        .縦分解型ボタン.Visible = True
                        .縦型ボタン.Visible = True
                        .横型ボタン.Visible = True
                        .符号のみボタン.Visible = True
                        .背景色ボタン.Visible = True
                        .レイアウトボタン.Visible = True
                        .ウィンド分割ボタン.Visible = True
                        .ヘッダーフッターボタン.Visible = True
                        .特許明細書ボタン.Visible = True
                        .特許願書ボタン.Visible = True
                        .実案明細書ボタン.Visible = True
                        .実案願書ボタン.Visible = True
                        .属性クリアボタン.Visible = True
                        .自動保存ボタン.Visible = True
                        .復活ボタン.Visible = True
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = True
                        .変更履歴から下線ボタン.Visible = True
                        .書式クリアボタン.Visible = True
                        .全角ボタン.Visible = True
                        .半角英数ボタン.Visible = True
                        .特許出願ファイル出力ボタン.Visible = True
                        .意匠出願ファイル出力ボタン.Visible = True
                        .出願ファイル保存ボタン.Visible = True
                        ' calrolix2's label shows the tier. payv1 shows "PRO", and freeunregisterd
                        ' shows "free".
                        .calrolix2.Label = "admin"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                    ' heavy differs from admin only in eight hidden buttons: the four template
                    ' buttons, 自動保存ボタン, 復活ボタン and the two filing-output buttons.
                    Case "heavy"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = True
                        .文連結ボタン.Visible = True
                        .重複改行削除ボタン.Visible = True
                        .符号一覧ボタン.Visible = True
                        .縦分解型ボタン.Visible = True
                        .縦型ボタン.Visible = True
                        .横型ボタン.Visible = True
                        .符号のみボタン.Visible = True
                        .背景色ボタン.Visible = True
                        .レイアウトボタン.Visible = True
                        .ウィンド分割ボタン.Visible = True
                        .ヘッダーフッターボタン.Visible = True
                        .特許明細書ボタン.Visible = False
                        .特許願書ボタン.Visible = False
                        .実案明細書ボタン.Visible = False
                        .実案願書ボタン.Visible = False
                        .属性クリアボタン.Visible = True
                        .自動保存ボタン.Visible = False
                        .復活ボタン.Visible = False
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = True
                        .変更履歴から下線ボタン.Visible = True
                        .書式クリアボタン.Visible = True
                        .全角ボタン.Visible = True
                        .半角英数ボタン.Visible = True
                        .特許出願ファイル出力ボタン.Visible = False
                        .意匠出願ファイル出力ボタン.Visible = False
                        .出願ファイル保存ボタン.Visible = True
                        .calrolix2.Label = "heavy"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                    ' payv1 hides seven more buttons than heavy: 属性クリアボタン, 全文承諾ボタン, 変更履歴から下線ボタン,
                    ' 書式クリアボタン, 全角ボタン, 半角英数ボタン and 出願ファイル保存ボタン. Its label reads "PRO" instead of
                    ' the status name.
                    Case "payv1"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = True
                        .文連結ボタン.Visible = True
                        .重複改行削除ボタン.Visible = True
                        .符号一覧ボタン.Visible = True
                        .縦分解型ボタン.Visible = True
                        .縦型ボタン.Visible = True
                        .横型ボタン.Visible = True
                        .符号のみボタン.Visible = True
                        .背景色ボタン.Visible = True
                        .レイアウトボタン.Visible = True
                        .ウィンド分割ボタン.Visible = True
                        .ヘッダーフッターボタン.Visible = True
                        .特許明細書ボタン.Visible = False
                        .特許願書ボタン.Visible = False
                        .実案明細書ボタン.Visible = False
                        .実案願書ボタン.Visible = False
                        .属性クリアボタン.Visible = False
                        .自動保存ボタン.Visible = False
                        .復活ボタン.Visible = False
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = False
                        .変更履歴から下線ボタン.Visible = False
                        .書式クリアボタン.Visible = False
                        .全角ボタン.Visible = False
                        .半角英数ボタン.Visible = False
                        .特許出願ファイル出力ボタン.Visible = False
                        .意匠出願ファイル出力ボタン.Visible = False
                        .出願ファイル保存ボタン.Visible = False
                        .calrolix2.Label = "PRO"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                    ' free keeps six buttons visible: 戻る, 進む, 符号付与, 自動全角, 自動半角 and 段落番号. All the
                    ' others are hidden.
                    Case "free"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = False
                        .文連結ボタン.Visible = False
                        .重複改行削除ボタン.Visible = False
                        .符号一覧ボタン.Visible = False
                        .縦分解型ボタン.Visible = False
                        .縦型ボタン.Visible = False
                        .横型ボタン.Visible = False
                        .符号のみボタン.Visible = False
                        .背景色ボタン.Visible = False
                        .レイアウトボタン.Visible = False
                        .ウィンド分割ボタン.Visible = False
                        .ヘッダーフッターボタン.Visible = False
                        .特許明細書ボタン.Visible = False
                        .特許願書ボタン.Visible = False
                        .実案明細書ボタン.Visible = False
                        .実案願書ボタン.Visible = False
                        .属性クリアボタン.Visible = False
                        .自動保存ボタン.Visible = False
                        .復活ボタン.Visible = False
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = False
                        .変更履歴から下線ボタン.Visible = False
                        .書式クリアボタン.Visible = False
                        .全角ボタン.Visible = False
                        .半角英数ボタン.Visible = False
                        .特許出願ファイル出力ボタン.Visible = False
                        .意匠出願ファイル出力ボタン.Visible = False
                        .出願ファイル保存ボタン.Visible = False
                        .calrolix2.Label = "free"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                    ' Matches free button for button, label included. The only difference is the
                    ' PRO flag, which this status does not set.
                    Case "freeunregisterd"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = False
                        .文連結ボタン.Visible = False
                        .重複改行削除ボタン.Visible = False
                        .符号一覧ボタン.Visible = False
                        .縦分解型ボタン.Visible = False
                        .縦型ボタン.Visible = False
                        .横型ボタン.Visible = False
                        .符号のみボタン.Visible = False
                        .背景色ボタン.Visible = False
                        .レイアウトボタン.Visible = False
                        .ウィンド分割ボタン.Visible = False
                        .ヘッダーフッターボタン.Visible = False
                        .特許明細書ボタン.Visible = False
                        .特許願書ボタン.Visible = False
                        .実案明細書ボタン.Visible = False
                        .実案願書ボタン.Visible = False
                        .属性クリアボタン.Visible = False
                        .自動保存ボタン.Visible = False
                        .復活ボタン.Visible = False
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = False
                        .変更履歴から下線ボタン.Visible = False
                        .書式クリアボタン.Visible = False
                        .全角ボタン.Visible = False
                        .半角英数ボタン.Visible = False
                        .特許出願ファイル出力ボタン.Visible = False
                        .意匠出願ファイル出力ボタン.Visible = False
                        .出願ファイル保存ボタン.Visible = False
                        .calrolix2.Label = "free"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                    ' Any other status, for example an empty string, is rewritten to "deactive".
                    ' It gets the free layout with the label "LogOut".
                    Case Else
                        AuthModule.LoginStatus = "deactive"
                        .戻るボタン.Visible = True
                        .進むボタン.Visible = True
                        .符号付与ボタン.Visible = True
                        .自動全角ボタン.Visible = True
                        .自動半角ボタン.Visible = True
                        .前記削除ボタン.Visible = False
                        .文連結ボタン.Visible = False
                        .重複改行削除ボタン.Visible = False
                        .符号一覧ボタン.Visible = False
                        .縦分解型ボタン.Visible = False
                        .縦型ボタン.Visible = False
                        .横型ボタン.Visible = False
                        .符号のみボタン.Visible = False
                        .背景色ボタン.Visible = False
                        .レイアウトボタン.Visible = False
                        .ウィンド分割ボタン.Visible = False
                        .ヘッダーフッターボタン.Visible = False
                        .特許明細書ボタン.Visible = False
                        .特許願書ボタン.Visible = False
                        .実案明細書ボタン.Visible = False
                        .実案願書ボタン.Visible = False
                        .属性クリアボタン.Visible = False
                        .自動保存ボタン.Visible = False
                        .復活ボタン.Visible = False
                        .段落番号ボタン.Visible = True
                        .全文承諾ボタン.Visible = False
                        .変更履歴から下線ボタン.Visible = False
                        .書式クリアボタン.Visible = False
                        .全角ボタン.Visible = False
                        .半角英数ボタン.Visible = False
                        .特許出願ファイル出力ボタン.Visible = False
                        .意匠出願ファイル出力ボタン.Visible = False
                        .出願ファイル保存ボタン.Visible = False
                        .calrolix2.Label = "LogOut"
                        .Group1.Visible = True
                        .Tab1.Visible = True
                End Select
            Catch
                ' Reached when any ribbon access in the Try throws. It repeats the Case Else
                ' layout and status, so a failure still leaves the restricted set of buttons.
                AuthModule.LoginStatus = "deactive"
                .戻るボタン.Visible = True
                .進むボタン.Visible = True
                .符号付与ボタン.Visible = True
                .自動全角ボタン.Visible = True
                .自動半角ボタン.Visible = True
                .前記削除ボタン.Visible = False
                .文連結ボタン.Visible = False
                .重複改行削除ボタン.Visible = False
                .符号一覧ボタン.Visible = False
                .縦分解型ボタン.Visible = False
                .縦型ボタン.Visible = False
                .横型ボタン.Visible = False
                .符号のみボタン.Visible = False
                .背景色ボタン.Visible = False
                .レイアウトボタン.Visible = False
                .ウィンド分割ボタン.Visible = False
                .ヘッダーフッターボタン.Visible = False
                .特許明細書ボタン.Visible = False
                .特許願書ボタン.Visible = False
                .実案明細書ボタン.Visible = False
                .実案願書ボタン.Visible = False
                .属性クリアボタン.Visible = False
                .自動保存ボタン.Visible = False
                .復活ボタン.Visible = False
                .段落番号ボタン.Visible = True
                .全文承諾ボタン.Visible = False
                .変更履歴から下線ボタン.Visible = False
                .書式クリアボタン.Visible = False
                .全角ボタン.Visible = False
                .半角英数ボタン.Visible = False
                .特許出願ファイル出力ボタン.Visible = False
                .意匠出願ファイル出力ボタン.Visible = False
                .出願ファイル保存ボタン.Visible = False
                .calrolix2.Label = "LogOut"
                .Group1.Visible = True
                .Tab1.Visible = True
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Shows the logged-out label and re-enables the second assist and mark toggles. It does not
    ''' change LoginStatus or any button visibility; those change only when ボタンのライセンスセット runs again.
    ''' </summary>
    Friend Shared Sub ログアウトする()
        With Globals.Ribbons.Ribbon1
            .Tab1.Visible = True
            .アシストボタン2.Enabled = True
            .マークボタン2.Enabled = True
            .calrolix2.Label = "LogOut"
        End With
    End Sub

    ''' <summary>
    ''' Like most editing handlers here, it calls ゾンビプロセスを強制終了する before StartProc. Every StartProc
    ''' in this class is followed by an EndProc at the end of the same handler.
    ''' </summary>
    Private Sub 背景色ボタン_Click() Handles 背景色ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.StartProc(True, True, False, True)
        Definition.背景色を変える(0)
        Definition.EndProc(False, True, True)
    End Sub

    Private Sub 段落番号ボタン_Click() Handles 段落番号ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.MakeParagraphNumber()
    End Sub

    Private Sub レイアウトボタン_Click() Handles レイアウトボタン.Click
        Definition.SetLayout(True)
    End Sub

    Private Sub ウィンド分割ボタン_Click() Handles ウィンド分割ボタン.Click
        Definition.WindowDivide()
    End Sub

    Private Sub ヘッダーフッターボタン_Click() Handles ヘッダーフッターボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.SetHeaderFooter()
    End Sub

    Private Sub 変更履歴から下線ボタン_Click() Handles 変更履歴から下線ボタン.Click
        Definition.MakeUnderLine()
    End Sub

    ''' <summary>
    ''' Accepts every tracked change and then deletes all comments, as one undo step between
    ''' UndoStart and UndoStop. objApp and objDoc are filled only while they are Nothing, so an
    ''' objDoc set by an earlier handler is reused.
    ''' </summary>
    Private Sub 全文承諾ボタン_Click() Handles 全文承諾ボタン.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        If objDoc Is Nothing Then
            objDoc = objApp.ActiveDocument
        End If
        Definition.UndoStart()
        画面更新を停止する(True)
        Try
            With objDoc
                .Revisions.AcceptAll()
                ' Skips DeleteAllComments when the document has no comments.
                If .Comments.Count > 0 Then
                    .DeleteAllComments()
                End If
            End With
        Finally
            画面更新を開始する()
            Definition.UndoStop()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the request form at the cursor. Selection.InsertAfter grows the selection to include
    ''' each new line, so the lines land in call order. The ■ marks show fields for the user to fill
    ''' in. The attorney id and name come from saved settings and fall back to ■ when nothing is
    ''' stored.
    ''' </summary>
    Private Sub 特許願書ボタン_Click() Handles 特許願書ボタン.Click
        Definition.StartProc(True, True, False, True)
        Definition.レイアウトを規定されたものにする("縦")
        With objDoc.ActiveWindow.Selection
            .InsertAfter("【書類名】　　　　　　　特許願" & vbCr)
            .InsertAfter("【整理番号】　　　　　　■" & vbCr)
            .InsertAfter("【提出日】　　　　　　　令和■年■月■日" & vbCr)
            .InsertAfter("【あて先】　　　　　　　特許庁長官殿" & vbCr)
            .InsertAfter("【発明者】" & vbCr)
            .InsertAfter("　　【住所又は居所】　　■" & vbCr)
            .InsertAfter("　　【氏名】　　　　　　■" & vbCr)
            .InsertAfter("【特許出願人】" & vbCr)
            .InsertAfter("　　【識別番号】　　　　■" & vbCr)
            .InsertAfter("　　【氏名又は名称】　　■" & vbCr)
            .InsertAfter("【代理人】" & vbCr)
            .InsertAfter("　　【識別番号】　　　　" & GetSetting("Editor", "Attorney", "Id", "■") & vbCr)
            .InsertAfter("　　【弁理士】" & vbCr)
            .InsertAfter("　　【氏名又は名称】　　" & GetSetting("Editor", "Attorney", "Name", "■") & vbCr)
            ' The phone line is written only when a number is saved. A missing or empty setting
            ' leaves the line out entirely, not blank.
            If Not String.IsNullOrEmpty(GetSetting("Editor", "Attorney", "Tel", "")) Then
                .InsertAfter("　　【電話番号】　　　　" & GetSetting("Editor", "Attorney", "Tel", "") & vbCr)
            End If
            .InsertAfter("【手数料の表示】" & vbCr)
            ' "Bank" adds the 【振替番号】 line with the saved number, and "CreditCard" adds 【指定立替納付】.
            ' Any other value, including the ■ default, adds neither, and the amount line follows
            ' straight after the heading.
            Select Case GetSetting("Editor", "Attorney", "Payment", "■")
                Case "Bank"
                    .InsertAfter("　　【振替番号】　　　　" & GetSetting("Editor", "Attorney", "BankNumber", "■") & vbCr)
                Case "CreditCard"
                    .InsertAfter("　　【指定立替納付】" & vbCr)
            End Select
            .InsertAfter("　　【納付金額】　　　　１４０００" & vbCr)
            .InsertAfter("【提出物件の目録】" & vbCr)
            .InsertAfter("　　【物件名】　　　　　明細書　　　　　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　特許請求の範囲　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　要約書　　　　　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　図面　　　　　　１" & vbCr)
            ' The selection is collapsed first because InsertBreak replaces a non-empty selection,
            ' which would wipe the form just inserted. The page break then leaves the form on its
            ' own page.
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
        End With
        Definition.EndProc(False, True, True)
        ' After EndProc, returns the cursor to the very start of the document, above the inserted
        ' form.
        objDoc.Range(0, 0).Select()
    End Sub

    ''' <summary>
    ''' Inserts a three-part template separated by page breaks: the description headings, the claims
    ''' section starting at 【請求項１】, and the abstract section. Each part is collapsed to its end
    ''' before its break so the break does not overwrite it.
    ''' </summary>
    Private Sub 特許明細書ボタン_Click() Handles 特許明細書ボタン.Click
        Definition.StartProc(True, True, False, True)
        Definition.レイアウトを規定されたものにする("縦")
        With objDoc.ActiveWindow.Selection
            .InsertAfter("【書類名】明細書" & vbCr)
            .InsertAfter("【発明の名称】" & vbCr)
            .InsertAfter("【技術分野】" & vbCr)
            .InsertAfter("　本発明は、■に関する。" & vbCr)
            .InsertAfter("【背景技術】" & vbCr)
            .InsertAfter("　従来、" & vbCr)
            .InsertAfter("【先行技術文献】" & vbCr)
            .InsertAfter("　【特許文献】" & vbCr)
            .InsertAfter("　　【特許文献１】特開平－号公報" & vbCr)
            .InsertAfter("　　【特許文献１】特許第号公報" & vbCr)
            .InsertAfter("　　【特許文献１】国際公開第／号" & vbCr)
            .InsertAfter("　　【特許文献１】実用新案登録第号公報" & vbCr)
            .InsertAfter("【発明の概要】" & vbCr)
            .InsertAfter("【発明が解決しようとする課題】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【課題を解決するための手段】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【発明の効果】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【図面の簡単な説明】" & vbCr)
            .InsertAfter("　　【図１】" & vbCr)
            .InsertAfter("【発明を実施するための形態】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【符号の説明】" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
            .InsertAfter("【書類名】特許請求の範囲" & vbCr)
            .InsertAfter("【請求項１】" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
            .InsertAfter("【書類名】要約書" & vbCr)
            .InsertAfter("【要約】" & vbCr)
            .InsertAfter("【課題】" & vbCr)
            .InsertAfter("【解決手段】" & vbCr)
            .InsertAfter("【選択図】図１" & vbCr)
            ' The last part is collapsed but gets no break, so the cursor ends after the template
            ' with no empty page behind it.
            .Collapse(WdCollapseDirection.wdCollapseEnd)
        End With
        Definition.EndProc(True, True, True)
    End Sub


    ''' <summary>
    ''' Follows the same flow as 特許願書ボタン_Click, including the settings lookups and the optional
    ''' phone and payment lines. It uses its own headings and adds a 【納付年分】 line before the fee
    ''' block.
    ''' </summary>
    Private Sub 実案願書ボタン_Click() Handles 実案願書ボタン.Click
        Definition.StartProc(True, True, False, True)
        Definition.レイアウトを規定されたものにする("縦")
        With objDoc.ActiveWindow.Selection
            .InsertAfter("【書類名】　　　　　　　実用新案登録願" & vbCr)
            .InsertAfter("【整理番号】　　　　　　■" & vbCr)
            .InsertAfter("【提出日】　　　　　　　令和■年■月■日" & vbCr)
            .InsertAfter("【あて先】　　　　　　　特許庁長官殿" & vbCr)
            .InsertAfter("【考案者】" & vbCr)
            .InsertAfter("　　【住所又は居所】　　■" & vbCr)
            .InsertAfter("　　【氏名】　　　　　　■" & vbCr)
            .InsertAfter("【実用新案登録出願人】" & vbCr)
            .InsertAfter("　　【識別番号】　　　　■" & vbCr)
            .InsertAfter("　　【氏名又は名称】　　■" & vbCr)
            .InsertAfter("【代理人】" & vbCr)
            .InsertAfter("　　【識別番号】　　　　" & GetSetting("Editor", "Attorney", "Id", "■") & vbCr)
            .InsertAfter("　　【弁理士】" & vbCr)
            .InsertAfter("　　【氏名又は名称】　　" & GetSetting("Editor", "Attorney", "Name", "■") & vbCr)
            If Not String.IsNullOrEmpty(GetSetting("Editor", "Attorney", "Tel", "")) Then
                .InsertAfter("　　【電話番号】　　　　" & GetSetting("Editor", "Attorney", "Tel", "") & vbCr)
            End If
            .InsertAfter("【納付年分】　　　　　　第１年分から第３年分" & vbCr)
            .InsertAfter("【手数料の表示】" & vbCr)
            Select Case GetSetting("Editor", "Attorney", "Payment", "■")
                Case "Bank"
                    .InsertAfter("　　【振替番号】　　　　" & GetSetting("Editor", "Attorney", "BankNumber", "■") & vbCr)
                Case "CreditCard"
                    .InsertAfter("　　【指定立替納付】" & vbCr)
            End Select
            .InsertAfter("　　【納付金額】　　　　■２３０００" & vbCr)
            .InsertAfter("【提出物件の目録】" & vbCr)
            .InsertAfter("　　【物件名】　　　　　明細書　　　　　　　　　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　実用新案登録請求の範囲　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　要約書　　　　　　　　　１" & vbCr)
            .InsertAfter("　　【物件名】　　　　　図面　　　　　　　　　　１" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
        End With
        Definition.EndProc(False, True, True)
        objDoc.Range(0, 0).Select()
    End Sub

    ''' <summary>
    ''' Mirrors 特許明細書ボタン_Click line for line. Only the heading words and the claims title differ, so
    ''' a change to one template usually belongs in both.
    ''' </summary>
    Private Sub 実案明細書ボタン_Click() Handles 実案明細書ボタン.Click
        Definition.StartProc(True, True, False, True)
        Definition.レイアウトを規定されたものにする("縦")
        With objDoc.ActiveWindow.Selection
            .InsertAfter("【書類名】明細書" & vbCr)
            .InsertAfter("【考案の名称】" & vbCr)
            .InsertAfter("【技術分野】" & vbCr)
            .InsertAfter("　本考案は、■に関する。" & vbCr)
            .InsertAfter("【背景技術】" & vbCr)
            .InsertAfter("　従来、" & vbCr)
            .InsertAfter("【先行技術文献】" & vbCr)
            .InsertAfter("　【特許文献】" & vbCr)
            .InsertAfter("　　【特許文献１】特開平－号公報" & vbCr)
            .InsertAfter("　　【特許文献１】特許第号公報" & vbCr)
            .InsertAfter("　　【特許文献１】国際公開第／号" & vbCr)
            .InsertAfter("　　【特許文献１】実用新案登録第号公報" & vbCr)
            .InsertAfter("【考案の概要】" & vbCr)
            .InsertAfter("【考案が解決しようとする課題】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【課題を解決するための手段】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【考案の効果】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【図面の簡単な説明】" & vbCr)
            .InsertAfter("　　【図１】" & vbCr)
            .InsertAfter("【考案を実施するための形態】" & vbCr)
            .InsertAfter("　" & vbCr)
            .InsertAfter("【符号の説明】" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
            .InsertAfter("【書類名】実用新案登録請求の範囲" & vbCr)
            .InsertAfter("【請求項１】" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
            .InsertBreak()
            .InsertAfter("【書類名】要約書" & vbCr)
            .InsertAfter("【要約】" & vbCr)
            .InsertAfter("【課題】" & vbCr)
            .InsertAfter("【解決手段】" & vbCr)
            .InsertAfter("【選択図】図１" & vbCr)
            .Collapse(WdCollapseDirection.wdCollapseEnd)
        End With
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' Both calrolix buttons open the same modal dialog, which is disposed after it closes.
    ''' </summary>
    Private Sub Calrolix_Click() Handles calrolix1.Click, calrolix2.Click
        Dim f As New Calrolix()
        f.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        f.ShowDialog()
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Switches automatic full-width conversion. Ticking it unticks the half-width toggle, clears
    ''' that flag, saves "Full" under Assist/Width and converts right away. Unticking saves an empty
    ''' value, so neither width mode is stored.
    ''' </summary>
    Private Sub 自動全角ボタン_Click() Handles 自動全角ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.StartProc(True, True, False, True)
        If 自動全角ボタン.Checked = True Then
            自動半角ボタン.Checked = False
            自動全角 = True
            自動半角 = False
            SaveSetting("Editor", "Assist", "Width", "Full")
            Dim rng As Word.Range
            ' An empty selection means the whole document. With the cursor at 120, Start and End
            ' are both 120, so objDoc.Range() is converted; a selection from 10 to 40 converts
            ' only those characters.
            If Currng.Start = Currng.End Then
                rng = objDoc.Range()
            Else
                rng = Currng
            End If
            Assist.全角にする(rng)
        Else
            SaveSetting("Editor", "Assist", "Width", "")
            自動全角 = False
        End If
        Definition.EndProc(True, True, True)
    End Sub

    Private Sub 自動半角ボタン_Click() Handles 自動半角ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.StartProc(True, True, False, True)
        ' The twin of 自動全角ボタン_Click: turning this on clears the full-width toggle and its flag.
        If 自動半角ボタン.Checked = True Then
            自動全角ボタン.Checked = False
            自動半角 = True
            自動全角 = False
            ' Saves "Half", and the "Full" written by the other toggle is overwritten, since both
            ' use the same key.
            SaveSetting("Editor", "Assist", "Width", "Half")
            Dim rng As Word.Range
            If Currng.Start = Currng.End Then
                rng = objDoc.Range()
            Else
                rng = Currng
            End If
            ' Uses the same range rule as the full-width toggle and converts immediately, not only
            ' on later input.
            Assist.英数のみ半角にする(rng)
        Else
            SaveSetting("Editor", "Assist", "Width", "")
            自動半角 = False
        End If
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' One-off conversion with no stored setting. Errors from the conversion are swallowed so
    ''' EndProc still runs.
    ''' </summary>
    Private Sub 全角ボタン_Click() Handles 全角ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.StartProc(True, True, False, True)
        Try
            Dim rng As Word.Range
            If Currng.Start = Currng.End Then
                rng = objDoc.Range()
            Else
                rng = Currng
            End If
            Assist.全角にする(rng)
        Catch
        End Try
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' One-off counterpart of 自動半角ボタン_Click, with the same range rule. Errors are swallowed so
    ''' EndProc still runs.
    ''' </summary>
    Private Sub 半角英数ボタン_Click() Handles 半角英数ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.StartProc(True, True, False, True)
        Try
            Dim rng As Word.Range
            If Currng.Start = Currng.End Then
                rng = objDoc.Range()
            Else
                rng = Currng
            End If
            Assist.英数のみ半角にする(rng)
        Catch
        End Try
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' This handler is Shared, and it uses only shared helpers, no instance members.
    ''' </summary>
    Private Shared Sub 符号一覧ボタン_Click() Handles 符号一覧ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.参照符号一覧を自動作成する()
    End Sub

    ''' <summary>
    ''' The four list-style buttons act as a radio group. Ticking one unticks the other three and
    ''' saves its number, 1 to 4, under POS/SignList. Clicking the ticked button again would untick
    ''' it, so it is ticked back and nothing is saved, which keeps exactly one style chosen.
    ''' </summary>
    Private Sub 縦分解型ボタン_Click() Handles 縦分解型ボタン.Click
        If 縦分解型ボタン.Checked = True Then
            縦型ボタン.Checked = False
            横型ボタン.Checked = False
            符号のみボタン.Checked = False
            SaveSetting("Editor", "POS", "SignList", "1")
        Else
            縦分解型ボタン.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same radio rule as 縦分解型ボタン_Click; saves "2".
    ''' </summary>
    Private Sub 縦型ボタン_Click() Handles 縦型ボタン.Click
        If 縦型ボタン.Checked = True Then
            縦分解型ボタン.Checked = False
            横型ボタン.Checked = False
            符号のみボタン.Checked = False
            SaveSetting("Editor", "POS", "SignList", "2")
        Else
            縦型ボタン.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same radio rule; saves "3".
    ''' </summary>
    Private Sub 横型ボタン_Click() Handles 横型ボタン.Click
        If 横型ボタン.Checked = True Then
            縦分解型ボタン.Checked = False
            縦型ボタン.Checked = False
            符号のみボタン.Checked = False
            SaveSetting("Editor", "POS", "SignList", "3")
        Else
            横型ボタン.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same radio rule; saves "4".
    ''' </summary>
    Private Sub 符号のみボタン_Click() Handles 符号のみボタン.Click
        If 符号のみボタン.Checked = True Then
            縦分解型ボタン.Checked = False
            縦型ボタン.Checked = False
            横型ボタン.Checked = False
            SaveSetting("Editor", "POS", "SignList", "4")
        Else
            符号のみボタン.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Stores the toggle as "True" or "False". Between the two Ifs, one value is written on every
    ''' click.
    ''' </summary>
    Private Sub 前記削除ボタン_Click() Handles 前記削除ボタン.Click
        If 前記削除ボタン.Checked = True Then
            SaveSetting("Editor", "Assist", "RemoveZenki", "True")
        End If
        If 前記削除ボタン.Checked = False Then
            SaveSetting("Editor", "Assist", "RemoveZenki", "False")
        End If
    End Sub

    ''' <summary>
    ''' Ticking also joins sentences in the current selection at once, but only when something is
    ''' selected; with just a cursor nothing changes yet. Unticking only saves "False".
    ''' </summary>
    Private Sub 文連結ボタン_Click() Handles 文連結ボタン.Click
        Definition.StartProc(True, True, False, True)
        If 文連結ボタン.Checked = True Then
            SaveSetting("Editor", "Assist", "Connect", "True")
            If Currng.Start <> Currng.End Then
                Assist.文を連結する(Currng, Nothing)
            End If
        Else
            SaveSetting("Editor", "Assist", "Connect", "False")
        End If
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' Ticking runs 重複改行を削除する once straight away besides saving the setting. Unticking only saves.
    ''' </summary>
    Private Sub 重複改行削除ボタン_Click() Handles 重複改行削除ボタン.Click
        Definition.StartProc(True, True, False, True)
        If 重複改行削除ボタン.Checked = True Then
            SaveSetting("Editor", "Assist", "RemoveDoubleVbCr", "True")
            Assist.重複改行を削除する()
        Else
            SaveSetting("Editor", "Assist", "RemoveDoubleVbCr", "False")
        End If
        Definition.EndProc(True, True, True)
    End Sub

    ''' <summary>
    ''' Toggles assist mode for the active document. The switch stops early when 入力支援を切り替えてよいか
    ''' returns False. Otherwise setup runs, the per-document run flag is stored or removed, and
    ''' Assist.切り替える applies the change. Any exception is swallowed, so a failed click shows no
    ''' message.
    ''' </summary>
    Friend Sub アシストボタン1_Click() Handles アシストボタン1.Click
        Try
            If objApp Is Nothing Then
                objApp = Globals.ThisAddIn.Application
            End If
            ' objDoc and objSelect are refreshed on every click so that they follow the active
            ' document. objApp is set only while it is Nothing.
            objDoc = objApp.ActiveDocument
            objSelect = objDoc.ActiveWindow.Selection
            If Assist.入力支援を切り替えてよいか(アシストボタン1) = False Then Exit Sub
            Mainによる初期設定をする()
            If アシストボタン1.Checked = True Then
                ' The key is the document's FullName, so each file keeps its own assist state. A
                ' file that is renamed or moved starts with no stored state.
                SaveSetting("Editor", "Run", objDoc.FullName, "True")
            Else
                ' DeleteSetting raises an error when the key is missing. The "Nothing" default
                ' serves as a marker so that only an entry that exists is deleted.
                If Not String.Equals(GetSetting("Editor", "Run", objDoc.FullName, "Nothing"), "Nothing", StringComparison.Ordinal) Then
                    DeleteSetting("Editor", "Run", objDoc.FullName)
                End If
            End If
            Assist.切り替える(True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Copies this toggle's state into アシストボタン1 first, because the shared handler reads
    ''' アシストボタン1.Checked, and takes its state back after, as a refusal unticks アシストボタン1.
    ''' </summary>
    Private Sub アシストボタン2_Click() Handles アシストボタン2.Click
        If アシストボタン2.Checked = True Then
            アシストボタン1.Checked = True
        Else
            アシストボタン1.Checked = False
        End If
        アシストボタン1_Click()
        アシストボタン2.Checked = アシストボタン1.Checked
    End Sub

    ''' <summary>
    ''' One-time setup guarded by ActHook. While ActHook equals ActHookNothing, it creates the hooks
    ''' and Init, replaces the helper forms and applies the ribbon tier. Setting ActHook to
    ''' ActHookInMain stops a second click from creating the hooks again and lets Mainによる初期設定を解除する
    ''' act only on hooks made here.
    ''' </summary>
    Private Sub Mainによる初期設定をする()
        If ActHook = ActHookNothing Then
            objKeyhook = New KeyHook
            objMousehook = New MouseHook
            objInit = New Init
            ' Each old helper form is disposed before a new one is assigned, so only one instance
            ' of each stays alive across repeated setups.
            If ShortWindow IsNot Nothing Then ShortWindow.Dispose()
            If LargeWindow IsNot Nothing Then LargeWindow.Dispose()
            If MagicSelectLabel IsNot Nothing Then MagicSelectLabel.Dispose()
            ShortWindow = New Form小ウィンドウ
            LargeWindow = New Form大ウィンドウ
            MagicSelectLabel = New Form件数
            Main.ボタンのライセンスセット()
            ActHook = ActHookInMain
        End If
    End Sub

    Private Sub Mainによる初期設定を解除する()
        ' Only the hooks and objInit are released here. The forms created at initialisation are
        ' disposed when the next initialisation replaces them, or dropped in 終了処理.
        If ActHook = ActHookInMain Then
            ' UnHook is called before the references are dropped, so the hooks are removed while
            ' the objects are still reachable.
            objKeyhook.UnHook()
            objMousehook.UnHook()
            objKeyhook = Nothing
            objMousehook = Nothing
            objInit = Nothing
            ActHook = ActHookNothing
        End If
    End Sub

    ''' <summary>
    ''' Raised by 終了処理 only while MagicSelectLabel is set, just before that field is cleared.
    ''' </summary>
    Friend Event MagicSelectClose()

    ''' <summary>
    ''' Turning the mark on is refused when Definition.表や画像がドキュメントにあって使用できないドキュメント returns True.
    ''' Turning it off ends the replace and select sessions and resets four color groups to
    ''' automatic as a single undo step.
    ''' </summary>
    Private Sub マークボタン1_Click() Handles マークボタン1.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        ' The ribbon has already flipped Checked when Click fires, so True means the mark has just
        ' been turned on. When the document check returns True, the mark is turned back off.
        If マークボタン1.Checked = True Then
            If Definition.表や画像がドキュメントにあって使用できないドキュメント(Definition.GetDescription()) = True Then
                マークボタン1.Checked = False
            Else
                マークボタン1.Checked = True
                マークボタン2.Checked = True
                ' Definition.マークボタンChecked is set together with both buttons in the on and off
                ' branches. In the refused branch it is left as it was.
                Definition.マークボタンChecked = True
            End If
        Else
            マークボタン1.Checked = False
            マークボタン2.Checked = False
            Definition.マークボタンChecked = False
            MagicReplace.OriginalRangeを再定義する()
            MagicReplace.EndMagicReplace()
            MagicSelect.MagicSelectEnd()
            ' BusyMagicReplace is raised only after both sessions have ended and is cleared at the
            ' very end, so it covers just the color reset.
            BusyMagicReplace = True
            Definition.UndoStart()
            画面更新を停止する(True)
            Dim TrackRevisions As Boolean = False
            Dim ShowRevisions As Boolean = False
            Try
                ' Tracking and revision display are switched off so the color changes apply
                ' directly instead of being recorded as formatting revisions. The two locals
                ' remember what to restore, and the Try lets the reset go on when a property
                ' cannot be read or set.
                If objDoc.TrackRevisions Then
                    TrackRevisions = True
                    objDoc.TrackRevisions = False
                End If
                If objDoc.ShowRevisions Then
                    ShowRevisions = True
                    objDoc.ShowRevisions = False
                End If
            Catch
            End Try
            Try
                ' All four calls share one Try, so a failure in one skips the calls after it.
                Definition.ReplaceColor(BlackBackReplaceMyFont, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(BlackBackReplaceOtherFonts, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(WhiteBackReplaceMyFont, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(WhiteBackReplaceOtherFonts, WdColor.wdColorAutomatic, 0, 0)
            Catch
            End Try
            Try
                ' Only settings that were on before are switched back on. A document that had
                ' tracking off is left as it was.
                If TrackRevisions Then
                    objDoc.TrackRevisions = True
                End If
                If ShowRevisions Then
                    objDoc.ShowRevisions = True
                End If
            Catch
            End Try
            画面更新を開始する()
            Definition.UndoStop()
            BusyMagicReplace = False
        End If
    End Sub

    Private Sub マークボタン2_Click() Handles マークボタン2.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        ' The two mark buttons are kept in step, so マークボタン1.Checked still holds the state before
        ' this click. False here means the user is turning the mark on.
        If マークボタン1.Checked = False Then
            ' The same check and off-path reset as in マークボタン1_Click. Only the state test above
            ' differs, because it reads マークボタン1.
            If Definition.表や画像がドキュメントにあって使用できないドキュメント(Definition.GetDescription()) = True Then
                マークボタン2.Checked = False
            Else
                マークボタン1.Checked = True
                マークボタン2.Checked = True
                Definition.マークボタンChecked = True
            End If
        Else
            マークボタン1.Checked = False
            マークボタン2.Checked = False
            Definition.マークボタンChecked = False
            MagicReplace.OriginalRangeを再定義する()
            MagicReplace.EndMagicReplace()
            MagicSelect.MagicSelectEnd()
            BusyMagicReplace = True
            Definition.UndoStart()
            画面更新を停止する(True)
            Dim TrackRevisions As Boolean = False
            Dim ShowRevisions As Boolean = False
            Try
                If objDoc.TrackRevisions Then
                    TrackRevisions = True
                    objDoc.TrackRevisions = False
                End If
                If objDoc.ShowRevisions Then
                    ShowRevisions = True
                    objDoc.ShowRevisions = False
                End If
            Catch
            End Try
            Try
                Definition.ReplaceColor(BlackBackReplaceMyFont, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(BlackBackReplaceOtherFonts, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(WhiteBackReplaceMyFont, WdColor.wdColorAutomatic, 0, 0)
                Definition.ReplaceColor(WhiteBackReplaceOtherFonts, WdColor.wdColorAutomatic, 0, 0)
            Catch
            End Try
            Try
                If TrackRevisions Then
                    objDoc.TrackRevisions = True
                End If
                If ShowRevisions Then
                    objDoc.ShowRevisions = True
                End If
            Catch
            End Try
            画面更新を開始する()
            Definition.UndoStop()
            BusyMagicReplace = False
        End If
    End Sub

    Friend Sub アシスト実行()
        Assist.DoAssist()
    End Sub

    Public Shared Sub PoolInfo()
        Dim workerThreads As Integer
        Dim completionPortThreads As Integer
        Threading.ThreadPool.GetAvailableThreads(
            workerThreads, completionPortThreads)
    End Sub

    Private Sub 書式クリアボタン_click() Handles 書式クリアボタン.Click
        Definition.書式をクリアする()
    End Sub

    ''' <summary>
    ''' The handler name differs from its button; the Handles clause is what binds it to
    ''' 特許出願ファイル出力ボタン.
    ''' </summary>
    Private Sub 出願ファイル出力ボタン_Click() Handles 特許出願ファイル出力ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.特許出願用ファイルを出力する()
    End Sub

    Private Sub 意匠出願ファイル出力ボタン_Click() Handles 意匠出願ファイル出力ボタン.Click
        ゾンビプロセスを強制終了する()
        Definition.意匠出願用ファイルを出力する()
    End Sub

    Private Sub 属性クリアボタン_Click() Handles 属性クリアボタン.Click
        ゾンビプロセスを強制終了する()
        ResetEditTime()
    End Sub

    Private Sub 復活ボタン_Click() Handles 復活ボタン.Click
        Revival()
    End Sub

    Private Sub 自動保存_Click() Handles 自動保存ボタン.Click
        ' The stored setting and 自動保存ボタンChecked change together in both branches, so they always
        ' agree after a click.
        If 自動保存ボタン.Checked = True Then
            SaveSetting("Editor", "AutoSave", "AutoSave", "True")
            自動保存ボタンChecked = True
            ' The first call prepares the backup document; DoAssist keeps it up to date.
            AutoSave()
        Else
            SaveSetting("Editor", "AutoSave", "AutoSave", "False")
            自動保存ボタンChecked = False
        End If
    End Sub

    ''' <summary>
    ''' objDoc and objSelect are refreshed before the call so the keyword move starts from the
    ''' selection in the document that is active now. 進むボタン and 符号付与ボタン follow the same pattern.
    ''' </summary>
    Private Sub 戻るボタン_Click() Handles 戻るボタン.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        Definition.BackwardKeyword()
    End Sub

    Private Sub 進むボタン_Click() Handles 進むボタン.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        Definition.ForwardKeyword()
    End Sub

    Private Sub 符号付与ボタン_Click() Handles 符号付与ボタン.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        Definition.AddSign()
    End Sub


    ''' <summary>
    ''' Saves the active document as filtered HTML on the desktop. The view is switched to print
    ''' layout for the save and restored in Finally, with screen updating off throughout.
    ''' </summary>
    Private Sub Button2_Click() Handles 出願ファイル保存ボタン.Click
        If objApp Is Nothing Then
            objApp = Globals.ThisAddIn.Application
        End If
        objDoc = objApp.ActiveDocument
        objSelect = objDoc.ActiveWindow.Selection
        ゾンビプロセスを強制終了する()
        ScreenUpdatingToFalse()
        Dim viewType As WdViewType
        ' With no special pane open, the view that is changed belongs to the active pane;
        ' otherwise the window's view is changed. The same test in Finally picks the same object
        ' to restore.
        If objDoc.ActiveWindow.View.SplitSpecial = WdSpecialPane.wdPaneNone Then
            viewType = objDoc.ActiveWindow.ActivePane.View.Type
            objDoc.ActiveWindow.ActivePane.View.Type = WdViewType.wdPrintView
        Else
            viewType = objDoc.ActiveWindow.View.Type
            objDoc.ActiveWindow.View.Type = WdViewType.wdPrintView
        End If
        objDoc.Range(0, 0).Select()

        ' Picks the first free file name. If ForUpload.htm exists, pass 1 tries ForUpload(1).htm;
        ' if that exists too, pass 2 replaces "(1)." with "(2)." to give ForUpload(2).htm. This
        ' relies on the base name holding a single dot. The loop ends after pass 30, and the name
        ' built on that pass is not checked.
        Dim UploadFileName As String = "ForUpload.htm"
        Dim FilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & UploadFileName
        For counter As Integer = 1 To 30
            If IO.File.Exists(FilePath) = False Then
                Exit For
            End If
            If counter = 1 Then
                UploadFileName = UploadFileName.Replace(".", "(" & counter & ").")
            Else
                UploadFileName = UploadFileName.Replace("(" & counter - 1 & ").", "(" &
                                       counter & ").")
            End If
            FilePath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & UploadFileName
        Next
        Try
            ' After SaveAs2, Word treats the open document as the .htm file, so later saves from
            ' Word go there and not to the file that was open before.
            objDoc.SaveAs2(FilePath, WdSaveFormat.wdFormatFilteredHTML, False)
        Catch
            MsgBox("保存に失敗しました")
        Finally
            If objDoc.ActiveWindow.View.SplitSpecial = WdSpecialPane.wdPaneNone Then
                objDoc.ActiveWindow.ActivePane.View.Type = viewType
            Else
                objDoc.ActiveWindow.View.Type = viewType
            End If
        End Try
        ScreenUpdatingToTrue()
    End Sub
    Friend Event ShortWindowClose()
    Friend Event LargewindowClose()
    Friend Event おすすめをクローズする()
    ''' <summary>
    ''' Set at the end of 終了処理 so its teardown runs only once, even if it is called again or Close
    ''' fires more than once.
    ''' </summary>
    Dim 終了処理完了 As Boolean
    ''' <summary>
    ''' Tears down in order: clear the busy flags and the cursor, raise each helper's close event
    ''' and drop its reference, remove the hooks, then quit Word and release the COM reference.
    ''' </summary>
    Friend Sub 終了処理() Handles MyBase.Close
        If 終了処理完了 = False Then
            BusyOpenClose = False
            SkipDocChange = False
            CursorClear()
            ' Each close event is raised only when its field is set, and before that field is set
            ' to Nothing.
            If Not MagicSelectLabel Is Nothing Then
                RaiseEvent MagicSelectClose()
                MagicSelectLabel = Nothing
            End If
            If Not ShortWindow Is Nothing Then
                RaiseEvent ShortWindowClose()
                ShortWindow = Nothing
            End If
            If Not LargeWindow Is Nothing Then
                RaiseEvent LargewindowClose()
                LargeWindow = Nothing
            End If
            If Not おすすめ Is Nothing Then
                RaiseEvent おすすめをクローズする()
                おすすめ = Nothing
            End If
            Mainによる初期設定を解除する()
            If Not objApp Is Nothing Then
                objApp.Quit()
                Dim counter As Integer
                For counter = 0 To 10
                    ' ReleaseComObject returns the remaining reference count, and the loop repeats
                    ' until that count drops below 1, at most 11 times. With a count of 3, the
                    ' calls return 2, 1 and 0, and the loop exits after the third.
                    If System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp) < 1 Then
                        Exit For
                    End If
                Next
                objApp = Nothing
            End If
            ' Forces a collection and waits for finalizers so that COM wrappers no longer
            ' referenced are finalized before teardown finishes.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            終了処理完了 = True
        End If
    End Sub
End Class
