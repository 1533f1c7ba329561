Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Oracle.DataAccess.Client

''' <summary>
''' 共通ＤＢクラス：初期設定ファイル（INI\初期設定.xml）、ＤＢ接続、システム日付、メッセージ、ログ出力
''' </summary>
Public Class clsCommDB
    ' 初期設定ファイルの項目（要素名＝メンバー名）
    Public Structure Xml初期設定Data
        Public Xml会社 As String
        Public Xml店舗 As String
        Public Xml名称 As String
        Public Xml端末 As String
        Public Xml端末名称 As String
        Public Xml担当者 As String
        Public Xml複数起動 As String
        Public Xmlオラクル As String
        Public XmlCSV_READ_PATH As String
        Public XmlCSV_READ_PATHLast As String
        Public XmlCSV_READ_Last As String
        Public XmlCSV_WRITE_PATH As String
        Public XmlCSV_WRITE_PATHLast As String
        Public XmlCSV_WRITE_Last As String
        Public XmlEXCEL_PATH As String
        Public XmlPDF_PATH As String
        Public XmlLOG_PATH As String
        Public XmlLOG As String
        Public Xml端末Level As String
        Public Xml担当Level As String
        Public XmlメンテMode As String
        Public Xml実行チェック As String
        Public XmlSuperPassWord As String
        Public XmlPrintNo As String
        Public Xml検索 As String
        Public Xml処理店舗 As String
        Public Xmlプリンター As String
        Public Xml週開始曜日 As String
        Public Xml下代表示 As String
        Public XmlTotalPage As String
    End Structure
#Region "クラス変数宣言"
    Public mstrPATH As String                       'アプリケーションパス
    Public gintSYS_TYPE As Integer                  '0=アプリケーションフォルダー 1=システムフォルダー
    Public mstrSYSTEM_DIR As String                 'システムフォルダー
    Public Xml初期設定 As Xml初期設定Data = New Xml初期設定Data
    Public mcnnMate As New OracleConnection
    Public mintSYSDATE As Integer                   'ＤＢ日付 yyyyMMdd
    Public mintSYSDATE_Time As Integer              'ＤＢ時刻 HHmmss
    Public mstrMsg_1 As String                      'メッセージ
    ''' <summary>
    ''' Joined to mstrPATH by plain concatenation, not Path.Combine.
    ''' </summary>
    Private mstr初期設定_File As String = "\INI\初期設定.xml"
    Private serializer As XmlSerializer = New XmlSerializer(GetType(Xml初期設定Data))
#End Region
    ''' <summary>
    ''' 初期設定ファイルを読み込む。ファイルが無い、読めない場合は False。
    ''' </summary>
    Public Function pfc共通開始(ByVal objForm As Object) As Boolean
        ' Any failure, such as a missing file or malformed XML, returns False and leaves Xml初期設定
        ' as it was.
        Try
            ' With no encoding given, StreamReader detects UTF-8 from the byte order mark, which
            ' matches the UTF-8 writer in psb共通終了.
            Using streamReader As New StreamReader(mstrPATH + mstr初期設定_File)
                Xml初期設定 = serializer.Deserialize(streamReader)
            End Using
        Catch e As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 初期設定の接続文字列（Xmlオラクル）でＤＢに接続する。接続できない場合は False。
    ''' </summary>
    Public Function pfcDBOpen() As Boolean
        Try
            ' A failed Open returns False without writing a log entry.
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
        Catch e As Exception
            Return False
        End Try
        Return True
    End Function
    'ＤＢのシステム日付・時刻　取得
    Public Sub pfcGetSysdate()
        Dim dtbDate As New DataTable
        ' Date and time come from one CURRENT_TIMESTAMP in the same row, so they match each other;
        ' if the query fails, the previous values stay.
        If FncSQL_Read(mcnnMate, "SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') AS SDATE, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') AS STIME FROM DUAL", Nothing, dtbDate) = True Then
            mintSYSDATE = CInt(dtbDate.Rows(0)("SDATE"))
            ' Stored as a number, so the leading zero is lost: "093015" becomes 93015.
            mintSYSDATE_Time = CInt(dtbDate.Rows(0)("STIME"))
        End If
    End Sub
    ''' <summary>
    ''' メッセージマスターから intFrom～intTo の最初のメッセージを mstrMsg_1 に取得する。無い場合は False。
    ''' </summary>
    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Dim dtbMsg As New DataTable
        mstrMsg_1 = ""
        ' The two numbers become P0 and P1 in FncSQL_Read and match :MSGF and :MSGT by order. Only
        ' the lowest-numbered message in the range is kept.
        If FncSQL_Read(mcnnMate, "SELECT MSG FROM MSGMF WHERE MSGNO BETWEEN :MSGF AND :MSGT ORDER BY MSGNO", New Long() {intFrom, intTo}, dtbMsg) = False OrElse dtbMsg.Rows.Count = 0 Then
            Return False
        End If
        mstrMsg_1 = dtbMsg.Rows(0)("MSG")
        Return True
    End Function
    ' 読込処理（マスタークラス共通。パラメータは :名前 の順に数値で渡す）
    Public Shared Function FncSQL_Read(ByVal cnnMate As OracleConnection, ByVal strSQL As String, ByVal lngPara() As Long, ByRef dtbTable As DataTable) As Boolean
        Dim cmdMate As New OracleCommand
        Try
            With cmdMate
                .CommandText = strSQL
                .Connection = cnnMate
                If lngPara IsNot Nothing Then
                    For intCnt As Integer = 0 To lngPara.Length - 1
                        ' The names P0, P1 and so on do not appear in the SQL; values line up with
                        ' the placeholders only by array order.
                        .Parameters.Add("P" & intCnt, OracleDbType.Int64).Value = lngPara(intCnt)
                    Next
                End If
                Dim drdMate As OracleDataReader = .ExecuteReader()
                ' Rows are loaded into the table the caller passed in, so the caller must supply a
                ' table object rather than Nothing.
                dtbTable.Load(drdMate, LoadOption.OverwriteChanges)
                drdMate.Close()
            End With
        Catch e As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, e)
            Return False
        End Try
        Return True
    End Function
    'ログ出力
    Public Sub psbログ出力(ByVal strLog As String)
        Try
            ' Path.Combine returns XmlLOG_PATH unchanged when it is an absolute path; otherwise
            ' the path is taken relative to mstrPATH.
            Dim strDir As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
            ' Does nothing if the folder already exists.
            Directory.CreateDirectory(strDir)
            ' Appends one line per call: a timestamp, a comma, then the text.
            File.AppendAllText(Path.Combine(strDir, Xml初期設定.XmlLOG), Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strLog & vbCrLf)
        Catch e As Exception
        End Try
    End Sub
    'エラーログ出力（プログラムＩＤ、ＳＱＬ、例外）
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal objErr As Exception)
        ' Produces "program ID,ERR,SQL" and then, when an exception is given, ",message".
        Dim strBuff As String = strPGMID & ",ERR," & strSQL
        If objErr IsNot Nothing Then
            strBuff = strBuff & "," & objErr.Message
        End If
        psbログ出力(strBuff)
    End Sub
    ''' <summary>
    ''' 初期設定（担当者、レベル、最終ＣＳＶパスなど）をファイルに書き戻す。
    ''' </summary>
    Public Sub psb共通終了()
        ' Overwrites the file in UTF-8 with a byte order mark and writes every field, including
        ' ones this program never changed.
        Using streamWriter As New StreamWriter(mstrPATH + mstr初期設定_File, False, Encoding.UTF8)
            serializer.Serialize(streamWriter, Xml初期設定)
        End Using
    End Sub
End Class
