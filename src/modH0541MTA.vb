Option Strict Off
Option Explicit On

'******************************************************************************
'モジュール：modH0541MTA
'機能　　　：価格変更CSV作成の共通変数・構造体・クラス定義
'******************************************************************************
Public Module modH0541MTA

    ''' <summary>
    ''' Holds the program-wide state that the forms and classes share: one connection, command and
    ''' result table, and a single instance of each master and dialog class. It also holds the
    ''' function-key colours, start-up settings, extraction bounds and screen-definition arrays. All
    ''' members are Public module fields, so a value written by one caller is the value every other
    ''' caller sees until something reassigns it. The test host reassigns each object and ReDims
    ''' each array before every start. Array bounds here are upper indexes, so gudt項目Data(23) has 24
    ''' elements, and any ReDim elsewhere must keep these bounds.
    ''' </summary>
    Public Const gstrPGMID As String = "H0541MTA"

    '-------------------------------------------------------------------------------
    '   データベース
    '-------------------------------------------------------------------------------
    Public mcnnMate As New OracleConnection
    Public mcmdMate As New OracleCommand
    ''' <summary>
    ''' Holds the extracted rows. The tests call Fncデータ取得実行 and read its SYOHN column to see which
    ''' products matched, for example 1003 and 1005 for stores 2 to 3.
    ''' </summary>
    Public gdtbMain As New DataTable

    '-------------------------------------------------------------------------------
    '   クラス定義
    '-------------------------------------------------------------------------------
    Public gobjCommDB As New clsCommDB
    ''' <summary>
    ''' Single shared instance per master class; clsTAXMF needs its mcnnMate set to an open
    ''' connection before GetTaxInfo can query.
    ''' </summary>
    Public gobjTenpo As New clsTENPO
    Public gobjTanto As New clsTANTO
    Public gobjSystm As New clsSYSTM
    Public gobjSyohn As New clsSYOHN
    Public gobjTaxmf As New clsTAXMF
    Public gobjSNAME As New clsSNAME
    Public gobj日付管理 As New cls日付管理
    Public gFrmMs_Get As New FrmMs_Get
    ''' <summary>
    ''' Range dialog shown at start; the test host sends its closing F1 only while this field is not
    ''' Nothing.
    ''' </summary>
    Public gFrmプリント範囲 As New Frmプリント範囲

    '-------------------------------------------------------------------------------
    '   ファンクションキーの色
    '-------------------------------------------------------------------------------
    Public ReadOnly gcolB表示 As Color = Color.LightSkyBlue
    ''' <summary>
    ''' ReadOnly module fields are assigned once when the module initialises and stay fixed for the
    ''' run; each B field is a light colour paired with a black F field.
    ''' </summary>
    Public ReadOnly gcolF表示 As Color = Color.Black
    Public ReadOnly gcolB即印字 As Color = Color.LightGreen
    Public ReadOnly gcolF即印字 As Color = Color.Black
    Public ReadOnly gcolBＰＤＦ As Color = Color.Khaki
    Public ReadOnly gcolFＰＤＦ As Color = Color.Black
    Public ReadOnly gcolBＣＳＶ As Color = Color.PaleGreen
    Public ReadOnly gcolFＣＳＶ As Color = Color.Black

    '-------------------------------------------------------------------------------
    '   共通変数
    '-------------------------------------------------------------------------------
    Public gstrVER As String
    Public gstrAPL_PATH As String
    Public gHeaderTitle As String
    Public gstrPrinterNm As String
    ''' <summary>
    ''' Set from the first comma-separated value of the command text, so command '2,B' gives 2.
    ''' </summary>
    Public gint処理タイプ As Integer
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gintSyohnTenpoLock As Integer
    Public gintTANI As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer

    '初期設定
    Public gintIni会社 As Integer
    ''' <summary>
    ''' Loaded from INI\初期設定.xml at start. At exit the 担当者 and CSV_WRITE_PATHLast values are written
    ''' back, the 担当者 as five digits such as 00042.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    ''' <summary>
    ''' After a successful CSV save, the tests find the chosen file's folder here.
    ''' </summary>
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
    ''' <summary>
    ''' The tests replace the shipped 99999 with 2 to fix the 店舗 range at 2–2 and disable its input.
    ''' </summary>
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer

    '抽出範囲
    Public gintTenpoS As Integer
    Public gintTenpoE As Integer
    Public gintBunriS As Integer
    Public gintBunriE As Integer
    Public gintBumonS As Integer
    Public gintBumonE As Integer
    Public gintDateS As Integer
    Public gintDateE As Integer
    Public gintTaxRate1 As Integer
    Public gintTaxRate2 As Integer

    '-------------------------------------------------------------------------------
    '   画面定義
    '-------------------------------------------------------------------------------
    Public gudt項目Data(23) As udt項目Data
    ''' <summary>
    ''' Screen-item definitions read from the definition file; element 6 is the 部門 item, whose
    ''' trimmed mstrMemo1 is the message shown for bad 部門 input.
    ''' </summary>
    Public gudtチェックボックス項目Data(2) As udtボックス項目Data
    Public gudtラジオボックス項目Data(3) As udtボックス項目Data
    ''' <summary>
    ''' Element 2 holds header set B. Its comma list starts with a placeholder 'Dummy', so for
    ''' 'Dummy,店舗,部門,…' mstrHeaderNm1 is 店舗, and these names head the CSV columns.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As udt帳票ヘッダー項目Data
    ''' <summary>
    ''' Command text split at commas: '2,B' sets gint処理タイプ to 2 and puts 'B' in element 2, the
    ''' value's position in the list.
    ''' </summary>
    Public gudtCommandData(5) As udtCommandData

    Public Structure udt項目Data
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
        Public mlngInitFrom As Long
        Public mlngInitTo As Long
        Public mstrInitFrom As String
        Public mstrInitTo As String
        Public mintNnsMaxByte As Integer
        Public mintCopyFlag As Integer
        Public mstrMemo1 As String
        Public mstrMemo2 As String
    End Structure

    'チェックボックス・ラジオボックスのグループ定義
    Public Structure udtボックス項目Data
        ''' <summary>
        ''' A group frame followed by up to eight numbered boxes, each with its own flag, position,
        ''' caption and initial checked state.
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
        Public mblnchkNm1_Chk As Boolean
        Public mblnchkNm2Flag As Boolean
        Public mintchkNm2_X As Integer
        Public mintchkNm2_Y As Integer
        Public mstrchkNm2 As String
        Public mblnchkNm2_Chk As Boolean
        Public mblnchkNm3Flag As Boolean
        Public mintchkNm3_X As Integer
        Public mintchkNm3_Y As Integer
        Public mstrchkNm3 As String
        Public mblnchkNm3_Chk As Boolean
        Public mblnchkNm4Flag As Boolean
        Public mintchkNm4_X As Integer
        Public mintchkNm4_Y As Integer
        Public mstrchkNm4 As String
        Public mblnchkNm4_Chk As Boolean
        Public mblnchkNm5Flag As Boolean
        Public mintchkNm5_X As Integer
        Public mintchkNm5_Y As Integer
        Public mstrchkNm5 As String
        Public mblnchkNm5_Chk As Boolean
        Public mblnchkNm6Flag As Boolean
        Public mintchkNm6_X As Integer
        Public mintchkNm6_Y As Integer
        Public mstrchkNm6 As String
        Public mblnchkNm6_Chk As Boolean
        Public mblnchkNm7Flag As Boolean
        Public mintchkNm7_X As Integer
        Public mintchkNm7_Y As Integer
        Public mstrchkNm7 As String
        Public mblnchkNm7_Chk As Boolean
        Public mblnchkNm8Flag As Boolean
        Public mintchkNm8_X As Integer
        Public mintchkNm8_Y As Integer
        Public mstrchkNm8 As String
        Public mblnchkNm8_Chk As Boolean
    End Structure

    ''' <summary>
    ''' Holds up to thirty column names; the CSV header row written from set B uses sixteen of them.
    ''' </summary>
    Public Structure udt帳票ヘッダー項目Data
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

    Public Structure udtCommandData
        Public mstrCommand As String
    End Structure

End Module
