Namespace NnsTextBox

    ''' <summary>
    ''' 入力用テキストボックス(Shift_JISのバイト数で桁数制限)
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

        ''' <summary>
        ''' Any value of zero or below turns off both the key check and the trimming, because each
        ''' one is guarded by "&gt; 0".
        ''' </summary>
        Private mintNnsMaxByte As Integer = 0                                   '最大バイト数(0:制限なし)
        ''' <summary>
        ''' Shared by every instance and used only to count bytes; the text itself stays an ordinary
        ''' .NET string.
        ''' </summary>
        Private Shared mencSJIS As Encoding = Encoding.GetEncoding("Shift_JIS")

        ''' <summary>
        ''' 最大バイト数(0:制限なし)
        ''' </summary>
        Public Property NnsMaxByte As Integer
            Get
                Return mintNnsMaxByte
            End Get
            Set(ByVal value As Integer)
                mintNnsMaxByte = value
            End Set
        End Property

        '入力時、超える文字は受け付けない
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            Dim intByte As Integer
            ' Control characters such as Backspace are never blocked, so the user can still delete
            ' text when the box is full.
            If mintNnsMaxByte > 0 AndAlso Not Char.IsControl(e.KeyChar) Then
                ' Predicts the length after the key: current bytes, minus the selection the key
                ' would replace, plus the new character. E.g. limit 10, text of 9 single-byte
                ' characters, no selection, a full-width character (2 bytes) gives 11, so the key
                ' is dropped.
                intByte = mencSJIS.GetByteCount(Me.Text) - mencSJIS.GetByteCount(Me.SelectedText) _
                        + mencSJIS.GetByteCount(e.KeyChar.ToString)
                If intByte > mintNnsMaxByte Then
                    e.Handled = True
                End If
            End If
            MyBase.OnKeyPress(e)
        End Sub

        '貼り付け等で超えた分は切り捨てる
        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            Dim strText As String
            Dim intPos As Integer
            If mintNnsMaxByte > 0 AndAlso mencSJIS.GetByteCount(Me.Text) > mintNnsMaxByte Then
                strText = Me.Text
                ' Drops one character at a time from the end until the Shift_JIS byte count fits
                ' the limit.
                Do While mencSJIS.GetByteCount(strText) > mintNnsMaxByte
                    strText = strText.Substring(0, strText.Length - 1)
                Loop
                intPos = Me.SelectionStart
                ' Assigning Text re-enters this method; the shortened text now fits, so the nested
                ' call raises TextChanged once and this outer call exits without raising it again.
                Me.Text = strText       'ここで再度 OnTextChanged が呼ばれる
                ' Puts the caret back where it was, clamped because the text is now shorter.
                Me.SelectionStart = Math.Min(intPos, strText.Length)
                Exit Sub
            End If
            MyBase.OnTextChanged(e)
        End Sub

    End Class

End Namespace
