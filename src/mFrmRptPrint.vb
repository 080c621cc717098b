''' <summary>
''' アイテム企画マスタ一覧表の出力。gDBTable を RptKIKAK_Out で帳票にし、gintPrintType に従って
''' 1:プレビュー（利用者が閉じる、Esc でも閉じる） 2:既定のプリンターへ即印字 3:F7 で選んだファイルへＰＤＦ。
''' 2 と 3 は出し終えると閉じる。
''' </summary>
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

    Private WithEvents vwrRpt As New DataDynamics.ActiveReports.Document.Viewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        MyBase.New()
        Me.Text = "アイテム企画マスタ一覧表"
        Me.ClientSize = New Size(860, 680)
        Me.StartPosition = FormStartPosition.CenterScreen
        ' KeyPreview lets the form see Esc first. Otherwise the viewer, which fills the client
        ' area, would take the key.
        Me.KeyPreview = True
        Me.Controls.Add(vwrRpt)
    End Sub

#Region "  帳票出力  "
    Private Sub mFrmRptPrint_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Dim rpt As New RptKIKAK_Out
        rpt.Run()

        ' There is no Case Else. For any other gintPrintType the report is built, nothing is
        ' shown, and the form stays open until Esc.
        Select Case gintPrintType
            Case 1      'プレビュー
                vwrRpt.Document = rpt.Document
            Case 2      '即印字
                rpt.Document.Print()
                Me.Close()
            Case 3      'ＰＤＦ
                rpt.Document.ExportPdf(gobjCommDB.mstrCSV_Write_File_Name)
                Me.Close()
        End Select
    End Sub

    Private Sub mFrmRptPrint_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
#End Region

End Class
