''' <summary>起動、F11 の検索、範囲の名前と連鎖、F3、キーと数字だけの入力。</summary>
Public Class T起動と検索

    ''' <summary>
    ''' These are the eight company-1 rows in display order, as アイテム/名称/企画/名称/明細/名称, sorted
    ''' numerically so that 12 and 112 come after 1. An empty field means the 部門 row or the 明細 0 row
    ''' is missing, and company 2 rows never appear.
    ''' </summary>
    Private Shared ReadOnly mstrALL As String() = {
        "10/婦人服/1/春物企画/1/ブラウス", "10/婦人服/1/春物企画/2/スカート", "10/婦人服/2/夏物企画/1/ワンピース",
        "10/婦人服/2/夏物企画/12/サンダル", "20/紳士服/5/秋冬企画/1/コート", "20/紳士服/5/秋冬企画/112/マフラー",
        "20/紳士服/9//3/見出しなし明細", "30//7//1/部門なし明細"}

    <Fact> Public Sub 起動すると会社の企画明細が名前付きで並ぶ()
        subDBMake()
        subRun(Sub(frm)
                   Assert.Equal("アイテム企画マスタ出力処理", frm.lblTITLE.Text)
                   Assert.True(frm.dgvBody.Visible)
                   Assert.Equal(mstrALL, fncRows(frm))
                   Assert.Equal("企画明細名称*", frm.dgvBody.Columns("NM").HeaderText)
               End Sub)
    End Sub

    <Fact> Public Sub F11は範囲とコード名称の前方部分一致で絞る()
        subDBMake()
        subRun(Sub(frm)
                   ' 部門 10–20, 企画 from 2 and 明細 up to 100 keep 10/2/1, 10/2/12, 20/5/1 and 20/9/3.
                   ' Row 20/5/112 fails the 明細 limit, and 部門 30 fails the 部門 limit.
                   frm.txtinPnl1_F.Text = "10"
                   frm.txtinPnl1_T.Text = "20"
                   frm.txtinPnl2_F.Text = "2"
                   frm.txtinPnl3_T.Text = "100"
                   subKey(frm, 11)
                   Assert.Equal({mstrALL(2), mstrALL(3), mstrALL(4), mstrALL(6)}, fncRows(frm))

                   frm.txtinPnl2_F.Text = "0"
                   ' The empty 明細 upper bound keeps 112 in the next result.
                   frm.txtinPnl3_T.Text = ""
                   ' Code prefix 1 matches 明細 1, 12 and 112 but not 2 or 3, and 部門 30 is still
                   ' outside the 部門 range.
                   frm.NnsTxtSearch.Text = "1"
                   subKey(frm, 11)
                   Assert.Equal({mstrALL(0), mstrALL(2), mstrALL(3), mstrALL(4), mstrALL(5)}, fncRows(frm))
                   ' With rdbPart the code only has to contain 2, which matches 明細 2, 12 and 112.
                   frm.rdbPart.Checked = True
                   frm.NnsTxtSearch.Text = "2"
                   subKey(frm, 11)
                   Assert.Equal({mstrALL(1), mstrALL(3), mstrALL(5)}, fncRows(frm))

                   ' In the name search, サ starts only サンダル, and ン is contained in ワンピース and サンダル.
                   frm.rdbNm.Checked = True
                   frm.NnsTxtSearch.Text = "サ"
                   subKey(frm, 11)
                   Assert.Equal({mstrALL(3)}, fncRows(frm))
                   frm.rdbPart.Checked = True
                   frm.NnsTxtSearch.Text = "ン"
                   subKey(frm, 11)
                   Assert.Equal({mstrALL(2), mstrALL(3)}, fncRows(frm))

                   ' A search with no match shows the not-found message and hides the grid.
                   frm.NnsTxtSearch.Text = "無い名前"
                   subKey(frm, 11)
                   Assert.Equal("対象データは見つかりませんでした", mlstMsg.Last)
                   Assert.False(frm.dgvBody.Visible)
               End Sub)
    End Sub

    <Fact> Public Sub 千行を超えると表示するか尋ねる()
        ' The 999 extra rows give 1007 in all, above the 1000 rows named in the test, so the
        ' question comes while the screen starts.
        subDBMake("WITH RECURSIVE N(I) AS (SELECT 1 UNION ALL SELECT I + 1 FROM N WHERE I < 999) INSERT INTO KIKAK SELECT 1, 40, 1, I, 'M' || I FROM N;")
        ' The answer is set before subRun because the question is asked during startup, before
        ' subTest runs.
        mdlgYesNo = DialogResult.No
        subRun(Sub(frm)
                   Assert.StartsWith("対象データが多すぎます。", mlstMsg.Single)
                   Assert.False(frm.dgvBody.Visible)
                   ' Yes lets F11 show every row and restores the default that the other tests
                   ' expect.
                   mdlgYesNo = DialogResult.Yes
                   subKey(frm, 11)
                   Assert.True(frm.dgvBody.Visible)
                   Assert.Equal(1007, frm.dgvBody.Rows.Count)
               End Sub)
    End Sub

    <Fact> Public Sub 範囲の箱は名前を出し逆順を警告し同じ値で次の一覧を開く()
        subDBMake()
        subRun(Sub(frm)
                   ' An empty upper 部門 box is filled with the maximum, 9999.
                   subEnter(frm.txtinPnl1_T, "")
                   Assert.Equal("9999", frm.txtinPnl1_T.Text)
                   subEnter(frm.txtinPnl1_F, "10")
                   ' With equal ends 10–10, both names show, the From box is disabled and the 企画
                   ' combo appears, listing only the 企画 of 部門 10 as code and name.
                   subEnter(frm.txtinPnl1_T, "10")
                   Assert.Equal({"婦人服", "婦人服"}, {frm.lblinPnl1_F.Text, frm.lblinPnl1_T.Text})
                   Assert.False(frm.txtinPnl1_F.Enabled)
                   Assert.True(frm.cboinPnl2_F.Visible)
                   Assert.Equal({"1 春物企画", "2 夏物企画"}, gdtbKIKAKCD.Rows.Cast(Of DataRow).Select(Function(r) r("CDNM").ToString))

                   subEnter(frm.txtinPnl2_F, "2")
                   ' Fixing 企画 to 2 lists its 明細 1 and 12 for the next combo.
                   subEnter(frm.txtinPnl2_T, "2")
                   Assert.Equal("夏物企画", frm.lblinPnl2_T.Text)
                   Assert.True(frm.cboinPnl3_F.Visible)
                   Assert.Equal({"1 ワンピース", "12 サンダル"}, gdtbKIKAKMEIS.Rows.Cast(Of DataRow).Select(Function(r) r("MEISNM").ToString))
                   subEnter(frm.txtinPnl3_F, "12")
                   ' The range 12 to 1 is reversed: both names still appear, and the warning
                   ' follows.
                   subEnter(frm.txtinPnl3_T, "1")
                   Assert.Equal({"サンダル", "ワンピース"}, {frm.lblinPnl3_F.Text, frm.lblinPnl3_T.Text})
                   Assert.Equal("範囲の指定が正しくありません。開始が終了より大きくなっています。", mlstMsg.Last)

                   ' After F3 clears the ranges, 部門 20 lists only 企画 5; 企画 9, which has no 明細 0
                   ' row, is not listed.
                   subKey(frm, 3)
                   subEnter(frm.txtinPnl1_F, "20")
                   subEnter(frm.txtinPnl1_T, "20")
                   Assert.Equal({"5 秋冬企画"}, gdtbKIKAKCD.Rows.Cast(Of DataRow).Select(Function(r) r("CDNM").ToString))
               End Sub)
    End Sub

    <Fact> Public Sub F3は一覧を隠し範囲を戻す()
        subDBMake()
        subRun(Sub(frm)
                   ' F3 hides the grid and sets every box back to its default range: 部門 0–9999,
                   ' and 企画 and 明細 0–999.
                   frm.txtinPnl1_F.Text = "10"
                   frm.txtinPnl3_T.Text = "5"
                   subKey(frm, 3)
                   Assert.False(frm.dgvBody.Visible)
                   Assert.Equal({"0", "9999", "0", "999", "0", "999"},
                                {frm.txtinPnl1_F.Text, frm.txtinPnl1_T.Text, frm.txtinPnl2_F.Text, frm.txtinPnl2_T.Text, frm.txtinPnl3_F.Text, frm.txtinPnl3_T.Text})
               End Sub)
    End Sub

    <Fact> Public Sub 使えないキーは押しても何もせずF11はキーでもボタンでも検索する()
        ' The DELETE runs after the inserts, so the screen starts with no KIKAK rows and shows
        ' only the not-found message. The rows are then inserted again while the screen is open.
        subDBMake("DELETE FROM KIKAK;")
        subRun(Sub(frm)
                   Assert.Equal("対象データは見つかりませんでした", mlstMsg.Single)
                   subSQL(mstrKIKAK)
                   frm.txtinPnl1_T.Text = "10"
                   ' F3 and F12 are not enabled in this state, so the text stays 10 and nothing is
                   ' returned.
                   subKey(frm, 3)
                   subKey(frm, 12)
                   Assert.Equal("10", frm.txtinPnl1_T.Text)
                   Assert.False(frm.mblnOutFlag)

                   ' The stub puts the key name first on each button, so the F11 button is found
                   ' by its text. Clicking it searches 部門 0–10, which gives four rows.
                   frm.CntFP.Controls.OfType(Of Button).First(Function(b) b.Text.StartsWith("F11")).PerformClick()
                   Assert.Equal(4, frm.dgvBody.Rows.Count)
                   frm.txtinPnl1_T.Text = "20"
                   ' A WM_KEYDOWN of F11 on the search box also searches. 部門 0–20 gives seven
                   ' rows, every row except 部門 30.
                   subKeyMsg(frm.NnsTxtSearch, &H100, Keys.F11)
                   Assert.Equal(7, frm.dgvBody.Rows.Count)
               End Sub)
    End Sub

    <Fact> Public Sub 範囲の箱には数字しか入らない()
        subDBMake()
        subRun(Sub(frm)
                   frm.txtinPnl1_F.Text = ""
                   ' WM_CHAR is sent for each character: the letter, the full-width letter and the
                   ' minus sign are dropped, which leaves 123.
                   For Each chr As Char In "a1ｂ2-3"
                       subKeyMsg(frm.txtinPnl1_F, &H102, AscW(chr))
                   Next
                   Assert.Equal("123", frm.txtinPnl1_F.Text)
               End Sub)
    End Sub

End Class
