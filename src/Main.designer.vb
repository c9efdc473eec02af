Partial Class Main
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows フォーム デザイナーでの作成をサポートするために必要です。
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'コンポーネント デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.PatentBooth = Me.Factory.CreateRibbonGroup
        Me.アシストボタン1 = Me.Factory.CreateRibbonToggleButton
        Me.マークボタン1 = Me.Factory.CreateRibbonToggleButton
        Me.Separator4 = Me.Factory.CreateRibbonSeparator
        Me.戻るボタン = Me.Factory.CreateRibbonButton
        Me.進むボタン = Me.Factory.CreateRibbonButton
        Me.符号付与ボタン = Me.Factory.CreateRibbonButton
        Me.Separator5 = Me.Factory.CreateRibbonSeparator
        Me.自動全角ボタン = Me.Factory.CreateRibbonToggleButton
        Me.自動半角ボタン = Me.Factory.CreateRibbonToggleButton
        Me.前記削除ボタン = Me.Factory.CreateRibbonToggleButton
        Me.文連結ボタン = Me.Factory.CreateRibbonToggleButton
        Me.重複改行削除ボタン = Me.Factory.CreateRibbonToggleButton
        Me.符号一覧ボタン = Me.Factory.CreateRibbonButton
        Me.縦分解型ボタン = Me.Factory.CreateRibbonToggleButton
        Me.縦型ボタン = Me.Factory.CreateRibbonToggleButton
        Me.横型ボタン = Me.Factory.CreateRibbonToggleButton
        Me.符号のみボタン = Me.Factory.CreateRibbonToggleButton
        Me.背景色ボタン = Me.Factory.CreateRibbonButton
        Me.レイアウトボタン = Me.Factory.CreateRibbonButton
        Me.ウィンド分割ボタン = Me.Factory.CreateRibbonButton
        Me.ヘッダーフッターボタン = Me.Factory.CreateRibbonButton
        Me.特許明細書ボタン = Me.Factory.CreateRibbonButton
        Me.特許願書ボタン = Me.Factory.CreateRibbonButton
        Me.実案明細書ボタン = Me.Factory.CreateRibbonButton
        Me.実案願書ボタン = Me.Factory.CreateRibbonButton
        Me.属性クリアボタン = Me.Factory.CreateRibbonButton
        Me.自動保存ボタン = Me.Factory.CreateRibbonToggleButton
        Me.復活ボタン = Me.Factory.CreateRibbonButton
        Me.段落番号ボタン = Me.Factory.CreateRibbonButton
        Me.出願ファイル保存ボタン = Me.Factory.CreateRibbonButton
        Me.全文承諾ボタン = Me.Factory.CreateRibbonButton
        Me.変更履歴から下線ボタン = Me.Factory.CreateRibbonButton
        Me.Button10 = Me.Factory.CreateRibbonButton
        Me.書式クリアボタン = Me.Factory.CreateRibbonButton
        Me.Button17 = Me.Factory.CreateRibbonButton
        Me.Button18 = Me.Factory.CreateRibbonButton
        Me.全角ボタン = Me.Factory.CreateRibbonButton
        Me.半角英数ボタン = Me.Factory.CreateRibbonButton
        Me.特許出願ファイル出力ボタン = Me.Factory.CreateRibbonButton
        Me.意匠出願ファイル出力ボタン = Me.Factory.CreateRibbonButton
        Me.Separator8 = Me.Factory.CreateRibbonSeparator
        Me.calrolix1 = Me.Factory.CreateRibbonButton
        Me.Tab2 = Me.Factory.CreateRibbonTab
        Me.Group1 = Me.Factory.CreateRibbonGroup
        Me.アシストボタン2 = Me.Factory.CreateRibbonToggleButton
        Me.マークボタン2 = Me.Factory.CreateRibbonToggleButton
        Me.calrolix2 = Me.Factory.CreateRibbonButton
        Me.Button1 = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.PatentBooth.SuspendLayout()
        Me.Tab2.SuspendLayout()
        Me.Group1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Groups.Add(Me.PatentBooth)
        Me.Tab1.Label = "Calrolix"
        Me.Tab1.Name = "Tab1"
        Me.Tab1.Visible = False
        '
        'PatentBooth
        '
        Me.PatentBooth.Items.Add(Me.アシストボタン1)
        Me.PatentBooth.Items.Add(Me.マークボタン1)
        Me.PatentBooth.Items.Add(Me.Separator4)
        Me.PatentBooth.Items.Add(Me.戻るボタン)
        Me.PatentBooth.Items.Add(Me.進むボタン)
        Me.PatentBooth.Items.Add(Me.符号付与ボタン)
        Me.PatentBooth.Items.Add(Me.Separator5)
        Me.PatentBooth.Items.Add(Me.自動全角ボタン)
        Me.PatentBooth.Items.Add(Me.自動半角ボタン)
        Me.PatentBooth.Items.Add(Me.前記削除ボタン)
        Me.PatentBooth.Items.Add(Me.文連結ボタン)
        Me.PatentBooth.Items.Add(Me.重複改行削除ボタン)
        Me.PatentBooth.Items.Add(Me.符号一覧ボタン)
        Me.PatentBooth.Items.Add(Me.縦分解型ボタン)
        Me.PatentBooth.Items.Add(Me.縦型ボタン)
        Me.PatentBooth.Items.Add(Me.横型ボタン)
        Me.PatentBooth.Items.Add(Me.符号のみボタン)
        Me.PatentBooth.Items.Add(Me.背景色ボタン)
        Me.PatentBooth.Items.Add(Me.レイアウトボタン)
        Me.PatentBooth.Items.Add(Me.ウィンド分割ボタン)
        Me.PatentBooth.Items.Add(Me.ヘッダーフッターボタン)
        Me.PatentBooth.Items.Add(Me.特許明細書ボタン)
        Me.PatentBooth.Items.Add(Me.特許願書ボタン)
        Me.PatentBooth.Items.Add(Me.実案明細書ボタン)
        Me.PatentBooth.Items.Add(Me.実案願書ボタン)
        Me.PatentBooth.Items.Add(Me.属性クリアボタン)
        Me.PatentBooth.Items.Add(Me.自動保存ボタン)
        Me.PatentBooth.Items.Add(Me.復活ボタン)
        Me.PatentBooth.Items.Add(Me.段落番号ボタン)
        Me.PatentBooth.Items.Add(Me.出願ファイル保存ボタン)
        Me.PatentBooth.Items.Add(Me.全文承諾ボタン)
        Me.PatentBooth.Items.Add(Me.変更履歴から下線ボタン)
        Me.PatentBooth.Items.Add(Me.Button10)
        Me.PatentBooth.Items.Add(Me.書式クリアボタン)
        Me.PatentBooth.Items.Add(Me.Button17)
        Me.PatentBooth.Items.Add(Me.Button18)
        Me.PatentBooth.Items.Add(Me.全角ボタン)
        Me.PatentBooth.Items.Add(Me.半角英数ボタン)
        Me.PatentBooth.Items.Add(Me.特許出願ファイル出力ボタン)
        Me.PatentBooth.Items.Add(Me.意匠出願ファイル出力ボタン)
        Me.PatentBooth.Items.Add(Me.Separator8)
        Me.PatentBooth.Items.Add(Me.calrolix1)
        Me.PatentBooth.Label = "JalnoTro"
        Me.PatentBooth.Name = "PatentBooth"
        '
        'アシストボタン1
        '
        Me.アシストボタン1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.アシストボタン1.KeyTip = "A"
        Me.アシストボタン1.Label = "入力支援"
        Me.アシストボタン1.Name = "アシストボタン1"
        Me.アシストボタン1.OfficeImageId = "ReplaceWithAutoText"
        Me.アシストボタン1.ShowImage = True
        Me.アシストボタン1.SuperTip = "入力支援のONとOFFを切り替えます。入力支援をONにすると、名称の入力に応じて符号を自動的に追加" &
    "します。また、符号を入力すると、名称を自動的に追加します。入力支援は、特許明細書作成時にＯＮにし、それ以" &
    "外はＯＦＦにしてください。"
        '
        'マークボタン1
        '
        Me.マークボタン1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.マークボタン1.Label = "マーク"
        Me.マークボタン1.Name = "マークボタン1"
        Me.マークボタン1.OfficeImageId = "MailMergeMergeFieldInsert"
        Me.マークボタン1.ScreenTip = "文字列の強調及び置換"
        Me.マークボタン1.ShowImage = True
        Me.マークボタン1.SuperTip = "シングルクリックでキーワードを強調、 ダブルクリック又は[Alt+Shift+R]で置換"
        Me.マークボタン1.Visible = False
        '
        'Separator4
        '
        Me.Separator4.Name = "Separator4"
        '
        '戻るボタン
        '
        Me.戻るボタン.Enabled = False
        Me.戻るボタン.KeyTip = "J"
        Me.戻るボタン.Label = "戻る"
        Me.戻るボタン.Name = "戻るボタン"
        Me.戻るボタン.OfficeImageId = "MailMergeGoToFirstRecord"
        Me.戻るボタン.ScreenTip = "戻る（Shift+Alt+J）"
        Me.戻るボタン.ShowImage = True
        Me.戻るボタン.ShowLabel = False
        Me.戻るボタン.SuperTip = "１つ前の符号のないキーワードに戻ります。"
        '
        '進むボタン
        '
        Me.進むボタン.Enabled = False
        Me.進むボタン.KeyTip = "K"
        Me.進むボタン.Label = "進む"
        Me.進むボタン.Name = "進むボタン"
        Me.進むボタン.OfficeImageId = "MailMergeGotToLastRecord"
        Me.進むボタン.ScreenTip = "進む（Shift+Alt+K）"
        Me.進むボタン.ShowImage = True
        Me.進むボタン.ShowLabel = False
        Me.進むボタン.SuperTip = "１つ後の符号のないキーワードに進みます。"
        '
        '符号付与ボタン
        '
        Me.符号付与ボタン.Enabled = False
        Me.符号付与ボタン.KeyTip = "L"
        Me.符号付与ボタン.Label = "符号追加"
        Me.符号付与ボタン.Name = "符号付与ボタン"
        Me.符号付与ボタン.OfficeImageId = "SharingRequestAllow"
        Me.符号付与ボタン.ScreenTip = "符号追加（Shift+Alt+L）"
        Me.符号付与ボタン.ShowImage = True
        Me.符号付与ボタン.ShowLabel = False
        Me.符号付与ボタン.SuperTip = "符号のないキーワードに符号を追加します。"
        '
        'Separator5
        '
        Me.Separator5.Name = "Separator5"
        '
        '自動全角ボタン
        '
        Me.自動全角ボタン.Enabled = False
        Me.自動全角ボタン.KeyTip = "W"
        Me.自動全角ボタン.Label = "全角"
        Me.自動全角ボタン.Name = "自動全角ボタン"
        Me.自動全角ボタン.SuperTip = "文字を全角にします。"
        '
        '自動半角ボタン
        '
        Me.自動半角ボタン.Enabled = False
        Me.自動半角ボタン.KeyTip = "N"
        Me.自動半角ボタン.Label = "英数半角"
        Me.自動半角ボタン.Name = "自動半角ボタン"
        Me.自動半角ボタン.SuperTip = "英数文字を半角にします。"
        '
        '前記削除ボタン
        '
        Me.前記削除ボタン.Label = "前記削除"
        Me.前記削除ボタン.Name = "前記削除ボタン"
        Me.前記削除ボタン.SuperTip = "実施形態中の前記、上記、当該、該を削除します。"
        '
        '文連結ボタン
        '
        Me.文連結ボタン.Label = "文連結"
        Me.文連結ボタン.Name = "文連結ボタン"
        Me.文連結ボタン.ScreenTip = "文末で改行を入力すると、文中の改行を削除し、複数行にわたる文を連結します。"
        '
        '重複改行削除ボタン
        '
        Me.重複改行削除ボタン.Label = "段落詰"
        Me.重複改行削除ボタン.Name = "重複改行削除ボタン"
        Me.重複改行削除ボタン.ScreenTip = "入力支援の起動・終了時に空白行を削除し、段落を詰めます。"
        '
        '符号一覧ボタン
        '
        Me.符号一覧ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.符号一覧ボタン.KeyTip = "S"
        Me.符号一覧ボタン.Label = "符号表を挿入"
        Me.符号一覧ボタン.Name = "符号一覧ボタン"
        Me.符号一覧ボタン.OfficeImageId = "FillLeft"
        Me.符号一覧ボタン.ShowImage = True
        Me.符号一覧ボタン.SuperTip = "符号表を挿入します。符号表のタイプは、「縦分解型」「縦型」「横型」「符号のみ」の中から選ん" &
    "でください。"
        '
        '縦分解型ボタン
        '
        Me.縦分解型ボタン.KeyTip = "V1"
        Me.縦分解型ボタン.Label = "縦分解型"
        Me.縦分解型ボタン.Name = "縦分解型ボタン"
        Me.縦分解型ボタン.SuperTip = "縦型の符号表です。同一の名称に複数の符号がある場合、複数の符号を分解して表示します。不統一な" &
    "符号があった場合、エラー表示します。"
        '
        '縦型ボタン
        '
        Me.縦型ボタン.KeyTip = "V2"
        Me.縦型ボタン.Label = "縦型"
        Me.縦型ボタン.Name = "縦型ボタン"
        Me.縦型ボタン.SuperTip = "縦型の符号表です。"
        '
        '横型ボタン
        '
        Me.横型ボタン.KeyTip = "H"
        Me.横型ボタン.Label = "横型"
        Me.横型ボタン.Name = "横型ボタン"
        Me.横型ボタン.SuperTip = "横型の符号表です。"
        '
        '符号のみボタン
        '
        Me.符号のみボタン.KeyTip = "SS"
        Me.符号のみボタン.Label = "符号のみ"
        Me.符号のみボタン.Name = "符号のみボタン"
        Me.符号のみボタン.SuperTip = "符号だけ表示します。"
        '
        '背景色ボタン
        '
        Me.背景色ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.背景色ボタン.KeyTip = "B"
        Me.背景色ボタン.Label = "背景の色"
        Me.背景色ボタン.Name = "背景色ボタン"
        Me.背景色ボタン.OfficeImageId = "_3DLightingClassic"
        Me.背景色ボタン.ShowImage = True
        Me.背景色ボタン.SuperTip = "背景の色を白色と黒色に切り替えます。"
        Me.背景色ボタン.Visible = False
        '
        'レイアウトボタン
        '
        Me.レイアウトボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.レイアウトボタン.KeyTip = "VH"
        Me.レイアウトボタン.Label = "レイアウト縦横"
        Me.レイアウトボタン.Name = "レイアウトボタン"
        Me.レイアウトボタン.OfficeImageId = "GroupPrintPreviewPageSetup"
        Me.レイアウトボタン.ShowImage = True
        Me.レイアウトボタン.SuperTip = "画面レイアウトの縦横を切り替えます。"
        Me.レイアウトボタン.Visible = False
        '
        'ウィンド分割ボタン
        '
        Me.ウィンド分割ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ウィンド分割ボタン.Description = "画面分割"
        Me.ウィンド分割ボタン.KeyTip = "D"
        Me.ウィンド分割ボタン.Label = "画面分割"
        Me.ウィンド分割ボタン.Name = "ウィンド分割ボタン"
        Me.ウィンド分割ボタン.OfficeImageId = "ReviewCompareMenu"
        Me.ウィンド分割ボタン.ShowImage = True
        Me.ウィンド分割ボタン.SuperTip = "画面を４つまで分割します。"
        Me.ウィンド分割ボタン.Visible = False
        '
        'ヘッダーフッターボタン
        '
        Me.ヘッダーフッターボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.ヘッダーフッターボタン.KeyTip = "HF"
        Me.ヘッダーフッターボタン.Label = "ヘッダーフッター"
        Me.ヘッダーフッターボタン.Name = "ヘッダーフッターボタン"
        Me.ヘッダーフッターボタン.OfficeImageId = "HeaderFooterFooterGallery"
        Me.ヘッダーフッターボタン.ShowImage = True
        Me.ヘッダーフッターボタン.SuperTip = "ヘッダーに、ファイル名をセットします。フッターにページ番号をセットします。"
        Me.ヘッダーフッターボタン.Visible = False
        '
        '特許明細書ボタン
        '
        Me.特許明細書ボタン.KeyTip = "T1"
        Me.特許明細書ボタン.Label = "特許明細書"
        Me.特許明細書ボタン.Name = "特許明細書ボタン"
        Me.特許明細書ボタン.OfficeImageId = "DocumentPanelTemplate"
        Me.特許明細書ボタン.ShowImage = True
        Me.特許明細書ボタン.SuperTip = "特許出願の明細書のテンプレートです。"
        Me.特許明細書ボタン.Visible = False
        '
        '特許願書ボタン
        '
        Me.特許願書ボタン.Label = "特許願書"
        Me.特許願書ボタン.Name = "特許願書ボタン"
        Me.特許願書ボタン.ScreenTip = "特許出願の明細書のテンプレートです。"
        Me.特許願書ボタン.Visible = False
        '
        '実案明細書ボタン
        '
        Me.実案明細書ボタン.KeyTip = "T1"
        Me.実案明細書ボタン.Label = "実案明細書"
        Me.実案明細書ボタン.Name = "実案明細書ボタン"
        Me.実案明細書ボタン.OfficeImageId = "DocumentPanelTemplate"
        Me.実案明細書ボタン.ShowImage = True
        Me.実案明細書ボタン.SuperTip = "実用新案出願の明細書のテンプレートです。"
        Me.実案明細書ボタン.Visible = False
        '
        '実案願書ボタン
        '
        Me.実案願書ボタン.Label = "実案願書"
        Me.実案願書ボタン.Name = "実案願書ボタン"
        Me.実案願書ボタン.ScreenTip = "特許出願の明細書のテンプレートです。"
        Me.実案願書ボタン.Visible = False
        '
        '属性クリアボタン
        '
        Me.属性クリアボタン.Label = "属性クリア"
        Me.属性クリアボタン.Name = "属性クリアボタン"
        Me.属性クリアボタン.SuperTip = "総編集時間等の属性情報をクリアします。"
        Me.属性クリアボタン.Visible = False
        '
        '自動保存ボタン
        '
        Me.自動保存ボタン.Enabled = False
        Me.自動保存ボタン.Label = "自動保存"
        Me.自動保存ボタン.Name = "自動保存ボタン"
        Me.自動保存ボタン.SuperTip = "編集中のファイルを自動保存します。"
        Me.自動保存ボタン.Visible = False
        '
        '復活ボタン
        '
        Me.復活ボタン.Label = "復活"
        Me.復活ボタン.Name = "復活ボタン"
        Me.復活ボタン.SuperTip = "自動保存したドキュメントをデスクトップに復活します。"
        Me.復活ボタン.Visible = False
        '
        '段落番号ボタン
        '
        Me.段落番号ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.段落番号ボタン.KeyTip = "P"
        Me.段落番号ボタン.Label = "段落番号"
        Me.段落番号ボタン.Name = "段落番号ボタン"
        Me.段落番号ボタン.OfficeImageId = "PictureBulletsInsert"
        Me.段落番号ボタン.ShowImage = True
        Me.段落番号ボタン.SuperTip = "段落番号がないときには段落番号を付与します。　段落番号があるときには段落番号を削除します。　" &
    "段落の先頭に段落番号を付与したくないときには、前の段落の最後にスペースを入れてください。"
        Me.段落番号ボタン.Visible = False
        '
        '出願ファイル保存ボタン
        '
        Me.出願ファイル保存ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.出願ファイル保存ボタン.KeyTip = "Y"
        Me.出願ファイル保存ボタン.Label = "出願保存"
        Me.出願ファイル保存ボタン.Name = "出願ファイル保存ボタン"
        Me.出願ファイル保存ボタン.OfficeImageId = "ReviewAcceptChangeMenu"
        Me.出願ファイル保存ボタン.ShowImage = True
        Me.出願ファイル保存ボタン.Visible = False
        '
        '全文承諾ボタン
        '
        Me.全文承諾ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.全文承諾ボタン.KeyTip = "Y"
        Me.全文承諾ボタン.Label = "全文承諾コメント削除"
        Me.全文承諾ボタン.Name = "全文承諾ボタン"
        Me.全文承諾ボタン.OfficeImageId = "ReviewAcceptChangeMenu"
        Me.全文承諾ボタン.ShowImage = True
        Me.全文承諾ボタン.SuperTip = "全文の変更履歴を承諾します。全文のコメントを削除します。"
        Me.全文承諾ボタン.Visible = False
        '
        '変更履歴から下線ボタン
        '
        Me.変更履歴から下線ボタン.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.変更履歴から下線ボタン.KeyTip = "U"
        Me.変更履歴から下線ボタン.Label = "変更履歴から下線"
        Me.変更履歴から下線ボタン.Name = "変更履歴から下線ボタン"
        Me.変更履歴から下線ボタン.OfficeImageId = "MailMergeHighlightMergeFields"
        Me.変更履歴から下線ボタン.ShowImage = True
        Me.変更履歴から下線ボタン.SuperTip = "変更履歴付きの文書から下線付きの文書を作成します。"
        Me.変更履歴から下線ボタン.Visible = False
        '
        'Button10
        '
        Me.Button10.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button10.Label = "一括置換"
        Me.Button10.Name = "Button10"
        Me.Button10.OfficeImageId = "ReplaceDialog"
        Me.Button10.ShowImage = True
        Me.Button10.SuperTip = "置換対象を選択状態にしてボタンを押します。次に置換対象に置換文字を上書きしてもう１回ボ" &
    "タンを押します。"
        Me.Button10.Visible = False
        '
        '書式クリアボタン
        '
        Me.書式クリアボタン.Label = "書式クリア"
        Me.書式クリアボタン.Name = "書式クリアボタン"
        Me.書式クリアボタン.Visible = False
        '
        'Button17
        '
        Me.Button17.KeyTip = "M"
        Me.Button17.Label = "及び"
        Me.Button17.Name = "Button17"
        Me.Button17.SuperTip = "「及び」を入力します"
        Me.Button17.Visible = False
        '
        'Button18
        '
        Me.Button18.Label = "又は"
        Me.Button18.Name = "Button18"
        Me.Button18.Visible = False
        '
        '全角ボタン
        '
        Me.全角ボタン.Label = "全角"
        Me.全角ボタン.Name = "全角ボタン"
        Me.全角ボタン.Visible = False
        '
        '半角英数ボタン
        '
        Me.半角英数ボタン.Label = "英数半角"
        Me.半角英数ボタン.Name = "半角英数ボタン"
        Me.半角英数ボタン.Visible = False
        '
        '特許出願ファイル出力ボタン
        '
        Me.特許出願ファイル出力ボタン.Label = "特許変換"
        Me.特許出願ファイル出力ボタン.Name = "特許出願ファイル出力ボタン"
        Me.特許出願ファイル出力ボタン.SuperTip = "特許の電子出願用ファイルを出力します。この処理を実行する前に、図面データをご準備ください。"
        Me.特許出願ファイル出力ボタン.Visible = False
        '
        '意匠出願ファイル出力ボタン
        '
        Me.意匠出願ファイル出力ボタン.Label = "意匠変換"
        Me.意匠出願ファイル出力ボタン.Name = "意匠出願ファイル出力ボタン"
        Me.意匠出願ファイル出力ボタン.SuperTip = "意匠の電子出願用ファイルを出力します。この処理を実行する前に、図面データをご準備ください。"
        Me.意匠出願ファイル出力ボタン.Visible = False
        '
        'Separator8
        '
        Me.Separator8.Name = "Separator8"
        '
        'calrolix1
        '
        Me.calrolix1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.calrolix1.Label = "Calrolix"
        Me.calrolix1.Name = "calrolix1"
        Me.calrolix1.OfficeImageId = "ShowMembersPage"
        Me.calrolix1.ShowImage = True
        '
        'Tab2
        '
        Me.Tab2.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab2.ControlId.OfficeId = "TabHome"
        Me.Tab2.Groups.Add(Me.Group1)
        Me.Tab2.Label = "TabHome"
        Me.Tab2.Name = "Tab2"
        '
        'Group1
        '
        Me.Group1.Items.Add(Me.アシストボタン2)
        Me.Group1.Items.Add(Me.マークボタン2)
        Me.Group1.Items.Add(Me.calrolix2)
        Me.Group1.Label = "Calrolix"
        Me.Group1.Name = "Group1"
        '
        'アシストボタン2
        '
        Me.アシストボタン2.Label = "入力支援"
        Me.アシストボタン2.Name = "アシストボタン2"
        Me.アシストボタン2.OfficeImageId = "AutoFormatChange"
        Me.アシストボタン2.ShowImage = True
        Me.アシストボタン2.SuperTip = "入力支援のONとOFFを切り替えます。入力支援をONにすると、名称の入力に応じて符号を自動的に追" &
    "加します。また、符号を入力すると、名称を自動的に追加します。入力支援は、特許明細書作成時にＯＮにし、そ" &
    "れ以外はＯＦＦにしてください。"
        '
        'マークボタン2
        '
        Me.マークボタン2.Label = "マーク"
        Me.マークボタン2.Name = "マークボタン2"
        Me.マークボタン2.OfficeImageId = "MailMergeMergeFieldInsert"
        Me.マークボタン2.ScreenTip = "文字列の強調及び置換"
        Me.マークボタン2.ShowImage = True
        Me.マークボタン2.SuperTip = "シングルクリックでキーワードを強調、 ダブルクリック又は[Alt+Shift+R]で置換"
        Me.マークボタン2.Visible = False
        '
        'calrolix2
        '
        Me.calrolix2.Label = "Melnolio"
        Me.calrolix2.Name = "calrolix2"
        Me.calrolix2.OfficeImageId = "ShowMembersPage"
        Me.calrolix2.ShowImage = True
        '
        'Button1
        '
        Me.Button1.ControlSize = Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge
        Me.Button1.Label = "Melnolio"
        Me.Button1.Name = "Button1"
        Me.Button1.OfficeImageId = "ShowMembersPage"
        Me.Button1.ShowImage = True
        '
        'Main
        '
        Me.Name = "Main"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tabs.Add(Me.Tab2)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.PatentBooth.ResumeLayout(False)
        Me.PatentBooth.PerformLayout()
        Me.Tab2.ResumeLayout(False)
        Me.Tab2.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents PatentBooth As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents 背景色ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 段落番号ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents レイアウトボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ウィンド分割ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents ヘッダーフッターボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 変更履歴から下線ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 全文承諾ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button10 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents アシストボタン1 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 特許明細書ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 戻るボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 進むボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 符号付与ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 自動全角ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 自動半角ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 符号一覧ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 縦分解型ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 縦型ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 横型ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 符号のみボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents Separator5 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Separator4 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Tab2 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents アシストボタン2 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Protected WithEvents calrolix1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 前記削除ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents Button17 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Separator8 As Microsoft.Office.Tools.Ribbon.RibbonSeparator
    Friend WithEvents Button18 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 文連結ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 重複改行削除ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 特許願書ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 全角ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 半角英数ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 書式クリアボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 特許出願ファイル出力ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 意匠出願ファイル出力ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 実案明細書ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 実案願書ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents マークボタン1 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 自動保存ボタン As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Friend WithEvents 属性クリアボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 復活ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents マークボタン2 As Microsoft.Office.Tools.Ribbon.RibbonToggleButton
    Protected WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents calrolix2 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents 出願ファイル保存ボタン As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class
