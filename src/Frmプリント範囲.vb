Imports Oracle.DataAccess.Client
Imports cntFkeyPanel86
Imports cntHaedPanel86

''' <summary>
''' 範囲指定画面：画面定義（gudt項目Data）に従って入力項目を並べ、入力とファンクションキーをイベントで通知する。
''' </summary>
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form
#Region "イベント定義"
    ''' <summary>
    ''' Most of the logic lives with whoever subscribes. These events pass the item number (a text
    ''' box's Tag), a checkbox index or a key number.
    ''' </summary>
    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)
#End Region
#Region "クラス変数宣言"
    Public mcnnMate As OracleConnection
    Public gobjCommDB As clsCommDB
    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    Public gudt項目Data() As udt項目Data
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    ''' <summary>
    ''' Indexed by key number (13 to 24 are Shift+F1 to F12). subFkey_Push ignores any key whose
    ''' entry is False, and subFkey_Function copies the flags to the panel.
    ''' </summary>
    Public Fkey(24) As Boolean                      'ファンクションキー　使用可否
    ''' <summary>
    ''' Set for keys 1 and 3 in subFkey_Push and not reset anywhere in this class.
    ''' </summary>
    Public mblnChk_Cancel As Boolean                'F1・F3 押下時　入力チェックしない
    ''' <summary>
    ''' Recomputed by subERR_Check on Load and on every text change.
    ''' </summary>
    Public mblnERR_On As Boolean                    '数値項目　エラーあり
    ''' <summary>
    ''' Copied from mdlH1246JS on Load and changed only by sub担当者_Input.
    ''' </summary>
    Public glngIni担当者 As Long                    '担当者（F1 終了時に戻す）
    Public CntHP As New cntHaedPanel
    Public WithEvents CntFP As New cntFkeyPanel
    Public txtメーカーFrom As New NnsTextBox.NnsTextBox
    Public txt品番From As New NnsTextBox.NnsTextBox
    Public txtカラー名称From As New NnsTextBox.NnsTextBox
    Public txtカラー名称To As New NnsTextBox.NnsTextBox
    Public txtサイズ名称From As New NnsTextBox.NnsTextBox
    Public txtサイズ名称To As New NnsTextBox.NnsTextBox
    Public WithEvents chk1_1 As New CheckBox
    Public WithEvents chk1_2 As New CheckBox
    Private gbxChk1 As New GroupBox
    Private lblガイド As New Label                  'ガイダンス（Memo1）
#End Region
#Region "初期処理"
    ''' <summary>
    ''' Only the fixed controls are added here; the item text boxes are placed on Load from
    ''' gudt項目Data, so that data must be filled before the form is shown.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.ClientSize = New Size(1000, 560)
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        CntHP.Dock = DockStyle.Top
        CntFP.Dock = DockStyle.Bottom
        CntHP.TabStop = False
        CntFP.TabStop = False
        gbxChk1.Controls.Add(chk1_1)
        gbxChk1.Controls.Add(chk1_2)
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
        lblガイド.SetBounds(20, 420, 900, 22)
        Me.Controls.Add(gbxChk1)
        Me.Controls.Add(lblガイド)
    End Sub
    Private Sub Frmプリント範囲_Load(sender As Object, e As EventArgs) Handles Me.Load
        glngIni担当者 = mdlH1246JS.glngIni担当者
        ' 入力項目　メーカー 8、品番 16、カラー名称 25、サイズ名称 26
        sub項目_Set(8, txtメーカーFrom, Nothing)
        sub項目_Set(16, txt品番From, Nothing)
        sub項目_Set(25, txtカラー名称From, txtカラー名称To)
        sub項目_Set(26, txtサイズ名称From, txtサイズ名称To)
        ' チェックボックス１
        With gudtチェックボックス項目Data(1)
            gbxChk1.Visible = (.mintFlag = 1)
            gbxChk1.Text = .mstrGbxNm
            gbxChk1.SetBounds(.mintLocationX, .mintLocationY, .mintSizeWidth, .mintSizeHeight)
            chk1_1.Text = .mstrchkNm1
            chk1_1.Location = New Point(.mintchkNm1_X, .mintchkNm1_Y)
            ' Setting Checked raises CheckedChanged whenever the value changes, so
            ' Frmプリント範囲_Chk1Chg can fire during Load.
            chk1_1.Checked = .mblnchkNm1Flag
            chk1_2.Text = .mstrchkNm2
            chk1_2.Location = New Point(.mintchkNm2_X, .mintchkNm2_Y)
            chk1_2.Checked = .mblnchkNm2Flag
        End With
        ' Needed here because the initial Text values are set before the TextChanged handler is
        ' attached, so no change event has run the check yet.
        subERR_Check()
    End Sub
    ''' <summary>
    ''' 項目定義に従ってテキストボックス（From・To）と項目名を配置する。To は ToTxtFlag=1 のときのみ表示。
    ''' </summary>
    Private Sub sub項目_Set(ByVal intI As Integer, ByVal txtFrom As NnsTextBox.NnsTextBox, ByVal txtTo As NnsTextBox.NnsTextBox)
        ' The array lets one loop handle From and To; a Nothing To ends the loop after From.
        Dim txtBox() As NnsTextBox.NnsTextBox = {txtFrom, txtTo}
        Dim lblName As New Label
        Dim lblKara As New Label
        With gudt項目Data(intI)
            lblName.Text = .mstrName
            ' Positions are offsets from PosX. With PosX 20: name at 20, From box at 140 to 300,
            ' "～" at 305, To box at 330 to 490.
            lblName.SetBounds(.mintPosX, .mintPosY + 3, 120, 20)
            lblName.Visible = (.mintFlag = 1)
            lblKara.Text = "～"
            lblKara.SetBounds(.mintPosX + 285, .mintPosY + 3, 20, 20)
            lblKara.Visible = (.mintFlag = 1 AndAlso .mintToTxtFlag = 1 AndAlso txtTo IsNot Nothing)
            Me.Controls.Add(lblName)
            Me.Controls.Add(lblKara)
            For intCnt As Integer = 0 To 1
                If txtBox(intCnt) Is Nothing Then Exit For
                Select Case intI
                    Case 16, 25, 26
                        ' Items 16, 25 and 26 start with string defaults; every other item shows
                        ' its numeric default as text. For item 8 these same numbers are also the
                        ' range used by subERR_Check.
                        txtBox(intCnt).Text = IIf(intCnt = 0, .mstrInitFrom, .mstrInitTo)
                    Case Else
                        txtBox(intCnt).Text = CStr(IIf(intCnt = 0, .mlngInitFrom, .mlngInitTo))
                End Select
                txtBox(intCnt).Tag = intI
                txtBox(intCnt).NnsMaxByte = .mintNnsMaxByte
                ' From and To get the same TabIndex from the item definition.
                txtBox(intCnt).TabIndex = .mintIndex
                txtBox(intCnt).SetBounds(.mintPosX + 120 + intCnt * 190, .mintPosY, 160, 20)
                ' The To box is shown only when the item itself is shown and ToTxtFlag is 1.
                txtBox(intCnt).Visible = (.mintFlag = 1 AndAlso (intCnt = 0 OrElse .mintToTxtFlag = 1))
                ' Handlers are added after Text and Tag are set, so the initial values raise no
                ' Txtchg and every handler can read the item number from Tag.
                AddHandler txtBox(intCnt).Enter, AddressOf txt_Enter
                AddHandler txtBox(intCnt).Leave, AddressOf txt_Leave
                AddHandler txtBox(intCnt).TextChanged, AddressOf txt_TextChanged
                AddHandler txtBox(intCnt).KeyDown, AddressOf txt_KeyDown
                Me.Controls.Add(txtBox(intCnt))
            Next
        End With
    End Sub
#End Region
#Region "フォームイベント"
    Private Sub Frmプリント範囲_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        RaiseEvent Frmプリント範囲_ShownGo()
    End Sub
    'フォーカス取得　ガイダンス（Memo1）表示
    Private Sub txt_Enter(sender As Object, e As EventArgs)
        ' sender is Object, so Tag is read late-bound and used directly as the gudt項目Data index.
        lblガイド.Text = Trim(gudt項目Data(sender.Tag).mstrMemo1)
        RaiseEvent Frmプリント範囲_Got(sender.Tag)
    End Sub
    Private Sub txt_Leave(sender As Object, e As EventArgs)
        RaiseEvent Frmプリント範囲_Lost(sender.Tag)
    End Sub
    Private Sub txt_TextChanged(sender As Object, e As EventArgs)
        ' The check runs before the event, so the subscriber sees the updated mblnERR_On.
        subERR_Check()
        RaiseEvent Frmプリント範囲_Txtchg(sender.Tag)
    End Sub
    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' Only Enter raises TxtIn; the key is not marked handled and still reaches the text
            ' box.
            RaiseEvent Frmプリント範囲_TxtIn(sender.Tag)
        End If
    End Sub
    Private Sub chk1_1_CheckedChanged(sender As Object, e As EventArgs) Handles chk1_1.CheckedChanged
        RaiseEvent Frmプリント範囲_Chk1Chg(1)
    End Sub
    Private Sub chk1_2_CheckedChanged(sender As Object, e As EventArgs) Handles chk1_2.CheckedChanged
        RaiseEvent Frmプリント範囲_Chk1Chg(2)
    End Sub
    ' F1～F12、Shift+F1～F12（13～24）
    Private Sub Frmプリント範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            e.Handled = True
            ' Shift adds 12: Shift+F5 gives 5 + 12 = 17. Handled stops the key from reaching the
            ' focused text box.
            subFkey_Push(e.KeyCode - Keys.F1 + 1 + IIf(e.Shift, 12, 0))
        End If
    End Sub
    ''' <summary>
    ''' 使用可のキーを Frmプリント範囲_Out で通知する。担当者（13）はこの画面で処理する。
    ''' </summary>
    Private Sub subFkey_Push(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        ' Disabled keys are dropped, whether they come from the keyboard or from a panel click.
        If Fkey(intKey) = False Then
            Exit Sub
        End If
        ' Flags F1 and F3 so the subscriber can skip input checks for them.
        If intKey = 1 OrElse intKey = 3 Then
            mblnChk_Cancel = True
        End If
        ' Shift+F1 (13) is handled on this form and is never passed on through Frmプリント範囲_Out.
        If intKey = 13 Then
            sub担当者_Input()
        Else
            RaiseEvent Frmプリント範囲_Out(intKey)
        End If
    End Sub
#End Region
#Region "サブルーチン"
    'ファンクションキー　表示（Fkey に従う）
    Public Sub subFkey_Function()
        For intCnt As Integer = 1 To 24
            CntFP.mcntFPintF_FUNC(intCnt) = Fkey(intCnt)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub
    '担当者　入力（0～99999）
    Private Sub sub担当者_Input()
        ' The dialog starts with the current number. Cancel returns an empty string, which fails
        ' IsNumeric, so nothing changes.
        Dim strIn As String = InputBox("担当者番号を入力してください。　０－９９９９９", "担当者", Format(glngIni担当者, "0"))
        ' E.g. "123" is accepted and the header shows "00123"; "100000" or "abc" leaves the number
        ' and header unchanged.
        If IsNumeric(strIn) AndAlso Val(strIn) >= 0 AndAlso Val(strIn) <= 99999 Then
            glngIni担当者 = CLng(strIn)
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
        End If
    End Sub
    '数値項目（メーカー）が数値でない、または範囲外のときエラー
    Private Sub subERR_Check()
        With gudt項目Data(8)
            ' Error when item 8 is shown and its text is not numeric or lies outside mlngInitFrom
            ' to mlngInitTo. E.g. range 1 to 9999: "0" and "abc" are errors, "500" is not. A
            ' hidden item is never an error.
            mblnERR_On = (.mintFlag = 1 AndAlso Not (IsNumeric(txtメーカーFrom.Text) AndAlso Val(txtメーカーFrom.Text) >= .mlngInitFrom AndAlso Val(txtメーカーFrom.Text) <= .mlngInitTo))
        End With
    End Sub
#End Region
End Class
