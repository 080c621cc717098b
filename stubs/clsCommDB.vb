' メーカーの共通ライブラリ clsCommDB の置き換え（手に入らないため）。
' プログラムが呼ぶものだけを持つ：設定ファイル、データベースの接続、メッセージ、保存ダイアログ、
' ＣＳＶの書込み、ログ。
Imports System.Data.OracleClient
Imports System.Text
Imports System.Xml.Serialization

Namespace clsCommDB

    ''' <summary>設定ファイル（Setting.xml）の中身。</summary>
    <XmlRoot("初期設定")>
    Public Class cls初期設定
        Public Xml会社 As Integer
        Public Xml店舗 As Integer
        Public Xml担当者 As Long
        Public XmlDataSource As String          'SQLite のファイル（プログラムのフォルダからの相対パスでもよい）
        Public XmlUser As String
        Public XmlPassword As String
        Public XmlCSV_WRITE_PATH As String      'ＣＳＶの既定フォルダ
        Public XmlCSV_WRITE_Last As Integer     '1:ＣＳＶのダイアログを最後に書いたフォルダで開く
        Public XmlCSV_WRITE_PATHLast As String  '最後にＣＳＶを書いたフォルダ
        Public XmlPDF_PATH As String            'ＰＤＦの既定フォルダ
    End Class

    Public Class clsCommDB

        Private Const mstrSETTING As String = "Setting.xml"
        Private Const mstrLOG As String = "Log.txt"

        Public mstrPATH As String
        Public Xml初期設定 As New cls初期設定
        Public mcnnMate As New OracleConnection

        Public mintSYSDATE As Integer
        Public mintSYSDATE_Time As Integer
        Public mstrMsg_1 As String
        Public mintPrintSEQ_999 As Integer

        Public mstrCSV_Write_Title As String
        Public mstrCSV_Write_Path As String
        Public mstrCSV_Write_Name As String
        Public mstrCSV_Write_Filter As String
        Public mstrCSV_Write_Filter_Chk As String
        Public mstrCSV_Write_File_Name As String
        Public mintCSV_Write_Status As Integer

#Region "  開始・終了  "
        ''' <summary>mstrPATH の設定ファイルを Xml初期設定 に読む。読めなければ False。</summary>
        Public Function pfc共通開始(ByVal strFileName As String) As Boolean
            Try
                Using stm As New FileStream(Path.Combine(mstrPATH, If(strFileName, mstrSETTING)), FileMode.Open, FileAccess.Read)
                    Xml初期設定 = CType(New XmlSerializer(GetType(cls初期設定)).Deserialize(stm), cls初期設定)
                End Using
                Return True
            Catch ex As Exception
                psbログ出力("共通開始," & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Xml初期設定 を設定ファイルに書き戻す。</summary>
        Public Sub psb共通終了()
            Using stm As New FileStream(Path.Combine(mstrPATH, mstrSETTING), FileMode.Create)
                Call New XmlSerializer(GetType(cls初期設定)).Serialize(stm, Xml初期設定)
            End Using
        End Sub

        ''' <summary>設定から作った接続文字列で mcnnMate を開く。開けなければ False。</summary>
        Public Function pfcDBOpen() As Boolean
            Try
                With Xml初期設定
                    mcnnMate.ConnectionString = "Data Source=" & Path.Combine(mstrPATH, .XmlDataSource) & ";User Id=" & .XmlUser & ";Password=" & .XmlPassword
                End With
                mcnnMate.Open()
                Return True
            Catch ex As Exception
                psbログ出力("DBOpen," & ex.Message)
                Return False
            End Try
        End Function

        Public Sub pfcGetSysdate()
            Dim dtmNow As Date = Now
            mintSYSDATE = CInt(Format(dtmNow, "yyyyMMdd"))
            mintSYSDATE_Time = CInt(Format(dtmNow, "HHmmss"))
        End Sub
#End Region

#Region "  メッセージ  "
        ''' <summary>メッセージ番号 intMsgNo_F から intMsgNo_T までの文を改行でつないで mstrMsg_1 に置く。無ければ False。</summary>
        Public Function FncGET_MSG(ByVal intMsgNo_F As Integer, ByVal intMsgNo_T As Integer) As Boolean
            Dim cmd As New OracleCommand("SELECT MSG FROM MSG WHERE MSGNO BETWEEN :MSGNO_F AND :MSGNO_T ORDER BY MSGNO", mcnnMate)
            cmd.Parameters.AddWithValue("MSGNO_F", intMsgNo_F)
            cmd.Parameters.AddWithValue("MSGNO_T", intMsgNo_T)
            Dim dtb As New DataTable
            Try
                Call New OracleDataAdapter(cmd).Fill(dtb)
            Catch ex As Exception
                psbログ出力("GET_MSG," & ex.Message)
                Return False
            End Try
            mstrMsg_1 = String.Join(vbCrLf, dtb.Rows.Cast(Of DataRow).Select(Function(dr) dr("MSG").ToString))
            Return dtb.Rows.Count > 0
        End Function
#End Region

#Region "  ＣＳＶ書出し  "
        ''' <summary>
        ''' 保存ダイアログを開く。mintCSV_Write_Status は 0:ファイルが選ばれた 1:キャンセル
        ''' 2:名前が mstrCSV_Write_Filter_Chk で終わらない 9:エラー。
        ''' </summary>
        Public Function pfcCSV_Write_Main() As Integer
            Try
                Using dlg As New SaveFileDialog With {.Title = mstrCSV_Write_Title, .InitialDirectory = mstrCSV_Write_Path,
                                                      .FileName = mstrCSV_Write_Name, .Filter = mstrCSV_Write_Filter}
                    If dlg.ShowDialog() <> DialogResult.OK Then
                        mintCSV_Write_Status = 1
                    Else
                        mstrCSV_Write_File_Name = dlg.FileName
                        mstrCSV_Write_Path = Path.GetDirectoryName(dlg.FileName)
                        mintCSV_Write_Status = If(dlg.FileName.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase), 0, 2)
                    End If
                End Using
            Catch ex As Exception
                psbログ出力("CSV_Write_Main," & ex.Message)
                mintCSV_Write_Status = 9
            End Try
            Return mintCSV_Write_Status
        End Function

        ''' <summary>mstrCSV_Write_File_Name に１行を Shift_JIS で書く（blnAppend が False なら新しいファイル）。</summary>
        Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strLine As String) As Boolean
            Try
                Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Encoding.GetEncoding("shift_jis"))
                    sw.Write(strLine & vbCrLf)
                End Using
                Return True
            Catch ex As Exception
                psbログ出力(strPGMID & ",CSV書込みエラー," & ex.Message)
                Return False
            End Try
        End Function
#End Region

        ''' <summary>プログラムのフォルダの Log.txt に日時付きの１行を足す。</summary>
        Public Sub psbログ出力(ByVal strText As String)
            File.AppendAllText(Path.Combine(mstrPATH, mstrLOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strText & vbCrLf)
        End Sub

    End Class

End Namespace
