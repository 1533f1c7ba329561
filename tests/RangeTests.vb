''' <summary>
''' 範囲画面：見出し・ファンクションキー・入力項目、F3・Shift+F1・F1
''' </summary>
Public Class RangeTests
    <Fact>
    Public Sub 範囲画面を出し担当者を変えてF1で保存する()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        ' The title and header labels come from the program ID and settings. Only labels 0, 1, 2,
        ' 4 and 6 are checked.
        Assert.Equal("H1246JS_CROSSMALL在庫ﾃﾞｰﾀ作成", fncUI(frm, Function() frm.Text))
        Dim strHead() As String = fncUI(frm, Function() frm.CntHP.lblNAME.Select(Function(l) l.Text).ToArray())
        Assert.StartsWith("CROSSMALL在庫ﾃﾞｰﾀ作成", strHead(0))
        Assert.Equal({"本部", "Ver 1.0.0.0", "1", "1"}, {strHead(1), strHead(2), strHead(4), strHead(6)})
        ' Checks buttons F1 to F24 and expects exactly F1, F3, F12, F13 and F17 to be visible.
        Dim intShown() As Integer = fncUI(frm, Function() Enumerable.Range(1, 24).Where(Function(i) frm.CntFP.btnFUNC(i).Visible).ToArray())
        Assert.Equal({1, 3, 12, 13, 17}, intShown)
        ' 入力項目は定義の位置と初期値（メーカー 8 は PosY 100、カラー名称 25 は To あり）
        Assert.Equal({"100", "0", "150", "", "zzzzzzzzzz"}, fncUI(frm, Function() New String() {
            frm.txtメーカーFrom.Top, frm.txtメーカーFrom.Text, frm.txt品番From.Top, frm.txtカラー名称From.Text, frm.txtカラー名称To.Text}))
        ' F3 でキーを戻す
        frm.Invoke(New MethodInvoker(Sub()
                                         ' F12 is hidden first, through Fkey(12) and
                                         ' subFkey_Function on the UI thread, so the test can see
                                         ' F3 bring it back.
                                         frm.Fkey(12) = False
                                         frm.subFkey_Function()
                                     End Sub))
        subKey(frm, Keys.F3)
        Assert.True(fncWait(Function() fncUI(frm, Function() frm.CntFP.btnFUNC(12).Visible)))
        ' Shift+F1 担当者
        subKey(frm, Keys.F1 Or Keys.Shift)
        Dim frmIn As Form = fncForm("担当者")
        frmIn.Invoke(New MethodInvoker(Sub()
                                           ' The dialog is found by its caption. The 123 entered
                                           ' there must show in header label 8 padded to five
                                           ' digits, as 00123.
                                           frmIn.Controls.OfType(Of TextBox).First().Text = "123"
                                           frmIn.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                       End Sub))
        Assert.True(fncWait(Function() fncUI(frm, Function() frm.CntHP.lblNAME(8).Text) = "00123"))
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
        ' F1 ends the program, and the new staff number must have been saved to the settings file.
        Assert.Contains("<Xml担当者>00123</Xml担当者>", File.ReadAllText(gstr設定File))
    End Sub

    <Fact>
    Public Sub メーカーが数値でないか範囲外ならエラー()
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim blnErr As Func(Of String, Boolean) = Function(strMaker)
                                                     sub範囲_Set(frm, strMaker, "A001")
                                                     Return fncUI(frm, Function() frm.mblnERR_On)
                                                 End Function
        ' Each call enters a maker with product A001 and then reads the error flag. An empty maker
        ' and -1 are rejected, while 999999999 is accepted.
        Assert.True(blnErr(""))
        Assert.True(blnErr("-1"))
        Assert.False(blnErr("999999999"))
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
    End Sub
End Class
