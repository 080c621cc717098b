' メーカーの入力用コントロール NnsTextBox の置き換え（手に入らないため）。
' 画面が設定・使用するプロパティだけを持つ。働くのは、NUM モードの数字だけの入力、NnsMaxByte による
' Shift_JIS のバイト数の上限、NnsNextFocus（Enter で次のコントロールへ）、NnsSelAll（入ったとき全選択）。
' ほかのプロパティは設定された値を保つだけ。
Imports System.Text

Namespace NnsTextBox

    Public Class NnsTextBox
        Inherits TextBox

        Public Enum CHAR_MODE
            ALL
        End Enum

        Public Enum USE_MODE
            ALL
            NUM
        End Enum

        Public Property NnsCharMode As CHAR_MODE
        Public Property NnsDecimal As Integer
        Public Property NnsDefault As String
        Public Property NnsErrValue As Boolean
        Public Property NnsExitCheck As Boolean
        Public Property NnsFormat As String
        Public Property NnsMaxByte As Integer
        Public Property NnsMaxValue As Decimal
        Public Property NnsMinValue As Decimal
        Public Property NnsMode As USE_MODE
        Public Property NnsMsg As String
        Public Property NnsNextFocus As Boolean
        Public Property NnsOnlyChar As String
        Public Property NnsSelAll As Boolean
        Public Property Nnsﾏｲﾅｽ As Boolean

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If Not Char.IsControl(e.KeyChar) Then
                Dim strNew As String = Text.Remove(SelectionStart, SelectionLength).Insert(SelectionStart, e.KeyChar)
                If NnsMode = USE_MODE.NUM AndAlso (e.KeyChar < "0"c OrElse e.KeyChar > "9"c) Then
                    e.Handled = True
                ElseIf NnsMaxByte > 0 AndAlso Encoding.GetEncoding("shift_jis").GetByteCount(strNew) > NnsMaxByte Then
                    e.Handled = True
                End If
            End If
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If NnsNextFocus AndAlso e.KeyCode = Keys.Enter Then
                FindForm().SelectNextControl(Me, True, True, True, True)
                e.SuppressKeyPress = True
            End If
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnEnter(ByVal e As EventArgs)
            MyBase.OnEnter(e)
            If NnsSelAll Then SelectAll()
        End Sub

    End Class

End Namespace
