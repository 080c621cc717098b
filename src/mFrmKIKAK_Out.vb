''' <summary>
''' Lets an operator narrow the KIKAK table by three code ranges and an optional code or name
''' filter, lists the matches in dgvBody, and then prints, writes a PDF or writes a CSV of the
''' result, or hands one picked row back to the caller. Panel 1 (BUMON), panel 2 (KIKAKCD) and panel
''' 3 (KIKAKMEIS) cascade: once From equals To on one panel, that panel is locked and the next
''' panel's combos are filled with the codes under that value. A search rebuilds mstrSQL from the
''' range boxes in subNewSQL_Set and adds a LIKE clause from subEdit_Selection when the search box
''' holds text. fcGet_Exec then runs it into the shared gDBTable, which both the grid and the CSV
''' writer read. Function keys are switched through the Fkey array, which subChangeState and the
''' search code edit and subFkey_Function pushes to CntFP. A caller may set the public In fields and
''' an open mcnnMate before showing the form, and read mblnOutFlag and the Out fields after it
''' closes.
''' </summary>
Public Class mFrmKIKAK_OUT

#Region "  共通宣言  "

    ''' <summary>
    ''' If a caller opens this connection before the form loads, mfrm_Load reuses it instead of
    ''' opening its own, and blnDBOpen stays unset so FormClosed leaves it open for the caller.
    ''' </summary>
    Public mcnnMate As New OracleClient.OracleConnection
    Dim mcmdMate As New OracleClient.OracleCommand
    ''' <summary>
    ''' 0 is list-and-pick mode: F12 can be enabled and picking a row closes the form. Any other
    ''' value, 1 by default, titles the screen as the output screen and keeps it open after a pick.
    ''' </summary>
    Public mintInMode As Integer = 1
    Public mintInMaster As Integer
    Public mintInKaisya As Integer
    ''' <summary>
    ''' Assigned to mbln有効 on every SQL build; of its elements only index 0 is read, in
    ''' subChangeState, to decide whether the print, PDF and CSV keys are on.
    ''' </summary>
    Public mblnIn有効(50) As Boolean
    ''' <summary>
    ''' When a panel's flag is set before load, the panel setup shows the label and fills the range
    ''' boxes from these name and From/To fields.
    ''' </summary>
    Public mblnInCond1_Flag As Boolean
    Public mstrInCond1_Name As String
    Public mlngInCond1_From As Long
    Public mlngInCond1_To As Long
    Public mblnInCond2_Flag As Boolean
    Public mstrInCond2_Name As String
    Public mlngInCond2_From As Long
    Public mlngInCond2_To As Long
    Public mblnInCond3_Flag As Boolean
    Public mstrInCond3_Name As String
    Public mlngInCond3_From As Long
    Public mlngInCond3_To As Long
    Public mlngInTanto As Long
    Public mlngInCd As Long
    Public mbln選択 As Boolean = False
    ''' <summary>
    ''' Set True by subOutData_Set when a row is picked and False when F1 closes the form; the
    ''' caller reads it together with the Out fields below.
    ''' </summary>
    Public mblnOutFlag As Boolean
    Public mlngOutCond1 As Long
    Public mlngOutCond2 As Long
    ''' <summary>
    ''' The next four fields are filled from the grid's current row by subOutData_Set and are the
    ''' values handed back to the caller.
    ''' </summary>
    Public mintOutBumon As Integer
    Public mintOutKikakCd As Integer
    Public mintOutKikakMeis As Integer
    Public mlngOutCD As Long
    Public mstrOutNM As String
    ''' <summary>
    ''' Read by subChangeState: element 0 False turns the output keys on. Until the first SQL build
    ''' assigns it from mblnIn有効, every element is False.
    ''' </summary>
    Public mbln有効(50) As Boolean

    ''' <summary>
    ''' The SQL pieces: mstrSQL_Main holds SELECT through the range conditions, mstrSQL_Where the
    ''' optional LIKE, mstrSQL_Order the sort, and mstrSQL the text fcGet_Exec runs.
    ''' </summary>
    Dim mstrCD As String
    ''' <summary>
    ''' Set by pnlCd_Kana_Ctrl and subEdit_Selection; 1 filters on the code column and 2 on the name
    ''' column.
    ''' </summary>
    Dim mintSearchMode As Integer
    Dim mstrSearch1 As String
    Dim mstrSearch2 As String
    Dim mstrSQL As String
    Dim mstrSQL_Main As String
    Dim mstrSQL_Where As String
    Dim mstrSQL_Order As String

    ''' <summary>
    ''' False until subDataGrid_Set has built the six columns once; later searches only rebind the
    ''' DataSource.
    ''' </summary>
    Private blnDataGrid_set As Boolean


    Private mlngCond1_From As Long
    Private mlngCond1_To As Long
    Private mlngCond2_From As Long
    Private mlngCond2_To As Long
    Private mlngCond3_From As Long
    Private mlngCond3_To As Long

    ''' <summary>
    ''' Integer bounds parsed from the six range boxes in subNewSQL_Set and written into the BETWEEN
    ''' clauses.
    ''' </summary>
    Private mintBUMON_F As Integer
    Private mintBUMON_T As Integer
    Private mintKIKAKCD_F As Integer
    Private mintKIKAKCD_T As Integer
    Private mintKIKAKMEIS_F As Integer
    Private mintKIKAKMEIS_T As Integer


    ''' <summary>
    ''' Indexed by key number, so Fkey(5) is F5. subChangeState and fcGet_Exec change entries, but
    ''' CntFP shows nothing new until subFkey_Function copies the array back.
    ''' </summary>
    Private Fkey(24) As Boolean             'ファンクションキー制御配列
    ''' <summary>
    ''' Used as the prefix of the log line written after a CSV export.
    ''' </summary>
    Private mstrPGMID As String = "mFrmKIKAK_Out"         'プログラムＩＤ

    '#04
    Public mudtItemNM(5) As String
    '#04 start-----------------------------------------------------------------------------------------------------------------------
    Private Const F終了 As Integer = 1
    ''' <summary>
    ''' Each constant is both a function-key number and the index into Fkey and the CntFP arrays,
    ''' e.g. F検索 = 11 is F11.
    ''' </summary>
    Private Const F中止 As Integer = 3
    Private Const F印刷 As Integer = 5
    Private Const F即印刷 As Integer = 6
    Private Const FＰＤＦ As Integer = 7
    Private Const FＣＳＶ As Integer = 8
    Private Const F検索 As Integer = 11
    Private Const F選択 As Integer = 12
    '#04 end-------------------------------------------------------------------------------------------------------------------------
#End Region
    ''' <summary>
    ''' Bounds of whichever combo is dropped down, saved when it widens and restored when it closes;
    ''' all six combos share this one pair.
    ''' </summary>
    Private intSaveLeft As Integer
    Private intSaveSize As Integer
#Region "  Main処理  "

    ''' <summary>
    ''' Runs the form's default instance as the application's main window.
    ''' </summary>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(mFrmKIKAK_OUT)
    End Sub

#End Region

    ''' <summary>
    ''' Attached in mfrm_Shown to the six range boxes, so a click selects the whole value and typing
    ''' replaces it instead of inserting into it.
    ''' </summary>
    Private Sub subTextBox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim text_box As TextBox = DirectCast(sender, TextBox)
        ' そのコントロールのテキストをすべて選択する.
        text_box.SelectAll()
    End Sub

#Region "  イベントプロシージャ（フォーム制御）  "

#Region " FormClosed時の処理 (INIファイルへの書き込み) "
    ''' <summary>
    ''' Writes the last CSV folder back to the settings object, which is updated after each
    ''' successful CSV export. It then ends the common session and closes the connection only when
    ''' this form opened it (blnDBOpen).
    ''' </summary>
    Private Sub mFrmKIKAK_OUT_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


        ' Must run before psb共通終了 so the settings object still takes the value.
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        'common session offline
        gobjCommDB.psb共通終了()

        If blnDBOpen = True Then
            gobjCommDB.mcnnMate.Close()
        End If

    End Sub
#End Region

#Region "   Form Load処理 "
    ''' <summary>
    ''' Order matters: the path is set before common start-up, the connection is opened or adopted
    ''' before the lookup objects receive it, and the settings are read before mfrm_load_sub, whose
    ''' panel setup already queries BUMON names. A failure to start or to connect shows a message
    ''' and ends the process with End.
    ''' </summary>
    Private Sub mfrm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'アプリケーションパス取得
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH

        '共通初期処理
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If

        'ＤＢオープン
        If mcnnMate.State = ConnectionState.Closed Then
            '通常起動
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            blnDBOpen = True
        Else
            '出荷・対仕入照合からの呼び出し
            gobjCommDB.mcnnMate = mcnnMate
        End If

        ' Both lookup objects must share the connection and gobjCommDB before any panel setup
        ' runs, because subパネル設定1 loads BUMON names during load.
        gobjKIKAK.mcnnMate = gobjCommDB.mcnnMate
        gobjBUMON.mcnnMate = gobjCommDB.mcnnMate

        gobjKIKAK.mobjcommDB = gobjCommDB
        gobjBUMON.mobjcommDB = gobjCommDB


        'System情報取得
        gobjCommDB.pfcGetSysdate()
        ' Start date and time of the session, read from the database clock just fetched by
        ' pfcGetSysdate.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        'INIファイルからDB情報取得
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        'コマンドライン受け取り
        If mlngInTanto = 0 Then
            glngIni担当者 = CInt(gobjCommDB.Xml初期設定.Xml担当者)    '概要
        Else
            glngIni担当者 = mlngInTanto
        End If

        mfrm_load_sub()

    End Sub
    ''' <summary>
    ''' Sets the fixed form and grid look, fills the caption names, and resets all three panels with
    ''' int初期 0, which hides the panel 2 and 3 combos. It then titles the screen by mintInMode and
    ''' leaves it in the entry state.
    ''' </summary>
    Private Sub mfrm_load_sub()
        mintInKaisya = gintIni会社
        With Me
            .KeyPreview = True
            .StartPosition = FormStartPosition.CenterScreen
            .MaximizeBox = False
            .MinimizeBox = False
            .FormBorderStyle = FormBorderStyle.Fixed3D
        End With

        With dgvBody
            .AllowUserToResizeRows = False
            .RowHeadersVisible = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AlternatingRowsDefaultCellStyle.BackColor = Color.LightCyan
        End With

        cboinPnl2_F.Visible = True
        cboinPnl2_T.Visible = True

        Call subSetitemNM()

        Call subパネル設定1(0)
        Call subパネル設定2(0)
        Call subパネル設定3(0)

        ' The search button is hidden; F11 runs the same subSearch_Syori.
        cmdSearch.Visible = False

        If mintInMode = 0 Then
            lblTITLE.Text = "アイテム企画マスタ検索（　一覧表示　）"
        Else
            lblTITLE.Text = "アイテム企画マスタ出力処理"
        End If
        Call subChangeState(0)
    End Sub

    ''' <summary>
    ''' Fills gudtItemNM(1) to (6), which become the grid headers and the CSV caption row, so it
    ''' must run before subDataGrid_Set and fncCSV_Write_Title.
    ''' </summary>
    Private Sub subSetitemNM()
        gudtItemNM(1) = "アイテム"
        gudtItemNM(2) = "アイテム名称"
        gudtItemNM(3) = "企画"
        gudtItemNM(4) = "企画名称"
        gudtItemNM(5) = "企画明細"
        gudtItemNM(6) = "企画明細名称"

    End Sub

    ''' <summary>
    ''' Resets the BUMON range panel: 4-digit boxes, range 0 to 9999, cleared name labels, and
    ''' combos rebound to a freshly loaded gdtbBUMON.
    ''' </summary>
    Private Sub subパネル設定1(ByVal int初期 As Integer)
        With lblinPnl1_1
            .BorderStyle = BorderStyle.Fixed3D
        End With
        With txtinPnl1_F
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 4
            .MaxLength = 4
        End With
        With txtinPnl1_T
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 4
            .MaxLength = 4
        End With
        cboinPnl1_F.Enabled = True
        cboinPnl1_T.Enabled = True
        If mblnInCond1_Flag = True Then

            lblinPnl1_1.Visible = True
            lblinPnl1_mark.Visible = True
            lblinPnl1_1.Text = mstrInCond1_Name

            With txtinPnl1_F
                .Visible = True
                .Text = Format(mlngInCond1_From, "############0")
                .NnsMaxByte = 4
                .MaxLength = 4
            End With
            With txtinPnl1_T
                .Visible = True
                .Text = Format(mlngInCond1_To, "############0")
                .NnsMaxByte = 4
                .MaxLength = 4
            End With
        End If

        ' mudtItemNM is filled from gobjKIKAK the first time subDataGrid_Set runs; before that the
        ' fixed caption is shown.
        If mudtItemNM(2) = Nothing Then
            lblinPnl1_1.Text = "アイテム"
        Else
            lblinPnl1_1.Text = mudtItemNM(2)
        End If
        lblinPnl1_F.Text = ""
        lblinPnl1_T.Text = ""
        ' 0 to 9999 spans every 4-digit code, so an untouched panel 1 does not narrow the search.
        txtinPnl1_F.Text = "0"
        txtinPnl1_T.Text = "9999"

        ' The list must be loaded before subSETcob binds it to the combos.
        Call subGetBUMONNM()
        Call subSETcob()

    End Sub

    ''' <summary>
    ''' Resets the KIKAKCD range panel to 3-digit boxes and 0 to 999. With int初期 0, used on load and
    ''' cancel, its combos are hidden; with 1, passed by subCobinf once a single BUMON is chosen,
    ''' the combos get that BUMON's KIKAKCD list.
    ''' </summary>
    Private Sub subパネル設定2(ByVal int初期 As Integer)
        With lblinPnl2_1
            .BorderStyle = BorderStyle.Fixed3D
        End With
        With txtinPnl2_F
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 3
            .MaxLength = 3
        End With
        With txtinPnl2_T
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 3
            .MaxLength = 3
        End With
        cboinPnl2_F.Enabled = True
        cboinPnl2_T.Enabled = True
        If mblnInCond2_Flag = True Then

            lblinPnl2_1.Visible = True
            lblinPnl2_mark.Visible = True
            lblinPnl2_1.Text = mstrInCond1_Name

            With txtinPnl2_F
                .Visible = True
                .Text = Format(mlngInCond1_From, "############0")
                .NnsMaxByte = 3
                .MaxLength = 3
            End With
            With txtinPnl2_T
                .Visible = True
                .Text = Format(mlngInCond1_To, "############0")
                .NnsMaxByte = 3
                .MaxLength = 3
            End With

        End If

        If mudtItemNM(3) = Nothing Then
            lblinPnl2_1.Text = "企画"
        Else
            lblinPnl2_1.Text = mudtItemNM(3)
        End If
        lblinPnl2_F.Text = ""
        lblinPnl2_T.Text = ""
        ' 0 to 999 spans every 3-digit code, so an untouched panel 2 does not narrow the search.
        txtinPnl2_F.Text = "0"
        txtinPnl2_T.Text = "999"

        ' The combo list depends on panel 1 holding a single BUMON, so it is only loaded when
        ' subCobinf asks for it.
        If int初期 = 0 Then
            cboinPnl2_F.Visible = False
            cboinPnl2_T.Visible = False
        Else
            Call subGetKIKAKNM()
            Call subSETcob2()
        End If

    End Sub
    ''' <summary>
    ''' Same reset for the KIKAKMEIS range panel; with int初期 1, passed by subCobinf2, the combos get
    ''' the details under the single BUMON and KIKAKCD chosen above.
    ''' </summary>
    Private Sub subパネル設定3(ByVal int初期 As Integer)
        With lblinPnl3_1
            .BorderStyle = BorderStyle.Fixed3D
        End With
        With txtinPnl3_F
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 3
            .MaxLength = 3
        End With
        With txtinPnl3_T
            .Visible = True
            .Enabled = True
            .NnsMaxByte = 3
            .MaxLength = 3
        End With
        If mblnInCond3_Flag = True Then

            lblinPnl3_1.Visible = True
            lblinPnl3_mark.Visible = True
            lblinPnl3_1.Text = mstrInCond1_Name

            With txtinPnl3_F
                .Visible = True
                .Text = Format(mlngInCond1_From, "############0")
                .NnsMaxByte = 3
                .MaxLength = 3
            End With
            With txtinPnl3_T
                .Visible = True
                .Text = Format(mlngInCond1_To, "############0")
                .NnsMaxByte = 3
                .MaxLength = 3
            End With
        End If

        If mudtItemNM(4) = Nothing Then
            lblinPnl3_1.Text = "企画明細"
        Else
            lblinPnl3_1.Text = mudtItemNM(4)
        End If
        lblinPnl3_F.Text = ""
        lblinPnl3_T.Text = ""
        txtinPnl3_F.Text = "0"
        txtinPnl3_T.Text = "999"

        ' The detail list needs a single BUMON and KIKAKCD, so it is only loaded when subCobinf2
        ' passes 1.
        If int初期 = 0 Then
            cboinPnl3_F.Visible = False
            cboinPnl3_T.Visible = False
        Else
            Call subGetKIKAKMEISNM()
            Call subSETcob3()
        End If

    End Sub

    ''' <summary>
    ''' Sets up the function-key panel: F1 exit, F3 cancel (off), F5 display, F6 immediate print, F7
    ''' PDF, F8 CSV, F11 search and F12 select (off). It then builds the default query from the
    ''' panel values set in Load and runs it at once, so the grid opens already filled. With no
    ''' rows, or when the user declines a large result, the screen stays in the entry state.
    ''' </summary>
    Private Sub mfrm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' ***** ファンクションキー制御 *****
        CntFP.mcntFP_Init()
        With CntFP

            .mcntFPintF_FUNC(0) = True

            .mcntFPintF_FUNC(F終了) = True           '終了
            .mcntFPstrL_NAME(F終了) = "F1"
            .mcntFPstrB_NAME(F終了) = "終了"
            .mcntFPcolBColor(F終了) = Color.LightCoral
            .mcntFPcolFColor(F終了) = Color.Black

            .mcntFPintF_FUNC(F中止) = False         '中止
            .mcntFPstrL_NAME(F中止) = "F3"
            .mcntFPstrB_NAME(F中止) = "中止"
            .mcntFPcolBColor(F中止) = Color.LightPink
            .mcntFPcolFColor(F中止) = Color.Red

            .mcntFPintF_FUNC(F印刷) = True          '印刷
            .mcntFPstrL_NAME(F印刷) = "F5"
            .mcntFPstrB_NAME(F印刷) = "表示"
            .mcntFPcolBColor(F印刷) = Color.LightGray
            .mcntFPcolFColor(F印刷) = Color.Black

            .mcntFPintF_FUNC(F即印刷) = True          '印刷
            .mcntFPstrL_NAME(F即印刷) = "F6"
            .mcntFPstrB_NAME(F即印刷) = "即印字"
            .mcntFPcolBColor(F即印刷) = Color.LightGray
            .mcntFPcolFColor(F即印刷) = Color.Black

            .mcntFPintF_FUNC(FＰＤＦ) = True          'ＰＤＦ
            .mcntFPstrL_NAME(FＰＤＦ) = "F7"
            .mcntFPstrB_NAME(FＰＤＦ) = "ＰＤＦ"
            .mcntFPcolBColor(FＰＤＦ) = Color.LightGray
            .mcntFPcolFColor(FＰＤＦ) = Color.Black

            .mcntFPintF_FUNC(FＣＳＶ) = True          'ＣＳＶ
            .mcntFPstrL_NAME(FＣＳＶ) = "F8"
            .mcntFPstrB_NAME(FＣＳＶ) = "ＣＳＶ"
            .mcntFPcolBColor(FＣＳＶ) = Color.LightGray
            .mcntFPcolFColor(FＣＳＶ) = Color.Black

            .mcntFPintF_FUNC(F検索) = True          ''検索
            .mcntFPstrL_NAME(F検索) = "F11"
            .mcntFPstrB_NAME(F検索) = "検索"
            .mcntFPcolBColor(F検索) = Color.LightGray
            .mcntFPcolFColor(F検索) = Color.Black

            .mcntFPintF_FUNC(F選択) = False          ''選択
            .mcntFPstrL_NAME(F選択) = "F12"
            .mcntFPstrB_NAME(F選択) = "選択"
            .mcntFPcolBColor(F選択) = Color.WhiteSmoke
            .mcntFPcolFColor(F選択) = Color.DarkGreen

        End With

        'ファンクションキー制御配列にコピー
        Fkey = CntFP.mcntFPintF_FUNC

        'ファンクションコントロールパネル初期化
        CntFP.cntsubFP_Disp(1)
        ' The range boxes still hold the defaults from load, so this first query lists every
        ' detail row of the company.
        subNewSQL_Set(mintInMaster)


        ' Forces the columns to be built on the first successful search.
        blnDataGrid_set = False
        AddHandler Me.txtinPnl1_T.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)
        AddHandler Me.txtinPnl1_F.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)
        AddHandler Me.txtinPnl2_T.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)
        AddHandler Me.txtinPnl2_F.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)
        AddHandler Me.txtinPnl3_T.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)
        AddHandler Me.txtinPnl3_F.MouseClick, New MouseEventHandler(AddressOf subTextBox_MouseClick)

        ' On success the first cell is selected so Enter or F12 can pick a row straight away.
        If fcGet_Exec() Then
            Call subChangeState(1)
            dgvBody.Select()
            dgvBody.Rows(0).Cells(0).Selected = True
            Exit Sub
        End If

        Call subChangeState(0)
        NnsTxtSearch.Focus()

    End Sub

    ''' <summary>
    ''' Pushes Fkey to CntFP and redraws the key panel; it has to be called after every change to
    ''' Fkey for the keys on screen to match the state.
    ''' </summary>
    Private Sub subFkey_Function()

        '/** ファンクションキー制御 **/
        CntFP.mcntFPintF_FUNC = Fkey
        CntFP.cntsubFP_Disp(1)

    End Sub

#End Region

#Region "   フォームキー入力判定処理 "

    ''' <summary>
    ''' KeyPreview, set in mfrm_load_sub, lets the form see keys before the focused control does.
    ''' </summary>
    Private Sub mfrm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' ***** ファンクションキー制御 *****
        If (e.KeyCode - Keys.F1) + 1 >= 1 And (e.KeyCode - Keys.F1) + 1 <= 24 Then
            CntFP.cntFkey_Down_Chk((e.KeyCode - Keys.F1) + 1)
            Exit Sub
        End If

    End Sub

#End Region

#Region "   ファンクションキー制御処理 "
    ''' <summary>
    ''' Runs when CntFP reports a function key; e is the key number. It clears the progress bar and
    ''' message line, then dispatches on the key.
    ''' </summary>
    Private Sub CntFP_cntFkey_Down(ByVal e As System.Int32) Handles CntFP.cntFkey_Down

        ' The panel is stored in gcntFP before any dispatched action runs.
        gcntFP = CntFP

        CntFP.mcntFPintPbar(1) = 0
        CntFP.cntsubFP_Disp(6)
        CntFP.mcntFPstrMsg = " "
        CntFP.cntsubFP_Disp(5)
        'キー押下処理
        If e = F終了 Then
            '終了（閉じる）
            mblnOutFlag = False
            Me.Close()
        ElseIf e = F中止 Then
            'Cancel
            Call subProc_Cancel()

        ElseIf e = F印刷 Then
            ' gintPrintType tells mFrmRptPrint which output to make: 1 for F5 display, 2 for F6
            ' immediate print, 3 for PDF. Setting the default instance to Nothing afterwards makes
            ' the next use create a fresh form.
            gintPrintType = 1
            mFrmRptPrint.ShowDialog()
            mFrmRptPrint = Nothing

        ElseIf e = F即印刷 Then
            gintPrintType = 2
            mFrmRptPrint.ShowDialog()
            mFrmRptPrint = Nothing

        ElseIf e = FＰＤＦ Then
            CntFP.mcntFPstrMsg = "ＰＤＦ書出し中です。"
            CntFP.cntsubFP_Disp(5)
            ' The PDF save dialog runs first, and the print form is opened only when it returns
            ' status 0.
            If fncPDFFile_Out() = 0 Then
                gintPrintType = 3
                mFrmRptPrint.ShowDialog()
                mFrmRptPrint = Nothing
            End If

        ElseIf e = FＣＳＶ Then

            Call subＣＳＶ書出処理()

        ElseIf e = F検索 Then
            subSearch_Syori()

        ElseIf e = F選択 Then
            ' subOutData_Set already sets mblnOutFlag True; in mode 0 it also closes the form.
            subOutData_Set()
            mblnOutFlag = True
        End If
        e = 0
    End Sub

#End Region

#Region " SQL生成 "

    ''' <summary>
    ''' Fills any blank range box with its panel's default, parses the six bounds and builds the
    ''' query. A holds the detail rows; B supplies the BUMON name and C the KIKAKCD name from the
    ''' row whose KIKAKMEIS is 0. Both are Oracle outer joins, so a missing name leaves the row in
    ''' the list, and NVL shows it as a single space. Example: with 0–9999, 0–999 and 0–999, every
    ''' detail row of company mintInKaisya is listed.
    ''' </summary>
    Private Sub subNewSQL_Set(ByVal intMaster As Integer)
        mstrSQL = ""
        mstrSQL_Main = ""
        mstrSQL_Where = ""
        mbln有効 = mblnIn有効
        If txtinPnl2_F.Text = "" Then
            txtinPnl2_F.Text = "0"
        End If
        If txtinPnl1_F.Text = "" Then txtinPnl1_F.Text = "0"
        If txtinPnl1_T.Text = "" Then txtinPnl1_T.Text = "9999"
        If txtinPnl2_T.Text = "" Then txtinPnl2_T.Text = "999"
        If txtinPnl3_F.Text = "" Then txtinPnl3_F.Text = "0"
        If txtinPnl3_T.Text = "" Then txtinPnl3_T.Text = "999"
        ' Text is converted to Integer here, so each range box must hold a number when a search
        ' runs. An empty box is given its panel's start value above; non-numeric text throws
        ' InvalidCastException.
        mintBUMON_F = txtinPnl1_F.Text
        mintBUMON_T = txtinPnl1_T.Text
        mintKIKAKCD_F = txtinPnl2_F.Text
        mintKIKAKCD_T = txtinPnl2_T.Text
        mintKIKAKMEIS_F = txtinPnl3_F.Text
        mintKIKAKMEIS_T = txtinPnl3_T.Text

        mstrSQL_Main = mstrSQL_Main & " SELECT "
        mstrSQL_Main = mstrSQL_Main & "  NVL(A.BUMON ,    0) AS BUMON"
        mstrSQL_Main = mstrSQL_Main & " ,NVL(B.NM,      ' ') AS BUMONNM"
        mstrSQL_Main = mstrSQL_Main & " ,NVL(A.KIKAKCD ,  0) AS KIKAKCD"
        mstrSQL_Main = mstrSQL_Main & " ,NVL(C.NM,      ' ') AS KIKAKCDNM"
        mstrSQL_Main = mstrSQL_Main & " ,NVL(A.KIKAKMEIS, 0) AS KIKAKMEIS"
        mstrSQL_Main = mstrSQL_Main & " ,NVL(A.NM,      ' ') AS NM"
        mstrSQL_Main = mstrSQL_Main & " FROM KIKAK A , BUMON B , KIKAK C "

        ' mintInKaisya is set from the settings company in mfrm_load_sub.
        mstrSQL_Main = mstrSQL_Main & " WHERE A.KAISYA = " & mintInKaisya
        mstrSQL_Main = mstrSQL_Main & " AND   A.KAISYA =  B.KAISYA(+) "
        mstrSQL_Main = mstrSQL_Main & " AND   A.BUMON  =  B.CD(+) "
        mstrSQL_Main = mstrSQL_Main & " AND   A.KAISYA   =  C.KAISYA(+) "
        mstrSQL_Main = mstrSQL_Main & " AND   A.BUMON    =  C.BUMON(+) "
        mstrSQL_Main = mstrSQL_Main & " AND   A.KIKAKCD  =  C.KIKAKCD(+) "
        ' C is limited to the row with KIKAKMEIS 0, which supplies the KIKAKCD name.
        mstrSQL_Main = mstrSQL_Main & " AND   0          =  C.KIKAKMEIS(+) "
        mstrSQL_Main = mstrSQL_Main & " AND A.BUMON   BETWEEN  " & mintBUMON_F & " AND " & mintBUMON_T
        mstrSQL_Main = mstrSQL_Main & " AND A.KIKAKCD BETWEEN  " & mintKIKAKCD_F & " AND " & mintKIKAKCD_T
        mstrSQL_Main = mstrSQL_Main & " AND A.KIKAKMEIS BETWEEN  " & mintKIKAKMEIS_F & " AND " & mintKIKAKMEIS_T
        ' Rows with KIKAKMEIS 0 are excluded, so even a panel 3 From of 0 lists details from 1
        ' upward.
        mstrSQL_Main = mstrSQL_Main & " AND A.KIKAKMEIS > 0 "
        ' Column positions 1, 3 and 5 are BUMON, KIKAKCD and KIKAKMEIS, so rows come in code
        ' order.
        mstrSQL_Order = " ORDER BY 1,3,5 "

        mstrSQL = mstrSQL_Main & mstrSQL_Order

    End Sub


#End Region

#Region "   検索ボタン処理（１回目）"
    ''' <summary>
    ''' The button is hidden in mfrm_load_sub; the same search runs from F11.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        subSearch_Syori()
    End Sub

    ''' <summary>
    ''' Rebuilds the query from the current range boxes and appends the LIKE filter when the search
    ''' box holds text. It then runs the query, and on success switches to the result state and
    ''' selects the first cell. On failure the grid stays hidden as fcGet_Exec left it.
    ''' </summary>
    Private Sub subSearch_Syori()
        mbln有効 = mblnIn有効
        mstrSQL = ""
        mstrSQL_Where = ""
        subNewSQL_Set(mintInMaster)

        If NnsTxtSearch.Text.Length = 0 Then
            mstrSQL = mstrSQL_Main & mstrSQL_Order
        Else
            Call subEdit_Selection()
            mstrSQL = mstrSQL_Main & " " & mstrSQL_Where & mstrSQL_Order
        End If


        If fcGet_Exec() Then
            Call subChangeState(1)
            dgvBody.Select()
            dgvBody.Rows(0).Cells(0).Selected = True
            Exit Sub
        End If
    End Sub

#End Region

#Region "   終了処理 "
    ''' <summary>
    ''' Same effect as F1: no pick is reported, then the form closes.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '終了（閉じる）
        mblnOutFlag = False
        Me.Close()
    End Sub
#End Region

#Region "   中止処理  "
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Cancel
        Call subProc_Cancel()
    End Sub
#End Region

#Region "　検索 Validate 処理部"
    ''' <summary>
    ''' In numeric mode a value of 0 or less is cleared, so a search never filters on a zero or
    ''' negative code; e.g. "0" becomes empty and "12" stays.
    ''' </summary>
    Private Sub NnsTxtSearch_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles NnsTxtSearch.Validated
        If NnsTxtSearch.Text.Trim.Length > 0 Then
            If NnsTxtSearch.NnsMode = NnsTextBox.NnsTextBox.USE_MODE.NUM AndAlso CInt(NnsTxtSearch.Text.TrimEnd) <= 0 Then
                NnsTxtSearch.Text = ""
            End If
        End If

    End Sub
#End Region

#Region "   ラジオボタン処理部（コード検索、カナ検索）   "
    ''' <summary>
    ''' Either radio button reconfigures the search box and returns focus to it.
    ''' </summary>
    Private Sub rdbCd_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCd.CheckedChanged
        Call pnlCd_Kana_Ctrl()
        NnsTxtSearch.Focus()
    End Sub
    Private Sub rdbNm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbNm.CheckedChanged
        Call pnlCd_Kana_Ctrl()
        NnsTxtSearch.Focus()
    End Sub

    ''' <summary>
    ''' Code mode gives numeric input with the IME off, up to 4 characters and partial match. Name
    ''' mode gives any text with the hiragana IME, up to 20 characters or bytes and prefix match.
    ''' Either way the box is cleared so text typed for one mode is not searched in the other.
    ''' </summary>
    Private Sub pnlCd_Kana_Ctrl()
        If rdbCd.Checked = True Then
            rdbFront.Checked = False
            rdbPart.Visible = True
            rdbPart.Checked = True
            NnsTxtSearch.Text = ""
            NnsTxtSearch.ImeMode = ImeMode.Disable
            NnsTxtSearch.NnsMode = NnsTextBox.NnsTextBox.USE_MODE.NUM
            NnsTxtSearch.MaxLength = 4
            mintSearchMode = 0
        Else
            rdbFront.Checked = True
            rdbPart.Checked = False
            rdbPart.Visible = True

            NnsTxtSearch.Text = ""
            NnsTxtSearch.ImeMode = ImeMode.Hiragana
            NnsTxtSearch.NnsMode = NnsTextBox.NnsTextBox.USE_MODE.ALL
            NnsTxtSearch.NnsFormat = ""
            NnsTxtSearch.MaxLength = 20
            NnsTxtSearch.NnsMaxByte = 20
            mintSearchMode = 0
        End If
    End Sub
#End Region

#Region "   画面状態変更現理  "
    ''' <summary>
    ''' Mode 0 is the entry state: grid hidden, F3 and F12 off, search reset to code with prefix
    ''' match. Mode 1 is the result state: grid shown, F3 on, and F12 on only in pick mode. The
    ''' output keys follow mbln有効(0) in both states.
    ''' </summary>
    Private Sub subChangeState(ByVal mode As Integer)
        If mode = 0 Then
            dgvBody.Visible = False
            Fkey(F中止) = False
            Fkey(F選択) = False
            rdbCd.Checked = True
            rdbFront.Checked = True
            NnsTxtSearch.Text = ""
            NnsTxtSearch.Focus()
            'ブロックの選択表示解除無し
        Else
            dgvBody.Visible = True
            Fkey(F中止) = True
            If mintInMode = 0 Then
                Fkey(F選択) = True
            End If
        End If

        ' False (the default) enables print, PDF and CSV; a True set by the caller in mblnIn有効(0)
        ' disables all four.
        If mbln有効(0) = False Then
            Fkey(F印刷) = True
            Fkey(F即印刷) = True
            Fkey(FＰＤＦ) = True
            Fkey(FＣＳＶ) = True
        Else
            Fkey(F印刷) = False
            Fkey(F即印刷) = False
            Fkey(FＰＤＦ) = False
            Fkey(FＣＳＶ) = False
        End If
        ' ファンクションキー設定
        Call subFkey_Function()
    End Sub
#End Region

#Region "   中止処理  "
    ''' <summary>
    ''' Returns to a blank search: hides the grid, clears the search text, turns F12 off and resets
    ''' all three panels. The panel resets re-enable the boxes and combos that subCobinf and
    ''' subCobinf2 locked, so the cascade starts over from panel 1. Then it redraws the keys and
    ''' clears the progress bar and message.
    ''' </summary>
    Private Sub subProc_Cancel()

        dgvBody.Visible = False

        NnsTxtSearch.Text = ""

        Fkey(F選択) = False
        Call subパネル設定1(0)
        Call subパネル設定2(0)
        Call subパネル設定3(0)
        NnsTxtSearch.Focus()

        subFkey_Function()

        CntFP.mcntFPintPbar(0) = 0
        CntFP.cntsubFP_Disp(6)
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)


    End Sub

#End Region

#Region "  SQL文編集部  "

    ''' <summary>
    ''' Picks the column from the radio buttons and the pattern from the match buttons. Examples:
    ''' code mode, prefix, "12" gives A.KIKAKMEIS LIKE '12%'; name mode, partial, "ab" gives A.NM
    ''' LIKE '%ab%'. Quotes are doubled so a typed quote stays inside the literal.
    ''' </summary>
    Private Sub subEdit_Selection()
        'サーチモード 0:全件検索 , 1:コード前方一致, 2:カナ名前方一致
        mintSearchMode = 0
        mstrSearch1 = ""
        mstrSearch2 = ""

        If rdbCd.Checked = True Then
            mintSearchMode = 1
            mstrSearch1 = NnsTxtSearch.Text.Trim
        Else
            mintSearchMode = 2
            mstrSearch2 = NnsTxtSearch.Text.Trim
        End If

        If rdbFront.Checked = True Then
            mstrSearch1 = mstrSearch1 & "%"
            mstrSearch2 = mstrSearch2 & "%"
        Else
            mstrSearch1 = "%" & mstrSearch1 & "%"
            mstrSearch2 = "%" & mstrSearch2 & "%"
        End If
        'SQL文
        If mintSearchMode = 1 Then
            ' KIKAKMEIS is numeric, so Oracle matches the pattern against its text form.
            mstrSQL_Where = " AND A.KIKAKMEIS LIKE '" & mstrSearch1.Replace("'", "''") & "'   "
        Else
            mstrSQL_Where = " AND A.NM  LIKE  '" & mstrSearch2.Replace("'", "''") & "' "
        End If

    End Sub


#End Region

#Region "  データ検索実行処理  "

    ''' <summary>
    ''' Runs mstrSQL through gobjKIKAK and stores the result in gDBTable, which the CSV export reads
    ''' later. Zero rows: message, F12 off, False. 1000 rows or more: the user is asked, and No
    ''' cancels the screen and returns False. Otherwise the columns are built if needed and the
    ''' table is bound, returning True. Fkey changes here reach the screen only when the caller
    ''' calls subChangeState.
    ''' </summary>
    Private Function fcGet_Exec() As Boolean
        fcGet_Exec = False
        Dim decCnt As Decimal
        decCnt = 0
        Me.Refresh()

        ' When the query itself fails, the function falls through with False and shows no message
        ' of its own.
        If gobjKIKAK.fncSQL_DataTable_EXEC(mstrSQL) Then
            gDBTable = gobjKIKAK.mDBTable
            dgvBody.Visible = False
            If mintInMode = 0 Then
                Fkey(F選択) = True
            End If
            decCnt = gDBTable.Rows.Count
            If gDBTable.Rows.Count = 0 Then
                Fkey(F選択) = False
                MsgBox("対象データは見つかりませんでした")
                NnsTxtSearch.Focus()
                Return False
            ElseIf gDBTable.Rows.Count >= 1000 AndAlso vbYes <> MsgBox("対象データが多すぎます。" & vbCrLf & vbCrLf & "抽出データ数は  : " & Format(gDBTable.Rows.Count, "0000000") & vbCrLf & "１０００行を超えました。 絞込みを適切に行ってください。" & vbCrLf & vbCrLf & "このまま表示しますか？？  ", vbYesNo, "！！警告！！") Then
                Call subProc_Cancel()
                Exit Function
            Else
                If blnDataGrid_set = False Then
                    subDataGrid_Set()
                End If
                ' Up to 17 rows the grid is 771 pixels wide; with 18 or more it is widened to 788.
                If decCnt <= 17 Then
                    dgvBody.Width = 771
                Else
                    dgvBody.Width = 788
                End If
                dgvBody.DataSource = gDBTable
                dgvBody.Focus()
                Return True
            End If
        End If

    End Function

#End Region

#Region "   データグリッド初期設定処理  "
    ''' <summary>
    ''' Removes any existing columns and inserts six text columns whose DataPropertyName matches the
    ''' SELECT aliases, so binding fills them by name. Codes are right-aligned and names
    ''' left-aligned, and each header gets "*" appended. subOutData_Set reads cells by these Names,
    ''' so renaming a column breaks the pick.
    ''' </summary>
    Private Sub subDataGrid_Set()
        Dim i As Integer
        Dim intCnt As Integer
        Dim dgvtxtCol As New DataGridViewTextBoxColumn

        ' When the item names are still unset, they are taken from gobjKIKAK before the headers
        ' are built.
        If mudtItemNM(2) = Nothing Then
            gobjKIKAK.sub_IDNM()
            mudtItemNM = gobjKIKAK.mudtItemNM
        End If

        With dgvBody

            '-- 末尾の列から先頭列まで、すべての列を削除する。
            For i = dgvBody.Columns.Count - 1 To 0 Step -1
                .Columns.RemoveAt(i)
            Next i

            intCnt = 0

            'アイテムコード
            dgvtxtCol = Nothing
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "BUMON"
            dgvtxtCol.DataPropertyName = "BUMON"
            dgvtxtCol.HeaderText = gudtItemNM(1)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 80
            .Columns.Insert(intCnt, dgvtxtCol)
            intCnt = intCnt + 1

            dgvtxtCol = Nothing
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "BUMONNM"
            dgvtxtCol.DataPropertyName = "BUMONNM"
            dgvtxtCol.HeaderText = gudtItemNM(2)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 170
            .Columns.Insert(intCnt, dgvtxtCol)

            dgvtxtCol = Nothing
            intCnt = intCnt + 1

            '企画コード
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "KIKAKCD"
            dgvtxtCol.DataPropertyName = "KIKAKCD"
            dgvtxtCol.HeaderText = mudtItemNM(3)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 80
            .Columns.Insert(intCnt, dgvtxtCol)
            intCnt = intCnt + 1

            dgvtxtCol = Nothing
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "KIKAKCDNM"
            dgvtxtCol.DataPropertyName = "KIKAKCDNM"
            dgvtxtCol.HeaderText = gudtItemNM(4)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 170
            .Columns.Insert(intCnt, dgvtxtCol)

            dgvtxtCol = Nothing
            intCnt = intCnt + 1

            '企画明細
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "KIKAKMEIS"
            dgvtxtCol.DataPropertyName = "KIKAKMEIS"
            dgvtxtCol.HeaderText = gudtItemNM(5)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 80
            .Columns.Insert(intCnt, dgvtxtCol)
            intCnt = intCnt + 1

            dgvtxtCol = Nothing
            dgvtxtCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvtxtCol.Name = "NM"
            dgvtxtCol.DataPropertyName = "NM"
            dgvtxtCol.HeaderText = gudtItemNM(6)
            dgvtxtCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgvtxtCol.SortMode = DataGridViewColumnSortMode.Automatic
            dgvtxtCol.HeaderText &= "*"
            dgvtxtCol.Width = 188
            .Columns.Insert(intCnt, dgvtxtCol)

        End With
        blnDataGrid_set = True

    End Sub

#End Region

    ''' <summary>
    ''' A row can be picked by double-click, Enter, a click in the first column's content, or F12;
    ''' all of them read the grid's current row.
    ''' </summary>
    Private Sub dgvbody_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBody.CellDoubleClick
        subOutData_Set()
    End Sub

    Private Sub dgvbody_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvBody.KeyDown
        If e.KeyCode = Keys.Enter Then
            subOutData_Set()
        End If
    End Sub

    Private Sub cmdSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        subOutData_Set()
    End Sub
    Private Sub dgvBody_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvBody.CellContentClick
        If e.ColumnIndex = 0 Then
            subOutData_Set()
        End If
    End Sub

    ''' <summary>
    ''' Copies the current row's codes and detail name into the Out fields, converting the cell
    ''' values to Integer, and flags the pick. Only pick mode closes the form.
    ''' </summary>
    Private Sub subOutData_Set()
        mblnOutFlag = True

        mintOutBumon = dgvBody.CurrentRow.Cells("BUMON").Value
        mintOutKikakCd = dgvBody.CurrentRow.Cells("KIKAKCD").Value
        mintOutKikakMeis = dgvBody.CurrentRow.Cells("KIKAKMEIS").Value
        mstrOutNM = dgvBody.CurrentRow.Cells("NM").Value.ToString

        If mintInMode = 0 Then
            Me.Close()
        End If
    End Sub

#End Region

#Region " InitializeComponent() の下に追加 "
    ''' <summary>
    ''' The designer's InitializeComponent has to run before any control on the form is used.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()
    End Sub
#End Region

    ' *******************************************
    ' 機能：ＣＳＶファイル書き込み処理
    ' *******************************************
    Private Sub subＣＳＶ書出処理()

        ' gobjCommDB runs the save dialog from these settings. The dialog opens in the last-used
        ' folder when gintIniCSV_WRITE_Last is 1, and in the configured folder otherwise.
        gobjCommDB.mstrCSV_Write_Title = "アイテム企画マスターＣＳＶ書出し"
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH
        End If
        gobjCommDB.mstrCSV_Write_Name = "アイテム企画MF(KIKAK).csv"
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"
        gobjCommDB.pfcCSV_Write_Main()

        ' 0 means a CSV file was chosen, 1 cancelled, 2 not a CSV file, and any other value an
        ' error.
        Dim intStatus As Integer = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            CntFP.mcntFPstrMsg = "ＣＳＶ書出し中です。"
            CntFP.cntsubFP_Disp(5)

            ' The title line, caption row and data rows are written in that order; the log line
            ' and the remembered folder are updated only when all three succeed.
            If fncCSV_Write_Head() Then
                If fncCSV_Write_Item() Then
                    gobjCommDB.psbログ出力(mstrPGMID & ",アイテム企画マスターcsv出力 ,担当者 : " & Format(glngIni担当者, "000000000000"))

                    CntFP.mcntFPstrMsg = "ＣＳＶ書出し終了しました。"
                    CntFP.cntsubFP_Disp(5)

                    ' Kept for the next export and written back to the settings in FormClosed.
                    gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path

                End If
            End If

        ElseIf intStatus = 1 Then
            MsgBox("ＣＳＶ書込み　キャンセル　されました。 ", MsgBoxStyle.OkOnly, "キャンセル")
            Exit Sub
        ElseIf intStatus = 2 Then
            MsgBox("ＣＳＶ書込み　ＣＳＶではありません。 ", MsgBoxStyle.OkOnly, "キャンセル")
            Exit Sub
        Else
            MsgBox("ＣＳＶ書込み　エラーが検出されました。 ", MsgBoxStyle.OkOnly, "キャンセル")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Writes the fixed title line, then the caption row. This first write passes False and every
    ''' later one passes True.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean

        Dim strLine As String = "アイテム企画マスター(KIKAK)" & vbCrLf

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strLine) Then
            'ヘッダー作成
            If fncCSV_Write_Title() Then
                Return True
            Else 'ヘッダー出力エラー
                Return False
            End If
        Else
            MsgBox("ＣＳＶ書込みでエラーが発生しました")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds the caption row from gudtItemNM(1) to (6), each followed by a comma, giving
    ''' アイテム,アイテム名称,企画,企画名称,企画明細,企画明細名称, — the same order as the SELECT columns.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim strLine As String = ""
        Dim i As Integer

        For i = 1 To 6
            strLine &= gudtItemNM(i) & ","
        Next i

        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strLine) Then
            Return True
        Else
            MsgBox("ＣＳＶ書込みでエラーが発生しました")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Writes every row of gDBTable, so the file holds the last search result shown in the grid
    ''' rather than a new query. It starts as True and returns False at the first failed write,
    ''' after showing a message.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean

        Dim intColCnt As Integer                       '列数=項目数
        Dim i As Integer                            'LOOPカウント
        Dim strCSVRec As String

        intColCnt = gDBTable.Columns.Count

        'ﾊﾟｰｾﾝﾄｿｰｽしんちょく
        Dim iRow As Integer = 0
        ' Element 0 is the total and element 1 the current row, so with 250 rows the bar runs from
        ' 1 to 250.
        CntFP.mcntFPintPbar(0) = gDBTable.Rows.Count
        CntFP.mcntFPintPbar(1) = iRow
        fncCSV_Write_Item = True

        '商品毎にＣＳＶ出力
        For Each Row As DataRow In gDBTable.Rows

            iRow = iRow + 1
            CntFP.mcntFPintPbar(1) = iRow
            CntFP.cntsubFP_Disp(6)

            strCSVRec = ""
            ' Values are joined with commas. A value that holds a comma, double quote or line break
            ' is put in double quotes with its quotes doubled, so it stays one field. Each row also
            ' ends with a trailing comma, as the caption row does.
            For i = 0 To intColCnt - 1
                Dim strVal As String = Row(i).ToString
                ' Examples: A,B is written as "A,B", and say "hi" as "say ""hi""".
                If strVal.IndexOfAny({","c, """"c, ChrW(13), ChrW(10)}) >= 0 Then strVal = """" & strVal.Replace("""", """""") & """"
                strCSVRec = strCSVRec & strVal & ","
            Next

            If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSVRec) Then
            Else
                MsgBox("ＣＳＶ書込みでエラーが発生しました")
                Return False
            End If
        Next

    End Function

    ' *******************************************
    ' 機能：ＰＤＦ書き込み処理
    '
    ' 戻値：int
    ' *******************************************
    Private Function fncPDFFile_Out() As Integer

        ' Reuses gobjCommDB's save dialog with PDF settings and returns its status; the caller
        ' opens the print form in PDF mode only on 0.
        gobjCommDB.mstrCSV_Write_Title = "アイテム企画マスターＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH
        gobjCommDB.mstrCSV_Write_Name = "アイテム企画MF(KIKAK).PDF"
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"
        gobjCommDB.pfcCSV_Write_Main()
        Dim intStatus As Integer
        intStatus = gobjCommDB.mintCSV_Write_Status

        If intStatus = 0 Then
            CntFP.mcntFPstrMsg = "ＰＤＦ書出し終了しました"
            CntFP.cntsubFP_Disp(5)
        ElseIf intStatus = 1 Then
            MsgBox("ＰＤＦ書込み　キャンセル　されました。 ", MsgBoxStyle.OkOnly, "キャンセル")
        ElseIf intStatus = 2 Then
            MsgBox("ＰＤＦ書込み　ＰＤＦではありません。 ", MsgBoxStyle.OkOnly, "キャンセル")
        Else
            MsgBox("ＰＤＦ書込み　エラーが検出されました。 ", MsgBoxStyle.OkOnly, "キャンセル")
        End If
        Return intStatus

    End Function
#Region "部門名"
    ''' <summary>
    ''' Gives gdtbBUMON its schema once, CD as the Int32 primary key plus CDNM, then has gobjBUMON
    ''' fill it for the settings company.
    ''' </summary>
    Private Sub subGetBUMONNM()
        Dim dc(0) As DataColumn
        If gdtbBUMON.Columns.Count = 0 Then
            dc(0) = gdtbBUMON.Columns.Add("CD", System.Type.GetType("System.Int32"))
            gdtbBUMON.PrimaryKey = dc
            gdtbBUMON.Columns.Add("CDNM", System.Type.GetType("System.String"))
        End If

        With gobjBUMON
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_DataGridIndex_Get(gdtbBUMON)
        End With

    End Sub
    ''' <summary>
    ''' Both combos share one table and show its CDNM column.
    ''' </summary>
    Public Sub subSETcob()
        cboinPnl1_F.DataSource = gdtbBUMON
        cboinPnl1_T.DataSource = gdtbBUMON
        cboinPnl1_F.DisplayMember = "CDNM"
        cboinPnl1_T.DisplayMember = "CDNM"
    End Sub


    ''' <summary>
    ''' Fires only on a user choice. SelectedIndex is used as the row index, which holds because the
    ''' combo is bound directly to gdtbBUMON. The code goes into the box without leading zeros, and
    ''' moving focus to the To box runs the From box's name lookup.
    ''' </summary>
    Private Sub cboinPnl1_F_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_F.SelectionChangeCommitted
        Dim dr As DataRow = gdtbBUMON.Rows(cboinPnl1_F.SelectedIndex)
        txtinPnl1_F.Text = Format(CLng(dr("CD")), "####0")
        lblinPnl1_F.Text = dr("NM").ToString
        txtinPnl1_T.Focus()
    End Sub

    ''' <summary>
    ''' An empty box gets its panel's start value (0 for From, the top of the range for To); CInt
    ''' expects a number, so non-numeric text throws.
    ''' </summary>
    Private Sub txtinPnl1_F_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl1_F.LostFocus
        Dim strNM As String = Nothing
        If txtinPnl1_F.Text = "" Then txtinPnl1_F.Text = "0"

        ' The BUMON name is looked up from the typed code, which must already be numeric.
        fncBUMON_GetNM(CInt(txtinPnl1_F.Text), strNM)
        ' Rewrites the box without leading zeros, e.g. "0012" becomes "12", so subCobinf can
        ' compare the From and To texts.
        txtinPnl1_F.Text = Format(CInt(txtinPnl1_F.Text), "####0")
        lblinPnl1_F.Text = strNM
    End Sub

    ''' <summary>
    ''' Widens the combo leftward to start at the From box while keeping its right edge: width =
    ''' (old left − box left) + old width. E.g. a combo at left 200, width 20, with the box at left
    ''' 120, becomes left 120, width 100. The old bounds are saved for DropDownClosed.
    ''' </summary>
    Private Sub cboinPnl1_F_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_F.DropDown
        With cboinPnl1_F
            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl1_F.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl1_F.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With
    End Sub
    ''' <summary>
    ''' Restores the saved bounds and moves focus to the control after the From box in tab order.
    ''' </summary>
    Private Sub cboinPnl1_F_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_F.DropDownClosed
        With cboinPnl1_F
            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl1_F, True, True, True, True)

    End Sub
    ''' <summary>
    ''' No focus move here; the cascade check runs when the drop-down closes.
    ''' </summary>
    Private Sub cboinPnl1_T_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_T.SelectionChangeCommitted
        Dim dr As DataRow = gdtbBUMON.Rows(cboinPnl1_T.SelectedIndex)
        txtinPnl1_T.Text = Format(CLng(dr("CD")), "####0")
        lblinPnl1_T.Text = dr("NM").ToString

    End Sub

    Private Sub cboinPnl1_T_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_T.DropDown
        With cboinPnl1_T
            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl1_T.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl1_T.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With

    End Sub

    ''' <summary>
    ''' After restoring the bounds, checks whether From and To now name a single BUMON, which
    ''' unlocks panel 2.
    ''' </summary>
    Private Sub cboinPnl1_T_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl1_T.DropDownClosed
        With cboinPnl1_T
            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl1_T, True, True, True, True)
        subCobinf()

    End Sub
    ''' <summary>
    ''' Defaults an empty box to 9999, shows the name and reformats. A From above To raises message
    ''' 16 but keeps the values; e.g. From 50, To 10 gives BETWEEN 50 AND 10, which matches no rows.
    ''' The cascade check runs last.
    ''' </summary>
    Private Sub txtinPnl1_T_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl1_T.LostFocus
        Dim strNM As String = Nothing
        Dim lngFrom As Integer
        Dim lngTo As Integer
        If txtinPnl1_T.Text = "" Then txtinPnl1_T.Text = "9999"
        fncBUMON_GetNM(CInt(txtinPnl1_T.Text), strNM)
        txtinPnl1_T.Text = Format(CInt(txtinPnl1_T.Text), "####0")
        lblinPnl1_T.Text = strNM

        lngFrom = txtinPnl1_F.Text
        lngTo = txtinPnl1_T.Text
        If lngFrom > lngTo Then
            If gobjCommDB.FncGET_MSG(16, 16) = True Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If
        End If

        subCobinf()

    End Sub

    ''' <summary>
    ''' Sets the company and code on the shared gobjBUMON, runs its check, and returns the name
    ''' through strNM.
    ''' </summary>
    Private Function fncBUMON_GetNM(ByVal intBUMON As Integer, ByRef strNM As String) As Boolean
        With gobjBUMON
            .mintKaisya = gintIni会社
            .mintCd = intBUMON
            .fncBumon_Check()

            strNM = gobjBUMON.mstrBumon_Name
        End With
    End Function
#End Region

    ''' <summary>
    ''' Compares the From and To texts, which are reformatted on leaving the boxes, so "0012" and
    ''' "12" match. If equal, panel 1 is locked and panel 2 is reset with its combos loaded for that
    ''' BUMON; e.g. both 12 lists the KIKAKCD values under 12. Only F3 cancel lifts the lock. If
    ''' unequal, the panel 2 combos stay hidden.
    ''' </summary>
    Private Sub subCobinf()
        If txtinPnl1_F.Text = txtinPnl1_T.Text Then
            cboinPnl2_F.Visible = True
            cboinPnl2_T.Visible = True
            cboinPnl1_F.Enabled = False
            cboinPnl1_T.Enabled = False
            txtinPnl1_F.Enabled = False
            txtinPnl1_T.Enabled = False
            Call subパネル設定2(1)
        Else
            cboinPnl2_F.Visible = False
            cboinPnl2_T.Visible = False
            Exit Sub
        End If
    End Sub

#Region "企画"
    ''' <summary>
    ''' Gives gdtbKIKAKCD its schema once, KIKAKCD as the Int32 key plus CDNM. gobjKIKAK then fills
    ''' it, with argument 0 and detail 0, for the BUMON in the From box, which equals the To box
    ''' when subCobinf calls this.
    ''' </summary>
    Private Sub subGetKIKAKNM()
        Dim dc(0) As DataColumn
        If gdtbKIKAKCD.Columns.Count = 0 Then
            dc(0) = gdtbKIKAKCD.Columns.Add("KIKAKCD", System.Type.GetType("System.Int32"))
            gdtbKIKAKCD.PrimaryKey = dc
            gdtbKIKAKCD.Columns.Add("CDNM", System.Type.GetType("System.String"))
        End If

        With gobjKIKAK
            .mintKAISYA = gintIni会社
            .mintBUMON = txtinPnl1_F.Text
            .mintKIKAKMEIS = 0
            .fncSQL_DataTable_DataGridIndex_Get(0, gdtbKIKAKCD)
        End With

    End Sub
    ''' <summary>
    ''' Both panel 2 combos share gdtbKIKAKCD and show its CDNM column.
    ''' </summary>
    Public Sub subSETcob2()
        cboinPnl2_F.DataSource = gdtbKIKAKCD
        cboinPnl2_T.DataSource = gdtbKIKAKCD
        cboinPnl2_F.DisplayMember = "CDNM"
        cboinPnl2_T.DisplayMember = "CDNM"
    End Sub


    ''' <summary>
    ''' Same pattern as panel 1: the index is the row of gdtbKIKAKCD, the code goes into the box,
    ''' and focus moves to the To box.
    ''' </summary>
    Private Sub cboinPnl2_F_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_F.SelectionChangeCommitted
        Dim dr As DataRow = gdtbKIKAKCD.Rows(cboinPnl2_F.SelectedIndex)
        txtinPnl2_F.Text = Format(CLng(dr("KIKAKCD")), "###0")
        lblinPnl2_F.Text = dr("NM").ToString
        txtinPnl2_T.Focus()
    End Sub


    ''' <summary>
    ''' Looks up the KIKAKCD name under the From BUMON with detail 0, then rewrites the box without
    ''' leading zeros.
    ''' </summary>
    Private Sub txtinPnl2_F_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl2_F.LostFocus
        If txtinPnl2_F.Text = "" Then txtinPnl2_F.Text = "0"
        Dim lngBumon As Integer = txtinPnl1_F.Text
        Dim lngKIKAKCD As Integer = txtinPnl2_F.Text
        Dim lngKIKAKMEIS As Integer = 0
        Dim strNM As String = Nothing

        fncKIKAK_GetNM(lngBumon, lngKIKAKCD, lngKIKAKMEIS, strNM)
        txtinPnl2_F.Text = Format(CInt(txtinPnl2_F.Text), "####0")
        lblinPnl2_F.Text = strNM
    End Sub

    ''' <summary>
    ''' Same widening as the panel 1 combos, anchored to txtinPnl2_F.
    ''' </summary>
    Private Sub cboinPnl2_F_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_F.DropDown
        With cboinPnl2_F
            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl2_F.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl2_F.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With

    End Sub

    ''' <summary>
    ''' Restores the saved bounds and moves focus past the From box.
    ''' </summary>
    Private Sub cboinPnl2_F_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_F.DropDownClosed
        With cboinPnl2_F
            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl2_F, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Fills the To box from the chosen row; the cascade check runs on DropDownClosed.
    ''' </summary>
    Private Sub cboinPnl2_T_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_T.SelectionChangeCommitted
        Dim dr As DataRow = gdtbKIKAKCD.Rows(cboinPnl2_T.SelectedIndex)
        txtinPnl2_T.Text = Format(CLng(dr("KIKAKCD")), "###0")
        lblinPnl2_T.Text = dr("NM").ToString

    End Sub

    ''' <summary>
    ''' Same widening, anchored to txtinPnl2_T.
    ''' </summary>
    Private Sub cboinPnl2_T_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_T.DropDown
        With cboinPnl2_T
            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl2_T.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl2_T.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With

    End Sub

    ''' <summary>
    ''' After restoring the bounds, checks whether a single KIKAKCD is now chosen, which unlocks
    ''' panel 3.
    ''' </summary>
    Private Sub cboinPnl2_T_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl2_T.DropDownClosed
        With cboinPnl2_T
            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl2_T, True, True, True, True)
        subCobinf2()

    End Sub

    ''' <summary>
    ''' Looks up the name under the To BUMON, warns with message 16 when From is above To while
    ''' keeping both values, then runs the panel 3 cascade check.
    ''' </summary>
    Private Sub txtinPnl2_T_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl2_T.LostFocus
        If txtinPnl2_T.Text = "" Then txtinPnl2_T.Text = "999"
        Dim lngBumon As Integer = txtinPnl1_T.Text
        Dim lngKIKAKCD As Integer = txtinPnl2_T.Text
        Dim lngKIKAKMEIS As Integer = 0
        Dim strNM As String = Nothing
        Dim lngFrom As Integer
        Dim lngTo As Integer
        fncKIKAK_GetNM(lngBumon, lngKIKAKCD, lngKIKAKMEIS, strNM)
        txtinPnl2_T.Text = Format(CInt(txtinPnl2_T.Text), "####0")
        lblinPnl2_T.Text = strNM

        lngFrom = txtinPnl2_F.Text
        lngTo = txtinPnl2_T.Text
        If lngFrom > lngTo Then
            If gobjCommDB.FncGET_MSG(16, 16) = True Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If

        End If

        subCobinf2()

    End Sub

    ''' <summary>
    ''' Sets all four keys on the shared gobjKIKAK, runs its check and returns the name through
    ''' strNM; for a KIKAKCD name the detail passed is 0.
    ''' </summary>
    Private Function fncKIKAK_GetNM(ByVal intBUMON As Integer, ByVal intKIKAKCD As Integer, ByVal intKIKAKMEIS As Integer, ByRef strNM As String) As Boolean
        With gobjKIKAK
            .mintKAISYA = gintIni会社
            .mintBUMON = intBUMON
            .mintKIKAKCD = intKIKAKCD
            .mintKIKAKMEIS = intKIKAKMEIS
            .fncKIKAK_Check()

            strNM = gobjKIKAK.mstrKIKAK_Name
        End With
    End Function

#End Region

    ''' <summary>
    ''' Same cascade one level down: equal From and To plans, within one department, lock panel 2 and
    ''' load the detail list for that department and plan.
    ''' </summary>
    Private Sub subCobinf2()
        If txtinPnl1_F.Text = txtinPnl1_T.Text AndAlso txtinPnl2_F.Text = txtinPnl2_T.Text Then
            cboinPnl3_F.Visible = True
            cboinPnl3_T.Visible = True
            cboinPnl2_F.Enabled = False
            cboinPnl2_T.Enabled = False
            txtinPnl2_F.Enabled = False
            txtinPnl2_T.Enabled = False
            Call subパネル設定3(1)
        Else
            cboinPnl3_F.Visible = False
            cboinPnl3_T.Visible = False
            Exit Sub
        End If
    End Sub

#Region "企画明細"
    ''' <summary>
    ''' Gives gdtbKIKAKMEIS its schema once, KIKAKMEIS as the Int32 key plus MEISNM. gobjKIKAK then
    ''' fills it with argument 1 for the BUMON and KIKAKCD in the To boxes, which equal the From
    ''' boxes when subCobinf2 calls this.
    ''' </summary>
    Private Sub subGetKIKAKMEISNM()
        Dim dc(0) As DataColumn
        If gdtbKIKAKMEIS.Columns.Count = 0 Then
            dc(0) = gdtbKIKAKMEIS.Columns.Add("KIKAKMEIS", System.Type.GetType("System.Int32"))
            gdtbKIKAKMEIS.PrimaryKey = dc
            gdtbKIKAKMEIS.Columns.Add("MEISNM", System.Type.GetType("System.String"))
        End If

        With gobjKIKAK
            .mintKAISYA = gintIni会社
            .mintBUMON = txtinPnl1_T.Text
            .mintKIKAKCD = txtinPnl2_T.Text
            .fncSQL_DataTable_DataGridIndex_Get(1, gdtbKIKAKMEIS)
        End With

    End Sub
    ''' <summary>
    ''' Both panel 3 combos share gdtbKIKAKMEIS and show its MEISNM column.
    ''' </summary>
    Public Sub subSETcob3()
        cboinPnl3_F.DataSource = gdtbKIKAKMEIS
        cboinPnl3_T.DataSource = gdtbKIKAKMEIS
        cboinPnl3_F.DisplayMember = "MEISNM"
        cboinPnl3_T.DisplayMember = "MEISNM"
    End Sub

    ''' <summary>
    ''' Same pattern again: the row index gives the detail code, which goes into the From box, and
    ''' focus moves to the To box.
    ''' </summary>
    Private Sub cboinPnl3_F_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_F.SelectionChangeCommitted
        Dim dr As DataRow = gdtbKIKAKMEIS.Rows(cboinPnl3_F.SelectedIndex)
        txtinPnl3_F.Text = Format(CLng(dr("KIKAKMEIS")), "###0")
        lblinPnl3_F.Text = dr("NM").ToString
        txtinPnl3_T.Focus()
    End Sub

    ''' <summary>
    ''' Looks up the detail name from all three From boxes, then rewrites the box without leading
    ''' zeros.
    ''' </summary>
    Private Sub txtinPnl3_F_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl3_F.LostFocus
        If txtinPnl3_F.Text = "" Then txtinPnl3_F.Text = "0"
        Dim lngBumon As Integer = txtinPnl1_F.Text
        Dim lngKIKAKCD As Integer = txtinPnl2_F.Text
        Dim lngKIKAKMEIS As Integer = txtinPnl3_F.Text
        Dim strNM As String = Nothing

        fncKIKAKMEIS_GetNM(lngBumon, lngKIKAKCD, lngKIKAKMEIS, strNM)
        txtinPnl3_F.Text = Format(CInt(txtinPnl3_F.Text), "####0")
        lblinPnl3_F.Text = strNM
    End Sub

    ''' <summary>
    ''' Same widening, anchored to txtinPnl3_F.
    ''' </summary>
    Private Sub cboinPnl3_F_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_F.DropDown
        With cboinPnl3_F
            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl3_F.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl3_F.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With

    End Sub

    ''' <summary>
    ''' Restores the saved bounds and moves focus past the From box.
    ''' </summary>
    Private Sub cboinPnl3_F_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_F.DropDownClosed
        With cboinPnl3_F
            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl3_F, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Fills the To box from the chosen row; panel 3 has no further cascade.
    ''' </summary>
    Private Sub cboinPnl3_T_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_T.SelectionChangeCommitted
        Dim dr As DataRow = gdtbKIKAKMEIS.Rows(cboinPnl3_T.SelectedIndex)
        txtinPnl3_T.Text = Format(CLng(dr("KIKAKMEIS")), "###0")
        lblinPnl3_T.Text = dr("NM").ToString

    End Sub

    ''' <summary>
    ''' Same widening, anchored to txtinPnl3_T.
    ''' </summary>
    Private Sub cboinPnl3_T_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_T.DropDown

        With cboinPnl3_T

            Me.intSaveLeft = .Left
            Me.intSaveSize = .Width

            .SetBounds _
            ( _
                    txtinPnl3_T.Left, _
                    .Top, _
                    (Me.intSaveLeft - txtinPnl3_T.Left) + .Size.Width, _
                    .Height _
            )
            .MaxDropDownItems = 10

        End With

    End Sub

    ''' <summary>
    ''' Restores the saved bounds and moves focus past the To box.
    ''' </summary>
    Private Sub cboinPnl3_T_DropDownClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboinPnl3_T.DropDownClosed
        With cboinPnl3_T

            .SetBounds(Me.intSaveLeft, .Top, Me.intSaveSize, .Height)
            .Refresh()
        End With
        Me.SelectNextControl(txtinPnl3_T, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Looks up the detail name from the three To boxes and warns with message 16 when From is
    ''' above To; the values are kept and there is no further cascade.
    ''' </summary>
    Private Sub txtinPnl3_T_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtinPnl3_T.LostFocus
        If txtinPnl3_T.Text = "" Then txtinPnl3_T.Text = "999"
        Dim lngBumon As Integer = txtinPnl1_T.Text
        Dim lngKIKAKCD As Integer = txtinPnl2_T.Text
        Dim lngKIKAKMEIS As Integer = txtinPnl3_T.Text
        Dim strNM As String = Nothing
        Dim lngFrom As Integer
        Dim lngTo As Integer
        fncKIKAKMEIS_GetNM(lngBumon, lngKIKAKCD, lngKIKAKMEIS, strNM)
        txtinPnl3_T.Text = Format(CInt(txtinPnl3_T.Text), "####0")
        lblinPnl3_T.Text = strNM

        lngFrom = txtinPnl3_F.Text
        lngTo = txtinPnl3_T.Text
        If lngFrom > lngTo Then
            If gobjCommDB.FncGET_MSG(16, 16) = True Then
                MsgBox(gobjCommDB.mstrMsg_1)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same lookup as fncKIKAK_GetNM, but passing the real detail number, so the name returned is
    ''' the detail's.
    ''' </summary>
    Private Function fncKIKAKMEIS_GetNM(ByVal intBUMON As Integer, ByVal intKIKAKCD As Integer, ByVal intKIKAKMEIS As Integer, ByRef strNM As String) As Boolean
        With gobjKIKAK
            .mintKAISYA = gintIni会社
            .mintBUMON = intBUMON
            .mintKIKAKCD = intKIKAKCD
            .mintKIKAKMEIS = intKIKAKMEIS
            .fncKIKAK_Check()

            strNM = gobjKIKAK.mstrKIKAK_Name
        End With
    End Function
#End Region

End Class
