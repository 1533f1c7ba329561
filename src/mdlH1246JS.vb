''' <summary>
''' H1246JS 共通変数（グローバル）定義
''' </summary>
Public Module mdlH1246JS
#Region "構造体定義"
    ' 画面項目定義（sub各項目定義変換処理）
    Public Structure udt項目Data
        ''' <summary>
        ''' One screen input item. In the tests, item 8 (the maker) has its From box at Top 100, so
        ''' mintPosY becomes that control's top.
        ''' </summary>
        Public mstrName As String
        Public mintFlag As Integer
        Public mintKey As Integer
        Public mintPosX As Integer
        Public mintPosY As Integer
        Public mintIndex As Integer
        Public mintTabStop As Integer
        Public mintHome As Integer
        Public mintOrder As Integer
        Public mintNoteFlag As Integer
        Public mstrNoteContents As String
        Public mintToTxtFlag As Integer
        ''' <summary>
        ''' Initial values for the From and To boxes, as numbers and as text. The tests expect the
        ''' maker From box to start at "0" and the colour-name To box at "zzzzzzzzzz".
        ''' </summary>
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure
    ' チェックボックス・ラジオボックス　グループ定義
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' One check-box or radio-button group: the group box's position and size, then up to eight
        ''' entries, each with a flag, a position and a caption.
        ''' </summary>
        Public mintFlag As Integer
        Public mstrGbxNm As String
        Public mintLocationX As Integer
        Public mintLocationY As Integer
        Public mintSizeWidth As Integer
        Public mintSizeHeight As Integer
        Public mblnchkNm1Flag As Boolean
        Public mintchkNm1_X As Integer
        Public mintchkNm1_Y As Integer
        Public mstrchkNm1 As String
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
    End Structure
    ' 帳票ヘッダー定義
    Public Structure udt帳票ヘッダー項目Data
        ''' <summary>
        ''' Thirty heading texts for one report header.
        ''' </summary>
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
    End Structure
    ' コマンド引数
    Public Structure udtCommandData
        Public mstrConnand As String
    End Structure
#End Region
#Region "インスタンス"
    ''' <summary>
    ''' These instances are created when the module is first used and are shared by the whole
    ''' program, so a master object's fields, such as mudtSYSTM(0), keep the last values read. The
    ''' two forms are created here too, but the tests check that gFrm集計明細 has no window handle until
    ''' it is shown.
    ''' </summary>
    Public gobjCommDB As New clsCommDB              '共通ＤＢクラス
    Public gobjTenpo As New clsTenpo                '店舗マスター
    Public gobjBumon As New clsBumon                '部門マスター
    Public gobjTanto As New clsTanto                '担当者マスター
    Public gobjSystm As New clsSystm                'システムマスター
    Public gobjSyohn As New clsSyohn                '商品マスター
    Public gobjEigyo As New clsEigyo                '営業日マスター
    Public gobjSname As New clsSname                'その他名称マスター
    Public gobjTaxMF As New clsTaxMF                '税率マスター
    Public gobjKAKUDOUP As New clsKAKUDOUP          '価格更新
    Public gobj日付管理 As New cls日付管理          '日付管理
    Public gFrmMs_Get As New FrmMs_Get              'マスター検索
    Public gFrm集計明細 As New Frm集計明細          '集計明細画面
    Public gFrmプリント範囲 As New Frmプリント範囲  '範囲指定画面
#End Region
#Region "共通変数"
    ''' <summary>
    ''' The tests expect this ID at the start of error lines in the log and in SYOHN.PGMID of the
    ''' rows a run updates.
    ''' </summary>
    Public gstrPGMID As String = "H1246JS"
    Public gstrVER As String
    Public gstrName As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    ' 初期設定ファイル
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer
    ' マスター設定値
    Public gintIni移動反映 As Integer
    Public gintSORI_Type As Integer
    Public gintColorSelect As Integer
    Public gintSizeSelect As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gint処理タイプ As Integer
    Public gintChkFlag1 As Integer
    Public gintChkFlag2 As Integer
    ' ファンクションキーの色
    Public gcolB表示 As Color = Color.LightSkyBlue
    Public gcolF表示 As Color = Color.Black
    Public gcolB即印字 As Color = Color.LightGreen
    Public gcolF即印字 As Color = Color.Black
    Public gcolBＰＤＦ As Color = Color.Khaki
    Public gcolFＰＤＦ As Color = Color.Black
    Public gcolBＣＳＶ As Color = Color.Plum
    Public gcolFＣＳＶ As Color = Color.Black
    ' 画面定義
    Public gudt項目Data(28) As udt項目Data
    Public gudtチェックボックス項目Data(3) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    Public gudtCommandData(5) As udtCommandData
#End Region
#Region "共通サブルーチン"
    'ファンクションキー１つを表示可にして、ラベル・名称・色を設定し表示する
    Public Sub subFkey_Set(ByVal cntFP As cntFkeyPanel86.cntFkeyPanel, ByVal intKey As Integer, ByVal strName As String, ByVal colB As Color, ByVal colF As Color)
        ' Writes the five values at index intKey into the panel's arrays and only then calls
        ' cntsubFP_Disp(1), so the display picks up the new values. The label is built from the
        ' number, so intKey 12 gives "F12". intKey must lie within the panel's array bounds. This
        ' sub only turns a key on.
        With cntFP
            .mcntFPintF_FUNC(intKey) = True
            .mcntFPstrL_NAME(intKey) = "F" & intKey
            .mcntFPstrB_NAME(intKey) = strName
            .mcntFPcolBColor(intKey) = colB
            .mcntFPcolFColor(intKey) = colF
            .cntsubFP_Disp(1)
        End With
    End Sub
#End Region
#Region "実行処理用"
    ''' <summary>
    ''' Range entered on the screen for one run. The From and To pairs give both ends of the colour
    ''' and size ranges, and the tests log them as "カラー名称: ～zzzzzzzzzz".
    ''' </summary>
    Public gintMaker As Integer
    Public gstrHinbanF As String
    Public gstrColorF As String
    Public gstrColorT As String
    Public gstrSsizeF As String
    Public gstrSsizeT As String
    Public gintDate As Integer
    Public gintTime As Integer
    ''' <summary>
    ''' Created once with the module and shared by every run in the same process.
    ''' </summary>
    Public gdtbMain As New DataTable            '店舗・商品別　在庫
    Public gdtbMainC As New DataTable           '品番・サイズ・カラー別　在庫
    Public gdtbMainI As New DataTable           '商品コード
    ' 配列バインド用
    Public gintMax As Integer
    Public gintSeq() As Integer
    Public gstrHinban() As String
    Public gstrSsize() As String
    Public gstrColor() As String
    Public gintZaiko() As Integer
    Public gintTenpo() As Integer
    Public glngSyohn() As Long
    Public gintHkosu() As Integer
#End Region
End Module
