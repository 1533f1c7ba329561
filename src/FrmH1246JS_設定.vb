Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports cntFkeyPanel86

''' <summary>
''' 設定画面：画面定義ファイル（exe フォルダー＋mstr画面定義_File）のプリンター（Xmlプリンター）を表示・変更する。
''' F12 保存でほかの項目はそのままに Shift_JIS で書き戻し、F3 中止は何も変えずに閉じる。
''' </summary>
Public Class FrmH1246JS_設定
    Inherits System.Windows.Forms.Form
#Region "クラス変数宣言"
    ''' <summary>
    ''' The same encoding is used to read and to write, so the file stays in Shift_JIS after saving.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' The whole object is deserialized and written back, so every member other than Xmlプリンター keeps
    ''' the value that was read.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(mFrmH1246JS.XmlData))
    Private mstrXml画面定義_File As String
    Private mXml画面定義 As mFrmH1246JS.XmlData
    Public txtプリンター As New TextBox
    Public WithEvents CntFP As New cntFkeyPanel
#End Region
#Region "初期処理"
    Public Sub New()
        MyBase.New()
        Dim lblプリンター As New Label
        Me.Text = gstrPGMID + "_設定"
        Me.ClientSize = New Size(1000, 220)
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        lblプリンター.Text = "プリンター :"
        lblプリンター.SetBounds(40, 43, 100, 20)
        txtプリンター.SetBounds(140, 40, 400, 20)
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(lblプリンター)
        Me.Controls.Add(txtプリンター)
        Me.Controls.Add(CntFP)
        subFkey_Set(CntFP, 3, "中止", Color.LightPink, Color.Red)
        subFkey_Set(CntFP, 12, "保存", Color.White, Color.Black)
    End Sub
    '画面定義ファイル　読込
    Private Sub FrmH1246JS_設定_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The file name comes from the global gFrmプリント範囲, so it must be set before this form
        ' loads.
        mstrXml画面定義_File = gstrAPL_PATH + gFrmプリント範囲.mstr画面定義_File
        ' A missing or unreadable file is not caught here; the exception leaves Load.
        Using streamReader As New StreamReader(mstrXml画面定義_File, Shift_JIS)
            mXml画面定義 = serializer.Deserialize(streamReader)
        End Using
        txtプリンター.Text = mXml画面定義.Xmlプリンター
    End Sub
#End Region
#Region "フォームイベント"
    Private Sub FrmH1246JS_設定_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 OrElse e.KeyCode = Keys.F12 Then
            e.Handled = True
            ' F3 maps to 3 and F12 to 12, the same numbers the panel buttons send through
            ' cntFP_Click.
            subFkey_Push(e.KeyCode - Keys.F1 + 1)
        End If
    End Sub
    ' F12 保存、F3 中止
    Private Sub subFkey_Push(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        ' Any key other than 12 closes the form without writing the file.
        If intKey = 12 Then
            mXml画面定義.Xmlプリンター = txtプリンター.Text
            ' False means the file is overwritten, not appended to.
            Using streamWriter As New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
                serializer.Serialize(streamWriter, mXml画面定義)
            End Using
        End If
        Me.Close()
    End Sub
#End Region
End Class
