Imports Oracle.DataAccess.Client
Imports cntFkeyPanel86

''' <summary>
''' 集計明細画面：在庫移動（IDOTZ）を gPara基本 の条件で絞り、グループ（店舗 3・商品 10）ごとに
''' 取得項目の数量 × intTotal41 を TOT1_KOSU に集計して gudtOutTable_1 に作る。
''' gblnFrmDisp=True のときは一覧を表示し、F12 確定（gblnCancel=False）か F3 中止（gblnCancel=True）で閉じる。
''' </summary>
Public Class Frm集計明細
    Inherits System.Windows.Forms.Form
#Region "構造体定義"
    Public Structure udtPara基本
        ''' <summary>
        ''' -1 means not grouped; 0 or more is the position in GROUP BY. The array index is the item
        ''' number used by subWhere_Add and Fnc集計.
        ''' </summary>
        Public intGroup As Integer                  'グループ順（-1=グループなし）
        Public blnWhereFlag As Boolean              '条件あり
        ''' <summary>
        ''' lngFrom and lngTo are bound only for items that subWhere_Add treats as numeric.
        ''' </summary>
        Public lngFrom As Long
        Public lngTo As Long
    End Structure
    ''' <summary>
    ''' Indexed by the KUBN value of each result row; Fnc集計 reads only indexes below 41.
    ''' </summary>
    Public Structure udtPara取得
        Public blnGetFlag As Boolean                '取得あり
        Public intTotal41 As Integer                '合計（TOT1_KOSU）への符号 +1・-1
    End Structure
    Public Structure udtPara明細
        Public blnGetFlag As Boolean
    End Structure
#End Region
#Region "クラス変数宣言"
    Public gcnnMate As OracleConnection
    Public gintDataTableNo As Integer
    Public gintBaraType As Integer
    ''' <summary>
    ''' When False, the totals are computed and the form closes at once as confirmed, without
    ''' waiting for a key.
    ''' </summary>
    Public gblnFrmDisp As Boolean
    Public gintTanaDate As Integer
    Public gPara基本(50) As udtPara基本
    Public gPara取得(50) As udtPara取得
    Public gPara明細(50) As udtPara明細
    Public gstrHINBANFrom As String
    Public gstrHINBANTo As String
    Public gstrCOLORNMFrom As String
    Public gstrCOLORNMTo As String
    Public gstrSIZENMFrom As String
    Public gstrSIZENMTo As String
    ''' <summary>
    ''' Left True on failure or F3; False only after a successful calculation with F12 or without
    ''' display.
    ''' </summary>
    Public gblnCancel As Boolean
    Public gudtOutTable_1 As New DataTable
    Public dgvMeisai As New DataGridView
    Public WithEvents CntFP As New cntFkeyPanel
#End Region
#Region "初期処理"
    Public Sub New()
        MyBase.New()
        Me.Text = "集計明細"
        Me.ClientSize = New Size(1000, 500)
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        dgvMeisai.Dock = DockStyle.Fill
        dgvMeisai.ReadOnly = True
        dgvMeisai.AllowUserToAddRows = False
        CntFP.Dock = DockStyle.Bottom
        Me.Controls.Add(dgvMeisai)
        Me.Controls.Add(CntFP)
        subFkey_Set(CntFP, 3, "中止", Color.LightPink, Color.Red)
        subFkey_Set(CntFP, 12, "確定", Color.White, Color.Black)
    End Sub
    '設定と集計結果のクリア
    Public Sub subPara_new()
        ' ReDim clears the arrays to False and 0. intGroup is then set to -1, because 0 would mean
        ' the first grouping position.
        gintDataTableNo = 0
        gintBaraType = 0
        gblnFrmDisp = False
        gintTanaDate = 0
        ReDim gPara基本(50)
        ReDim gPara取得(50)
        ReDim gPara明細(50)
        For intCnt As Integer = 0 To 50
            gPara基本(intCnt).intGroup = -1
        Next
        gstrHINBANFrom = ""
        gstrHINBANTo = ""
        gstrCOLORNMFrom = ""
        gstrCOLORNMTo = ""
        gstrSIZENMFrom = ""
        gstrSIZENMTo = ""
        gblnCancel = False
        gudtOutTable_1 = New DataTable
    End Sub
#End Region
#Region "フォームイベント"
    ' 表示のたびに集計する（モーダル画面は閉じても破棄されないため Shown ではなく表示切替で行う）
    Private Sub Frm集計明細_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            ' BeginInvoke runs the calculation after the visibility change has finished, so
            ' sub集計_Disp may close the form without doing so inside this event.
            Me.BeginInvoke(New MethodInvoker(AddressOf sub集計_Disp))
        End If
    End Sub
    Private Sub sub集計_Disp()
        ' Cancel is assumed until the calculation succeeds, so a failed query reaches the caller
        ' as a cancel.
        gblnCancel = True
        If Fnc集計() = False Then
            Me.Close()
            Exit Sub
        End If
        dgvMeisai.DataSource = gudtOutTable_1
        If gblnFrmDisp = False Then
            gblnCancel = False
            Me.Close()
        End If
    End Sub
    Private Sub Frm集計明細_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 OrElse e.KeyCode = Keys.F12 Then
            e.Handled = True
            subFkey_Push(e.KeyCode - Keys.F1 + 1)
        End If
    End Sub
    ' F12 確定、F3 中止
    Private Sub subFkey_Push(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        ' Only 12 confirms; any other key, in practice F3, cancels.
        gblnCancel = (intKey <> 12)
        Me.Close()
    End Sub
#End Region
#Region "集計処理"
    ''' <summary>
    ''' IDOTZ を SYOHN（同じ会社・店舗・商品コード）と結び、条件で絞ってグループ・項目（KUBN）別に数量を合計し、
    ''' 取得する項目だけを符号付きで TOT1_KOSU に足し込む。
    ''' </summary>
    Private Function Fnc集計() As Boolean
        Dim cmdMate As New OracleCommand
        Dim dtbIdo As New DataTable
        Dim strSelect As String = ""
        Dim strGroup As String = ""
        Dim lstGroup As New SortedList(Of Integer, String())
        ' グループ項目（intGroup の順）
        If gPara基本(3).intGroup >= 0 Then lstGroup.Add(gPara基本(3).intGroup, {"I.TENPO", "GTENPO"})
        If gPara基本(10).intGroup >= 0 Then lstGroup.Add(gPara基本(10).intGroup, {"I.JAN", "GSYOHN"})
        For Each strCol As String() In lstGroup.Values
            strSelect = strSelect & strCol(0) & " AS " & strCol(1) & ", "
            strGroup = strGroup & strCol(0) & ", "
        Next
        ' Each movement row is joined to its product by company, store and code; the company comes
        ' from gintIni会社.
        cmdMate.CommandText = " SELECT " & strSelect & "I.KUBN AS KUBN, SUM(I.KOSU) AS KOSU " &
                              " FROM IDOTZ I, SYOHN S " &
                              " WHERE I.KAISYA = :KAISYA AND S.KAISYA = I.KAISYA AND S.TENPO = I.TENPO AND S.CD = I.JAN "
        cmdMate.Parameters.Add("KAISYA", OracleDbType.Int32).Value = gintIni会社
        ' 条件項目
        subWhere_Add(cmdMate, 1, "TRUNC(I.DDATE / 100)", Nothing, Nothing)
        subWhere_Add(cmdMate, 3, "I.TENPO", Nothing, Nothing)
        subWhere_Add(cmdMate, 8, "S.MAKER", Nothing, Nothing)
        subWhere_Add(cmdMate, 15, "S.COSTKB", Nothing, Nothing)
        subWhere_Add(cmdMate, 26, "S.HINBAN", gstrHINBANFrom, gstrHINBANTo)
        subWhere_Add(cmdMate, 32, "S.COLOR", gstrCOLORNMFrom, gstrCOLORNMTo)
        subWhere_Add(cmdMate, 33, "S.SSIZE", gstrSIZENMFrom, gstrSIZENMTo)
        ' With no grouping this becomes "GROUP BY I.KUBN ORDER BY I.KUBN"; otherwise the group
        ' columns come first, in the same order as in SELECT.
        cmdMate.CommandText = cmdMate.CommandText & " GROUP BY " & strGroup & "I.KUBN ORDER BY " & strGroup & "I.KUBN"
        Try
            cmdMate.Connection = gcnnMate
            Dim drdMate As OracleDataReader = cmdMate.ExecuteReader()
            dtbIdo.Load(drdMate, LoadOption.OverwriteChanges)
            drdMate.Close()
        Catch e As Exception
            ' The SQL text is logged, and False makes sub集計_Disp close with gblnCancel still True.
            gobjCommDB.psbログ出力ERR(gstrPGMID, cmdMate.CommandText, e)
            Return False
        End Try
        ' 集計結果テーブル（グループ項目＋TOT1_KOSU）
        gudtOutTable_1 = New DataTable
        Dim aColumn(lstGroup.Count - 1) As DataColumn
        For intCnt As Integer = 0 To lstGroup.Count - 1
            ' Column types come from the reader column at the same position, which works because
            ' the group columns lead the SELECT in lstGroup order.
            aColumn(intCnt) = gudtOutTable_1.Columns.Add(lstGroup.Values(intCnt)(1), dtbIdo.Columns(intCnt).DataType)
        Next
        gudtOutTable_1.PrimaryKey = aColumn
        ' The default of 0 lets each newly added row start the running total from zero.
        gudtOutTable_1.Columns.Add("TOT1_KOSU", GetType(Decimal)).DefaultValue = 0
        Dim keyG(lstGroup.Count - 1) As Object
        Dim drowOut As DataRow
        For Each drowIdo As DataRow In dtbIdo.Rows
            Dim intKubn As Integer = CInt(drowIdo("KUBN"))
            ' KUBN values 41 and above, and any KUBN whose flag is off, are left out of the
            ' totals.
            If intKubn < 41 AndAlso gPara取得(intKubn).blnGetFlag = True Then
                For intCnt As Integer = 0 To lstGroup.Count - 1
                    keyG(intCnt) = drowIdo(intCnt)
                Next
                ' Several KUBN rows with the same group key are merged into one output row.
                drowOut = gudtOutTable_1.Rows.Find(keyG)
                If drowOut Is Nothing Then
                    drowOut = gudtOutTable_1.NewRow()
                    For intCnt As Integer = 0 To lstGroup.Count - 1
                        drowOut(intCnt) = keyG(intCnt)
                    Next
                    gudtOutTable_1.Rows.Add(drowOut)
                End If
                ' E.g. KUBN 5 with sum 30 and factor +1, and KUBN 7 with sum 12 and factor -1,
                ' give TOT1_KOSU 18 for that group.
                drowOut("TOT1_KOSU") = CDec(drowOut("TOT1_KOSU")) + CDec(drowIdo("KOSU")) * gPara取得(intKubn).intTotal41
            End If
        Next
        Return True
    End Function
    ' 条件（blnWhereFlag=True のみ）を追加。文字項目は strFrom・strTo、数値項目は lngFrom・lngTo
    Private Sub subWhere_Add(ByVal cmdMate As OracleCommand, ByVal intI As Integer, ByVal strCol As String, ByVal strFrom As String, ByVal strTo As String)
        With gPara基本(intI)
            If .blnWhereFlag = False Then
                Exit Sub
            End If
            ' Names F and T plus the item number are unique for each item. Parameters are added in
            ' the same order their placeholders appear, which keeps them matched when the provider
            ' binds by position.
            cmdMate.CommandText = cmdMate.CommandText & " AND " & strCol & " BETWEEN :F" & intI & " AND :T" & intI & " "
            ' Nothing selects numeric binding; any string, even an empty one, is bound as a
            ' character value.
            If strFrom Is Nothing Then
                cmdMate.Parameters.Add("F" & intI, OracleDbType.Int64).Value = .lngFrom
                cmdMate.Parameters.Add("T" & intI, OracleDbType.Int64).Value = .lngTo
            Else
                cmdMate.Parameters.Add("F" & intI, OracleDbType.Char).Value = strFrom
                cmdMate.Parameters.Add("T" & intI, OracleDbType.Char).Value = strTo
            End If
        End With
    End Sub
#End Region
End Class
