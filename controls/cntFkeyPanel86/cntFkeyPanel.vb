Namespace cntFkeyPanel86

    ''' <summary>
    ''' 画面下部のファンクションキーパネル
    ''' </summary>
    Public Class cntFkeyPanel
        Inherits UserControl

        ''' <summary>
        ''' These arrays are indexed 1 to 24, like btnFUNC; element 0 is only cleared by
        ''' mcntFP_Init. Values written here reach the buttons only when cntsubFP_Disp(1) is called.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean       'ファンクションキーの表示フラグ
        Public mcntFPstrL_NAME(24) As String        'ファンクションキーのラベル
        Public mcntFPstrB_NAME(24) As String        'ファンクションキーのボタン名称
        Public mcntFPcolBColor(24) As Color         'ファンクションキーのボタンの色
        Public mcntFPcolFColor(24) As Color         'ファンクションキーのフォントの色
        Public mcntFPstrMsg As String               'メッセージ
        ''' <summary>
        ''' Read only by cntsubFP_Disp(6), which hides the bar when element 0 is zero or below.
        ''' </summary>
        Public mcntFPintPbar(1) As Integer          '進捗(0:ステップ数 1:現在のステップ)

        ''' <summary>
        ''' Element 0 is never created and stays Nothing; 1 to 12 form the top row and 13 to 24 the
        ''' Shift row.
        ''' </summary>
        Public btnFUNC(24) As Button                'ファンクションキーのボタン(1～24)
        Public lblMsg As Label                      'メッセージ行
        Private pbrStep As ProgressBar              'プログレスバー

        ''' <summary>
        ''' ファンクションキーをクリックした
        ''' </summary>
        Public Event cntFP_Click(ByVal intKey As Integer)

        ''' <summary>
        ''' Every child control is created once here at a fixed size; later calls change only text,
        ''' colours and visibility.
        ''' </summary>
        Public Sub New()
            Dim intCnt As Integer
            Dim intCol As Integer

            Me.SuspendLayout()
            Me.Size = New Size(1000, 110)
            'メッセージ行
            lblMsg = New Label
            With lblMsg
                .Name = "lblMsg"
                .Location = New Point(4, 0)
                .Size = New Size(680, 22)
                .Font = New Font("MS UI Gothic", 10.0!)
                .ForeColor = Color.Black
                .TextAlign = ContentAlignment.MiddleLeft
                .Text = ""
            End With
            Me.Controls.Add(lblMsg)
            'プログレスバー
            pbrStep = New ProgressBar
            With pbrStep
                .Name = "pbrStep"
                .Location = New Point(690, 3)
                .Size = New Size(292, 16)
                .Visible = False
            End With
            Me.Controls.Add(pbrStep)
            'ファンクションキー(1段目 F1～F12、2段目 Shift+F1～F12)
            For intCnt = 1 To 24
                ' Gives the column within a row, 0 to 11, so F1 and Shift+F1 share column 0.
                intCol = (intCnt - 1) Mod 12
                btnFUNC(intCnt) = New FkeyButton
                With btnFUNC(intCnt)
                    .Name = "btnFUNC" & intCnt.ToString
                    ' The key number 1 to 24 goes in Tag, and btnFUNC_Click passes it to
                    ' subscribers.
                    .Tag = intCnt
                    ' Together with FkeyButton's non-selectable style, this keeps keyboard focus
                    ' on the form's input controls.
                    .TabStop = False
                    ' X is 80 per column, plus an extra 10 after each group of four. E.g. key 5:
                    ' column 4, 4 + 320 + 10 = 334; key 12: column 11, 4 + 880 + 20 = 904. The top
                    ' row sits at y 23 and the Shift row at y 66.
                    .Location = New Point(4 + intCol * 80 + (intCol \ 4) * 10, If(intCnt <= 12, 23, 66))
                    .Size = New Size(78, 43)
                    .Font = New Font("MS UI Gothic", 9.0!)
                    ' Hidden until cntsubFP_Disp(1) applies mcntFPintF_FUNC.
                    .Visible = False
                End With
                AddHandler btnFUNC(intCnt).Click, AddressOf btnFUNC_Click
                Me.Controls.Add(btnFUNC(intCnt))
            Next
            Me.ResumeLayout(False)

            ' Fills the staging arrays so that a display call made before the caller sets values
            ' shows blanks rather than Nothing.
            mcntFP_Init()
        End Sub

        ''' <summary>
        ''' 設定値の初期化
        ''' </summary>
        Public Sub mcntFP_Init()
            Dim intCnt As Integer
            ' Resets only the staged values; the buttons and labels keep their current look until
            ' cntsubFP_Disp is called.
            For intCnt = 0 To 24
                mcntFPintF_FUNC(intCnt) = False
                mcntFPstrL_NAME(intCnt) = ""
                mcntFPstrB_NAME(intCnt) = ""
                mcntFPcolBColor(intCnt) = SystemColors.Control
                mcntFPcolFColor(intCnt) = SystemColors.ControlText
            Next
            mcntFPstrMsg = ""
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
        End Sub

        ''' <summary>
        ''' 表示(1:ファンクションキー 5:メッセージ 6:プログレスバー)
        ''' </summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            Dim intCnt As Integer
            ' Any other mode value does nothing.
            Select Case intMode
                Case 1
                    For intCnt = 1 To 24
                        With btnFUNC(intCnt)
                            ' Shows the label on the first line and the button name on the second.
                            .Text = mcntFPstrL_NAME(intCnt) & vbCrLf & mcntFPstrB_NAME(intCnt)
                            .BackColor = mcntFPcolBColor(intCnt)
                            .ForeColor = mcntFPcolFColor(intCnt)
                            .Visible = mcntFPintF_FUNC(intCnt)
                        End With
                    Next
                Case 5
                    lblMsg.Text = mcntFPstrMsg
                Case 6
                    With pbrStep
                        If mcntFPintPbar(0) <= 0 Then
                            .Visible = False
                        Else
                            .Minimum = 0
                            .Maximum = mcntFPintPbar(0)
                            ' ProgressBar.Value throws outside Minimum to Maximum, so the current
                            ' step is clamped first: with 10 steps, a current step of 15 shows 10
                            ' and -1 shows 0.
                            .Value = Math.Max(0, Math.Min(mcntFPintPbar(1), mcntFPintPbar(0)))
                            .Visible = True
                        End If
                    End With
            End Select
        End Sub

        'ボタンのクリック
        Private Sub btnFUNC_Click(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent cntFP_Click(CInt(CType(sender, Button).Tag))
        End Sub

        'クリックしてもフォーカスを取らないボタン
        Private Class FkeyButton
            Inherits Button

            Public Sub New()
                ' Turning off Selectable means a click does not take focus from the active text
                ' box, so that box gets no Leave event from a function-key click.
                Me.SetStyle(ControlStyles.Selectable, False)
            End Sub
        End Class

    End Class

End Namespace
