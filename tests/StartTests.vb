''' <summary>
''' 起動：画面定義ファイルの作成と読み戻し、設定ファイル・ＤＢ・画面定義の異常
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub 定義ファイルが無い起動は既定値をShift_JISで書き次の起動で読み戻す()
        ' Without a definition file the program writes the defaults itself at start.
        File.Delete(gstr定義File)
        Dim frm As Frmプリント範囲 = fncProgram_Start()
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
        Dim bytFile() As Byte = File.ReadAllBytes(gstr定義File)
        ' The title decodes under Shift_JIS but not under UTF-8, which shows the file bytes are
        ' Shift_JIS and not UTF-8.
        Assert.Contains("CROSSMALL在庫ﾃﾞｰﾀ作成", Shift_JIS.GetString(bytFile))
        Assert.DoesNotContain("CROSSMALL在庫ﾃﾞｰﾀ作成", Encoding.UTF8.GetString(bytFile))
        ' 書き換えたタイトルが次の起動の画面タイトルになる
        File.WriteAllText(gstr定義File, Shift_JIS.GetString(bytFile).Replace("CROSSMALL在庫ﾃﾞｰﾀ作成", "在庫試験"), Shift_JIS)
        frm = fncProgram_Start()
        ' The window title is "H1246JS_" plus the title from the file, so "在庫試験" gives
        ' "H1246JS_在庫試験".
        Assert.Equal("H1246JS_在庫試験", fncUI(frm, Function() frm.Text))
        subKey(frm, Keys.F1)
        Assert.True(fncProgram_End())
        File.Delete(gstr定義File)
    End Sub

    <Fact>
    Public Sub 設定ファイルが無い起動はメッセージを出して終わる()
        ' Passing Nothing runs a copy of the exe folder with no 初期設定.xml; the child prints each
        ' message box text with a "MSG:" prefix, and Trim drops the line break.
        Assert.Equal("MSG:プログラム開始できませんでした。強制終了いたします。", fncChild_Run(Nothing).Trim())
    End Sub

    <Fact>
    Public Sub ＤＢに接続できない起動はメッセージを出して終わる()
        ' Changing the port from 5432 to 1 keeps the settings readable but makes the connection
        ' fail.
        Dim strIni As String = File.ReadAllText(gstr設定File).Replace("Port=5432", "Port=1")
        Assert.Equal("MSG:データベースに接続できませんでした。強制終了いたします。", fncChild_Run(strIni).Trim())
    End Sub

    <Fact>
    Public Sub 読めない定義ファイルはメッセージ90を出して閉じる()
        File.WriteAllText(gstr定義File, "garbage")
        ' blnWait is False because the range screen never finishes showing when the definition
        ' file cannot be read.
        Dim frm As Frmプリント範囲 = fncProgram_Start(False)
        ' The expected text is read from MSGMF, so the test follows the stored message 90.
        Assert.Equal(fncMsg(90), fncMsg_Wait())
        Assert.True(fncProgram_End())
        ' The range form never got a window handle, i.e. it was never shown.
        Assert.False(frm.IsHandleCreated)
        File.Delete(gstr定義File)
    End Sub
End Class
