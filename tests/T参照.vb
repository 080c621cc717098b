''' <summary>呼び出し側のための参照モード（mintInMode 0）。</summary>
Public Class T参照

    ''' <summary>呼び出し側として接続を開き、参照モードにする（別のプロセスの呼び出し側と同じく、画面はまだ接続を開いていない）。</summary>
    Private Shared Sub subCaller(ByVal frm As mFrmKIKAK_OUT)
        ' This runs as subBefore, before Main, so the screen starts with an already open
        ' connection and in mode 0, as a calling program would hand it over.
        blnDBOpen = False
        frm.mcnnMate.ConnectionString = "Data Source=" & mstrDB
        frm.mcnnMate.Open()
        frm.mintInMode = 0
    End Sub

    <Fact> Public Sub F12とEnterは選んだ行を返して閉じ接続は開いたまま()
        subDBMake()
        Dim frmOut As mFrmKIKAK_OUT = Nothing
        subRun(Sub(frm)
                   frmOut = frm
                   Assert.Equal("アイテム企画マスタ検索（　一覧表示　）", frm.lblTITLE.Text)
                   ' Row 3 is 部門 10, 企画 2, 明細 12 サンダル, which are the values checked after the form
                   ' closes.
                   frm.dgvBody.CurrentCell = frm.dgvBody.Rows(3).Cells(0)
                   subKey(frm, 12)
                   Assert.True(frm.IsDisposed)
               End Sub, AddressOf subCaller)
        ' The form is disposed by then, but its output fields stay readable through frmOut. The
        ' connection must still be open because the caller owns it.
        Assert.Equal({"True", "10", "2", "12", "サンダル", "Open"}, {CStr(frmOut.mblnOutFlag), CStr(frmOut.mintOutBumon), CStr(frmOut.mintOutKikakCd),
                     CStr(frmOut.mintOutKikakMeis), frmOut.mstrOutNM, frmOut.mcnnMate.State.ToString})

        subRun(Sub(frm)
                   frmOut = frm
                   ' Row 5 is 20/紳士服/5/秋冬企画/112/マフラー, and Enter sent to the grid must return it
                   ' just as F12 does.
                   frm.dgvBody.CurrentCell = frm.dgvBody.Rows(5).Cells(0)
                   subKeyMsg(frm.dgvBody, &H100, Keys.Enter)
               End Sub, AddressOf subCaller)
        Assert.Equal({"True", "112", "マフラー"}, {CStr(frmOut.mblnOutFlag), CStr(frmOut.mintOutKikakMeis), frmOut.mstrOutNM})
    End Sub

    <Fact> Public Sub 出力を止めるとF5からF8は使えない()
        subDBMake()
        subRun(Sub(frm)
                   Assert.Equal({False, False, False, False, True}, {5, 6, 7, 8, 12}.Select(Function(i) frm.CntFP.mcntFPintF_FUNC(i)))
                   subKey(frm, 5)
                   Assert.Empty(mlstMsg)
               End Sub,
               Sub(frm)
                   subCaller(frm)
                   ' mblnIn有効(0) is set in reference mode before the screen starts. The panel must
                   ' then disable F5 to F8 and keep F12, so pressing F5 shows nothing.
                   frm.mblnIn有効(0) = True
               End Sub)
    End Sub

End Class
