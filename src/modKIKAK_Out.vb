''' <summary>アイテム企画マスタ出力処理の共通変数。</summary>
Module modKIKAK_Out

#Region "  共通宣言  "
    Public gstrPGMID As String = "frmKIKAK_Out"                  'プログラムＩＤ（帳票・ＣＳＶ）
    Public gstrVER As String = "1.00"                            'バージョン（帳票）
    Public gstrTXT_head As String = "アイテム企画マスタ一覧表"   '帳票の見出し

    Public gobjCommDB As New clsCommDB.clsCommDB
    Public gobjKIKAK As New clsKIKAK
    Public gobjBUMON As New clsBUMON

    Public gdtbBUMON As New DataTable                            '部門のコンボ
    Public gdtbKIKAKCD As New DataTable                          '企画のコンボ
    Public gdtbKIKAKMEIS As New DataTable                        '企画明細のコンボ
    Public gDBTable As New DataTable                             '検索結果（一覧・帳票・ＣＳＶ）
    Public gudtItemNM(6) As String                               '一覧・ＣＳＶの見出し（1～6 は選択列の順）

    Public gintPrintType As Integer                              '1:プレビュー 2:即印字 3:ＰＤＦ
    Public gcntFP As cntFkeyPanel86.cntFkeyPanel86

    Public gstrAPL_PATH As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public glngIni担当者 As Long
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gstrIniPDF_PATH As String

    Public blnDBOpen As Boolean                                  '自分で開いた接続（閉じるときに閉じる）
#End Region

    ''' <summary>:名前 のパラメータ（名前と値を交互に渡す）付きの SQL を実行して dtb に入れる。失敗すればログに書いて False。</summary>
    Public Function fncSQL_Fill(ByVal cnn As OracleClient.OracleConnection, ByVal objCommDB As clsCommDB.clsCommDB, ByVal strSQL As String,
                                ByVal dtb As DataTable, ByVal ParamArray objPrm() As Object) As Boolean
        Dim cmd As New OracleClient.OracleCommand(strSQL, cnn)
        ' objPrm must alternate names and values, so its count is even. ("KAISYA", 1, "CD", 20)
        ' binds :KAISYA to 1 and :CD to 20, with the names given without the colon.
        For i As Integer = 0 To objPrm.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(objPrm(i)), objPrm(i + 1))
        Next
        ' Only Fill is inside Try. An error there is logged with gstrPGMID as a prefix, e.g.
        ' "frmKIKAK_Out," followed by the message, and returns False instead of throwing.
        Try
            ' Fill appends to whatever dtb already holds, which is why callers clear it or pass a
            ' new table.
            Call New OracleClient.OracleDataAdapter(cmd).Fill(dtb)
            Return True
        Catch ex As Exception
            objCommDB.psbログ出力(gstrPGMID & "," & ex.Message)
            Return False
        End Try
    End Function

End Module
