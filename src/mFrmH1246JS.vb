' Windows Forms tool that takes one maker and one item number (品番), plus colour and size name
' ranges. It reads the matching product rows for stores 1 to 4 and adds stock quantities taken
' from an aggregation dialog. In one Oracle transaction it then writes HKOSU back to SYOHN,
' inserts per item/size/colour stock totals into CRSSMALL_REQ and flags the matching IDOTZ rows as
' sent. Load opens the shared connection, hands it to the global helper objects, copies settings
' and master flags into globals, parses the XML screen definition (writing a default file when
' none exists) and builds three in-memory tables. Shown prepares and shows the modal range form
' gFrmプリント範囲, and all later work is driven by that form's key events through gFrmプリント範囲_Out. Data
' flows from gdtbMain (store plus product) into gdtbMainC (item, size and colour totals) and
' gdtbMainI (distinct products), and the array-bound writers read those tables through shared
' global arrays sized by gintMax.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Oracle.DataAccess.Client
Imports Microsoft.VisualBasic.Strings
Imports cntFkeyPanel86.cntFkeyPanel
Imports cntHaedPanel86.cntHaedPanel
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Public Class mFrmH1246JS

    Inherits System.Windows.Forms.Form
#Region "クラス定数宣言"
#End Region
    ''' <summary>
    ''' Each field holds one comma-separated definition line. Element 0 of every line is a
    ''' placeholder the parsers skip, so real values start at index 1. XmlSerializer reads and
    ''' writes these public fields as elements of the definition file, and subXml_to_項目Data maps
    ''' each field to a fixed slot of the global definition arrays.
    ''' </summary>
    Public Structure XmlData
        ''' <summary>
        ''' Header line naming the positions used by the item lines; subXml_to_項目Data never splits
        ''' it, so editing it changes nothing on screen.
        ''' </summary>
        Public Xml名称 As String
        ''' <summary>
        ''' Parsed into gudt項目Data slot 0; its field 17 (Memo1), trimmed, becomes gHeaderTitle, the
        ''' header and window caption in Shown.
        ''' </summary>
        Public Xmlタイトル As String

        Public Xml店舗 As String
        Public Xml年月 As String
        Public Xml日付 As String
        Public Xml大分類 As String
        Public Xml分類 As String
        Public Xml部門 As String
        Public Xml仕入先 As String
        Public Xmlメーカー As String
        Public Xml商品 As String
        Public Xml得意先 As String
        Public Xml担当者 As String
        Public Xmlクラス As String
        Public Xml委託 As String
        Public Xmlレポート As String
        Public Xmlレジ As String
        Public Xml品番 As String
        Public Xmlカラー As String
        Public Xmlサイズ As String
        Public Xml季節 As String
        Public Xml年月日 As String
        Public Xml年月日２ As String
        Public Xml年月日３ As String
        Public Xml年月日４ As String
        Public Xml年月日５ As String
        Public Xml店舗１ As String
        Public Xmlテンダー As String
        Public Xmlカラー名称 As String
        Public Xmlサイズ名称 As String
        ''' <summary>
        ''' Check-box group line: after the placeholder come flag, group caption, X, Y, width and
        ''' height (indices 1–6), then eight repeats of initial state, X, Y and caption (indices
        ''' 7–38). A line with fewer than 39 fields fails in subチェックボックス定義変換処理.
        ''' </summary>
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String
        Public Xmlチェック3 As String
        ''' <summary>
        ''' Radio group lines use exactly the same 39-field layout as the check-box lines and are
        ''' parsed by subラジオボックス定義変換処理.
        ''' </summary>
        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String
        ''' <summary>
        ''' Report header lines: fields 1 to 30 become header names 1 to 30 of gudt帳票ヘッダー項目Data, so
        ''' each line needs at least 31 comma-separated fields.
        ''' </summary>
        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        ''' <summary>
        ''' When non-blank this printer name is shown in header panel slot 11, and it is always
        ''' copied to gstrPrinterNm after parsing.
        ''' </summary>
        Public Xmlプリンター As String
    End Structure
#Region "クラス変数宣言"
    ''' <summary>
    ''' True only when this form opened the connection in Load; FormClosed closes the shared
    ''' connection just in that case.
    ''' </summary>
    Private mblnDBOpen As Boolean                       'DBオープンフラグ
    ''' <summary>
    ''' Relative path that is appended to either the system directory or the application start-up
    ''' path in subXml_画面定義_Read.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H1246JS_CROSS在庫作成.xml"
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' The definition file is both read and written with this encoding, so a file saved in another
    ''' encoding may deserialize with garbled Japanese text.
    ''' </summary>
    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Public mXml画面定義 As XmlData = New XmlData
    ''' <summary>
    ''' Serializer built for the XmlData structure and reused for both loading the definition and
    ''' writing the default one.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))

    ''' <summary>
    ''' Set to the number of product rows read in Fnc処理実行; zero means nothing to write and leads to
    ''' message 15.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0.0    '処理対象件数カウント
    Private mdecRec_Cnt_M As Decimal = 0.0  '処理対象件数カウントM
    Private mdecRec_Cnt_T As Decimal = 0.0  '処理対象件数カウントT


    Private mTxtBox As NnsTextBox.NnsTextBox    'テキストボックス用
    Private mintTag As Integer
    Private mstrCommand As String
    ''' <summary>
    ''' Index of the last item reported by the Got event, so a repeated Got for the same item is
    ''' ignored.
    ''' </summary>
    Private mintBakGot_e As Integer
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False
    ''' <summary>
    ''' Rounding condition read from system master slot 0 in Load; stays 0 when the read finds no
    ''' record.
    ''' </summary>
    Private mintHasu As Integer
    ''' <summary>
    ''' Shared command for reads; FncSyohn_Get fills its parameter collection and
    ''' FncSQL_Read_Exec_Table executes it, so the two must be called in that order.
    ''' </summary>
    Dim mcmdMate As New OracleCommand
    Dim drdMate As OracleDataReader
    ''' <summary>
    ''' After Load this is the same connection object as gobjCommDB.mcnnMate, used by every read and
    ''' write in this form.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    ''' <summary>
    ''' Transaction begun once per run in Fnc処理実行. Every write command joins it, and
    ''' FncSQL_write_Exec_No rolls it back on any failure.
    ''' </summary>
    Public mtrnOracle As OracleTransaction
    Public mdrdMate As OracleDataReader
#End Region
#Region "プロパティー定義"
#End Region
#Region "フォームイベント"
    ''' <summary>
    ''' Before common shutdown, the current staff code, staff level and last CSV write path are
    ''' stored back into the shared settings object.
    ''' </summary>
    Private Sub mFrmH1246JS_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '終了処理
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        gobjCommDB.psb共通終了()
        ' The connection is closed here only when this form opened it; otherwise its owner is left
        ' to close it.
        If mblnDBOpen = True Then gobjCommDB.mcnnMate.Close()
        ' The global helper objects and forms are released after the connection is closed, so
        ' nothing below can use them again.
        gobjCommDB = Nothing
        gobjTenpo = Nothing
        gobjBumon = Nothing
        gobjTanto = Nothing
        gobjSystm = Nothing
        gobjSyohn = Nothing
        gobjEigyo = Nothing
        gobjSname = Nothing
        gobjTaxMF = Nothing
        gobjKAKUDOUP = Nothing
        gFrmMs_Get = Nothing
        gFrm集計明細 = Nothing
        gFrmプリント範囲 = Nothing
    End Sub
    'フォーム　ロード
    Private Sub mFrmH1246JS_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Version text and start-up path are set first, because the path is handed to the common
        ' object before pfc共通開始 runs.
        gstrVER = "Ver " + ProductVersion
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath
        'DB接続処理()
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' End stops the process at once, so no FormClosed cleanup runs on this failure path.
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If
        ' On a newly created form this connection is a fresh, unopened object, so the first branch
        ' opens the database through the common object and adopts its connection.
        If mcnnMate.State = ConnectionState.Closed Then
            If gobjCommDB.pfcDBOpen() = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
            End If
            ' Every helper object and sub-form below receives the same connection reference, so
            ' all of them work on one session.
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        ' インスタンス変数　に変数クラス引き渡し（ポインター　セット）
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjEigyo.mcnnMate = gobjCommDB.mcnnMate
        gobjSname.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxMF.mcnnMate = gobjCommDB.mcnnMate
        gobjKAKUDOUP.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate
        ' インスタンス変数　に変数クラス引き渡し（ポインター　セット）
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate

        ' The same common object is also shared, giving the helpers access to settings, messages
        ' and logging.
        gobjTenpo.mobjcommDB = gobjCommDB
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjEigyo.mobjcommDB = gobjCommDB
        gobjSname.mobjcommDB = gobjCommDB
        gobjTaxMF.mobjcommDB = gobjCommDB
        gobjKAKUDOUP.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        'クラス　使用　変数　セット
        Call gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time
        ' The settings values are converted with CInt or CLng, so a non-numeric entry in the
        ' settings raises an exception during Load.
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = (gobjCommDB.Xml初期設定.Xml名称)
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = (gobjCommDB.Xml初期設定.Xml端末名称)
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = (gobjCommDB.Xml初期設定.Xmlオラクル)
        gstrIniCSV_READ_PATH = (gobjCommDB.Xml初期設定.XmlCSV_READ_PATH)
        gstrIniCSV_READ_PATHLast = (gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast)
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = (gobjCommDB.Xml初期設定.XmlEXCEL_PATH)
        gstrIniPDF_PATH = (gobjCommDB.Xml初期設定.XmlPDF_PATH)
        gstrIniLOG_PATH = (gobjCommDB.Xml初期設定.XmlLOG_PATH)
        gstrIniLOG = (gobjCommDB.Xml初期設定.XmlLOG)
        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック
        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord
        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo
        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示
        gintIniTotalPage = gobjCommDB.Xml初期設定.XmlTotalPage

        ''初期表示　入力項目　設定
        gintIni処理店舗 = 99999
        'システムマスター　読込　端数計算条件　取得
        mintHasu = 0
        ' The processing store is forced to 99999 just above, whatever the settings file says. The
        ' system master is read with slot 0 as the key holder; Clear_All first resets it so no
        ' earlier values remain.
        With gobjSystm
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then
                mintHasu = .mudtSYSTM(0).mintHASU
            End If
        End With

        '移動伝票のセットフラグ取得
        gintIni移動反映 = 0
        ' Other-name master lookups use slot 0 with company, main code 999 and a sub code; VALUE1
        ' becomes the flag and the flag stays 0 if no record is found. Sub code 35 supplies the
        ' transfer-slip flag.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 35
            If .fncその他名_get() = True Then
                gintIni移動反映 = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With

        'その他名称　マスター　読込　仕入伝票集計単位条件　取得
        gintSORI_Type = 0
        ' Same lookup with sub code 96, giving the purchase-slip grouping type.
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 96
            If .fncその他名_get() = True Then
                gintSORI_Type = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' Same lookup with sub code 49 for the colour grouping unit, defaulting to 0.
        gintColorSelect = 0
        ''その他名称　マスター　読込　カラー集計単位条件　取得
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            If .fncその他名_get() = True Then
                gintColorSelect = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' Same lookup with sub code 50 for the size grouping unit, defaulting to 0.
        gintSizeSelect = 0
        ''その他名称　マスター　読込　サイズ集計単位条件　取得
        With gobjSname
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            If .fncその他名_get() = True Then
                gintSizeSelect = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' コマンドライン取得
        mstrCommand = Command()
        ' The command line must be captured before this call, because the definition parser
        ' finishes by splitting mstrCommand into gudtCommandData.
        subXml_画面定義_Read()
        ' 画面定義が読めずに閉じた場合（FormClosed 済み）は以降の処理をしない
        If Me.IsDisposed Then Exit Sub
        '端数処理　取得
        With gobjSystm
            ' Second system master read; its return value is not tested, so 期首 and 締日 come from
            ' slot 0 whether or not a record was found.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            Call .fncシステム_get()
        End With
        ' Fiscal start and closing day are passed on to the date manager along with the week start
        ' day from the settings.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        '  システム日付　セット
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日
        ' The local clock replaces the server start date and time read earlier, e.g. 20240131 and
        ' 93005.
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))
        gintSTART_Time = CInt(Format(Now, "HHmmss"))
        ' メモリー上に店舗マスター　追加用テーブル　定義　Main
        subMainDataTable_Set()
        ' The three in-memory tables are defined once here. Defining columns a second time on the
        ' same tables would fail on duplicate column names, so these routines must not be called
        ' again.
        subMainCDataTable_Set()
        subMainIDataTable_Set()

    End Sub
    ''' <summary>
    ''' Runs after Load; when Load closed the form because the definition could not be read, the
    ''' disposed check stops all further set-up.
    ''' </summary>
    Private Sub FrmH1246JS_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If Me.IsDisposed Then Exit Sub
        With gFrmプリント範囲
            ' Every range-form event is routed to this form's handlers before the form is shown.
            ' Key presses arrive through gFrmプリント範囲_Out, which is where all processing starts.
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg
            ' The range form gets the same relative definition path, so both forms refer to one
            ' definition file.
            .mstr画面定義_File = mstr画面定義_File
            ' *** 配列を１増やした感じ！！
            ReDim .gudtCommandData(gudtCommandData.Length)
            ' Arrays are reference types, so after these assignments the range form and this form
            ' share the same definition arrays rather than separate copies.
            .gudtCommandData = gudtCommandData

            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data
            ' The title comes from Memo1 of definition slot 0, trimmed, and is also re-shown in
            ' the ShownGo event.
            gHeaderTitle = Trim(gudt項目Data(0).mstrMemo1)
            .Text = gstrPGMID + "_" + Replace(Replace(gHeaderTitle, "　", ""), " ", "")
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrIni名称
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' "####0" prints numbers without padding, e.g. store 7 shows as 7.
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"

            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' Header slot 11 is filled only when the definition names a printer; otherwise it
            ' keeps whatever mcntHP_Init set.
            If Len(Trim(mXml画面定義.Xmlプリンター)) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()
            .CntFP.mcntFP_Init()
            .CntFP.mcntFPintF_FUNC(0) = True        'ファンクションキーの表示フラグ
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(1) = "終了"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(1) = Color.Black         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(3) = "中止"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(3) = Color.LightPink     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(3) = Color.Red         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(5) = "表示"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(5) = gcolB表示     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(5) = gcolF表示         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(6) = "即印字"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(6) = gcolB即印字     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(6) = gcolF即印字         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(9) = "抽出"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ   'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(12) = "実行"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(12) = Color.White     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(12) = Color.Black         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(13) = "担当者"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(13) = Color.LightGray     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(13) = Color.Black         'ファンクションキーのフォントの色
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "          'ファンクションキーのラベル
            .CntFP.mcntFPstrB_NAME(17) = "設定"        'ファンクションキーのボタン名称
            .CntFP.mcntFPcolBColor(17) = Color.LightGray     'ファンクションキーのボタンの色
            .CntFP.mcntFPcolFColor(17) = Color.Black         'ファンクションキーのフォントの色
            ' The panel's display flags for keys 1 to 24 are copied into the range form's Fkey
            ' array, and the lines below then override selected keys.
            For intCnt As Integer = 1 To 24
                .Fkey(intCnt) = .CntFP.mcntFPintF_FUNC(intCnt)
            Next
            .CntFP.cntsubFP_Disp(1)
            .mblnChk_Cancel = False

            ''  パラメータ　担当者　コピー

            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            ' Slot 8 was first written without padding; it is rewritten zero-padded above, e.g. 42
            ' becomes 00042, and shown again.
            .CntHP.mcntHP_Disp()
            ' Final key state: close (1), cancel (3), run (12), staff (13) and settings (17) are
            ' enabled, while display, print, PDF, CSV and extract (5–9) are disabled. The same
            ' state is restored by key 3 in gFrmプリント範囲_Out.
            .Fkey(1) = True
            .Fkey(3) = True
            ' 集計明細処理などの機能キーは、Falseとする
            .Fkey(5) = False
            .Fkey(6) = False
            .Fkey(7) = False
            .Fkey(8) = False
            .Fkey(9) = False
            .Fkey(12) = True
            .Fkey(13) = True
            .Fkey(17) = True
            ' subFkey_Function applies the Fkey array to the range form's keys, so it must follow
            ' the assignments above.
            .subFkey_Function()
            ' コマンドの解析処理  コマンドの引数処理
            Call subCommand_処理()
            ' *** フォームの表示処理
            .ShowDialog()
            ' Mono では無効（Enabled=False）のフォームの Close は無視されるため、有効にしてから閉じる
            Me.Enabled = True
            ' ShowDialog blocks until the range form closes; closing this form afterwards ends
            ' Application.Run started in Main and runs the FormClosed clean-up.
            Me.Close()
        End With
    End Sub
    ''' <summary>
    ''' The first command-line field selects the processing type. An empty field gives 0 (manual),
    ''' and otherwise Val reads leading digits, e.g. "2,x" gives 2 and "abc" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()
        ' コマンド用の設定処理　ここから作る　コマンドがあるかない？
        If gudtCommandData(1).mstrConnand = "" Then
            ' 手動で実行時の動き
            gint処理タイプ = 0
        Else
            ' コマンドの引数の動き
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrConnand))
        End If
    End Sub
#End Region
#Region "初期処理"
    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread for dialogs and clipboard
    ''' features.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()
        ' The form instance is created here and Application.Run keeps the process alive until it
        ' closes.
        Call System.Windows.Forms.Application.Run(New mFrmH1246JS)
    End Sub
    'コンストラクタ
    Public Sub New()
        ' InitializeComponent creates the designer controls; the database and definition work
        ' waits for Load.
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region
#Region "サブルーチンDefine"
#End Region
#Region "ファンクション"
    ''' <summary>
    ''' Chooses the definition file path, then either deserializes and parses it or writes a default
    ''' file and parses the defaults. A read or parse failure shows message 90 and closes the form.
    ''' </summary>
    Private Sub subXml_画面定義_Read()

        ' With system type 1 the system directory is tried first and the start-up path is the
        ' fallback; other types use only the start-up path.
        If gobjCommDB.gintSYS_TYPE = 1 Then
            mstrXml画面定義_File = gobjCommDB.mstrSYSTEM_DIR + mstr画面定義_File
            If System.IO.File.Exists(mstrXml画面定義_File) = False Then
                mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
            End If
        Else
            mstrXml画面定義_File = gstrAPL_PATH + mstr画面定義_File
        End If

        ' Only existence is checked here; a file that exists but cannot be deserialized or parsed
        ' is handled by the Catch below.
        If System.IO.File.Exists(mstrXml画面定義_File) = True Then
            Dim streamReader As StreamReader = New StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                ' Deserialize returns Object; with Option Strict Off it is converted to XmlData
                ' implicitly. Parsing runs inside the same Try, so a bad number in any definition
                ' line also reaches the Catch.
                mXml画面定義 = serializer.Deserialize(streamReader)
                streamReader.Close()
                Call subXml_to_項目Data()
            Catch e As Exception
                ' Message 90 is shown only when the message lookup succeeds; the form is closed in
                ' either case.
                If gobjCommDB.FncGET_MSG(90, 90) = True Then
                    Call MsgBox(gobjCommDB.mstrMsg_1)
                End If
                streamReader.Close()
                ' Mono では無効（Enabled=False）のフォームの Close は無視されるため、有効にしてから閉じる
                Me.Enabled = True
                ' Closing here disposes the form, which Load checks right after this routine
                ' returns.
                Me.Close()
            End Try
        Else
            ' With no file present, defaults are written to the chosen path and parsed like a
            ' loaded file; this path is outside any Try.
            Call subXML_NoFile()
            Call subXml_to_項目Data()
        End If
    End Sub
    ''' <summary>
    ''' Fills every definition line with built-in defaults and saves them. Item lines follow the
    ''' Xml名称 layout: index 1 name, 2 flag, 3 key, 4–5 position, 6 index, 7 tab stop, 8 home, 9
    ''' order, 10 note flag, 11 note text, 12 to-text flag, 13–14 initial from/to, 15 max bytes, 16
    ''' copy flag, 17–18 memos.
    ''' </summary>
    Private Sub subXML_NoFile()
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Dummy,           ,0000,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,CROSSMALL在庫ﾃﾞｰﾀ作成                                 　   ,                  ,"

        ' Example: store line gives flag 0, key 3, position 220,180, home 3, range 0 to 99999 and
        ' a limit of 5 bytes.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0000,003,0220,0180,0000,0000,0003,00001,0000,店舗                  ,000000000,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,適用日付*:     ,0000,001,0220,0100,0000,0000,0900,00000,0002,日付                  ,000000000,0000000000000,0000099999999,0000000010,00000000,適用日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0265,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0265,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0000,006,0220,0230,0000,0000,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0386,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        ' The maker line has flag 0001, so its to-text flag (field 12) is read; lines whose flag
        ' is 0 get a to-text flag of 0.
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0001,008,0220,0100,0001,0001,0009,00001,0000,メーカー              ,000000000,0000000000000,0000999999999,0000000009,00000000,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,   端数切上 :,0000,000,0220,0455,0000,0000,0000,00001,0001,1=なし 2=10円単位 3=100円単位     ,000000000,0000000000001,0000000009999,0000000001,00000001,端数切上げを設定してください。　１，２，３     ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,割引率％ : 　　,0000,000,0220,0430,0000,0000,0999,00001,0000,　　                  ,000000000,0000000000000,0000000000000,0000000005,00000000,割引率を設定してください。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,CROSSMALｰﾄﾞ,0000,015,0220,0350,0000,0001,0000,00001,0001,CROSSMALL商品コード ,000000000,0000000000000,0000000009999,0000000007,00000001,売単価を設定してください。　０－９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' Item number bounds are blank text; slot 16 keeps its bounds as trimmed strings, so blank
        ' values do not fail CLng.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0001,021,0220,0150,0002,0001,0030,00001,0000,品番番号　            ,000000000,           ,,0000000015,00000000,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0200,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0250,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000009999,0000000004,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,季節*:     　　,0000,021,0220,0310,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000009999,0000000004,00000001,季節番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  仕入期間*: ,0000,001,0220,0280,0000,0000,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日５ = "Dummy,年月日５*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml店舗１ = "Dummy,店舗ｸﾞﾙｰﾌﾟ : ,0000,000,0220,0130,0000,0000,0000,00001,0001,0=個店 1=ﾐﾄﾞﾘ 2=ｱｵｲ 3=ｿﾗ 4=全店         ,000000000,0000000000000,0000000099999,0000000005,00000001,店舗グループを設定してください。　０－４                   ,                  ,"
        mXml画面定義.Xmlテンダー = "Dummy,テンダー*: ,0000,003,0220,0450,0000,0000,1307,00001,0000,テンダー              ,000000001,0000000000000,0000000000999,0000000003,00000000,テンダーを設定してください。　０－９９９                   ,                  ,"
        ' Colour and size name lines (slots 25 and 26) also keep string bounds, here a space and
        ' zzzzzzzz as from and to.
        mXml画面定義.Xmlカラー名称 = "Dummy,カラー名称 :,0001,012,0220,0200,0003,0001,0000,00000,0000,                   ,000000001, ,zzzzzzzzzz,0000000010,00000001,カラー名称を設定してください。　                               ,                  ,"
        mXml画面定義.Xmlサイズ名称 = "Dummy,サイズ名称 :,0001,013,0220,0250,0004,0001,0000,00000,0000,                   ,000000001, ,zzzzzzzzzz,0000000010,00000001,サイズ名称を設定してください。　                               ,                  ,"
        ' Check-box lines follow the 39-field group layout; e.g. for group 1 the first box starts
        ' checked ("1") and the second unchecked ("0").
        mXml画面定義.Xmlチェック1 = "Dummy,0,プリント店舗,220,430,590,062,1,152,024,個別店舗,1,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック3 = "Dummy,0,０を印字する,220,440,900,062,0,010,024,box1    ,1,110,024,box2    ,0,210,024,box3    ,1,310,024,box4    ,1,410,024,box5    ,1,510,024,box6    ,1,610,024,box7,1,710,024,box8,"
        ' These lines begin with a full-width space before Dummy; only element 0 is affected, and
        ' it is never read.
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,種別　　　　,220,365,590,062,1,152,024,格下(格上) ,1,300,024,基上代  ,0,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        ' Header default lines carry only empty names after the placeholder, so every header text
        ' parses as an empty string.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xmlプリンター = ""

        ' False means overwrite, so the saved file holds exactly these defaults in Shift_JIS.
        Dim streamWriter As StreamWriter = New StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        serializer.Serialize(streamWriter, mXml画面定義)
        streamWriter.Close()

    End Sub
    ''' <summary>
    ''' Splits each definition line on commas and hands it to the matching converter. Item slots run
    ''' 0 to 28, while check, radio and header groups use slots from 1. The command line is parsed
    ''' last.
    ''' </summary>
    Private Sub subXml_to_項目Data()

        Dim wstrXml() As String

        gudt項目Data(0).mintHome = 14

        ' Title goes to slot 0, store to 1, year-month to 2 and date to 3; the order of calls
        ' below fixes every slot number the range form relies on.
        wstrXml = Split(mXml画面定義.Xmlタイトル, ",")
        sub各項目定義変換処理(wstrXml, 0)

        wstrXml = Split(mXml画面定義.Xml店舗, ",")
        sub各項目定義変換処理(wstrXml, 1)

        wstrXml = Split(mXml画面定義.Xml年月, ",")
        sub各項目定義変換処理(wstrXml, 2)
        wstrXml = Split(mXml画面定義.Xml日付, ",")
        sub各項目定義変換処理(wstrXml, 3)

        wstrXml = Split(mXml画面定義.Xml大分類, ",")
        sub各項目定義変換処理(wstrXml, 4)
        wstrXml = Split(mXml画面定義.Xml分類, ",")
        sub各項目定義変換処理(wstrXml, 5)
        wstrXml = Split(mXml画面定義.Xml部門, ",")
        sub各項目定義変換処理(wstrXml, 6)
        wstrXml = Split(mXml画面定義.Xml仕入先, ",")
        sub各項目定義変換処理(wstrXml, 7)
        wstrXml = Split(mXml画面定義.Xmlメーカー, ",")
        sub各項目定義変換処理(wstrXml, 8)
        wstrXml = Split(mXml画面定義.Xml商品, ",")
        sub各項目定義変換処理(wstrXml, 9)
        wstrXml = Split(mXml画面定義.Xml得意先, ",")
        sub各項目定義変換処理(wstrXml, 10)
        wstrXml = Split(mXml画面定義.Xml担当者, ",")
        sub各項目定義変換処理(wstrXml, 11)
        wstrXml = Split(mXml画面定義.Xmlクラス, ",")
        sub各項目定義変換処理(wstrXml, 12)
        wstrXml = Split(mXml画面定義.Xml委託, ",")
        sub各項目定義変換処理(wstrXml, 13)
        wstrXml = Split(mXml画面定義.Xmlレポート, ",")
        sub各項目定義変換処理(wstrXml, 14)

        wstrXml = Split(mXml画面定義.Xmlレジ, ",")
        sub各項目定義変換処理(wstrXml, 15)

        wstrXml = Split(mXml画面定義.Xml品番, ",")
        sub各項目定義変換処理(wstrXml, 16)
        wstrXml = Split(mXml画面定義.Xmlカラー, ",")
        sub各項目定義変換処理(wstrXml, 17)
        wstrXml = Split(mXml画面定義.Xmlサイズ, ",")
        sub各項目定義変換処理(wstrXml, 18)
        wstrXml = Split(mXml画面定義.Xml季節, ",")
        sub各項目定義変換処理(wstrXml, 19)

        wstrXml = Split(mXml画面定義.Xml年月日, ",")
        sub各項目定義変換処理(wstrXml, 20)
        wstrXml = Split(mXml画面定義.Xml年月日２, ",")
        sub各項目定義変換処理(wstrXml, 21)
        wstrXml = Split(mXml画面定義.Xml年月日３, ",")
        sub各項目定義変換処理(wstrXml, 22)
        wstrXml = Split(mXml画面定義.Xml年月日４, ",")
        sub各項目定義変換処理(wstrXml, 23)
        wstrXml = Split(mXml画面定義.Xml年月日５, ",")
        sub各項目定義変換処理(wstrXml, 24)

        ' Slots 25 and 26 are among the three (16, 25, 26) whose bounds are kept as strings in
        ' sub各項目定義変換処理.
        wstrXml = Split(mXml画面定義.Xmlカラー名称, ",")
        sub各項目定義変換処理(wstrXml, 25)
        wstrXml = Split(mXml画面定義.Xmlサイズ名称, ",")
        sub各項目定義変換処理(wstrXml, 26)
        wstrXml = Split(mXml画面定義.Xml店舗１, ",")
        sub各項目定義変換処理(wstrXml, 27)
        wstrXml = Split(mXml画面定義.Xmlテンダー, ",")
        sub各項目定義変換処理(wstrXml, 28)
        ' Check-box groups go to slots 1 to 3 of the check-box array; slot 0 is not filled here.
        wstrXml = Split(mXml画面定義.Xmlチェック1, ",")
        subチェックボックス定義変換処理(wstrXml, 1)
        wstrXml = Split(mXml画面定義.Xmlチェック2, ",")
        subチェックボックス定義変換処理(wstrXml, 2)
        wstrXml = Split(mXml画面定義.Xmlチェック3, ",")
        subチェックボックス定義変換処理(wstrXml, 3)

        wstrXml = Split(mXml画面定義.Xmlラジオ1, ",")
        subラジオボックス定義変換処理(wstrXml, 1)
        wstrXml = Split(mXml画面定義.Xmlラジオ2, ",")
        subラジオボックス定義変換処理(wstrXml, 2)
        wstrXml = Split(mXml画面定義.Xmlラジオ3, ",")
        subラジオボックス定義変換処理(wstrXml, 3)


        ' Header lines A to D fill header slots 1 to 4.
        wstrXml = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        sub帳票ヘッダー項目定義変換処理(wstrXml, 1)
        wstrXml = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        sub帳票ヘッダー項目定義変換処理(wstrXml, 2)
        wstrXml = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        sub帳票ヘッダー項目定義変換処理(wstrXml, 3)
        wstrXml = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        sub帳票ヘッダー項目定義変換処理(wstrXml, 4)

        ' The printer name is copied even when empty, so a blank definition clears gstrPrinterNm.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' Splitting an empty command line gives one empty element, which leaves command slot 1
        ' empty and later selects manual mode.
        wstrXml = Split(mstrCommand, ",")
        subＣｏｍｍａｎｄ項目定義変換処理(wstrXml)

    End Sub
    ''' <summary>
    ''' Converts one check-box group line into gudtチェックボックス項目Data(intI). CInt and CBool throw on
    ''' non-numeric text, and a line with fewer than 39 fields throws on index, both caught only on
    ''' the file-read path.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)                               'チェックボックス　用途
            .mintLocationX = CInt(strData(3))                     'チェックボックス　Ｘ
            .mintLocationY = CInt(strData(4))                     'チェックボックス　Ｙ
            .mintSizeWidth = CInt(strData(5))                     'チェックボックス　Ｗ
            .mintSizeHeight = CInt(strData(6))                    'チェックボックス　Ｈ
            '-----------------------------------------------------------------------------
            .mblnchkNm1Flag = CBool(strData(7))                      'チェック名称１　初期設定
            .mintchkNm1_X = CInt(strData(8))                      'チェック名称１　Ｘ
            .mintchkNm1_Y = CInt(strData(9))                      'チェック名称１　Ｙ
            .mstrchkNm1 = Trim(strData(10))                        'チェック名称１　用途
            '-----------------------------------------------------------------------
            .mblnchkNm2Flag = CBool(strData(11))                      'チェック名称２　初期設定
            .mintchkNm2_X = CInt(strData(12))                      'チェック名称２　Ｘ
            .mintchkNm2_Y = CInt(strData(13))                      'チェック名称２　Ｙ
            .mstrchkNm2 = Trim(strData(14))                        'チェック名称２　用途
            '-----------------------------------------------------------------------
            .mblnchkNm3Flag = CBool(strData(15))                      'チェック名称３　初期設定
            .mintchkNm3_X = CInt(strData(16))                      'チェック名称３　Ｘ
            .mintchkNm3_Y = CInt(strData(17))                      'チェック名称３　Ｙ
            .mstrchkNm3 = Trim(strData(18))                        'チェック名称３　用途
            '-----------------------------------------------------------------------
            .mblnchkNm4Flag = CBool(strData(19))                      'チェック名称４　初期設定
            .mintchkNm4_X = CInt(strData(20))                      'チェック名称４　Ｘ
            .mintchkNm4_Y = CInt(strData(21))                      'チェック名称４　Ｙ
            .mstrchkNm4 = Trim(strData(22))                        'チェック名称４　用途
            '-----------------------------------------------------------------------
            .mblnchkNm5Flag = CBool(strData(23))                      'チェック名称５　初期設定
            .mintchkNm5_X = CInt(strData(24))                      'チェック名称５　Ｘ
            .mintchkNm5_Y = CInt(strData(25))                      'チェック名称５　Ｙ
            .mstrchkNm5 = Trim(strData(26))                        'チェック名称５　用途
            '-----------------------------------------------------------------------
            .mblnchkNm6Flag = CBool(strData(27))                      'チェック名称６　初期設定
            .mintchkNm6_X = CInt(strData(28))                      'チェック名称６　Ｘ
            .mintchkNm6_Y = CInt(strData(29))                      'チェック名称６　Ｙ
            .mstrchkNm6 = Trim(strData(30))                        'チェック名称６　用途
            '-----------------------------------------------------------------------
            .mblnchkNm7Flag = CBool(strData(31))                      'チェック名称７　初期設定
            .mintchkNm7_X = CInt(strData(32))                      'チェック名称７　Ｘ
            .mintchkNm7_Y = CInt(strData(33))                      'チェック名称７　Ｙ
            .mstrchkNm7 = Trim(strData(34))                        'チェック名称７　用途
            '-----------------------------------------------------------------------
            .mblnchkNm8Flag = CBool(strData(35))                      'チェック名称８　初期設定
            .mintchkNm8_X = CInt(strData(36))                      'チェック名称８　Ｘ
            .mintchkNm8_Y = CInt(strData(37))                      'チェック名称８　Ｙ
            .mstrchkNm8 = Trim(strData(38))                        'チェック名称８　用途
            '-----------------------------------------------------------------------

        End With
    End Sub
    ''' <summary>
    ''' Same 39-field layout and conversions as the check-box routine, stored in
    ''' gudtラジオボックス項目Data(intI).
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)                               'チェックボックス　用途
            .mintLocationX = CInt(strData(3))                     'チェックボックス　Ｘ
            .mintLocationY = CInt(strData(4))                     'チェックボックス　Ｙ
            .mintSizeWidth = CInt(strData(5))                     'チェックボックス　Ｗ
            .mintSizeHeight = CInt(strData(6))                    'チェックボックス　Ｈ
            '-----------------------------------------------------------------------------
            .mblnchkNm1Flag = CBool(strData(7))                      'チェック名称１　初期設定
            .mintchkNm1_X = CInt(strData(8))                      'チェック名称１　Ｘ
            .mintchkNm1_Y = CInt(strData(9))                      'チェック名称１　Ｙ
            .mstrchkNm1 = Trim(strData(10))                        'チェック名称１　用途
            '-----------------------------------------------------------------------
            .mblnchkNm2Flag = CBool(strData(11))                      'チェック名称２　初期設定
            .mintchkNm2_X = CInt(strData(12))                      'チェック名称２　Ｘ
            .mintchkNm2_Y = CInt(strData(13))                      'チェック名称２　Ｙ
            .mstrchkNm2 = Trim(strData(14))                        'チェック名称２　用途
            '-----------------------------------------------------------------------
            .mblnchkNm3Flag = CBool(strData(15))                      'チェック名称３　初期設定
            .mintchkNm3_X = CInt(strData(16))                      'チェック名称３　Ｘ
            .mintchkNm3_Y = CInt(strData(17))                      'チェック名称３　Ｙ
            .mstrchkNm3 = Trim(strData(18))                        'チェック名称３　用途
            '-----------------------------------------------------------------------
            .mblnchkNm4Flag = CBool(strData(19))                      'チェック名称４　初期設定
            .mintchkNm4_X = CInt(strData(20))                      'チェック名称４　Ｘ
            .mintchkNm4_Y = CInt(strData(21))                      'チェック名称４　Ｙ
            .mstrchkNm4 = Trim(strData(22))                        'チェック名称４　用途
            '-----------------------------------------------------------------------
            .mblnchkNm5Flag = CBool(strData(23))                      'チェック名称５　初期設定
            .mintchkNm5_X = CInt(strData(24))                      'チェック名称５　Ｘ
            .mintchkNm5_Y = CInt(strData(25))                      'チェック名称５　Ｙ
            .mstrchkNm5 = Trim(strData(26))                        'チェック名称５　用途
            '-----------------------------------------------------------------------
            .mblnchkNm6Flag = CBool(strData(27))                      'チェック名称６　初期設定
            .mintchkNm6_X = CInt(strData(28))                      'チェック名称６　Ｘ
            .mintchkNm6_Y = CInt(strData(29))                      'チェック名称６　Ｙ
            .mstrchkNm6 = Trim(strData(30))                        'チェック名称６　用途
            '-----------------------------------------------------------------------
            .mblnchkNm7Flag = CBool(strData(31))                      'チェック名称７　初期設定
            .mintchkNm7_X = CInt(strData(32))                      'チェック名称７　Ｘ
            .mintchkNm7_Y = CInt(strData(33))                      'チェック名称７　Ｙ
            .mstrchkNm7 = Trim(strData(34))                        'チェック名称７　用途
            '-----------------------------------------------------------------------
            .mblnchkNm8Flag = CBool(strData(35))                      'チェック名称８　初期設定
            .mintchkNm8_X = CInt(strData(36))                      'チェック名称８　Ｘ
            .mintchkNm8_Y = CInt(strData(37))                      'チェック名称８　Ｙ
            .mstrchkNm8 = Trim(strData(38))                        'チェック名称８　用途
            '-----------------------------------------------------------------------

        End With
    End Sub
    ''' <summary>
    ''' Converts one item line into gudt項目Data(intI); numeric fields go through CInt or CLng, so
    ''' leading zeros such as "0003" read as 3.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = Trim(strData(1))
            .mintFlag = CInt(strData(2))
            .mintKey = CInt(strData(3))
            .mintPosX = CInt(strData(4))
            .mintPosY = CInt(strData(5))
            .mintIndex = CInt(strData(6))
            .mintTabStop = CInt(strData(7))
            .mintHome = CInt(strData(8))
            .mintOrder = CInt(strData(9))
            .mintNoteFlag = CInt(strData(10))
            .mstrNoteContents = strData(11)
            ' The to-text flag counts only for items whose flag is 1; for any other flag it is
            ' forced to 0 regardless of field 12.
            If .mintFlag = 1 Then
                .mintToTxtFlag = CInt(strData(12))
            Else
                .mintToTxtFlag = 0
            End If
            ' Item number, colour name and size name keep text bounds in mstrInitFrom/To; every
            ' other slot needs numeric bounds in fields 13 and 14, where a blank would fail CLng.
            Select Case intI
                Case 16, 25, 26
                    .mstrInitFrom = Trim(strData(13))
                    .mstrInitTo = Trim(strData(14))
                Case Else
                    .mlngInitFrom = CLng(strData(13))
                    .mlngInitTo = CLng(strData(14))
            End Select
            ' Fields 17 and 18 are stored untrimmed, so Shown trims Memo1 itself when using it as
            ' the title.
            .mintNnsMaxByte = CInt(strData(15))
            .mintCopyFlag = CInt(strData(16))
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub
    ''' <summary>
    ''' Copies the first five comma fields of the command line into command slots 1 to 5; extra
    ''' fields are ignored and missing ones leave their slots unchanged.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)

        Dim wintCnt As Integer

        ' With "3,A" only slots 1 and 2 are written, receiving "3" and "A".
        For wintCnt = 0 To strData.GetUpperBound(0)
            Select Case wintCnt
                Case 0
                    gudtCommandData(1).mstrConnand = strData(0)
                Case 1
                    gudtCommandData(2).mstrConnand = strData(1)
                Case 2
                    gudtCommandData(3).mstrConnand = strData(2)
                Case 3
                    gudtCommandData(4).mstrConnand = strData(3)
                Case 4
                    gudtCommandData(5).mstrConnand = strData(4)
            End Select
        Next


    End Sub
    ''' <summary>
    ''' Copies fields 1 to 30 of a header line as-is, without trimming, into one report header slot.
    ''' </summary>
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
        End With
    End Sub
#Region "メモリーテーブル　作成"
    ''' <summary>
    ''' Store-and-product table keyed on (TENPO, SYOHN). FncSyohn_Get loads the product columns into
    ''' it, and ZAIKO accumulates the aggregated quantities.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        ' Clear removes rows only; the columns are still added afresh below, so this routine must
        ' run once per table object.
        gdtbMain.Clear()
        Dim aColumn(1) As DataColumn
        aColumn(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        aColumn(1) = gdtbMain.Columns.Add("SYOHN", GetType(Long))
        gdtbMain.Columns("SYOHN").DefaultValue = 0
        ' The two-column key lets subRowData_Syori find a row by store and product, and makes
        ' DataTable.Load merge rather than duplicate rows with the same key.
        gdtbMain.PrimaryKey = aColumn
        gdtbMain.Columns.Add("HINBAN", GetType(String))
        ' Text columns get the default 0, which the DataTable stores as the string "0".
        gdtbMain.Columns("HINBAN").DefaultValue = 0
        gdtbMain.Columns.Add("SSIZE", GetType(String))
        gdtbMain.Columns("SSIZE").DefaultValue = 0
        gdtbMain.Columns.Add("COLOR", GetType(String))
        gdtbMain.Columns("COLOR").DefaultValue = 0
        gdtbMain.Columns.Add("ZKOSU", GetType(Decimal))
        gdtbMain.Columns("ZKOSU").DefaultValue = 0
        ' ZAIKO is not part of the SELECT, so loaded rows keep its default 0 until quantities are
        ' added.
        gdtbMain.Columns.Add("ZAIKO", GetType(Decimal))
        gdtbMain.Columns("ZAIKO").DefaultValue = 0
    End Sub
    ''' <summary>
    ''' Item number, size and colour table whose ZAIKO holds stock summed over stores; it feeds the
    ''' CRSSMALL_REQ insert.
    ''' </summary>
    Private Sub subMainCDataTable_Set()
        gdtbMainC.Clear()
        Dim aColumn(2) As DataColumn
        aColumn(0) = gdtbMainC.Columns.Add("HINBAN", GetType(String))
        gdtbMainC.Columns("HINBAN").DefaultValue = 0
        aColumn(1) = gdtbMainC.Columns.Add("SSIZE", GetType(String))
        gdtbMainC.Columns("SSIZE").DefaultValue = 0
        aColumn(2) = gdtbMainC.Columns.Add("COLOR", GetType(String))
        gdtbMainC.Columns("COLOR").DefaultValue = 0
        ' The key order HINBAN, SSIZE, COLOR must match the key arrays built in
        ' subgdtbMain_To_gdtbMainCI.
        gdtbMainC.PrimaryKey = aColumn
        gdtbMainC.Columns.Add("ZAIKO", GetType(Decimal))
        gdtbMainC.Columns("ZAIKO").DefaultValue = 0
    End Sub
    ''' <summary>
    ''' Single-column table listing each product code once; it drives the IDOTZ send-flag update.
    ''' </summary>
    Private Sub subMainIDataTable_Set()

        gdtbMainI.Clear()
        Dim aColumn(0) As DataColumn
        aColumn(0) = gdtbMainI.Columns.Add("SYOHN", GetType(Long))
        gdtbMainI.Columns("SYOHN").DefaultValue = 0
        gdtbMainI.PrimaryKey = aColumn

    End Sub
#End Region
#Region "書式変換"
    ''' <summary>
    ''' Runs an array-bound write inside the current transaction and returns the affected row count.
    ''' On any exception it rolls the transaction back, logs the SQL and returns -1, so a
    ''' transaction must already be open.
    ''' </summary>
    Private Function FncSQL_write_Exec_No(cmdMate As OracleCommand, strSQL As String) As Integer

        Try
            With cmdMate
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = mcnnMate
                ' ArrayBindCount makes Oracle run the statement once per array element; the caller
                ' must set gintMax and fill every parameter array with at least that many values.
                .ArrayBindCount = gintMax
            End With
            cmdMate.Transaction = mtrnOracle
            FncSQL_write_Exec_No = cmdMate.ExecuteNonQuery()
        Catch e As Exception
            ' The rollback is done here, so callers only check for -1 and stop without rolling
            ' back themselves.
            mtrnOracle.Rollback()
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            FncSQL_write_Exec_No = -1
        End Try
    End Function
    ''' <summary>
    ''' Executes the shared command with its current parameters and loads the result into dtbTable.
    ''' Returns False after logging the SQL when the read fails.
    ''' </summary>
    Private Function FncSQL_Read_Exec(strSQL As String, ByRef dtbTable As DataTable) As Boolean

        Dim blnRetSQL As Boolean = True

        Try

            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            ' The reader is kept in mdrdMate so it can be closed after the Try, whether or not
            ' Load succeeded.
            mdrdMate = mcmdMate.ExecuteReader()
            dtbTable.Clear()
            ' Clear runs first, so the table ends up holding only this query's rows, merged by
            ' primary key when the table has one.
            dtbTable.Load(mdrdMate, LoadOption.OverwriteChanges)
            blnRetSQL = True

        Catch e As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            blnRetSQL = False
        End Try
        ' 初回の ExecuteReader が失敗した場合、リーダーは未設定
        If mdrdMate IsNot Nothing Then mdrdMate.Close()
        Return blnRetSQL

    End Function

    ''' <summary>
    ''' Same steps as FncSQL_Read_Exec; FncSyohn_Get uses this one to fill gdtbMain with the
    ''' parameters already set on mcmdMate.
    ''' </summary>
    Private Function FncSQL_Read_Exec_Table(strSQL As String, ByRef dtbTable As DataTable) As Boolean

        Dim blnRetSQL As Boolean = True

        Try

            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate
            End With
            mdrdMate = mcmdMate.ExecuteReader()
            dtbTable.Clear()
            dtbTable.Load(mdrdMate, LoadOption.OverwriteChanges)
            blnRetSQL = True

        Catch e As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            blnRetSQL = False
        End Try
        ' 初回の ExecuteReader が失敗した場合、リーダーは未設定
        If mdrdMate IsNot Nothing Then mdrdMate.Close()
        Return blnRetSQL

    End Function
#End Region
#End Region
#Region "イベントFunction"
    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

    End Sub
    ''' <summary>
    ''' Restores the header title each time the range form reports it has been shown.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

        End With
    End Sub

    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gobj日付管理

        End With
        With gFrmプリント範囲


        End With
    End Sub
    ' データ項目
    '店舗            0
    '年月            1
    '日付            2
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)
        With gFrmプリント範囲
        End With
    End Sub


    ''' <summary>
    ''' Resets the range form's cancel flag when an item loses focus; the Nothing check covers
    ''' events that arrive after the form reference is released.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        If gFrmプリント範囲 Is Nothing Then
            Exit Sub
        End If
        With gFrmプリント範囲
            .mblnChk_Cancel = False
        End With
    End Sub
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        With gFrmプリント範囲
            Select Case e
                Case 1

                Case 2

                Case 3

                Case 4

                Case 5
            End Select

        End With
    End Sub
    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5
        End Select
    End Sub
    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5
        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5
        End Select
    End Sub
    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5
        End Select
    End Sub

    ''' <summary>
    ''' Only a change of focused item updates mintBakGot_e; the same index reported twice in a row
    ''' is ignored.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

        If (mintBakGot_e <> e) Then
            mintBakGot_e = e
            With gFrmプリント範囲

            End With
        End If
    End Sub

    ''' <summary>
    ''' Inserts one CRSSMALL_REQ row per item/size/colour total in gdtbMainC using array binding,
    ''' then logs the count. Returns False when the write failed and was rolled back.
    ''' </summary>
    Private Function FncCrossMall_Insert() As Boolean

        Dim blnRetsub As Boolean = True
        Dim cmdMate As New OracleCommand
        Dim WpstrSQL As String

        ' Each ReDim(n) gives n+1 slots; e.g. 3 rows give indices 0 to 3, the loop fills 0 to 2
        ' and only 3 values are bound.
        gintMax = gdtbMainC.Rows.Count
        ReDim gintSeq(gintMax)
        ReDim gstrHinban(gintMax)
        ReDim gstrSsize(gintMax)
        ReDim gstrColor(gintMax)
        ReDim gintZaiko(gintMax)
        Dim drowDataRow As DataRow
        For intCnt As Integer = 0 To gdtbMainC.Rows.Count - 1
            drowDataRow = gdtbMainC.Rows(intCnt)
            ' Sequence numbers follow the row order of gdtbMainC, starting at 1, e.g. 1, 2, 3 for
            ' three combinations.
            gintSeq(intCnt) = intCnt + 1
            gstrHinban(intCnt) = drowDataRow("HINBAN")
            gstrSsize(intCnt) = drowDataRow("SSIZE")
            gstrColor(intCnt) = drowDataRow("COLOR")
            ' CInt rounds to the nearest integer with halves going to even, e.g. a total of 2.5 is
            ' sent as 2.
            gintZaiko(intCnt) = CInt(drowDataRow("ZAIKO"))
        Next
        WpstrSQL = ""
        ' The statement is built as text. Company, run date and time, terminal and program ID are
        ' inserted literally, while the per-row values use bind placeholders.
        WpstrSQL = WpstrSQL & " INSERT  INTO  CRSSMALL_REQ ( "
        WpstrSQL = WpstrSQL & "  KAISYA "
        WpstrSQL = WpstrSQL & " ,SR_DATE "
        WpstrSQL = WpstrSQL & " ,SR_TIME "
        WpstrSQL = WpstrSQL & " ,SR_SEQ "
        WpstrSQL = WpstrSQL & " ,SR_ITEM_CODE "
        WpstrSQL = WpstrSQL & " ,SR_ATR1_CODE "
        WpstrSQL = WpstrSQL & " ,SR_ATR2_CODE "
        WpstrSQL = WpstrSQL & " ,SR_JAN "
        WpstrSQL = WpstrSQL & " ,SR_STOCK "
        WpstrSQL = WpstrSQL & " ,SR_SEND_DATE "
        WpstrSQL = WpstrSQL & " ,SR_SEND_TIME "
        WpstrSQL = WpstrSQL & " ,SR_UPD_STATUS "
        WpstrSQL = WpstrSQL & " ,SR_MESSAGE "
        WpstrSQL = WpstrSQL & " ,SR_RETRY "
        WpstrSQL = WpstrSQL & " ,S_DATE "
        WpstrSQL = WpstrSQL & " ,TENPO "
        WpstrSQL = WpstrSQL & " ,REGNO "
        WpstrSQL = WpstrSQL & " ,KUBN "
        WpstrSQL = WpstrSQL & " ,MKUBN "
        WpstrSQL = WpstrSQL & " ,KYAKU "
        WpstrSQL = WpstrSQL & " ,CCD "
        WpstrSQL = WpstrSQL & " ,SIIRE "
        WpstrSQL = WpstrSQL & " ,SEQ "
        WpstrSQL = WpstrSQL & " ,DENP "
        WpstrSQL = WpstrSQL & " ,DDATE "
        WpstrSQL = WpstrSQL & " ,GYO "
        WpstrSQL = WpstrSQL & " ,BGYO "
        WpstrSQL = WpstrSQL & " ,SETDATE "
        WpstrSQL = WpstrSQL & " ,HENDATE "
        WpstrSQL = WpstrSQL & " ,DELDATE "
        WpstrSQL = WpstrSQL & " ,KOSDATE "
        WpstrSQL = WpstrSQL & " ,KOSTIME "
        WpstrSQL = WpstrSQL & " ,TNMTNO "
        WpstrSQL = WpstrSQL & " ,PGMID "
        WpstrSQL = WpstrSQL & "  )  VALUES  ( "
        WpstrSQL = WpstrSQL & " " & gintIni会社
        WpstrSQL = WpstrSQL & " ," & gintDate
        WpstrSQL = WpstrSQL & " ," & gintTime
        ' ODP.NET binds by position unless BindByName is set, so parameters are added below in the
        ' same order as these placeholders.
        WpstrSQL = WpstrSQL & " ,:SEQ "
        WpstrSQL = WpstrSQL & " ,:HINBAN "
        WpstrSQL = WpstrSQL & " ,:SSIZE "
        WpstrSQL = WpstrSQL & " ,:COLOR "
        ' SR_JAN is always written as 0, and :ZAIKO fills SR_STOCK.
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,:ZAIKO "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,' ' "
        WpstrSQL = WpstrSQL & " ,' ' "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        ' SETDATE and KOSDATE take the local date at build time, e.g. 20240131, and KOSTIME takes
        ' HHmmss, e.g. 93005.
        WpstrSQL = WpstrSQL & " ," & Format(Now, "yyyyMMdd")
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ,0 "
        WpstrSQL = WpstrSQL & " ," & Format(Now, "yyyyMMdd")
        WpstrSQL = WpstrSQL & " ," & Format(Now, "HHmmss")
        WpstrSQL = WpstrSQL & " ," & gintIni端末
        WpstrSQL = WpstrSQL & " ,'" & gstrPGMID & "' "
        WpstrSQL = WpstrSQL & ")"
        ' Each parameter's value is a whole array, one element per row to insert.
        Dim prmSEQ As New OracleParameter("SEQ", OracleDbType.Int32)
        Dim prmHINBAN As New OracleParameter("HINBAN", OracleDbType.Varchar2)
        Dim prmSsize As New OracleParameter("SSIZE", OracleDbType.Varchar2)
        Dim prmColor As New OracleParameter("COLOR", OracleDbType.Varchar2)
        Dim prmZAIKO As New OracleParameter("ZAIKO", OracleDbType.Decimal)
        prmSEQ.Direction = ParameterDirection.Input
        prmHINBAN.Direction = ParameterDirection.Input
        prmSsize.Direction = ParameterDirection.Input
        prmColor.Direction = ParameterDirection.Input
        prmZAIKO.Direction = ParameterDirection.Input

        prmSEQ.Value = gintSeq
        prmHINBAN.Value = gstrHinban
        prmSsize.Value = gstrSsize
        prmColor.Value = gstrColor
        prmZAIKO.Value = gintZaiko
        With cmdMate
            ' Added in placeholder order SEQ, HINBAN, SSIZE, COLOR, ZAIKO, which positional
            ' binding needs.
            .Parameters.Add(prmSEQ)
            .Parameters.Add(prmHINBAN)
            .Parameters.Add(prmSsize)
            .Parameters.Add(prmColor)
            .Parameters.Add(prmZAIKO)
        End With
        Dim intInsCnt As Integer
        Dim strBuff As String
        intInsCnt = FncSQL_write_Exec_No(cmdMate, WpstrSQL)
        If intInsCnt < 0 Then
            Return False
        End If
        strBuff = ","
        ' The log line records the total rows inserted across all bound elements, e.g.
        ' "CRSSMALLに追加件数:3 件".
        strBuff = strBuff & "CRSSMALLに追加件数:" & Format(intInsCnt, "0") & " 件,"
        gobjCommDB.psbログ出力(gstrPGMID & strBuff)
        cmdMate = Nothing
        Return blnRetsub
    End Function
    ''' <summary>
    ''' Sets SENDFLAG to 1 on IDOTZ rows for this company whose JAN equals one of the product codes
    ''' in gdtbMainI, using one array-bound update inside the current transaction.
    ''' </summary>
    Private Function FncIdotz_SendFlag() As Boolean

        Dim blnRetsub As Boolean = True

        Dim cmdMate As New OracleCommand
        Dim WpstrSQL As String
        ' gintMax is reset to this table's row count, so the bind count matches the product array
        ' just sized.
        gintMax = gdtbMainI.Rows.Count
        ReDim glngSyohn(gintMax)
        Dim drowDataRow As DataRow
        For intCnt As Integer = 0 To gdtbMainI.Rows.Count - 1
            drowDataRow = gdtbMainI.Rows(intCnt)
            glngSyohn(intCnt) = drowDataRow("SYOHN")
        Next
        WpstrSQL = ""
        WpstrSQL = WpstrSQL & " UPDATE IDOTZ  SET "
        WpstrSQL = WpstrSQL & "  SENDFLAG= 1 "
        WpstrSQL = WpstrSQL & " ,KOSDATE = " & Format(Now, "yyyyMMdd")
        WpstrSQL = WpstrSQL & " ,KOSTIME = " & Format(Now, "HHmmss")
        WpstrSQL = WpstrSQL & " ,TNMTNO  = " & gintIni端末
        WpstrSQL = WpstrSQL & " ,PGMID   = '" & gstrPGMID & "' "
        WpstrSQL = WpstrSQL & " WHERE KAISYA   = " & gintIni会社
        WpstrSQL = WpstrSQL & "   AND JAN      = :SYOHN "
        ' Only rows still at 0 are changed, so a product with no unsent rows simply updates
        ' nothing and is not treated as a failure.
        WpstrSQL = WpstrSQL & "   AND SENDFLAG = 0 "
        Dim prmSyohn As New OracleParameter("SYOHN", OracleDbType.Int64)
        prmSyohn.Direction = ParameterDirection.Input
        prmSyohn.Value = glngSyohn
        With cmdMate
            .Parameters.Add(prmSyohn)
        End With
        Dim intUpdCnt As Integer
        intUpdCnt = FncSQL_write_Exec_No(cmdMate, WpstrSQL)
        If intUpdCnt < 0 Then
            Return False
        End If
        cmdMate = Nothing
        Return blnRetsub

    End Function


#End Region
#Region "データーメイン取得処理"
    '   在庫データー読み込み

    Private Function FncSyohn_Get() As Boolean

        ' Reads the products for the chosen maker and item number in stores 1 to 4 within the
        ' colour and size ranges, excluding rows with a delete date or REPOT other than 1, into
        ' gdtbMain. The rows come back keyed by store and product code.
        Dim blnRetsub As Boolean = True
        Dim strBuff As String

        ' 在庫数

        strBuff = ""
        strBuff = strBuff & " SELECT  "
        ' NVL gives null store or code 0 and null text a single space, so every key column and
        ' text column has a value when loaded.
        strBuff = strBuff & "    NVL(TENPO   ,0   ) as TENPO "
        strBuff = strBuff & "   ,NVL(CD      ,0   ) as SYOHN "
        strBuff = strBuff & "   ,NVL(HINBAN  ,' ' ) as HINBAN "
        strBuff = strBuff & "   ,NVL(COLOR   ,' ' ) as COLOR "
        strBuff = strBuff & "   ,NVL(SSIZE   ,' ' ) as SSIZE "
        strBuff = strBuff & "   ,NVL(ZKOSU   ,0   ) as ZKOSU "
        strBuff = strBuff & " FROM SYOHN "
        strBuff = strBuff & " WHERE KAISYA   = " & gintIni会社
        strBuff = strBuff & "   AND TENPO BETWEEN 1 AND 4 "
        strBuff = strBuff & "   AND MAKER    = " & gintMaker
        ' Item number must match exactly; colour and size are inclusive BETWEEN ranges on the text
        ' values.
        strBuff = strBuff & "   AND HINBAN   = :HINBAN "
        strBuff = strBuff & "   AND COLOR  BETWEEN :COLORF AND :COLORT "
        strBuff = strBuff & "   AND SSIZE  BETWEEN :SSIZEF AND :SSIZET "
        strBuff = strBuff & "   AND DELDATE = 0 "
        strBuff = strBuff & "   AND REPOT = 1 "

        ' Parameters go on the shared read command and are cleared first; their order matches the
        ' placeholders because binding is positional.
        With mcmdMate.Parameters
            .Clear()
            .Add("HINBAN", OracleDbType.Char).Value = gstrHinbanF
            .Add("COLORF", OracleDbType.Char).Value = gstrColorF
            .Add("COLORT", OracleDbType.Char).Value = gstrColorT
            .Add("SSIZEF", OracleDbType.Char).Value = gstrSsizeF
            .Add("SSIZET", OracleDbType.Char).Value = gstrSsizeT
        End With

        ' Returns False when the read fails; an empty result still returns True and is handled by
        ' the caller's row count.
        blnRetsub = FncSQL_Read_Exec_Table(strBuff, gdtbMain)
        Return blnRetsub
    End Function
    ''' <summary>
    ''' Writes each gdtbMain row's ZKOSU into SYOHN.HKOSU for the same company, store and product
    ''' code as one array-bound update in the current transaction.
    ''' </summary>
    Private Function FncSyohn_Hkosu() As Boolean

        Dim blnRetsub As Boolean = True
        Dim strBuff As String
        Dim cmdMate As New OracleCommand
        ' All three arrays are sized from the same row count, so element i of each refers to row i
        ' of gdtbMain.
        gintMax = gdtbMain.Rows.Count
        ReDim gintTenpo(gintMax)
        ReDim glngSyohn(gintMax)
        ReDim gintHkosu(gintMax)
        Dim drowDataRow As DataRow
        For intCnt As Integer = 0 To gdtbMain.Rows.Count - 1
            drowDataRow = gdtbMain.Rows(intCnt)
            gintTenpo(intCnt) = drowDataRow("TENPO")
            glngSyohn(intCnt) = drowDataRow("SYOHN")
            gintHkosu(intCnt) = drowDataRow("ZKOSU")
        Next
        strBuff = ""
        strBuff = strBuff & " UPDATE SYOHN  SET "
        strBuff = strBuff & "  HKOSU   = :HKOSU "
        strBuff = strBuff & " ,KOSDATE = " & Format(Now, "yyyyMMdd")
        strBuff = strBuff & " ,KOSTIME = " & Format(Now, "HHmmss")
        strBuff = strBuff & " ,TNMTNO  = " & gintIni端末
        strBuff = strBuff & " ,PGMID   = '" & gstrPGMID & "' "
        strBuff = strBuff & " WHERE KAISYA = " & gintIni会社
        strBuff = strBuff & "   AND TENPO  = :TENPO "
        strBuff = strBuff & "   AND CD     = :SYOHN "

        Dim prmTenpo As New OracleParameter("TENPO", OracleDbType.Int32)
        Dim prmSyohn As New OracleParameter("SYOHN", OracleDbType.Int64)
        Dim prmHkosu As New OracleParameter("HKOSU", OracleDbType.Int32)
        prmTenpo.Direction = ParameterDirection.Input
        prmSyohn.Direction = ParameterDirection.Input
        prmHkosu.Direction = ParameterDirection.Input
        prmTenpo.Value = gintTenpo
        prmSyohn.Value = glngSyohn
        prmHkosu.Value = gintHkosu
        With cmdMate
            ' Added in the order :HKOSU, :TENPO, :SYOHN to match their positions in the statement.
            .Parameters.Add(prmHkosu)
            .Parameters.Add(prmTenpo)
            .Parameters.Add(prmSyohn)
        End With

        Dim intUpdCnt As Integer
        intUpdCnt = FncSQL_write_Exec_No(cmdMate, strBuff)

        If intUpdCnt < 0 Then
            Return False
        End If
        cmdMate = Nothing
        Return blnRetsub
    End Function
    ''' <summary>
    ''' Configures the aggregation form for stores 1 to 4, the maker, cost flag 1, the item number
    ''' and the colour and size ranges, then shows it modally. On return it adds the results into
    ''' gdtbMain unless the user cancelled, in which case it returns False.
    ''' </summary>
    Private Function FncZaiko_Get() As Boolean

        Dim blnRetsub As Boolean = True
        ' subPara_new clears earlier keys first, so only the settings below apply to this run.
        With gFrm集計明細

            'キー項目クリア
            .subPara_new()
            ' 集計時にデーターテーブルを指定する場合
            .gintDataTableNo = 1
            ' 集計明細を表示する場合 False=表示無し　True=表示
            .gintBaraType = 1
            .gblnFrmDisp = True

            ' 棚卸日付（0=月末、商品台帳＆店舗台帳　処理区分コード→１仕入日３月末）
            .gintTanaDate = 0

            ' 集計項目指定
            .gPara基本(3).intGroup = 0
            ' Store (3) is group 0 and item 10 is group 1, so the output rows carry a store and
            ' product key read as GTENPO and GSYOHN.
            .gPara基本(10).intGroup = 1
            ' 条件項目指定
            ''年月()
            .gPara基本(1).blnWhereFlag = False
            ' Year-month bounds are filled with today's date, while its where flag is False.
            .gPara基本(1).lngFrom = gintDate
            .gPara基本(1).lngTo = gintDate
            ''店舗()
            .gPara基本(3).blnWhereFlag = True
            .gPara基本(3).lngFrom = 1
            .gPara基本(3).lngTo = 4
            ''メーカー（）
            .gPara基本(8).blnWhereFlag = True
            .gPara基本(8).lngFrom = gintMaker
            .gPara基本(8).lngTo = gintMaker
            ''コスト（）
            .gPara基本(15).blnWhereFlag = True
            .gPara基本(15).lngFrom = 1
            .gPara基本(15).lngTo = 1
            ''品番（）
            .gPara基本(26).blnWhereFlag = True
            ' From and to both use the single item number, making this an exact match like the
            ' product read.
            .gstrHINBANFrom = gstrHinbanF
            .gstrHINBANTo = gstrHinbanF

            ''カラー（）
            .gPara基本(32).blnWhereFlag = True
            .gstrCOLORNMFrom = gstrColorF
            .gstrCOLORNMTo = gstrColorT
            ''サイズ（）
            .gPara基本(33).blnWhereFlag = True
            .gstrSIZENMFrom = gstrSsizeF
            .gstrSIZENMTo = gstrSsizeT

            '  　 取得項目指定
            .gPara取得(41).blnGetFlag = True
            ''売上数()
            .gPara取得(1).blnGetFlag = True
            ' Items 1, 7, 8, 9 and 10 get intTotal41 = 1, while 11 and 12 below get -1.
            .gPara取得(1).intTotal41 = 1
            ''仕入数()
            .gPara取得(7).blnGetFlag = True
            .gPara取得(7).intTotal41 = 1
            ''移動増()
            .gPara取得(8).blnGetFlag = True
            .gPara取得(8).intTotal41 = 1
            ''移動減()
            .gPara取得(9).blnGetFlag = True
            .gPara取得(9).intTotal41 = 1

            .gPara取得(10).blnGetFlag = True
            .gPara取得(10).intTotal41 = 1

            .gPara取得(11).blnGetFlag = True
            .gPara取得(11).intTotal41 = -1

            .gPara取得(12).blnGetFlag = True
            .gPara取得(12).intTotal41 = -1

            '明細項目
            .gPara明細(1).blnGetFlag = True

            ' The dialog runs modally, so the code below sees its finished output table and cancel
            ' flag.
            .ShowDialog()

            If .gblnCancel = False Then
                Call subdtbData_To_dtbMain_Syori()
            Else
                blnRetsub = False
            End If

        End With
        Return blnRetsub

    End Function
    ''' <summary>
    ''' Passes every row of the aggregation output table to subRowData_Syori; an empty output leaves
    ''' all ZAIKO values at 0.
    ''' </summary>
    Private Sub subdtbData_To_dtbMain_Syori()

        Dim intCnt As Integer
        Dim W_RecCnt As Integer

        With gFrm集計明細
            'データー数　カウント
            W_RecCnt = .gudtOutTable_1.Rows.Count
            'データー読み込み

            For intCnt = 0 To W_RecCnt - 1
                Call subRowData_Syori(.gudtOutTable_1.Rows(intCnt))
            Next

        End With
    End Sub
    ''' <summary>
    ''' Adds one aggregated quantity to the matching gdtbMain row. Rows whose store and product were
    ''' not read by FncSyohn_Get are skipped.
    ''' </summary>
    Private Sub subRowData_Syori(ByVal dRow As DataRow)
        Dim intTenpo As Integer
        Dim lngSyohn As Long
        Dim drowDataRow As DataRow

        intTenpo = CInt(dRow("GTENPO"))
        lngSyohn = CLng(dRow("GSYOHN"))
        Dim keyM(1) As Object
        keyM(0) = intTenpo
        keyM(1) = lngSyohn
        ' The key array order (store, product) matches the primary key set in
        ' subMainDataTable_Set.
        drowDataRow = gdtbMain.Rows.Find(keyM)
        If drowDataRow Is Nothing Then
            Exit Sub
        End If
        ' Several output rows for the same key accumulate, e.g. ZAIKO 0 with TOT1_KOSU 5 and then
        ' -2 ends at 3; CInt rounds any fraction first.
        drowDataRow("ZAIKO") = CInt(drowDataRow("ZAIKO")) + CInt(dRow("TOT1_KOSU"))
    End Sub

#End Region
#Region "印字した後の処理"
    ''' <summary>
    ''' Handles range-form key presses after clearing the progress bar and message. 17 opens the
    ''' settings dialog, 1 closes both forms, 3 restores the initial key state, and 12 runs the
    ''' processing when the checks pass.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)
            Select Case e
                Case 17
                    Dim aFrmH1246JS_設定 As FrmH1246JS_設定
                    aFrmH1246JS_設定 = New FrmH1246JS_設定
                    aFrmH1246JS_設定.ShowDialog()
                    aFrmH1246JS_設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)
                Case 1
                    ' The staff code chosen on the range form is copied back first, so FormClosed
                    ' stores it in the settings.
                    glngIni担当者 = .glngIni担当者
                    .Close()
                    Me.Close()
                Case 3
                    ' Same key state as set in Shown, bringing the screen back to its starting
                    ' condition after a cancel.
                    .Fkey(1) = True
                    .Fkey(3) = True
                    ' 集計明細処理などの機能キーは、Falseとする
                    .Fkey(5) = False
                    .Fkey(6) = False
                    .Fkey(7) = False
                    .Fkey(8) = False
                    .Fkey(9) = False
                    .Fkey(12) = True
                    .Fkey(13) = True
                    .Fkey(17) = True
                    .subFkey_Function()

                Case 12
                    ' Processing runs only when the pre-check returns True; its own return value
                    ' is ignored here.
                    If fnc実行条件チェック() = True Then Call Fnc処理実行()
            End Select
        End With
    End Sub
#End Region
#Region "実行前チェック処理"
    ''' <summary>
    ''' Blocks the run when the range form reports an input error, showing message 17 in the
    ''' function panel. Otherwise it records the first checked box and returns True.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        Dim blnRetsub As Boolean = True

        With gFrmプリント範囲

            If .mblnERR_On = True Then
                If gobjCommDB.FncGET_MSG(17, 17) = True Then
                    gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
                End If
                .CntFP.cntsubFP_Disp(5)
                Return False
            ElseIf gFrmプリント範囲.chk1_1.Checked = True Then
                gintChkFlag1 = 1
            ElseIf gFrmプリント範囲.chk1_2.Checked = True Then
                gintChkFlag2 = 1
            End If

        End With
        Return blnRetsub
    End Function
#End Region
#Region "実行処理"
    ''' <summary>
    ''' Runs the whole job: read inputs, load products, aggregate stock, then do three writes in one
    ''' transaction and commit only if all succeed. Returns False on a read error, cancel or write
    ''' error, and also when no products are found.
    ''' </summary>
    Private Function Fnc処理実行() As Boolean
        Dim blnRetsub As Boolean = True
        Dim strBuff As String
        ' gFrmプリント範囲.CntFP.mcntFPintPbar(0) = 進捗管理のＳＴＥＰ
        ' gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 進捗管理の内部カウンター量
        With gFrmプリント範囲
            ' The progress total is 6 steps; the counter advances through 1 to 5 as each stage
            ' starts.
            .CntFP.mcntFPintPbar(0) = 6
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)
            If gobjCommDB.FncGET_MSG(37, 37) = True Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = gobjCommDB.mstrMsg_1
            End If
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

            '追加処理
            gintMaker = CInt(.txtメーカーFrom.Text)
            ' The maker comes from CInt on the text box, so a non-numeric maker raises an
            ' exception before anything is read.
            gstrHinbanF = Trim(.txt品番From.Text)
            gstrColorF = Trim(.txtカラー名称From.Text)
            gstrColorT = Trim(.txtカラー名称To.Text)
            gstrSsizeF = Trim(.txtサイズ名称From.Text)
            gstrSsizeT = Trim(.txtサイズ名称To.Text)
            ' An empty colour or size From becomes a single space, so the BETWEEN lower bound is a
            ' one-character value rather than an empty string.
            If gstrColorF = vbNullString Then
                gstrColorF = " "
            End If
            If gstrSsizeF = vbNullString Then
                gstrSsizeF = " "
            End If
            ' Run date and time are captured once and reused for the log, the CRSSMALL_REQ
            ' date/time columns and the aggregation's year-month bounds.
            gintDate = CInt(Format(Now, "yyyyMMdd"))
            gintTime = CInt(Format(Now, "HHmmss"))
            strBuff = ","
            strBuff = strBuff & "実行日付:" & Format(gintDate, "0") & ","
            strBuff = strBuff & "実行時間:" & Format(gintTime, "0") & ","
            strBuff = strBuff & "メーカー:" & Format(gintMaker, "0") & ","
            strBuff = strBuff & "品番:" & gstrHinbanF & ","
            strBuff = strBuff & "カラー名称:" & gstrColorF & "～" & gstrColorT & ","
            strBuff = strBuff & "サイズ名称:" & gstrSsizeF & "～" & gstrSsizeT & ","
            ' The log line records the parameters before any database work, so failed runs are
            ' still traceable.
            gobjCommDB.psbログ出力(gstrPGMID & strBuff)


            ' All three tables are emptied so rows from an earlier run cannot leak into this one.
            gdtbMain.Clear()
            gdtbMainC.Clear()
            gdtbMainI.Clear()
            .CntFP.mcntFPintPbar(1) = 1

            .CntFP.cntsubFP_Disp(6)
            .CntFP.Refresh()

            ' Failure and an empty result are told apart below: False gives the read-error
            ' message, while True with zero rows gives message 15.
            blnRetsub = FncSyohn_Get()
            ' With zero product rows, message 15 is shown and no transaction is started. A failed
            ' read (logged) shows a read error instead.
            mdecRec_Cnt = gdtbMain.Rows.Count
            ' Since at least one product row exists, gdtbMainC and gdtbMainI each get at least one
            ' row, so every array-bound write has a bind count of at least 1.
            If blnRetsub = True AndAlso mdecRec_Cnt > 0 Then
                .CntFP.mcntFPintPbar(1) = 2
                .CntFP.cntsubFP_Disp(6)
                .CntFP.Refresh()
                ' A cancelled aggregation returns False, and the run ends with no transaction
                ' begun and no error message.
                If FncZaiko_Get() = True Then
                    Call subgdtbMain_To_gdtbMainCI()
                    .CntFP.mcntFPstrMsg = "データー書出中です。"
                    .CntFP.cntsubFP_Disp(5)
                    .CntFP.Refresh()
                    ' *** BEGIN Oracle トランザクション *** 
                    mtrnOracle = mcnnMate.BeginTransaction()
                    .CntFP.mcntFPintPbar(1) = 3
                    .CntFP.cntsubFP_Disp(6)
                    .CntFP.Refresh()
                    ' Each write depends on the previous one; the first failure stops the chain
                    ' and has already rolled back the transaction inside FncSQL_write_Exec_No.
                    If FncSyohn_Hkosu() = True Then
                        .CntFP.mcntFPintPbar(1) = 4
                        .CntFP.cntsubFP_Disp(6)
                        .CntFP.Refresh()
                        If FncCrossMall_Insert() = True Then
                            .CntFP.mcntFPintPbar(1) = 5
                            .CntFP.cntsubFP_Disp(6)
                            .CntFP.Refresh()
                            ' Commit happens only after HKOSU, the CRSSMALL_REQ insert and the
                            ' IDOTZ flags have all succeeded.
                            If FncIdotz_SendFlag() = True Then
                                ' *** COMMIT *** 
                                mtrnOracle.Commit()
                                .CntFP.mcntFPstrMsg = "処理終了しました。"
                                .CntFP.cntsubFP_Disp(5)
                                .CntFP.Refresh()
                            Else 'UPDATEエラー
                                blnRetsub = False
                            End If
                        Else 'INSERTエラー
                            blnRetsub = False
                        End If

                    Else 'UPDATEエラー
                        blnRetsub = False
                    End If
                    ' 書出エラー（ロールバック・ログ出力済み）
                    If blnRetsub = False Then
                        ' This message follows any of the three write failures; the rollback and
                        ' error log were already done by the write helper.
                        .CntFP.mcntFPstrMsg = "データー書出エラーです。"
                        .CntFP.cntsubFP_Disp(5)
                    End If
                Else
                    blnRetsub = False
                End If
            ElseIf blnRetsub = False Then
                ' The product read failed and was logged; nothing was written and no transaction
                ' exists.
                .CntFP.mcntFPstrMsg = "データー読込エラーです。"
                .CntFP.cntsubFP_Disp(5)
            Else
                ' Zero matching products: message 15 is shown in a box when found, and the panel
                ' message is cleared.
                If gobjCommDB.FncGET_MSG(15, 15) = True Then
                    MsgBox(gobjCommDB.mstrMsg_1)
                End If
                .CntFP.mcntFPstrMsg = ""
                .CntFP.cntsubFP_Disp(5)
                .CntFP.Refresh()
            End If
            ''終了:6
            .CntFP.mcntFPintPbar(0) = 0
            ' The progress bar is reset on every outcome and focus returns to the maker box, ready
            ' for the next run.
            .CntFP.cntsubFP_Disp(6)
            .txtメーカーFrom.Focus()
            .txtメーカーFrom.SelectAll()
        End With
        Return blnRetsub

    End Function
    ''' <summary>
    ''' Folds the store-level rows of gdtbMain into gdtbMainI (each product code once) and gdtbMainC
    ''' (stock summed over stores per item number, size and colour).
    ''' </summary>
    Private Sub subgdtbMain_To_gdtbMainCI()

        Dim intCnt As Integer
        Dim drowDataRow As DataRow
        Dim drowDataRowCI As DataRow
        Dim keyCI(0) As Object
        Dim drowDataRowC As DataRow
        Dim keyC(2) As Object
        For intCnt = 0 To gdtbMain.Rows.Count - 1
            drowDataRow = gdtbMain.Rows(intCnt)
            ' Insert 用台帳　マスター　作成
            keyCI(0) = CLng(drowDataRow("SYOHN"))
            ' A product present in several stores is added to gdtbMainI only on its first
            ' occurrence.
            drowDataRowCI = gdtbMainI.Rows.Find(keyCI)
            If drowDataRowCI Is Nothing Then
                drowDataRowCI = gdtbMainI.NewRow()
                drowDataRowCI("SYOHN") = CLng(drowDataRow("SYOHN"))
                gdtbMainI.Rows.Add(drowDataRowCI)
            End If
            ' Text keys must match gdtbMainC's key order HINBAN, SSIZE, COLOR or Find will miss
            ' existing rows.
            keyC(0) = CStr(drowDataRow("HINBAN"))
            keyC(1) = CStr(drowDataRow("SSIZE"))
            keyC(2) = CStr(drowDataRow("COLOR"))
            drowDataRowC = gdtbMainC.Rows.Find(keyC)
            If drowDataRowC Is Nothing Then
                drowDataRowC = gdtbMainC.NewRow()
                drowDataRowC("HINBAN") = CStr(drowDataRow("HINBAN"))
                drowDataRowC("SSIZE") = CStr(drowDataRow("SSIZE"))
                drowDataRowC("COLOR") = CStr(drowDataRow("COLOR"))
                ' A new combination starts with this store's ZAIKO, rounded by CInt.
                drowDataRowC("ZAIKO") = CInt(drowDataRow("ZAIKO"))
                gdtbMainC.Rows.Add(drowDataRowC)
            Else
                ' Later stores add to the total, e.g. store 1 with 3 and store 2 with 4 for the
                ' same item, size and colour give 7.
                drowDataRowC("ZAIKO") = CInt(drowDataRowC("ZAIKO")) + CInt(drowDataRow("ZAIKO"))
            End If
        Next
    End Sub
#End Region
End Class
