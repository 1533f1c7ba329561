''' <summary>
''' Shift+F5 設定：画面定義ファイルのプリンターの表示・保存・中止
''' </summary>
Public Class SettingsTests
    ' Shift+F5 で設定画面を開き、プリンター欄を返す
    Private Function fnc設定画面(ByVal frm As Frmプリント範囲) As FrmH1246JS_設定
        ' subKey only queues the key press with BeginInvoke, so it returns even though Shift+F5
        ' opens a modal screen; fncForm then polls until a visible form titled "H1246JS_設定"
        ' appears and hands it back.
        subKey(frm, Keys.F5 Or Keys.Shift)
        Return fncForm("H1246JS_設定")
    End Function

    <Fact>
    Public Sub プリンターを保存すると次の起動で見出しに出て中止では変わらない()
        ' Deleting the definition file makes the start below write a fresh default file, so the
        ' printer is known to be empty.
        File.Delete(gstr定義File)
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        Dim frmSet As FrmH1246JS_設定 = fnc設定画面(frm)
        Assert.Equal("", fncUI(frmSet, Function() frmSet.txtプリンター.Text))
        ' The snapshot is taken after the start has written the default file, so the only expected
        ' change is the printer element.
        Dim strBefore As String = File.ReadAllText(gstr定義File, Shift_JIS)
        frmSet.Invoke(New MethodInvoker(Sub() frmSet.txtプリンター.Text = "PRN-在庫"))
        subKey(frmSet, Keys.F12)
        Assert.True(fncWait(Function() Not frmSet.Visible))
        ' The expected text is the snapshot with just the empty element filled in, so any other
        ' byte the save changes fails the test.
        Assert.Equal(strBefore.Replace("<Xmlプリンター />", "<Xmlプリンター>PRN-在庫</Xmlプリンター>"), File.ReadAllText(gstr定義File, Shift_JIS))
        ' F1 ends the program; fncProgram_End then waits up to 20 s for its thread.
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
        ' 次の起動：見出し 11 に出る。中止は何も変えない
        frm = fncProgram_Start()
        ' The saved printer is read back on the next start and shown in header label 11.
        Assert.Equal("PRN-在庫", fncUI(frm, Function() frm.CntHP.lblNAME(11).Text))
        frmSet = fnc設定画面(frm)
        Assert.Equal("PRN-在庫", fncUI(frmSet, Function() frmSet.txtプリンター.Text))
        ' Raw bytes are compared, so even a rewrite with identical content but a different
        ' encoding would be caught.
        Dim bytSaved() As Byte = File.ReadAllBytes(gstr定義File)
        frmSet.Invoke(New MethodInvoker(Sub() frmSet.txtプリンター.Text = "OTHER"))
        subKey(frmSet, Keys.F3)
        Assert.True(fncWait(Function() Not frmSet.Visible))
        Assert.Equal(bytSaved, File.ReadAllBytes(gstr定義File))
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
        ' The file is removed again so later tests start from defaults.
        File.Delete(gstr定義File)
    End Sub
End Class
