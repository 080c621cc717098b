''' <summary>部門マスタ（BUMON）。</summary>
Public Class clsBUMON

#Region "  共通宣言  "
    ''' <summary>
    ''' Set mcnnMate and mobjcommDB before calling either function. fncSQL_Fill queries through the
    ''' connection and logs failures through mobjcommDB.
    ''' </summary>
    Public mcnnMate As OracleClient.OracleConnection
    Public mobjcommDB As clsCommDB.clsCommDB
    Public mintKaisya As Integer
    Public mintCd As Integer
    Public mstrBumon_Name As String
#End Region

    ''' <summary>mintKaisya・mintCd の部門名を mstrBumon_Name に入れる（無ければ空）。</summary>
    Public Function fncBumon_Check() As Boolean
        Dim dtb As New DataTable
        ' A failed query leaves dtb with no rows, so the result is False with an empty name, the
        ' same as for a code that is not found.
        fncSQL_Fill(mcnnMate, mobjcommDB, "SELECT NM FROM BUMON WHERE KAISYA = :KAISYA AND CD = :CD", dtb, "KAISYA", mintKaisya, "CD", mintCd)
        mstrBumon_Name = If(dtb.Rows.Count > 0, dtb.Rows(0)("NM").ToString, "")
        Return dtb.Rows.Count > 0
    End Function

    ''' <summary>コンボの表 dtb を mintKaisya の部門（CD、NM、CDNM）に入れ替える。</summary>
    Public Function fncSQL_DataTable_DataGridIndex_Get(ByVal dtb As DataTable) As Boolean
        ' Clear removes only the rows, so the table the combo is bound to keeps its columns and
        ' Fill adds the new rows to it.
        dtb.Clear()
        ' CDNM joins code and name with a space; CD 3 with NM 営業 gives "3 営業".
        Return fncSQL_Fill(mcnnMate, mobjcommDB, "SELECT CD, CD || ' ' || NM AS CDNM, NM FROM BUMON WHERE KAISYA = :KAISYA ORDER BY CD",
                           dtb, "KAISYA", mintKaisya)
    End Function

End Class
