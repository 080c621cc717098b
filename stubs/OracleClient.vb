' Oracle クライアント（System.Data.OracleClient）の置き換え。
' Oracle のサーバーもクライアントもここでは手に入らないため、SQL を SQLite（Mono.Data.Sqlite）へ渡す。
' 接続文字列の Data Source が SQLite のファイルを指す。渡す前に、Oracle だけの書き方
' （NVL、(+) の外部結合）を SQLite の書き方に直す。
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Public ConnectionString As String
        Friend mcnnSqlite As SqliteConnection

        Public ReadOnly Property State As ConnectionState
            Get
                If mcnnSqlite Is Nothing Then Return ConnectionState.Closed
                Return mcnnSqlite.State
            End Get
        End Property

        ''' <summary>Data Source のファイルを開く。ファイルが無ければ、Oracle に繋がらないときと同じく例外になる。</summary>
        Public Sub Open()
            ' Only the Data Source key is read here, and User Id, Password and other keys are
            ' ignored, whereas the Oracle provider uses them to log on.
            Dim csb As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            mcnnSqlite = New SqliteConnection("Data Source=" & CStr(csb("Data Source")) & ";FailIfMissing=True")
            mcnnSqlite.Open()
        End Sub

        Public Sub Close()
            If mcnnSqlite IsNot Nothing Then mcnnSqlite.Close()
        End Sub
    End Class

    Public Class OracleParameter
        Public ParameterName As String
        Public Value As Object
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        ''' <summary>
        ''' In this stub the method returns nothing, while AddWithValue in System.Data.OracleClient
        ''' returns the OracleParameter it adds.
        ''' </summary>
        Public Sub AddWithValue(ByVal strName As String, ByVal objValue As Object)
            Add(New OracleParameter With {.ParameterName = strName, .Value = objValue})
        End Sub
    End Class

    Public Class OracleCommand
        Public CommandText As String
        Public Connection As OracleConnection
        Public ReadOnly Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Friend Function fncSqliteCommand() As SqliteCommand
            Dim cmd As New SqliteCommand(fncSQL変換(CommandText), Connection.mcnnSqlite)
            For Each prm As OracleParameter In Parameters
                cmd.Parameters.AddWithValue(":" & prm.ParameterName.TrimStart(":"c), prm.Value)
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' NVL( を IFNULL( に、(+) の付いた結合条件を LEFT JOIN … ON に直す。X.列(+) を含む条件は別名 X の
        ''' ON に入り、そのような条件の無い表は FROM の元の位置に残る。文字列定数の中は変えない。
        ''' </summary>
        Friend Shared Function fncSQL変換(ByVal strSQL As String) As String
            Dim lstLiteral As New List(Of String)
            Dim strWork As String = Regex.Replace(strSQL, "'(?:[^']|'')*'",
                Function(m)
                    lstLiteral.Add(m.Value)
                    Return ChrW(1) & (lstLiteral.Count - 1) & ChrW(1)
                End Function)
            strWork = Regex.Replace(strWork, "\bNVL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)

            Dim mSQL As Match = Regex.Match(strWork, "^(?<head>.*?\bFROM\b)(?<from>.*?)\bWHERE\b(?<where>.*?)(?<tail>\b(?:GROUP|ORDER)\s+BY\b.*)?$",
                                            RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ' A statement that contains (+) but has no FROM followed by WHERE is passed on
            ' unchanged, whereas Oracle accepts the (+) join as written.
            If strWork.Contains("(+)") AndAlso mSQL.Success Then
                '条件を AND で分ける（BETWEEN a AND b は一つの条件）
                Dim lst条件 As New List(Of String)
                For Each strPart As String In Regex.Split(mSQL.Groups("where").Value, "\bAND\b", RegexOptions.IgnoreCase)
                    If lst条件.Count > 0 AndAlso Regex.IsMatch(lst条件(lst条件.Count - 1), "\bBETWEEN\b(?!.*\bAND\b)", RegexOptions.IgnoreCase Or RegexOptions.Singleline) Then
                        lst条件(lst条件.Count - 1) &= "AND" & strPart
                    Else
                        lst条件.Add(strPart)
                    End If
                Next

                Dim dicJoin As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
                Dim lstWhere As New List(Of String)
                For Each str条件 As String In lst条件
                    Dim mJoin As Match = Regex.Match(str条件, "(\w+)\.\w+\s*\(\+\)")
                    If mJoin.Success Then
                        If Not dicJoin.ContainsKey(mJoin.Groups(1).Value) Then dicJoin(mJoin.Groups(1).Value) = New List(Of String)
                        dicJoin(mJoin.Groups(1).Value).Add(str条件.Replace("(+)", "").Trim)
                    Else
                        lstWhere.Add(str条件.Trim)
                    End If
                Next

                Dim lstFrom As New List(Of String)
                Dim strJoin As String = ""
                For Each strTable As String In mSQL.Groups("from").Value.Split(","c)
                    Dim strAlias As String = strTable.Trim.Split(" "c).Last
                    If dicJoin.ContainsKey(strAlias) Then
                        strJoin &= " LEFT JOIN " & strTable.Trim & " ON " & String.Join(" AND ", dicJoin(strAlias))
                    Else
                        lstFrom.Add(strTable.Trim)
                    End If
                Next

                strWork = mSQL.Groups("head").Value & " " & String.Join(" , ", lstFrom) & strJoin & " "
                If lstWhere.Count > 0 Then strWork &= "WHERE " & String.Join(" AND ", lstWhere) & " "
                strWork &= mSQL.Groups("tail").Value
            End If

            Return Regex.Replace(strWork, ChrW(1) & "(\d+)" & ChrW(1), Function(m) lstLiteral(CInt(m.Groups(1).Value)))
        End Function
    End Class

    Public Class OracleDataAdapter
        Private ReadOnly mcmdSelect As OracleCommand

        Public Sub New(ByVal cmd As OracleCommand)
            mcmdSelect = cmd
        End Sub

        ''' <summary>
        ''' Column types come from SQLite, so integer columns arrive as Int64, whereas the Oracle
        ''' provider returns NUMBER columns as Decimal.
        ''' </summary>
        Public Function Fill(ByVal dtb As DataTable) As Integer
            Using cmd As SqliteCommand = mcmdSelect.fncSqliteCommand(), da As New SqliteDataAdapter(cmd)
                Return da.Fill(dtb)
            End Using
        End Function
    End Class

End Namespace
