''' <summary>
''' F12 実行：集計明細画面での集計と、確定・中止・対象なし・入力エラー・書込エラー
''' </summary>
Public Class RunTests
    ' メーカー100・品番A001 の BLACK/WHITE × M/L を店舗 1～5 に、同じ品番の他メーカー（200）の商品を店舗 1 に置く。
    ' 各店舗・商品の移動は 7=10 1=3 8=2 9=1 10=4 11=1 12=2 と取得しない 2=100 で、集計は 17（店舗 1～4 で 68）
    Private Sub subData_Set()
        ' Drops the check constraint that a failed write-error test could leave behind, then
        ' empties the three tables so every test starts from the same data.
        subSQL("ALTER TABLE IDOTZ DROP CONSTRAINT IF EXISTS IDOTZ_TEST", "DELETE FROM SYOHN", "DELETE FROM IDOTZ", "DELETE FROM CRSSMALL_REQ")
        Dim lngTenpo As New List(Of Long), lngCd As New List(Of Long), lngMaker As New List(Of Long), lngZkosu As New List(Of Long)
        Dim strColor As New List(Of String), strSize As New List(Of String)
        For intTenpo As Integer = 1 To 5
            ' Shop 1 gets five products and shops 2 to 5 get four each, 21 in all. Only the fifth
            ' product differs in maker (200).
            For intN As Integer = 1 To IIf(intTenpo = 1, 5, 4)
                lngTenpo.Add(intTenpo)
                ' Codes end in 1 to 5, and 4900000000005 is the maker-200 product, found only in
                ' shop 1.
                lngCd.Add(4900000000000 + intN)
                ' Products 1 and 2 are BLACK and 3 and 4 are WHITE. Odd numbers are size M and
                ' even numbers L, which gives BLACK M, BLACK L, WHITE M and WHITE L.
                strColor.Add(IIf(intN = 3 OrElse intN = 4, "WHITE", "BLACK"))
                strSize.Add(IIf(intN Mod 2 = 1, "M", "L"))
                lngMaker.Add(IIf(intN = 5, 200, 100))
                ' Stock is shop × 10 + number, so shop 3, product 2 gets 32. Each row has its own
                ' value for the later HKOSU = ZKOSU check.
                lngZkosu.Add(intTenpo * 10 + intN)
            Next
        Next
        subSQL_Array("INSERT INTO SYOHN (KAISYA,TENPO,CD,HINBAN,COLOR,SSIZE,MAKER,COSTKB,ZKOSU,HKOSU,DELDATE,REPOT) VALUES (1,:TENPO,:CD,'A001',:COLOR,:SSIZE,:MAKER,1,:ZKOSU,0,0,1)",
                     lngTenpo.ToArray(), lngCd.ToArray(), strColor.ToArray(), strSize.ToArray(), lngMaker.ToArray(), lngZkosu.ToArray())
        Dim lngKubn() As Long = {7, 1, 8, 9, 10, 11, 12, 2}
        Dim lngKosu() As Long = {10, 3, 2, 1, 4, 1, 2, 100}
        ' Eight movement rows per product, 168 in all. Row i belongs to product i \ 8 and takes
        ' kind and quantity i Mod 8, so row 9 is the second product with kind 1 and quantity 3.
        Dim intRow = Enumerable.Range(0, lngCd.Count * 8)
        subSQL_Array("INSERT INTO IDOTZ (KAISYA,TENPO,JAN,KUBN,KOSU,DDATE,SENDFLAG) VALUES (1,:TENPO,:JAN,:KUBN,:KOSU,20261201,0)",
                     intRow.Select(Function(i) lngTenpo(i \ 8)).ToArray(), intRow.Select(Function(i) lngCd(i \ 8)).ToArray(),
                     intRow.Select(Function(i) lngKubn(i Mod 8)).ToArray(), intRow.Select(Function(i) lngKosu(i Mod 8)).ToArray())
    End Sub
    ' 範囲を入れて F12、集計明細画面が集計を出すまで待つ
    Private Function fnc集計明細(ByVal frm As Frmプリント範囲, ByVal strMaker As String, Optional ByVal strColor As String = "") As Frm集計明細
        Dim frmSum As Frm集計明細 = gFrm集計明細
        sub範囲_Set(frm, strMaker, "A001", strColor)
        subKey(frm, Keys.F12)
        ' Waits until the summary form is shown and its grid is bound, which marks the end of the
        ' tally.
        Assert.True(fncWait(Function() fnc表示中(frmSum) AndAlso fncUI(frmSum, Function() frmSum.dgvMeisai.DataSource IsNot Nothing)))
        Return frmSum
    End Function
    Private Function fnc件数(ByVal strSQL As String) As Long
        ' Returns the single value of a COUNT query, converted implicitly to Long.
        Return fncSQL_Table(strSQL).Rows(0)(0)
    End Function
    Private Sub sub終了(ByVal frm As Frmプリント範囲)
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
    End Sub

    <Fact>
    Public Sub F12で集計し確定で在庫を書き出す()
        subData_Set()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim frmSum As Frm集計明細 = fnc集計明細(frm, "100")
        Dim decTot() As Decimal = fncUI(frmSum, Function() frmSum.gudtOutTable_1.Rows.Cast(Of DataRow)().Select(Function(r) CDec(r("TOT1_KOSU"))).ToArray())
        ' 16 rows: four shops times the four maker-100 products, each totalling 17. Shop 5's
        ' products do not appear.
        Assert.Equal(Enumerable.Repeat(17D, 16), decTot)
        subKey(frmSum, Keys.F12)
        Assert.True(fncWait(Function() fncUI(frm, Function() frm.CntFP.lblMsg.Text) = "処理終了しました。"))
        ' The 16 tallied SYOHN rows get HKOSU set to ZKOSU and PGMID set to H1246JS, and no other
        ' row gets a nonzero HKOSU.
        Assert.Equal(16, fnc件数("SELECT COUNT(*) FROM SYOHN WHERE HKOSU = ZKOSU AND PGMID = 'H1246JS'"))
        Assert.Equal(16, fnc件数("SELECT COUNT(*) FROM SYOHN WHERE HKOSU <> 0"))
        Dim dtbReq As DataTable = fncSQL_Table("SELECT SR_SEQ, SR_ITEM_CODE, SR_ATR1_CODE, SR_ATR2_CODE, SR_STOCK FROM CRSSMALL_REQ ORDER BY SR_SEQ")
        ' One request per colour/size pair, numbered 1 to 4, each with stock 68 (17 from each of
        ' shops 1 to 4). The pairs are compared after an ordinal sort because their SR_SEQ order
        ' is not checked.
        Assert.Equal({"1 A001 68", "2 A001 68", "3 A001 68", "4 A001 68"}, dtbReq.Rows.Cast(Of DataRow)().Select(Function(r) $"{r(0)} {r(1)} {r(4)}"))
        Assert.Equal({"L BLACK", "L WHITE", "M BLACK", "M WHITE"}, dtbReq.Rows.Cast(Of DataRow)().Select(Function(r) $"{r(2)} {r(3)}").OrderBy(Function(s) s, StringComparer.Ordinal))
        ' The maker-200 product's eight movements stay at SENDFLAG 0, while all 160 movements of
        ' the 20 maker-100 products, shop 5's included, get SENDFLAG 1.
        Assert.Equal(8, fnc件数("SELECT COUNT(*) FROM IDOTZ WHERE SENDFLAG = 0 AND JAN = 4900000000005"))
        Assert.Equal(160, fnc件数("SELECT COUNT(*) FROM IDOTZ WHERE SENDFLAG = 1"))
        Dim strLog() As String = File.ReadAllLines(gstrLogFile)
        ' The second-to-last log line records the entered range, and the last line records the
        ' number of requests added.
        Assert.Contains("メーカー:100,品番:A001,カラー名称: ～zzzzzzzzzz,サイズ名称: ～zzzzzzzzzz,", strLog(strLog.Length - 2))
        Assert.Contains("CRSSMALLに追加件数:4 件", strLog.Last())
        sub終了(frm)
    End Sub

    <Fact>
    Public Sub カラー名称の範囲で絞る()
        subData_Set()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim frmSum As Frm集計明細 = fnc集計明細(frm, "100", "WHITE")
        ' WHITE only: four shops times the two WHITE products gives 8 rows, and the run writes two
        ' requests.
        Assert.Equal(8, fncUI(frmSum, Function() frmSum.gudtOutTable_1.Rows.Count))
        subKey(frmSum, Keys.F12)
        Assert.True(fncWait(Function() fncUI(frm, Function() frm.CntFP.lblMsg.Text) = "処理終了しました。"))
        Assert.Equal(2, fnc件数("SELECT COUNT(*) FROM CRSSMALL_REQ WHERE SR_ATR2_CODE = 'WHITE'"))
        Assert.Equal(2, fnc件数("SELECT COUNT(*) FROM CRSSMALL_REQ"))
        sub終了(frm)
    End Sub

    <Fact>
    Public Sub 集計明細の中止では何も書かない()
        subData_Set()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim frmSum As Frm集計明細 = fnc集計明細(frm, "100")
        ' F3 closes the summary form without writing, so no requests, stock updates or sent flags
        ' may appear.
        subKey(frmSum, Keys.F3)
        Assert.True(fncWait(Function() Not frmSum.Visible))
        Assert.NotEqual("処理終了しました。", fncUI(frm, Function() frm.CntFP.lblMsg.Text))
        Assert.Equal(0, fnc件数("SELECT COUNT(*) FROM CRSSMALL_REQ") + fnc件数("SELECT COUNT(*) FROM SYOHN WHERE HKOSU <> 0") + fnc件数("SELECT COUNT(*) FROM IDOTZ WHERE SENDFLAG = 1"))
        sub終了(frm)
    End Sub

    <Fact>
    Public Sub 商品の無いメーカーはメッセージ15で何も書かない()
        subData_Set()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        sub範囲_Set(frm, "999", "A001")
        subKey(frm, Keys.F12)
        ' No product has maker 999, so message 15 appears and the summary form is never created.
        Assert.Equal(fncMsg(15), fncMsg_Wait())
        Assert.False(gFrm集計明細.IsHandleCreated)
        Assert.Equal(0, fnc件数("SELECT COUNT(*) FROM CRSSMALL_REQ"))
        sub終了(frm)
    End Sub

    <Fact>
    Public Sub メーカーが空ならメッセージ17で何もしない()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim fncLog As Func(Of String) = Function() IIf(File.Exists(gstrLogFile), File.ReadAllText(gstrLogFile), "")
        Dim strLog As String = fncLog()
        sub範囲_Set(frm, "", "A001")
        subKey(frm, Keys.F12)
        Assert.True(fncWait(Function() fncUI(frm, Function() frm.CntFP.lblMsg.Text) = fncMsg(17)))
        ' An empty maker stops the run before anything is logged, so the log file is unchanged.
        Assert.Equal(strLog, fncLog())
        Assert.False(gFrm集計明細.IsHandleCreated)
        sub終了(frm)
    End Sub

    <Fact>
    Public Sub 書込エラーは全体を戻しSQLをログに出す()
        subData_Set()
        ' This constraint allows only SENDFLAG 0, so the IDOTZ update fails. The requests and
        ' SYOHN changes from the same run must be rolled back, and the failing SQL must be logged.
        subSQL("ALTER TABLE IDOTZ ADD CONSTRAINT IDOTZ_TEST CHECK (SENDFLAG = 0)")
        Try
            Dim frm As Frmプリント範囲 = fncProgram_Start()
            Dim frmSum As Frm集計明細 = fnc集計明細(frm, "100")
            subKey(frmSum, Keys.F12)
            Assert.True(fncWait(Function() Not frmSum.Visible))
            Assert.Equal("データー書出エラーです。", fncUI(frm, Function() frm.CntFP.lblMsg.Text))
            Assert.Equal(0, fnc件数("SELECT COUNT(*) FROM CRSSMALL_REQ") + fnc件数("SELECT COUNT(*) FROM SYOHN WHERE HKOSU <> 0"))
            Assert.Matches("H1246JS,ERR, UPDATE IDOTZ  SET", File.ReadAllLines(gstrLogFile).Last())
            sub終了(frm)
        Finally
            ' Dropped whatever the outcome, so later tests can update IDOTZ; subData_Set also
            ' drops it if it is still there.
            subSQL("ALTER TABLE IDOTZ DROP CONSTRAINT IDOTZ_TEST")
        End Try
    End Sub
End Class
