' メーカーのファンクションキーパネル cntFkeyPanel86 の置き換え（手に入らないため）。
' F1～F12 のボタン、メッセージ行、進捗バー。画面が設定・呼び出すものだけを持つ。
Namespace cntFkeyPanel86

    Public Class cntFkeyPanel86
        Inherits UserControl

        Public mcntFPintF_FUNC(24) As Boolean       'キーが使えるか
        Public mcntFPstrL_NAME(24) As String        'キー名（F1 など）
        Public mcntFPstrB_NAME(24) As String        'ボタンの表示
        Public mcntFPcolBColor(24) As Color
        Public mcntFPcolFColor(24) As Color
        Public mcntFPstrMsg As String
        Public mcntFPintPbar(1) As Integer          '0:最大値 1:現在値

        ''' <summary>使えるキーが押された、またはそのボタンが押された。</summary>
        Public Event cntFkey_Down(ByVal e As Integer)

        Private ReadOnly mbtnF(12) As Button
        Private ReadOnly mlblMsg As New Label With {.Bounds = New Rectangle(4, 4, 560, 22), .BorderStyle = BorderStyle.Fixed3D}
        Private ReadOnly mpbrBar As New ProgressBar With {.Bounds = New Rectangle(572, 4, 209, 22)}

        Public Sub New()
            Controls.Add(mlblMsg)
            Controls.Add(mpbrBar)
            For i As Integer = 1 To 12
                mbtnF(i) = New Button With {.Tag = i, .TabStop = False, .Enabled = False,
                                            .Bounds = New Rectangle(4 + (i - 1) * 63 + ((i - 1) \ 4) * 12, 30, 60, 58)}
                AddHandler mbtnF(i).Click, Sub(sender As Object, e As EventArgs) cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
                Controls.Add(mbtnF(i))
            Next
        End Sub

        Public Sub mcntFP_Init()
            ReDim mcntFPintF_FUNC(24), mcntFPstrL_NAME(24), mcntFPstrB_NAME(24), mcntFPcolBColor(24), mcntFPcolFColor(24), mcntFPintPbar(1)
            mcntFPstrMsg = ""
        End Sub

        ''' <summary>1:ボタンを配列どおりに並べ直す 5:メッセージを出す 6:進捗を出す。</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Select Case intMode
                Case 1
                    For i As Integer = 1 To 12
                        With mbtnF(i)
                            .Text = mcntFPstrL_NAME(i) & vbCrLf & mcntFPstrB_NAME(i)
                            .BackColor = If(mcntFPcolBColor(i).IsEmpty, SystemColors.Control, mcntFPcolBColor(i))
                            .ForeColor = If(mcntFPcolFColor(i).IsEmpty, SystemColors.ControlText, mcntFPcolFColor(i))
                            .Enabled = mcntFPintF_FUNC(i)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                Case 6
                    mpbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                    mpbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), mpbrBar.Maximum)
            End Select
            Update()
        End Sub

        ''' <summary>キー intKey が使えるときだけ cntFkey_Down を起こす。</summary>
        Public Sub cntFkey_Down_Chk(ByVal intKey As Integer)
            If intKey >= 0 AndAlso intKey <= 24 AndAlso mcntFPintF_FUNC(intKey) Then
                RaiseEvent cntFkey_Down(intKey)
            End If
        End Sub

    End Class

End Namespace
