Namespace cntHaedPanel86

    ''' <summary>
    ''' 画面上部のヘッダーパネル
    ''' </summary>
    Public Class cntHaedPanel
        Inherits UserControl

        ''' <summary>
        ''' Staged texts, copied to the labels only by mcntHP_Disp; the index is the same as
        ''' lblNAME. Frmプリント範囲 writes the person number into element 8.
        ''' </summary>
        Public mcntHP_NAME(11) As String        'ヘッダーの表示名称
        Public lblNAME(11) As Label             'ヘッダーの表示ラベル

        Public Sub New()
            '表示位置(左,上,幅)
            Dim intX() As Integer = {5, 400, 830, 400, 475, 530, 605, 650, 715, 780, 800, 830}
            Dim intY() As Integer = {5, 4, 4, 32, 32, 32, 32, 32, 32, 32, 32, 32}
            Dim intW() As Integer = {390, 420, 165, 75, 50, 75, 40, 65, 60, 20, 20, 165}
            Dim intCnt As Integer

            Me.SuspendLayout()
            With Me
                .Size = New Size(1000, 60)
                ' The labels set no ForeColor of their own, so they take on this white text.
                .BackColor = Color.FromArgb(0, 64, 128)
                .ForeColor = Color.White
            End With
            For intCnt = 0 To 11
                lblNAME(intCnt) = New Label
                With lblNAME(intCnt)
                    .Name = "lblNAME" & intCnt.ToString
                    .Location = New Point(intX(intCnt), intY(intCnt))
                    .Size = New Size(intW(intCnt), 26)
                    .Font = New Font("MS UI Gothic", 12.0!)
                    .TextAlign = ContentAlignment.MiddleLeft
                    .Text = ""
                End With
                Me.Controls.Add(lblNAME(intCnt))
            Next
            '画面タイトルは大きく
            With lblNAME(0)
                ' Replaces the size set in the loop; a height of 50 spans both label rows (y 4 and
                ' y 32).
                .Size = New Size(390, 50)
                .Font = New Font("MS UI Gothic", 20.0!, FontStyle.Bold)
            End With
            'バージョンとプリンター名は右寄せ
            lblNAME(2).TextAlign = ContentAlignment.MiddleRight
            lblNAME(11).TextAlign = ContentAlignment.MiddleRight
            Me.ResumeLayout(False)

            mcntHP_Init()
        End Sub

        ''' <summary>
        ''' 表示名称の初期化
        ''' </summary>
        Public Sub mcntHP_Init()
            Dim intCnt As Integer
            For intCnt = 0 To 11
                mcntHP_NAME(intCnt) = ""
            Next
        End Sub

        ''' <summary>
        ''' 表示名称をラベルに表示
        ''' </summary>
        Public Sub mcntHP_Disp()
            Dim intCnt As Integer
            For intCnt = 0 To 11
                ' Nothing is shown as empty text, so callers may leave an element unset.
                If mcntHP_NAME(intCnt) Is Nothing Then
                    lblNAME(intCnt).Text = ""
                Else
                    lblNAME(intCnt).Text = mcntHP_NAME(intCnt)
                End If
            Next
        End Sub

    End Class

End Namespace
