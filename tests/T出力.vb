Imports System.Text

''' <summary>F5 プレビュー、F6 即印字、F7 ＰＤＦ、F8 ＣＳＶ、F1 終了。</summary>
Public Class T出力

    <Fact> Public Sub F5は頁に収まらない行を次の頁に出す()
        subDBMake("WITH RECURSIVE N(I) AS (SELECT 1 UNION ALL SELECT I + 1 FROM N WHERE I < 60) INSERT INTO KIKAK SELECT 1, 40, 1, I, 'M' || I FROM N;")
        subRun(Sub(frm)
                   ' The module keeps the page count from earlier runs, so it is reset here.
                   mintPreviewPages = 0
                   subKey(frm, 5)
                   ' No message box may appear while previewing.
                   Assert.Empty(mlstMsg)
                   Assert.Equal(2, mintPreviewPages)
               End Sub)
    End Sub

    <Fact> Public Sub F6は既定のプリンターに印刷する()
        Dim dirOut As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF"))    'cups-pdf の出力先
        ' Starting one second early keeps a file written in the same second as the start from
        ' being missed by the time comparison.
        Dim dtmStart As Date = Now.AddSeconds(-1)
        subDBMake()
        subRun(Sub(frm) subKey(frm, 6))
        ' Only a non-empty PDF written since the start counts, so older files in the folder cannot
        ' pass the test.
        Dim fncPrinted = Function() dirOut.Exists AndAlso dirOut.GetFiles("*.pdf").Any(Function(f) f.LastWriteTime >= dtmStart AndAlso f.Length > 0)
        ' Printing finishes outside the test process, so the folder is polled for up to 120 × 0.5
        ' s = 60 s. Refresh is needed because DirectoryInfo caches Exists.
        For i As Integer = 1 To 120
            If fncPrinted() Then Exit For
            Threading.Thread.Sleep(500)
            dirOut.Refresh()
        Next
        Assert.True(fncPrinted())
    End Sub

    <Fact> Public Sub F7は選んだファイルにＰＤＦを書きキャンセルでは書かない()
        Dim strFile As String = Path.Combine(mstrTestDir, "F7.PDF")
        ' The file is removed first, so a file from an earlier run cannot pass the checks.
        File.Delete(strFile)
        subDBMake()
        subRun(Sub(frm)
                   ' Nothing cancels the first dialog, which must only show the cancel message;
                   ' the second F7 then saves to strFile.
                   mqueSave.Enqueue(Nothing)
                   subKey(frm, 7)
                   Assert.Equal({"ＰＤＦ書込み　キャンセル　されました。 "}, mlstMsg)
                   mqueSave.Enqueue(strFile)
                   subKey(frm, 7)
               End Sub)
        ' ASCII decoding keeps the PDF markers readable, and any other byte becomes a question
        ' mark without shifting the text.
        Dim strPDF As String = Encoding.ASCII.GetString(File.ReadAllBytes(strFile))
        Assert.StartsWith("%PDF-", strPDF)
        ' A count of 1 means the eight base rows fit on one page.
        Assert.Contains("/Type /Pages /Count 1 ", strPDF)
        Assert.EndsWith("%%EOF" & vbLf, strPDF)
    End Sub

    <Fact> Public Sub F8はShiftJISのＣＳＶを書きログを残す()
        Dim strFile As String = Path.Combine(mstrTestDir, "F8.csv")
        Dim strLog As String = Path.Combine(Application.StartupPath, "Log.txt")
        File.Delete(strFile)
        ' The log is deleted, so the check below sees only this run's line.
        File.Delete(strLog)
        subDBMake()
        subRun(Sub(frm)
                   ' Narrowing 部門 to 0–10 before F11 leaves the four rows of 部門 10. The CSV holds
                   ' only those rows, after a title line, a blank line and the header, and each
                   ' line ends with a comma.
                   frm.txtinPnl1_T.Text = "10"
                   subKey(frm, 11)
                   mqueSave.Enqueue(strFile)
                   subKey(frm, 8)
               End Sub)
        Assert.Equal({"アイテム企画マスター(KIKAK)", "", "アイテム,アイテム名称,企画,企画名称,企画明細,企画明細名称,",
                      "10,婦人服,1,春物企画,1,ブラウス,", "10,婦人服,1,春物企画,2,スカート,", "10,婦人服,2,夏物企画,1,ワンピース,",
                      "10,婦人服,2,夏物企画,12,サンダル,"}, File.ReadAllLines(strFile, Encoding.GetEncoding("shift_jis")))
        ' The log line carries the program ID, the action and the 担当者 number written with 12
        ' digits.
        Assert.Contains("mFrmKIKAK_Out,アイテム企画マスターcsv出力 ,担当者 : 000000000001", File.ReadAllText(strLog))
    End Sub

    <Fact> Public Sub F8はキャンセルとＣＳＶでない名前を知らせて書かない()
        Dim strFile As String = Path.Combine(mstrTestDir, "F8.txt")
        File.Delete(strFile)
        subDBMake()
        subRun(Sub(frm)
                   ' The first dialog is cancelled and the second gets a .txt name. Each must only
                   ' show its message, so no file exists afterwards.
                   mqueSave.Enqueue(Nothing)
                   subKey(frm, 8)
                   mqueSave.Enqueue(strFile)
                   subKey(frm, 8)
                   Assert.Equal({"ＣＳＶ書込み　キャンセル　されました。 ", "ＣＳＶ書込み　ＣＳＶではありません。 "}, mlstMsg)
               End Sub)
        Assert.False(File.Exists(strFile))
    End Sub

    <Fact> Public Sub F1は閉じて最後に書いたフォルダを次の起動に残す()
        Dim strDir As String = Path.Combine(mstrTestDir, "csv")
        Directory.CreateDirectory(strDir)
        File.Delete(Path.Combine(strDir, "F1.csv"))
        subDBMake()
        subRun(Sub(frm)
                   ' Saving into the csv subfolder changes the last-written folder, which F1 must
                   ' keep for the next start.
                   mqueSave.Enqueue(Path.Combine(strDir, "F1.csv"))
                   subKey(frm, 8)
                   subKey(frm, 1)
                   Assert.True(frm.IsDisposed)
               End Sub)
        ' In output mode, closing must also close the connection the screen opened itself.
        Assert.Equal(ConnectionState.Closed, gobjCommDB.mcnnMate.State)
        ' No subDBMake runs between the two starts, so the second run reads the Setting.xml
        ' written when the first run closed.
        subRun(Sub(frm) Assert.Equal(strDir, gstrIniCSV_WRITE_PATHLast))
    End Sub

End Class
