''' <summary>アイテム企画マスタ（KIKAK）。部門 → 企画 → 企画明細で、企画明細 0 の行が企画の見出し行（NM が企画名）。</summary>
Public Class clsKIKAK

#Region "  共通宣言  "
    Public mcnnMate As OracleClient.OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    Public mintKAISYA As Integer
    Public mintBUMON As Integer
    Public mintKIKAKCD As Integer
    Public mintKIKAKMEIS As Integer
    Public mDBTable As DataTable
    Public mstrKIKAK_Name As String
    Public mudtItemNM(5) As String                  '階層の見出し（2:部門 3:企画 4:企画明細）
#End Region

    ''' <summary>画面の SQL を実行して mDBTable に入れる。失敗すれば False。</summary>
    Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String) As Boolean
        ' A new table is created on every call because Fill appends rows and adds any missing
        ' columns to an existing table. Reusing the table would mix a query with other columns
        ' into the earlier result. Any reference to the previous mDBTable keeps its old rows.
        mDBTable = New DataTable
        Return fncSQL_Fill(mcnnMate, mobjcommDB, strSQL, mDBTable)
    End Function

    ''' <summary>
    ''' コンボの表 dtb を入れ替える。0:mintKAISYA・mintBUMON の企画の見出し行（企画明細 mintKIKAKMEIS）
    ''' 1:mintKAISYA・mintBUMON・mintKIKAKCD の企画明細（1 以上）。
    ''' </summary>
    Public Function fncSQL_DataTable_DataGridIndex_Get(ByVal intMode As Integer, ByVal dtb As DataTable) As Boolean
        dtb.Clear()
        ' Any intMode other than 0 takes the 企画明細 branch. Mode 0 filters on mintKIKAKMEIS, so it
        ' must be 0 to list the heading rows.
        If intMode = 0 Then
            Return fncSQL_Fill(mcnnMate, mobjcommDB,
                "SELECT KIKAKCD, KIKAKCD || ' ' || NM AS CDNM, NM FROM KIKAK WHERE KAISYA = :KAISYA AND BUMON = :BUMON AND KIKAKMEIS = :KIKAKMEIS ORDER BY KIKAKCD",
                dtb, "KAISYA", mintKAISYA, "BUMON", mintBUMON, "KIKAKMEIS", mintKIKAKMEIS)
        Else
            ' KIKAKMEIS > 0 drops the heading row. If 企画 12 has rows with 明細 0, 1 and 2, the combo
            ' gets only 1 and 2.
            Return fncSQL_Fill(mcnnMate, mobjcommDB,
                "SELECT KIKAKMEIS, KIKAKMEIS || ' ' || NM AS MEISNM, NM FROM KIKAK WHERE KAISYA = :KAISYA AND BUMON = :BUMON AND KIKAKCD = :KIKAKCD AND KIKAKMEIS > 0 ORDER BY KIKAKMEIS",
                dtb, "KAISYA", mintKAISYA, "BUMON", mintBUMON, "KIKAKCD", mintKIKAKCD)
        End If
    End Function

    ''' <summary>mintKAISYA・mintBUMON・mintKIKAKCD・mintKIKAKMEIS の行の名称を mstrKIKAK_Name に入れる（無ければ空）。</summary>
    Public Function fncKIKAK_Check() As Boolean
        Dim dtb As New DataTable
        ' The Boolean from fncSQL_Fill is not used, so a failed query gives False with an empty
        ' name, the same as a missing row.
        fncSQL_Fill(mcnnMate, mobjcommDB, "SELECT NM FROM KIKAK WHERE KAISYA = :KAISYA AND BUMON = :BUMON AND KIKAKCD = :KIKAKCD AND KIKAKMEIS = :KIKAKMEIS",
                    dtb, "KAISYA", mintKAISYA, "BUMON", mintBUMON, "KIKAKCD", mintKIKAKCD, "KIKAKMEIS", mintKIKAKMEIS)
        mstrKIKAK_Name = If(dtb.Rows.Count > 0, dtb.Rows(0)("NM").ToString, "")
        Return dtb.Rows.Count > 0
    End Function

    ''' <summary>mudtItemNM に IDNM 表の見出しを入れる。表に無い番号は Nothing のまま（画面の既定が使われる）。</summary>
    Public Sub sub_IDNM()
        Dim dtb As New DataTable
        ' ReDim gives six fresh Nothing slots (0 to 5, matching BETWEEN 0 AND 5). A heading
        ' removed from IDNM since the last call therefore does not carry over.
        ReDim mudtItemNM(5)
        fncSQL_Fill(mcnnMate, mobjcommDB, "SELECT ID, NM FROM IDNM WHERE ID BETWEEN 0 AND 5", dtb)
        For Each dr As DataRow In dtb.Rows
            ' The BETWEEN range keeps CInt(ID) inside the array. If an ID occurs twice, the row
            ' read last wins.
            mudtItemNM(CInt(dr("ID"))) = dr("NM").ToString
        Next
    End Sub

End Class
