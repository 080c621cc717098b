' Prints a list of department, code and name rows from the shared table gDBTable, using
' ActiveReports with unbound fields. The constructor loads the layout and binds sections and
' controls by position. DataInitialize then declares the fields and fills the header from globals
' and from the entry form's range boxes. FetchData runs once per detail record, hands over the
' next table row and advances the shared index mintI until it passes the last row. Detail_Format
' then adds a bookmark for each printed row, built as three code:name pairs joined by backslashes,
' and shades every second row.
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports clsCommDB

Public Class RptKIKAK_Out

    Inherits ActiveReport

    'ページカウントのセーブ用
    Dim mintI As Integer                    'Pages()の添え字
    ''' <summary>
    ''' Starts at 1, so the first detail row prints in the default color and the second in
    ''' WhiteSmoke. It grows on every Detail format.
    ''' </summary>
    Dim i As Integer = 1                    '指定されたページを実際に出力した時のカウント
    Dim mintGyo As Integer                  '行位置
    Dim mintDataMax As Integer              'データの行数
    ''' <summary>
    ''' Read once when the instance is created, so gDBTable must be filled before New is called.
    ''' FetchData stops at this count, so rows added to the table later are never printed.
    ''' </summary>
    Dim mintDitailMax As Integer = gDBTable.Rows.Count
    Dim mintMaxPage As Integer              'Totalページ変換用
    Dim mintPage As Integer                 'ページ数
    Dim mbln1LinePrint As Boolean           '行出力中か否かをチェック（1Line Print）

    Public Sub New()
        MyBase.New()
        InitializeReport()
    End Sub

    Public Sub InitializeReport()
        ' The layout comes from an embedded resource, and this name must match it exactly. If it
        ' does not, loading fails when the report object is constructed.
        Me.LoadLayout(Me.GetType, "frmKIKAK_Out.RptKIKAK_Out.rpx")
        Me.ReportHeader = Me.Sections("ReportHeader")
        Me.PageHeader = Me.Sections("PageHeader")
        Me.Detail = Me.Sections("Detail")
        Me.PageFooter = Me.Sections("PageFooter")
        Me.ReportFooter = Me.Sections("ReportFooter")
        ' Controls are taken by their index within each section, so the control order in the rpx
        ' must match these lines. Adding, moving or deleting a control in the designer shifts
        ' every later index and assigns the wrong control or fails the cast.
        Me.LineHead = Me.PageHeader.Controls(0)
        Me.txtHead = Me.PageHeader.Controls(1)
        Me.lblDATE = Me.PageHeader.Controls(2)
        Me.Label1 = Me.PageHeader.Controls(3)
        Me.Label3 = Me.PageHeader.Controls(4)
        Me.Label4 = Me.PageHeader.Controls(5)
        Me.txtPGMID = Me.PageHeader.Controls(6)
        Me.txtVer = Me.PageHeader.Controls(7)
        Me.txtSEQ = Me.PageHeader.Controls(8)
        Me.txtPage = Me.PageHeader.Controls(9)
        Me.txtTotalPage = Me.PageHeader.Controls(10)
        Me.Label5 = Me.PageHeader.Controls(11)
        Me.Label6 = Me.PageHeader.Controls(12)
        Me.Line1 = Me.PageHeader.Controls(13)
        Me.Label2 = Me.PageHeader.Controls(14)
        Me.Label7 = Me.PageHeader.Controls(15)
        Me.Label8 = Me.PageHeader.Controls(16)
        Me.Label9 = Me.PageHeader.Controls(17)
        Me.Label10 = Me.PageHeader.Controls(18)
        Me.Label11 = Me.PageHeader.Controls(19)
        Me.Label12 = Me.PageHeader.Controls(20)
        Me.Label13 = Me.PageHeader.Controls(21)
        Me.Label14 = Me.PageHeader.Controls(22)
        Me.lblsBumon = Me.PageHeader.Controls(23)
        Me.Label16 = Me.PageHeader.Controls(24)
        Me.lbleBumon = Me.PageHeader.Controls(25)
        Me.Label15 = Me.PageHeader.Controls(26)
        Me.Label17 = Me.PageHeader.Controls(27)
        Me.Label18 = Me.PageHeader.Controls(28)
        Me.Label19 = Me.PageHeader.Controls(29)
        Me.Label20 = Me.PageHeader.Controls(30)
        Me.Label21 = Me.PageHeader.Controls(31)
        Me.lblBUMON = Me.Detail.Controls(0)
        Me.lblBUMONNM = Me.Detail.Controls(1)
        Me.lblKIKAKCD = Me.Detail.Controls(2)
        Me.lblKIKAKCDNM = Me.Detail.Controls(3)
        Me.lblKIKAKMEIS = Me.Detail.Controls(4)
        Me.lblKIKAKMEISNM = Me.Detail.Controls(5)
        Me.Label = Me.ReportFooter.Controls(0)
        Me.TextBox2 = Me.ReportFooter.Controls(1)
    End Sub

    Private Sub rptKIKAK_Out_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize

        '見出し
        txtHead.Text = gstrTXT_head
        'コントロールバリューアレイを作る。

        Fields.Add("PGMID")
        ' Each name added here must match the name a layout control binds to and the name used
        ' when the value is set below or in FetchData. The last six are refilled for every row,
        ' while the rest are set once.
        Fields.Add("VER")
        Fields.Add("SEQ")
        Fields.Add("DATE")
        Fields.Add("BUMON_S")
        Fields.Add("BUMON_E")
        Fields.Add("KIKAKCD_S")
        Fields.Add("KIKAKCD_E")
        Fields.Add("KIKAKMEIS_S")
        Fields.Add("KIKAKMEIS_E")
        Fields.Add("BUMON")
        Fields.Add("BUMONNM")
        Fields.Add("KIKAKCD")
        Fields.Add("KIKAKCDNM")
        Fields.Add("KIKAKMEIS")
        Fields.Add("KIKAKMEISNM")

        mintPage = 0
        mintGyo = 0
        mbln1LinePrint = True

        'コントロールに値を受け渡す 　PGMID、Ver,SEQ
        Fields("PGMID").Value = gstrPGMID
        Fields("VER").Value = gstrVER
        ' The format "#######0" prints the sequence with no leading zeros but always at least one
        ' digit, so 0 prints as "0" and 42 as "42".
        Fields("SEQ").Value = Format(gobjCommDB.mintPrintSEQ_999, "#######0")
        Fields("DATE").Value = Format(Now(), "印字日時 : yyyy年MM月dd日 HH:mm:ss")

        ' Val reads an empty box as 0. "#0" drops leading zeros, e.g. "007" prints as "7".
        Fields("BUMON_S").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl1_F.Text), "#0")
        Fields("BUMON_E").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl1_T.Text), "#0")

        Fields("KIKAKCD_S").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl2_F.Text), "#0")
        Fields("KIKAKCD_E").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl2_T.Text), "#0")

        Fields("KIKAKMEIS_S").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl3_F.Text), "#0")
        Fields("KIKAKMEIS_E").Value = Format(Val(mFrmKIKAK_OUT.txtinPnl3_T.Text), "#0")
        ' Slot 0 gets the total row count here, and FetchData writes the current row index into
        ' slot 1. With 3 rows, the indices 0 to 2 are reported against 3.
        gcntFP.mcntFPintPbar(0) = mintDitailMax
        ' Hiding the report footer keeps its label and text box from printing at the end of the
        ' report.
        Me.ReportFooter.Visible = False

    End Sub


    Private Sub rptKIKAK_Out_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData


        ' mintI is the next row to hand out. With 3 rows it serves 0, 1 and 2, and at 3 the test 3
        ' > 2 sets EOF and ends the report. An empty table ends at once with no detail rows.
        If mintI > (mintDitailMax - 1) Then
            eArgs.EOF = True
            Exit Sub
        Else


            Dim R As DataRow

            R = gDBTable.Rows.Item(mintI)
            ' Progress is written only when the print type is not 1.
            If gintPrintType <> 1 Then
                gcntFP.mcntFPintPbar(1) = mintI
                gcntFP.cntsubFP_Disp(6)
            End If


            'コントロール部にデータ受け渡し
            Fields("BUMON").Value = R.Item("BUMON")
            Fields("BUMONNM").Value = R.Item("BUMONNM")
            Fields("KIKAKCD").Value = R.Item("KIKAKCD")
            Fields("KIKAKCDNM").Value = R.Item("KIKAKCDNM")
            Fields("KIKAKMEIS").Value = R.Item("KIKAKMEIS")
            ' This field is filled from the table column NM, not from a column named KIKAKMEISNM,
            ' so the query that fills gDBTable must supply NM.
            Fields("KIKAKMEISNM").Value = R.Item("NM")

            ' Advancing only after the row is copied keeps the index on the next unread row for
            ' the following call. Setting EOF to False tells the engine a record was supplied.
            mintI = mintI + 1
            eArgs.EOF = False

        End If

    End Sub

    Private Sub PageFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.Format

        Exit Sub

    End Sub

    '明細列コントロール書式設定時処理

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        'Bookmarkを作成します
        Detail.AddBookmark(lblBUMON.Text & ":" & lblBUMONNM.Text & "\" & lblKIKAKCD.Text & ":" & lblKIKAKCDNM.Text & "\" & _
            lblKIKAKMEIS.Text & ":" & lblKIKAKMEISNM.Text)

        '   交互変色を行う
        If i Mod 2 = 0 Then
            Detail.BackColor = System.Drawing.Color.WhiteSmoke
        Else
            ' Nothing assigns the default Color value, Color.Empty, which leaves odd rows without
            ' a fill of their own.
            Detail.BackColor = Nothing
        End If
        i = i + 1
    End Sub

    ''' <summary>
    ''' The sections are declared WithEvents so the Handles clauses above can attach to them. They
    ''' stay Nothing until InitializeReport assigns them from the loaded layout.
    ''' </summary>
    Private WithEvents ReportHeader As DataDynamics.ActiveReports.ReportHeader = Nothing
    Public WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader = Nothing
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail = Nothing
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter = Nothing
    Private WithEvents ReportFooter As DataDynamics.ActiveReports.ReportFooter = Nothing
    Private LineHead As DataDynamics.ActiveReports.Line
    Private txtHead As DataDynamics.ActiveReports.TextBox
    Private lblDATE As DataDynamics.ActiveReports.Label
    Private Label1 As DataDynamics.ActiveReports.Label
    Private Label3 As DataDynamics.ActiveReports.Label
    Private Label4 As DataDynamics.ActiveReports.Label
    Private txtPGMID As DataDynamics.ActiveReports.TextBox
    Private txtVer As DataDynamics.ActiveReports.TextBox
    Private txtSEQ As DataDynamics.ActiveReports.TextBox
    Private txtPage As DataDynamics.ActiveReports.TextBox
    Private txtTotalPage As DataDynamics.ActiveReports.TextBox
    Private Label5 As DataDynamics.ActiveReports.Label
    Private Label6 As DataDynamics.ActiveReports.Label
    Private Line1 As DataDynamics.ActiveReports.Line
    Private Label2 As DataDynamics.ActiveReports.Label
    Private Label7 As DataDynamics.ActiveReports.Label
    Private Label8 As DataDynamics.ActiveReports.Label
    Private Label9 As DataDynamics.ActiveReports.Label
    Private Label10 As DataDynamics.ActiveReports.Label
    Private Label11 As DataDynamics.ActiveReports.Label
    Private Label12 As DataDynamics.ActiveReports.Label
    Private Label13 As DataDynamics.ActiveReports.Label
    Private Label14 As DataDynamics.ActiveReports.Label
    Private lblsBumon As DataDynamics.ActiveReports.Label
    Private Label16 As DataDynamics.ActiveReports.Label
    Private lbleBumon As DataDynamics.ActiveReports.Label
    Private Label15 As DataDynamics.ActiveReports.Label
    Private Label17 As DataDynamics.ActiveReports.Label
    Private Label18 As DataDynamics.ActiveReports.Label
    Private Label19 As DataDynamics.ActiveReports.Label
    Private Label20 As DataDynamics.ActiveReports.Label
    Private Label21 As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' Detail_Format joins the text of these six labels into each row's bookmark, in the order
    ''' department, code and name.
    ''' </summary>
    Private lblBUMON As DataDynamics.ActiveReports.Label
    Private lblBUMONNM As DataDynamics.ActiveReports.Label
    Private lblKIKAKCD As DataDynamics.ActiveReports.Label
    Private lblKIKAKCDNM As DataDynamics.ActiveReports.Label
    Private lblKIKAKMEIS As DataDynamics.ActiveReports.Label
    Private lblKIKAKMEISNM As DataDynamics.ActiveReports.Label
    Private Label As DataDynamics.ActiveReports.Label
    Private TextBox2 As DataDynamics.ActiveReports.TextBox
End Class
