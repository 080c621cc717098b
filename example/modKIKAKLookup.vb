''' <summary>
''' アイテム企画マスタ検索を参照モード（mintInMode 0）で呼び出す側の例。
''' 接続を開いて画面に渡し、選ばれた行（F12、ダブルクリック、Enter）を表示する。F1 で閉じれば「選択なし」。
''' 使い方: mono KIKAKLookup.exe [設定とデータベースのあるフォルダ（省略時はこの例のフォルダ）]
''' </summary>
Module modKIKAKLookup

    Sub Main(ByVal args() As String)
        Dim objCommDB As New clsCommDB.clsCommDB
        objCommDB.mstrPATH = If(args.Length > 0, args(0), AppDomain.CurrentDomain.BaseDirectory)
        ' OrElse stops at the first failure, so pfcDBOpen is tried only after pfc共通開始 returns
        ' True. If either step fails, the program ends without showing the form.
        If Not objCommDB.pfc共通開始(Nothing) OrElse Not objCommDB.pfcDBOpen() Then
            Console.WriteLine("データベースに接続できませんでした。")
            Return
        End If

        Dim frm As New frmKIKAK_Out.mFrmKIKAK_OUT
        frm.mcnnMate = objCommDB.mcnnMate
        frm.mintInMode = 0
        frm.mblnIn有効(0) = True            '出力（F5～F8）は使わない
        frm.ShowDialog()

        If frm.mblnOutFlag Then
            Console.WriteLine("部門={0} 企画={1} 企画明細={2} 名称={3}", frm.mintOutBumon, frm.mintOutKikakCd, frm.mintOutKikakMeis, frm.mstrOutNM)
        Else
            Console.WriteLine("選択されませんでした。")
        End If
        ' State is printed before Close, so it shows whether the connection is still open after
        ' the form returns.
        Console.WriteLine("接続: " & objCommDB.mcnnMate.State.ToString)
        objCommDB.mcnnMate.Close()
    End Sub

End Module
