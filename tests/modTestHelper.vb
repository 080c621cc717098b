Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Xml.Linq
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テストの下回り。画面は Main で動かす（既定のインスタンス）。プログラムは設定を Application.StartupPath
''' （テストではテストホストのフォルダ）から読むので、出荷の設定をテストのデータベースに向けてそこに置く。
''' メッセージボックス、保存ダイアログ（ファイル名を入れてボタンを押す）、プレビューにはタイマーで答える。
''' </summary>
Friend Module modTestHelper

    Friend ReadOnly mstrTestDir As String = AppDomain.CurrentDomain.BaseDirectory
    Friend ReadOnly mstrDB As String = Path.Combine(mstrTestDir, "KIKAK.db")
    Friend ReadOnly mlstMsg As New List(Of String)         '出たメッセージの文
    ''' <summary>
    ''' Each save dialog takes exactly one entry, in order. Dequeue throws on an empty queue, so a
    ''' test must enqueue one answer for every save dialog it expects.
    ''' </summary>
    Friend ReadOnly mqueSave As New Queue(Of String)       '保存ダイアログへの答え（Nothing はキャンセル）
    ''' <summary>
    ''' subRun never resets this value, so a test that answers No must set Yes again before it ends,
    ''' as the thousand-row test does.
    ''' </summary>
    Friend mdlgYesNo As DialogResult = DialogResult.Yes
    ''' <summary>
    ''' This count is also kept between runs, so the F5 test zeroes it first and a count from an
    ''' earlier test cannot pass.
    ''' </summary>
    Friend mintPreviewPages As Integer                     'プレビューに出た頁数

    '２社の行。部門 30 の部門行と、部門 20 企画 9 の見出し行（明細 0）は無い。
    Friend Const mstrBUMON As String = "INSERT INTO BUMON VALUES (1,10,'婦人服'),(1,20,'紳士服'),(2,10,'他社部門');"
    ''' <summary>
    ''' Rows are (company, 部門, 企画, 明細, name), and a row with 明細 0 carries the 企画 name. Company 1 has
    ''' eight rows with 明細 above 0, and these are the eight lines the listing tests expect.
    ''' </summary>
    Friend Const mstrKIKAK As String =
        "INSERT INTO KIKAK VALUES (1,10,1,0,'春物企画'),(1,10,1,1,'ブラウス'),(1,10,1,2,'スカート'),(1,10,2,0,'夏物企画')," &
        "(1,10,2,1,'ワンピース'),(1,10,2,12,'サンダル'),(1,20,5,0,'秋冬企画'),(1,20,5,1,'コート'),(1,20,5,112,'マフラー')," &
        "(1,30,7,1,'部門なし明細'),(1,20,9,3,'見出しなし明細'),(2,10,1,0,'他社企画'),(2,10,1,1,'他社明細');"

    ''' <summary>スキーマと行（と strSQL）からデータベースを作り直し、それを指す設定をプログラムのフォルダに置く。</summary>
    Friend Sub subDBMake(Optional ByVal strSQL As String = "")
        ' The schema script always starts from an empty database; File.Delete does nothing when
        ' the file is missing.
        File.Delete(mstrDB)
        ' Schema, both insert lists and the test's extra SQL go as one text, so a statement in
        ' strSQL runs after the base rows and may delete or add to them.
        subSQL(File.ReadAllText(Path.Combine(mstrTestDir, "KIKAK.sql")) & mstrBUMON & mstrKIKAK & strSQL)
        Dim xSetting As XDocument = XDocument.Load(Path.Combine(mstrTestDir, "Setting.xml"))
        ' An absolute path is stored, which Path.Combine in the stub's pfcDBOpen returns unchanged
        ' instead of joining it to the program folder.
        xSetting.Root.Element("XmlDataSource").Value = mstrDB
        xSetting.Save(Path.Combine(Application.StartupPath, "Setting.xml"))
    End Sub

    ''' <summary>テストのデータベースで SQL を実行する。</summary>
    Friend Sub subSQL(ByVal strSQL As String)
        Using cnn As New SqliteConnection("Data Source=" & mstrDB), cmd As New SqliteCommand(strSQL, cnn)
            cnn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Main で画面を動かし、表示の後に subTest を呼んで閉じる。subTest とイベントの処理の例外はここから投げ直す。</summary>
    Friend Sub subRun(ByVal subTest As Action(Of mFrmKIKAK_OUT), Optional ByVal subBefore As Action(Of mFrmKIKAK_OUT) = Nothing)
        mlstMsg.Clear()
        ' The My.Forms default instance is created again once the previous run's form is disposed,
        ' so each call gets a fresh form. Main has to show this same instance for subBefore and
        ' the Shown handler to act on it.
        Dim frm As mFrmKIKAK_OUT = Global.frmKIKAK_Out.My.MyProject.Forms.mFrmKIKAK_OUT
        ' subBefore runs before Main, so it can set fields such as the connection or the mode that
        ' the startup code reads.
        If subBefore IsNot Nothing Then subBefore(frm)
        Dim exTest As Exception = Nothing
        ' Here and in the Catch below, only the first exception is kept, so a later failure cannot
        ' hide the cause.
        Dim hdlThread As Threading.ThreadExceptionEventHandler = Sub(s, e) exTest = If(exTest, e.Exception)    'Windows Forms が受け止めたイベントの例外
        AddHandler Application.ThreadException, hdlThread
        AddHandler frm.Shown,
            Sub()
                ' BeginInvoke delays subTest until the Shown handlers have returned and the
                ' message loop is running, so startup work, including any startup message box, is
                ' done when the test begins.
                frm.BeginInvoke(New MethodInvoker(
                    Sub()
                        Try
                            subTest(frm)
                        Catch ex As Exception
                            exTest = If(exTest, ex)
                        End Try
                        ' The form is closed for the test unless the test already closed it, as F1
                        ' and F12 do.
                        If Not frm.IsDisposed Then frm.Close()
                    End Sub))
            End Sub
        ' The Windows Forms timer ticks on the UI thread, also inside modal dialog loops, so
        ' subDialog_Tick can answer dialogs while the screen waits in them; it polls every 200 ms.
        Using tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, AddressOf subDialog_Tick
            tmr.Start()
            mFrmKIKAK_OUT.Main()
        End Using
        RemoveHandler Application.ThreadException, hdlThread
        ' ExceptionDispatchInfo rethrows with the original stack trace, so the test reports where
        ' the failure happened rather than this line.
        If exTest IsNot Nothing Then ExceptionDispatchInfo.Capture(exTest).Throw()
    End Sub

    ''' <summary>ファンクションキーを押す（利用者がキーを押したときと同じ）。</summary>
    Friend Sub subKey(ByVal frm As mFrmKIKAK_OUT, ByVal intKey As Integer)
        ' The call goes through the panel's check, so a key whose mcntFPintF_FUNC entry is False
        ' raises no event, just as for a user.
        frm.CntFP.cntFkey_Down_Chk(intKey)
    End Sub

    ''' <summary>打鍵と同じく、キーのメッセージ（&amp;H100 WM_KEYDOWN、&amp;H102 WM_CHAR）をコントロールに渡す。</summary>
    Friend Sub subKeyMsg(ByVal ctl As Control, ByVal intMsg As Integer, ByVal intKey As Integer)
        ' WndProc is protected, so it is called by reflection. Invoke dispatches virtually, so the
        ' control's own override handles the message at once, without the message queue;
        ' ctl.Handle creates the window handle if needed.
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {Message.Create(ctl.Handle, intMsg, New IntPtr(intKey), IntPtr.Zero)})
    End Sub

    ''' <summary>範囲の箱に打ち込んで離れる（LostFocus の処理が走る）。</summary>
    Friend Sub subEnter(ByVal txt As TextBox, ByVal strValue As String)
        txt.Focus()
        txt.Text = strValue
        ' SelectNextControl moves focus forward to the next tab stop, wrapping, so the box loses
        ' focus. DoEvents then processes the pending messages before the test goes on.
        txt.FindForm().SelectNextControl(txt, True, True, True, True)
        Application.DoEvents()
    End Sub

    ''' <summary>一覧の行（列の順の値を / でつなぐ）。</summary>
    Friend Function fncRows(ByVal frm As mFrmKIKAK_OUT) As String()
        ' FormattedValue is the text the grid shows, trimmed. An empty cell leaves an empty field,
        ' as in 20/紳士服/9//3/見出しなし明細.
        Return frm.dgvBody.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("/", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.FormattedValue.ToString.Trim))).ToArray
    End Function

    ''' <summary>
    ''' These are the forms already answered. A dialog can still be open on the next tick, and this
    ''' set keeps it from being answered twice.
    ''' </summary>
    Private ReadOnly mhshDone As New HashSet(Of Form)

    Private Sub subDialog_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' The list is copied because closing a form during the loop changes Application.OpenForms.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray
            If mhshDone.Contains(frm) OrElse Not frm.Visible Then Continue For
            Select Case frm.GetType.Name
                Case "MessageBoxForm"
                    mhshDone.Add(frm)
                    ' The text and the button set are read by reflection from private fields of
                    ' the message box form.
                    mlstMsg.Add(CStr(frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                    Dim btns As MessageBoxButtons = CType(frm.GetType.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), MessageBoxButtons)
                    ' Setting DialogResult closes the modal box. Yes/No questions get mdlgYesNo,
                    ' and every other box gets OK.
                    frm.DialogResult = If(btns = MessageBoxButtons.YesNo, mdlgYesNo, DialogResult.OK)
                Case "DialogForm"
                    mhshDone.Add(frm)
                    Dim strFile As String = mqueSave.Dequeue()
                    If strFile IsNot Nothing Then
                        ' The name is typed into the dialog's editable combo box; the exact-type
                        ' check leaves out controls derived from ComboBox.
                        frm.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFile
                    End If
                    Dim btn As Button = frm.Controls.OfType(Of Button).First(Function(b) b.Text = If(strFile Is Nothing, "Cancel", "Save"))
                    ' The click is posted, so it runs after this tick returns rather than inside
                    ' the loop over open forms.
                    frm.BeginInvoke(New MethodInvoker(AddressOf btn.PerformClick))
                Case "mFrmRptPrint"
                    Dim vwr = frm.Controls.OfType(Of DataDynamics.ActiveReports.Document.Viewer).First
                    ' Until the viewer has child controls, the form is left unmarked and checked
                    ' again on a later tick. Their count is then recorded as the page count.
                    If vwr.Controls.Count > 0 Then
                        mhshDone.Add(frm)
                        mintPreviewPages = vwr.Controls.Count
                        frm.Close()
                    End If
            End Select
        Next
    End Sub

End Module
