''' <summary>
''' Created with the hooks when assist starts (Thisaddinによる初期設定, Mainによる初期設定をする), just
''' before the ribbon takes the licence layout: creating it does the start-up work. The colours,
''' lists and backup paths are set once (初期設定をする), and the licence status is read again
''' (サーバ認証をする), so that ボタンのライセンスセット lays the ribbon out for it.
''' </summary>
Friend Class Init

    Friend Sub New()
        Definition.初期設定をする()
        AuthModule.サーバ認証をする()
    End Sub

End Class
