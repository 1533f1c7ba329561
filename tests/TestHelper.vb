Imports System.Diagnostics
Imports System.Reflection
Imports Oracle.DataAccess.Client

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 試験の共通処理：本体を UI スレッドで起動し、キー・メッセージボックス・ＤＢを扱う。
''' </summary>
Public Module TestHelper
    Public ReadOnly gstrExeDir As String = Application.StartupPath
    ''' <summary>
    ''' Paths are built with "/" and hang off the folder of the running exe, so every test and every
    ''' child copy uses its own INI and LOG folders.
    ''' </summary>
    Public ReadOnly gstr定義File As String = gstrExeDir & "/INI/H1246JS_CROSS在庫作成.xml"
    Public ReadOnly gstr設定File As String = gstrExeDir & "/INI/初期設定.xml"
    Public ReadOnly gstrLogFile As String = gstrExeDir & "/LOG/H1246JS.log"
    Public ReadOnly Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Thread of the current program run; fncProgram_Start sets it and fncProgram_End joins it, so
    ''' a start must come before each end.
    ''' </summary>
    Private mthdProgram As Thread
    ''' <summary>
    ''' Connection opened once by fncDB and reused for every later query in the run.
    ''' </summary>
    Private mcnnTest As OracleConnection

    ' 子プロセス（--start）は本体を起動し、出たメッセージを標準出力に書く。ほかは xUnit の実行
    Public Function Main(args As String()) As Integer
        ' "--start" is the child-process mode used by fncChild_Run; any other arguments go to
        ' xUnit.
        If args.Length > 0 AndAlso args(0) = "--start" Then
            ' UTF-8 here matches StandardOutputEncoding in fncChild_Run, so Japanese text survives
            ' the pipe.
            Console.OutputEncoding = Encoding.UTF8
            ' fncMsg_Wait returns Nothing after 20 s with no box, and the loop simply waits again;
            ' being a background thread, it does not keep the process alive after Main returns.
            Dim thdMsg As New Thread(Sub()
                                         Do
                                             Dim strMsg As String = fncMsg_Wait()
                                             If strMsg IsNot Nothing Then Console.WriteLine("MSG:" & strMsg)
                                         Loop
                                     End Sub)
            thdMsg.IsBackground = True
            thdMsg.Start()
            mFrmH1246JS.Main()
            Return 0
        End If
        ' The xUnit result becomes the process exit code.
        Return Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
    End Function

    ' 本体（mFrmH1246JS.Main）を別スレッドで起動し、範囲画面が出るまで待つ
    Public Function fncProgram_Start(Optional ByVal blnWait As Boolean = True) As Frmプリント範囲
        Dim frmRange As Frmプリント範囲 = Nothing
        Dim blnShown As Boolean = False
        ' The program runs on its own thread so the test thread stays free to poll, press keys and
        ' read message boxes.
        mthdProgram = New Thread(Sub()
                                     ' 前回の終了（FormClosed）で Nothing になったグローバルを作り直す
                                     gobjCommDB = New clsCommDB
                                     gobjTenpo = New clsTenpo
                                     gobjBumon = New clsBumon
                                     gobjTanto = New clsTanto
                                     gobjSystm = New clsSystm
                                     gobjSyohn = New clsSyohn
                                     gobjEigyo = New clsEigyo
                                     gobjSname = New clsSname
                                     gobjTaxMF = New clsTaxMF
                                     gobjKAKUDOUP = New clsKAKUDOUP
                                     gFrmMs_Get = New FrmMs_Get
                                     gFrm集計明細 = New Frm集計明細
                                     gFrmプリント範囲 = New Frmプリント範囲
                                     gdtbMain = New DataTable
                                     gdtbMainC = New DataTable
                                     gdtbMainI = New DataTable
                                     ' Setting frmRange here is what the wait below polls for; the
                                     ' Shown handler is attached before Main runs, so the event
                                     ' cannot be missed.
                                     frmRange = fnc保持(gFrmプリント範囲)
                                     fnc保持(gFrm集計明細)
                                     AddHandler frmRange.Frmプリント範囲_ShownGo, Sub() blnShown = True
                                     mFrmH1246JS.Main()
                                 End Sub)
        ' WinForms needs a single-threaded apartment on the thread that runs the forms.
        mthdProgram.SetApartmentState(ApartmentState.STA)
        ' As a background thread, a program that never ends does not keep the test process alive.
        mthdProgram.IsBackground = True
        mthdProgram.Start()
        fncWait(Function() frmRange IsNot Nothing)
        If blnWait Then
            Assert.True(fncWait(Function() blnShown), "範囲画面が出ない")
        End If
        Return frmRange
    End Function
    ' 本体の終了を待つ
    Public Function fncProgram_End() As Boolean
        ' Returns False if the program thread is still running after 20 s.
        Return mthdProgram.Join(20000)
    End Function
    ' Mono では破棄していないモーダル画面のファイナライザーが親画面のレイアウトで落ちるため、試験で触れた画面は止める
    Private Function fnc保持(ByVal frm As Form) As Form
        If frm IsNot Nothing Then GC.SuppressFinalize(frm)
        ' The same form is returned so calls can be chained.
        Return frm
    End Function
    ' 条件が成り立つまで待つ（最大 20 秒）
    Public Function fncWait(ByVal fnc As Func(Of Boolean)) As Boolean
        ' The condition is checked before each 100 ms sleep, so a condition already true returns
        ' at once; one that becomes true at 0.35 s is seen on the fifth check, at about 0.4 s.
        Dim dtmEnd As Date = Now.AddSeconds(20)
        Do Until fnc()
            If Now > dtmEnd Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function
    ' 表示中のフォーム（タイトルで探す）
    Public Function fncForm(ByVal strText As String) As Form
        Dim frmFind As Form = Nothing
        fncWait(Function()
                    ' Only visible forms with a handle match, so a hidden form with the same title
                    ' is skipped; if none appears in 20 s, Nothing is returned.
                    frmFind = fncOpenForms().FirstOrDefault(Function(f) f.Text = strText AndAlso fnc表示中(f))
                    Return frmFind IsNot Nothing
                End Function)
        Return fnc保持(frmFind)
    End Function
    ' 表示され、ハンドルができている（Invoke できる）
    Public Function fnc表示中(ByVal frm As Form) As Boolean
        Return frm.Visible AndAlso frm.IsHandleCreated
    End Function
    Private Function fncOpenForms() As Form()
        Try
            ' The UI thread can open or close forms during the copy, which throws
            ' InvalidOperationException; the empty array just makes the polling caller try again.
            Return Application.OpenForms.Cast(Of Form).ToArray()
        Catch e As InvalidOperationException
            Return {}
        End Try
    End Function
    ' UI スレッドで実行して結果を返す
    Public Function fncUI(Of T)(ByVal ctl As Control, ByVal fnc As Func(Of T)) As T
        ' The Invoke result comes back as Object and is converted to T.
        Return ctl.Invoke(fnc)
    End Function
    ' キー押下（画面の KeyDown。モーダル画面が開いても待たない）
    Public Sub subKey(ByVal frm As Form, ByVal key As Keys)
        ' OnKeyDown is protected, so it is reached by reflection, and it runs on the form's UI
        ' thread; a combined value such as F5 Or Shift goes in as KeyData.
        Dim mthKey As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
        frm.BeginInvoke(New MethodInvoker(Sub() mthKey.Invoke(frm, {New KeyEventArgs(key)})))
    End Sub
    ' メッセージボックスを待って本文を返し、閉じる
    Public Function fncMsg_Wait() As String
        Dim frmMsg As Form = Nothing
        If fncWait(Function()
                       ' The box is found by its type name, and its text is read from a non-public
                       ' field.
                       frmMsg = fncOpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso fnc表示中(f))
                       Return frmMsg IsNot Nothing
                   End Function) = False Then
            Return Nothing
        End If
        fnc保持(frmMsg)
        Dim strMsg As String = frmMsg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmMsg)
        ' Closing the box on its UI thread lets the program go on past the message.
        frmMsg.Invoke(New MethodInvoker(AddressOf frmMsg.Close))
        Return strMsg
    End Function
    ' 範囲画面の入力（メーカー・品番・カラー名称）
    Public Sub sub範囲_Set(ByVal frm As Frmプリント範囲, ByVal strMaker As String, ByVal strHinban As String, Optional ByVal strColor As String = "")
        ' Invoke is synchronous, so the three From fields are set before this returns.
        frm.Invoke(New MethodInvoker(Sub()
                                         frm.txtメーカーFrom.Text = strMaker
                                         frm.txt品番From.Text = strHinban
                                         frm.txtカラー名称From.Text = strColor
                                     End Sub))
    End Sub
    ' 本体を子プロセス（exe フォルダーの写し）で起動し、標準出力を返す。strIni が Nothing なら設定ファイル無し
    Public Function fncChild_Run(ByVal strIni As String) As String
        ' A GUID in "N" format gives each child run its own temp folder.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "H1246JS_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir & "/INI")
        ' Only top-level files are copied, not the INI folder, so the child has no 初期設定.xml or
        ' definition file unless one is written below.
        For Each strFile As String In Directory.GetFiles(gstrExeDir)
            File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)))
        Next
        If strIni IsNot Nothing Then File.WriteAllText(strDir & "/INI/初期設定.xml", strIni)
        ' The child runs this same test exe under mono with "--start", which takes the child
        ' branch of Main.
        Dim psi As New ProcessStartInfo("mono", "H1246JS.Tests.exe --start")
        psi.WorkingDirectory = strDir
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.StandardOutputEncoding = Encoding.UTF8
        Using prc As Process = Process.Start(psi)
            ' Reading to the end before waiting keeps a full output pipe from blocking the child.
            Dim strOut As String = prc.StandardOutput.ReadToEnd()
            Assert.True(prc.WaitForExit(30000), "子プロセスが終わらない")
            Directory.Delete(strDir, True)
            Return strOut
        End Using
    End Function
#Region "ＤＢ"
    Private Function fncDB() As OracleConnection
        If mcnnTest Is Nothing Then
            Dim objDB As New clsCommDB
            objDB.mstrPATH = gstrExeDir
            ' The test connection is opened through the program's own clsCommDB with the exe
            ' folder as its path, so the tests reach the same database the program uses.
            objDB.pfc共通開始(Nothing)
            objDB.pfcDBOpen()
            mcnnTest = objDB.mcnnMate
        End If
        Return mcnnTest
    End Function
    Public Sub subSQL(ByVal ParamArray strSQL() As String)
        ' Each statement is run as its own command, in the order given.
        For Each strBuff As String In strSQL
            Dim cmd As New OracleCommand
            cmd.Connection = fncDB()
            cmd.CommandText = strBuff
            cmd.ExecuteNonQuery()
        Next
    End Sub
    ' 配列バインドで複数行を書く（パラメータは :名前 の順、Long か String の配列）
    Public Sub subSQL_Array(ByVal strSQL As String, ByVal ParamArray objArray() As Array)
        Dim cmd As New OracleCommand
        cmd.Connection = fncDB()
        cmd.CommandText = strSQL
        ' The row count is taken from the first array, so every array must have that length.
        cmd.ArrayBindCount = objArray(0).Length
        For Each objVal As Array In objArray
            ' Every parameter is named "P"; ODP.NET binds by position by default, so the arrays
            ' must follow the order of the :names. For example, two arrays {1L,2L} and {"a","b"}
            ' write two rows.
            cmd.Parameters.Add("P", IIf(TypeOf objVal Is String(), OracleDbType.Varchar2, OracleDbType.Int64)).Value = objVal
        Next
        cmd.ExecuteNonQuery()
    End Sub
    Public Function fncSQL_Table(ByVal strSQL As String, ByVal ParamArray lngPara() As Long) As DataTable
        Dim cmd As New OracleCommand
        Dim dtb As New DataTable
        cmd.Connection = fncDB()
        cmd.CommandText = strSQL
        For Each lngVal As Long In lngPara
            ' Values bind by position, in the order of the :names in the SQL.
            cmd.Parameters.Add("P", OracleDbType.Int64).Value = lngVal
        Next
        dtb.Load(cmd.ExecuteReader())
        Return dtb
    End Function
    Public Function fncMsg(ByVal intNo As Integer) As String
        ' The first column of the first row is returned; if there is no row for the number,
        ' Rows(0) throws.
        Return fncSQL_Table("SELECT MSG FROM MSGMF WHERE MSGNO = :MSGNO", intNo).Rows(0)(0)
    End Function
#End Region
End Module
