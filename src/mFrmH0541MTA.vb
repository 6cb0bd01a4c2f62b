' Acts as a hidden host for a range-entry form that exports product price data as CSV. Load starts
' the common services, opens or reuses the Oracle connection and hands it to the global helper
' objects, copies the initial settings into globals, and parses the screen-definition XML into the
' global item, checkbox, radio and header arrays. Shown wires the range form's events back to
' handlers here, sets up its header and function keys, and blocks in ShowDialog. When F8 is
' pressed, Fncデータ取得実行 fills gdtbMain from the product and department tables and subＣＳＶ書出処理 writes
' it out. Load must complete before Shown, because Shown copies the arrays that Load fills.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Oracle.DataAccess.Client
Imports GrapeCity.ActiveReports

Public Class mFrmH0541MTA
    ''' <summary>
    ''' True only when Load opened the connection through gobjCommDB itself. FormClosed closes the
    ''' connection only in that case, so a connection that was already open when the form loaded is
    ''' left open.
    ''' </summary>
    Private mblnDBOpen As Boolean
    ''' <summary>
    ''' This relative path is appended to either the system directory or the application path in
    ''' subXml_画面定義_Read, and Shown also passes it to the range form.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H0541MTA_価格変更CSV作成.xml"
    ''' <summary>
    ''' The resolved full path of the definition file. subXML_NoFile writes its default definition
    ''' to this path.
    ''' </summary>
    Friend mstrXml画面定義_File As String
    '******************************************************************************
    Dim Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the deserialized definition. Each field is one comma-separated record that the 変換処理
    ''' methods split by position.
    ''' </summary>
    Public mXml画面定義 As XmlData = New XmlData
    '画面定義ファイルの読み書きに使用
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlData))
    ''' <summary>
    ''' Set to the row count of gdtbMain after each query. A count of zero makes Fncデータ取得実行 report
    ''' no data and return False.
    ''' </summary>
    Private mdecRec_Cnt As Decimal = 0          'レコードカウント
    Private mdecRec_Cnt_M As Decimal = 0          'レコードカウント
    Private mdecRec_Cnt_T As Decimal = 0        'レコードカウント
    '******************************************************************************
    Private mTxtBox As NnsTextBox.NnsTextBox
    Private mintTag As Integer
    ''' <summary>
    ''' Holds the raw command-line argument string. subXml_to_項目Data splits it on commas into
    ''' gudtCommandData(1) to (5).
    ''' </summary>
    Private mstrCommand As String
    Private mintBakGot_e As Integer
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False

    '*******************************************************************************
    Private Sub mFrmH0541MTA_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' The operator code is saved zero-padded to five digits (42 becomes "00042"), together
        ' with the level and the last CSV folder. The CSV folder is updated only after a
        ' successful export. These values are placed in Xml初期設定 before psb共通終了 is called.
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast

        gobjCommDB.psb共通終了()                                    'common処理終了()

        ' Only a connection that Load opened itself is closed here.
        If mblnDBOpen Then
            gobjCommDB.mcnnMate.Close()                          '１１．終了処理()
        End If

        '-------------------------------------------------------------------------------
        '   クラス定義
        '-------------------------------------------------------------------------------
        gobjCommDB = Nothing
        ' Once the globals below are set to Nothing, any range-form handler that still fires must
        ' not use them. gFrmプリント範囲_Lost checks for Nothing for this reason.
        gobjTenpo = Nothing                         'clsTENPOｸﾗｽ定義

        gobjTanto = Nothing                         'clsTANTOｸﾗｽ定義

        gobjSystm = Nothing                         'clsSYSTMｸﾗｽ定義
        gobjSyohn = Nothing                         'clsSYOHNｸﾗｽ定義
        gobjTaxmf = Nothing

        '---------------------------------------------------------------------------
        '   Formクラス定義
        '---------------------------------------------------------------------------
        gFrmMs_Get = Nothing
        gFrmプリント範囲 = Nothing
        gobjSNAME = Nothing

    End Sub

    ''' <summary>
    ''' Startup runs in a fixed order: common start, database connection, sharing that connection
    ''' with the helper objects, copying settings into globals, two SNAME lookups, reading the
    ''' screen definition, reading the system master, and building the gdtbMain schema. If common
    ''' start or the database open fails, End stops the program at once.
    ''' </summary>
    Private Sub mFrmH0541MTA_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The version string is shown later in slot 2 of the range form's header.
        gstrVER = " Ver " & Me.ProductVersion
        ''パス保存
        gstrAPL_PATH = Application.StartupPath

        ''メッセージクラスにパスを渡す
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ''共通開始
        If gobjCommDB.pfc共通開始(Nothing) = False Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。")     'プログラムを強制終了します。
            End                                                                 'プログラムを終了します。
        End If

        '-------------------------------------------------------------------------------
        '   データベースOPEN
        '-------------------------------------------------------------------------------
        If mcnnMate.State = ConnectionState.Closed Then
            ' If the shared mcnnMate is closed, gobjCommDB opens a connection and this form adopts
            ' it, so FormClosed will close it later.
            If gobjCommDB.pfcDBOpen = False Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。")     'プログラムを強制終了します。
                End                                                                 'プログラムを終了します。
            End If
            mcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            ' If the connection is already open, gobjCommDB is pointed at it instead. mblnDBOpen
            ' stays False, so FormClosed does not close a connection this form does not own.
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If

        '-------------------------------------------------------------------------------
        '   クラス定義
        '-------------------------------------------------------------------------------
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate                    'clsTENPOｸﾗｽ定義
        ' Every helper object and both forms get the same connection and the same common object,
        ' so all of their queries run on the one connection chosen above.
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate                    'clsTANTOｸﾗｽ定義
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate                    'clsSYSTMｸﾗｽ定義
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate                    'clsSYOHNｸﾗｽ定義
        gobjTaxmf.mcnnMate = gobjCommDB.mcnnMate                    'clsTAXMFｸﾗｽ定義

        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate                   'Ms_Get

        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate             'Frmプリント範囲

        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate                    'SNAMEｸﾗｽ

        gobjTenpo.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjTaxmf.mobjcommDB = gobjCommDB

        gFrmプリント範囲.gobjCommDB = gobjCommDB                    'Frmプリント範囲

        gobjSNAME.mobjcommDB = gobjCommDB

        ' pfcGetSysdate fills the start date and time from gobjCommDB. Later in this method both
        ' values are replaced by the local clock.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        '-------------------------------------------------------------------------
        '   初期設定読込み
        '-------------------------------------------------------------------------
        '初期設定のセット
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        ' Every value used later by this form comes from these globals, including the CSV folder
        ' choice, the 処理店舗 focus rule and the week start.
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintIni複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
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
        ' The store lock defaults to 0. If the SNAME lookup for main 999 and sub 40 succeeds, its
        ' VALUE1 replaces it. Any nonzero lock later forces the store range to 0..0 in Fncデータ取得実行.
        gintSyohnTenpoLock = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get = True Then
                gintSyohnTenpoLock = CInt(.mudtSNAME(0).mdecVALUE1)
            Else
            End If
        End With
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock

        ' The same lookup with sub 79 sets gintTANI. It stays 0 when the lookup fails.
        gintTANI = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 79
            If .fncその他名_get = True Then
                gintTANI = CInt(.mudtSNAME(0).mdecVALUE1)
            Else
            End If
        End With

        ' The command line must be read before subXml_画面定義_Read, because the split into
        ' gudtCommandData happens inside that call chain.
        mstrCommand = Command()

        'チェックボックス定義
        subXml_画面定義_Read()
        ' システムマスターのＲｅａｄ
        gobjSystm.subシステム_Clear_All()

        ' The system master is read for the configured company. Its HAJIME and SIME values,
        ' together with the week-start setting, configure the date manager.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        gobjSystm.fncシステム_get()

        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME

        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日

        ' These local-clock values replace the ones taken from pfcGetSysdate earlier. Date is
        ' yyyyMMdd and time is HHmmss.
        gintSTART_Date = Format(Now, "yyyyMMdd")
        gintSTART_Time = Format(Now, "HHmmss")


        ' Builds the columns and the TENPO+SYOHN primary key of gdtbMain, which the query and the
        ' CSV writer rely on.
        Call subMainDataTable_Set()

    End Sub

    ''' <summary>
    ''' Runs after Load has filled the global arrays. It hooks the range form's events to the
    ''' handlers in this class, hands the arrays over, builds the header and function-key panel,
    ''' applies the command-line mode, and then shows the range form modally. All user work happens
    ''' inside that dialog, and this host closes when it returns.
    ''' </summary>
    Private Sub FrmH0541MTA_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        With gFrmプリント範囲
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
            .mstr画面定義_File = mstr画面定義_File

            ' Each ReDim is immediately replaced by the assignment that follows. Arrays are
            ' assigned by reference, so the range form and this class share the same global
            ' arrays.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data


            ' The header title is item 0's Memo1 with trailing whitespace trimmed, ideographic
            ' spaces included. With the default definition this is 価格変更CSV作成. The CSV title and
            ' file name also use this value.
            gHeaderTitle = gudt項目Data(0).mstrMemo1.TrimEnd()

            .CntHP.mcntHP_Init()                       'ヘッダー情報
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            ' The "####0" format prints at least one digit, so store 0 shows as "0" and store 12
            ' as "12".
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")


            ' The printer name from the definition fills header slot 11 only when it is not blank.
            If Len(mXml画面定義.Xmlプリンター.Trim) > 0 Then
                .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            End If
            .CntHP.mcntHP_Disp()

            .CntFP.mcntFP_Init()                       'フォームコントロール情報
            ' Each function-key entry is indexed by key number and has an enable flag, a label, a
            ' caption and two colours. Entries 13 and 17 carry the labels "F1 " and "F5 " with a
            ' trailing space.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(1) = True
            .CntFP.mcntFPstrL_NAME(1) = "F1"
            .CntFP.mcntFPstrB_NAME(1) = "終了"
            .CntFP.mcntFPcolBColor(1) = Color.LightCoral
            .CntFP.mcntFPcolFColor(1) = Color.Black
            .CntFP.mcntFPintF_FUNC(3) = False
            .CntFP.mcntFPstrL_NAME(3) = "F3"
            .CntFP.mcntFPstrB_NAME(3) = "中止"
            .CntFP.mcntFPcolBColor(3) = Color.LightPink
            .CntFP.mcntFPcolFColor(3) = Color.Red
            .CntFP.mcntFPintF_FUNC(5) = True
            .CntFP.mcntFPstrL_NAME(5) = "F5"
            .CntFP.mcntFPstrB_NAME(5) = "表示"
            .CntFP.mcntFPcolBColor(5) = gcolB表示
            .CntFP.mcntFPcolFColor(5) = gcolF表示
            .CntFP.mcntFPintF_FUNC(6) = True
            .CntFP.mcntFPstrL_NAME(6) = "F6"
            .CntFP.mcntFPstrB_NAME(6) = "即印字"
            .CntFP.mcntFPcolBColor(6) = gcolB即印字
            .CntFP.mcntFPcolFColor(6) = gcolF即印字
            .CntFP.mcntFPintF_FUNC(7) = True
            .CntFP.mcntFPstrL_NAME(7) = "F7"
            .CntFP.mcntFPstrB_NAME(7) = "ＰＤＦ"
            .CntFP.mcntFPcolBColor(7) = gcolBＰＤＦ
            .CntFP.mcntFPcolFColor(7) = gcolFＰＤＦ
            .CntFP.mcntFPintF_FUNC(8) = True
            .CntFP.mcntFPstrL_NAME(8) = "F8"
            .CntFP.mcntFPstrB_NAME(8) = "ＣＳＶ"
            .CntFP.mcntFPcolBColor(8) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(8) = gcolFＣＳＶ
            .CntFP.mcntFPintF_FUNC(9) = False
            .CntFP.mcntFPstrL_NAME(9) = "F9"
            .CntFP.mcntFPstrB_NAME(9) = "再分析"
            .CntFP.mcntFPcolBColor(9) = gcolBＣＳＶ
            .CntFP.mcntFPcolFColor(9) = gcolFＣＳＶ
            .CntFP.mcntFPintF_FUNC(12) = False
            .CntFP.mcntFPstrL_NAME(12) = "F12"
            .CntFP.mcntFPstrB_NAME(12) = "実行"
            .CntFP.mcntFPcolBColor(12) = Color.White
            .CntFP.mcntFPcolFColor(12) = Color.Black
            .CntFP.mcntFPintF_FUNC(13) = False
            .CntFP.mcntFPstrL_NAME(13) = "F1 "
            .CntFP.mcntFPstrB_NAME(13) = "担当者"
            .CntFP.mcntFPcolBColor(13) = Color.LightGray
            .CntFP.mcntFPcolFColor(13) = Color.Black
            .CntFP.mcntFPintF_FUNC(17) = False
            .CntFP.mcntFPstrL_NAME(17) = "F5 "
            .CntFP.mcntFPstrB_NAME(17) = "設定"
            .CntFP.mcntFPcolBColor(17) = Color.LightGray
            .CntFP.mcntFPcolFColor(17) = Color.Black

            Dim intCnt As Integer
            ' The enable flags for keys 1 to 24 are copied into Fkey before the panel is drawn.
            ' Fkey is overwritten again further below.
            For intCnt = 1 To 24
                .Fkey(intCnt) = .CntFP.mcntFPintF_FUNC(intCnt)
            Next
            .CntFP.cntsubFP_Disp(1)

            .mblnChk_Cancel = False

            ' The operator is redisplayed zero-padded to five digits, replacing the "####0" form
            ' set above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()

            ' These assignments set the final key state, overriding the flags from the table
            ' above. Only 1 (end), 3 (stop), 8 (CSV), 13 and 17 (settings) are enabled, while
            ' display, print, PDF and execute are off.
            .Fkey(1) = True       '終了
            .Fkey(3) = True          '中止
            .Fkey(5) = False          '表示
            .Fkey(6) = False          '即印字
            .Fkey(7) = False      'PDF
            .Fkey(8) = True       'CSV
            .Fkey(12) = False      '実行
            .Fkey(13) = True       '担当者
            .Fkey(17) = True      '設定

            .subFkey_Function()     '■共通

            ' gint処理タイプ is set from the command line before the dialog opens.
            Call subCommand_処理()   'バッチ実行

            ' ShowDialog blocks until the range form closes. Meanwhile, key presses come back
            ' through gFrmプリント範囲_Out.
            .ShowDialog()
            ' Mono does not close a disabled form, so the host is enabled before it closes.
            Enabled = True
            Close()
        End With
    End Sub
    ''' <summary>
    ''' The first command-line element selects the processing type. An empty element gives 0.
    ''' Otherwise Val parses the leading number, so "3" gives 3, "2x" gives 2 and "abc" gives 0.
    ''' </summary>
    Private Sub subCommand_処理()

        If gudtCommandData(1).mstrCommand = "" Then
            '初期表示
            gint処理タイプ = 0
        Else
            gint処理タイプ = Val(gudtCommandData(1).mstrCommand)
        End If

    End Sub

    '******************************************************************************
    'クラス　：mFrmH0541MTA
    '機能　　：画面定義ファイルの読込処理を行う
    '******************************************************************************
    Private Sub subXml_画面定義_Read()

        ' When gintSYS_TYPE is 1, the file in the system directory is used if it exists, and the
        ' application path is the fallback. For any other type, only the application path is used.
        Dim reader As System.IO.StreamReader
        Dim mXmlSet As XmlData


        With gobjCommDB
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                If System.IO.File.Exists(mstrXml画面定義_File) Then
                Else
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With


        ' Deserializing and parsing both run inside the Try. A malformed file, or a record with
        ' too few or non-numeric fields, shows message 90 and closes the form.
        If System.IO.File.Exists(mstrXml画面定義_File) Then
            reader = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            Try
                mXml画面定義 = CType(serializer.Deserialize(reader), XmlData)

                reader.Close()

                Call subXml_to_項目Data()

            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then
                        MsgBox(.mstrMsg_1)
                    End If
                End With
                reader.Close()
                Close()
            End Try
        Else
            '設定ファイルがなかった時の処理

            '設定ファイルがないため作成
            Call subXML_NoFile()
            '項目に設定データを反映
            Call subXml_to_項目Data()

        End If
    End Sub
    ''' <summary>
    ''' Writes the built-in default definition to mstrXml画面定義_File; it runs only when the definition
    ''' file is not found. In each item record, element 0 is "Dummy" and is skipped by the parsers,
    ''' and the remaining elements follow the order given in Xml名称. The trailing comma adds one
    ''' empty element.
    ''' </summary>
    Private Sub subXML_NoFile()
        '■タイトル関連の設定
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"

        ' In the defaults, Flag 0001 enables only the title, 店舗, 分類, 部門 and 年月日. These four fields
        ' are exactly the ones Fncデータ取得実行 turns into WHERE conditions.
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,価格変更CSV作成　　                                        ,                  ,"
        ' For the store record, InitFrom is 1, InitTo is 99999 and the maximum width is 5 bytes.
        mXml画面定義.Xml店舗 = "Dummy," & "店舗コード*:   " & "," & "0001,003,0220,0110,0001,0001,0003,00001,0000,店舗                  ,000000001,0000000000001,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,登録日付*:     ,0000,001,0220,0260,0000,0000,0900,00000,0002,日付                  ,000000001,0000000000000,0000088888888,0000000010,00000000,登録日付を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy," & "分類*:         " & "," & "0001,005,0220,0160,0002,0001,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:      　 ,0001,006,0220,0210,0003,0001,0005,00001,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0300,0000,0000,0008,00001,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,メーカー*: ,0000,008,0220,0350,0000,0000,0009,00001,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00001,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,得意先*:     ,0000,012,0220,0554,0000,0000,0022,00001,0000,得意先　              ,000000001,0000000000000,0000000999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0234,0000,0000,0014,00001,0000,担当者　　            ,000000001,0000000000000,0000000099999,0000000005,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00001,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,ランク設定 :   ,0000,019,0220,0480,0000,0000,0999,00001,0001,　　                  ,000000001,0000000000070,0000000000090,0000000002,00000000,ＡＢランクの累積構成比を設定してください。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,棚番号 :   ,0000,015,0220,0400,0000,0000,0999,00001,0000,棚番号　　            ,000000001,0000000000000,0000099999999,0000000008,00000000,棚番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"
        mXml画面定義.Xmlレジ = "Dummy,レジ番号 :     ,0000,020,0220,0430,0000,0000,0999,00001,0000,レジ番号　            ,000000001,0000000000000,0000000009999,0000000004,00000001,レジ番号を設定してください。　０－９９９９  　　      　　 ,                  ,"
        ' 品番 is the only record with text bounds: a blank InitFrom and a run of z characters as
        ' InitTo. Slot 16 keeps these as strings, because CLng would fail on them.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00001,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,カラー*: 　　,0000,021,0220,0436,0000,0000,1308,00001,0000,カラー　　            ,000000001,0000000000000,0000000000999,0000000003,00000001,カラー番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,サイズ*: 　　,0000,021,0220,0486,0000,0000,1306,00001,0000,サイズ                ,000000001,0000000000000,0000000000099,0000000003,00000001,サイズ番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,シーズン*: 　　,0000,021,0220,0160,0000,0000,1303,00001,0000,シーズン              ,000000001,0000000000000,0000000000009,0000000001,00000001,シーズン番号を設定してください。　　　　　　　　　　　　   ,                  ,"


        ' Slot 20 enables the 年月日 range, which filters on A.SETDATE.
        mXml画面定義.Xml年月日 = "Dummy,  登録日付*: ,0001,001,0220,0260,0004,0001,0900,00001,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,仕入対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"

        ' A checkbox record holds: Dummy, group flag, group caption, X, Y, width, height. Eight
        ' groups of four follow, each being flag, X, Y and caption, so the record splits into at
        ' least 39 elements.
        mXml画面定義.Xmlチェック1 = "Dummy,0,対象商品　　,220,500,590,062,1,152,024,実デーダー,1,388,024,商品マスター,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"

        ' The radio records use the same 39-element layout as the checkbox records. Leading spaces
        ' before Dummy are harmless, because element 0 is never read.
        mXml画面定義.Xmlラジオ1 = "  Dummy,0,対象商品　　,220,500,590,062,1,152,024,実ﾃﾞｰﾀｰ,1,388,024,商品ﾏｽﾀｰ,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"

        ' sub帳票ヘッダー項目定義変換処理 reads elements 1 to 30, so each header record must split into at least
        ' 31 elements.
        mXml画面定義.Xml帳票ヘッダーA = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        ' Record B holds the 16 CSV column titles, in the same order as the fields
        ' fncCSV_Write_Item writes.
        mXml画面定義.Xml帳票ヘッダーB = "Dummy,店舗,部門,部門名称,商品,商品名称,コード,開始日,売上税区分,原価(抜き),原価(込み),税１売価(抜き),税１売価(込み),税１率,税２売価(抜き),税２売価(込み),税２率,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"

        ' An empty printer name leaves header slot 11 untouched in Shown.
        mXml画面定義.Xmlプリンター = ""

        ' The second argument False makes StreamWriter overwrite any existing file. It writes with
        ' the same Shift_JIS encoding used for reading.
        Dim sw As New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)

        serializer.Serialize(sw, mXml画面定義)
        sw.Close()

    End Sub
    ''' <summary>
    ''' Turns each definition record into its global slot. Items go to gudt項目Data 0 to 23,
    ''' checkboxes to 1 and 2, radios to 1 to 3, and report headers to 1 to 4. It then stores the
    ''' printer name and splits the command line. Slot numbers are fixed by position: Fncデータ取得実行
    ''' reads slots 1, 5, 6 and 20, and Shown reads slot 0.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        '■タイトル
        gudt項目Data(0).mintHome = 14               'ホームセット


        Dim strData() As String
        ' Splitting on commas puts "Dummy" at element 0, so the real fields start at element 1.
        strData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strData, 0)

        strData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strData, 1)

        strData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strData, 4)
        strData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strData, 5)
        strData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strData, 6)
        strData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strData, 7)
        strData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strData, 8)
        strData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strData, 9)
        strData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strData, 10)
        strData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strData, 11)
        strData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strData, 12)
        strData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strData, 13)
        strData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strData, 14)
        strData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strData, 15)
        strData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strData, 16)
        strData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strData, 17)
        strData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strData, 18)
        strData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strData, 19)

        strData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strData, 20)
        strData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strData, 21)
        strData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strData, 22)
        strData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strData, 23)


        strData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strData, 2)


        strData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strData, 3)


        strData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 1)
        strData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 2)
        strData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 3)
        strData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strData, 4)

        ' The printer name from the definition is also kept in a global.
        gstrPrinterNm = mXml画面定義.Xmlプリンター

        ' For example, "2,ABC" sets gudtCommandData(1) to "2" and (2) to "ABC". An empty command
        ' line splits into one empty element, which leaves (1) empty, so subCommand_処理 picks type
        ' 0.
        strData = Split(mstrCommand, ",")
        Call subＣｏｍｍａｎｄ項目定義変換処理(strData)
    End Sub

    ''' <summary>
    ''' Fills checkbox group intI from a 39-element record. Each flag is converted with CBool, so
    ''' "0" is False and any other number is True. A flag of exactly 2 also marks that box as
    ''' initially checked. Several boxes in one group may be checked, because every flag is tested
    ''' separately.
    ''' </summary>
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = CBool(strData(31))
            .mintchkNm7_X = CInt(strData(32))
            .mintchkNm7_Y = CInt(strData(33))
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = CBool(strData(35))
            .mintchkNm8_X = CInt(strData(36))
            .mintchkNm8_Y = CInt(strData(37))
            .mstrchkNm8 = strData(38).Trim
            ' Only the value 2 sets the checked state. The state is set to True here and never
            ' reset, so a 0 or 1 flag leaves the existing value as it was.
            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            End If
            If CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            End If
            If CInt(strData(15)) = 2 Then
                .mblnchkNm3_Chk = True
            End If
            If CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            End If
            If CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            End If
            If CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            End If
            If CInt(strData(31)) = 2 Then
                .mblnchkNm7_Chk = True
            End If
            If CInt(strData(35)) = 2 Then
                .mblnchkNm8_Chk = True
            End If

        End With

    End Sub

    ''' <summary>
    ''' Uses the same layout and CBool conversion as the checkbox parser, but the initial selection
    ''' comes from an ElseIf chain. Only the first item with flag 2 is marked, so flags of 1, 2, 2
    ''' select item 2 alone.
    ''' </summary>
    Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))

            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = strData(10).Trim

            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = strData(14).Trim

            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = strData(18).Trim

            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = strData(22).Trim

            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = strData(26).Trim

            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = strData(30).Trim

            .mblnchkNm7Flag = CBool(strData(31))
            .mintchkNm7_X = CInt(strData(32))
            .mintchkNm7_Y = CInt(strData(33))
            .mstrchkNm7 = strData(34).Trim

            .mblnchkNm8Flag = CBool(strData(35))
            .mintchkNm8_X = CInt(strData(36))
            .mintchkNm8_Y = CInt(strData(37))
            .mstrchkNm8 = strData(38).Trim
            If CInt(strData(7)) = 2 Then
                .mblnchkNm1_Chk = True
            ElseIf CInt(strData(11)) = 2 Then
                .mblnchkNm2_Chk = True
            ElseIf CInt(strData(15)) = 2 Then
                .mblnchkNm3_Chk = True
            ElseIf CInt(strData(19)) = 2 Then
                .mblnchkNm4_Chk = True
            ElseIf CInt(strData(23)) = 2 Then
                .mblnchkNm5_Chk = True
            ElseIf CInt(strData(27)) = 2 Then
                .mblnchkNm6_Chk = True
            ElseIf CInt(strData(31)) = 2 Then
                .mblnchkNm7_Chk = True
            ElseIf CInt(strData(35)) = 2 Then
                .mblnchkNm8_Chk = True
            End If

        End With

    End Sub
    ''' <summary>
    ''' Maps one item record onto gudt項目Data(intI) by position. Numeric fields pass through CInt or
    ''' CLng, so "0001" becomes 1 and "0000000099999" becomes 99999, and a non-numeric field throws.
    ''' Name, note text and both memos are kept untrimmed.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)

        With gudt項目Data(intI)
            .mstrName = strData(1)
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
            ' ToTxtFlag is read only when the item is enabled. A disabled item always gets 0.
            If .mintFlag = 1 Then
                .mintToTxtFlag = CInt(strData(12))
            Else
                .mintToTxtFlag = 0
            End If

            ' Slot 16 keeps its bounds as strings, with the upper bound trimmed. Every other slot
            ' converts both bounds with CLng into the numeric fields.
            If intI = 16 Then
                .mstrInitFrom = strData(13)
                .mstrInitTo = strData(14).Trim()
            Else
                .mlngInitFrom = CLng(strData(13))
                .mlngInitTo = CLng(strData(14))
            End If
            .mintNnsMaxByte = CInt(strData(15))
            .mintCopyFlag = CInt(strData(16))
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub

    ''' <summary>
    ''' Copies at most the first five command-line elements into gudtCommandData(1) to (5). Extra
    ''' elements are ignored, and slots past the last element keep their previous values.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim intI As Integer
        For intI = 0 To strData.GetUpperBound(0)
            Select Case intI
                Case 0
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Copies elements 1 to 30 of a header record into HeaderNm1 to HeaderNm30 without trimming.
    ''' Empty elements become empty titles.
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

    ''' <summary>
    ''' Runs strSQL on the shared command and connection and loads the result into dtbTable. It
    ''' returns True on success. On any exception it logs the SQL through psbログ出力ERR and returns
    ''' False.
    ''' </summary>
    Public Function fncSQL_DataTable_EXEC(ByVal strSQL As String, ByRef dtbTable As DataTable) As Boolean

        Dim rdrMain As OracleDataReader

        fncSQL_DataTable_EXEC = True

        Try
            With mcmdMate
                .CommandText = strSQL
                .Connection = mcnnMate

            End With
            rdrMain = mcmdMate.ExecuteReader()
            ' The table is cleared only after ExecuteReader succeeds. If the query fails, the
            ' previous contents are kept.
            dtbTable.Clear()

            ' Load fills the existing columns by name. Because gdtbMain has a TENPO+SYOHN primary
            ' key, a repeated key in the result overwrites the earlier row instead of adding a
            ' second one.
            dtbTable.Load(rdrMain, LoadOption.OverwriteChanges)

        Catch ex As Exception
            ''データベースログ出力
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            Return False
        End Try

    End Function

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)
        Select Case e
        End Select
    End Sub

    ''' <summary>
    ''' Runs when the range form is shown. It restores the header title and puts the cursor in the
    ''' store From box.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()

        With gFrmプリント範囲
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()
            .txt店舗From.Focus()
        End With
    End Sub
    ''' <summary>
    ''' Chooses the first input box. Only when 処理店舗 is 99999 and the store item (slot 1) is enabled
    ''' does the store From box get focus, with its text selected. With 99999 and the store item
    ''' disabled, focus goes to 年月日From. Any other 処理店舗 value goes to 日付From.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲

            '店舗入力へフォーカスセット
            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(1).mintFlag = 1 Then
                    .txt店舗From.Focus()
                    .txt店舗From.SelectAll()    '店舗ｺｰﾄﾞ入力ボックスの文字列全てを選択
                Else
                    .txt年月日From.Focus()
                End If
            Else
                .txt日付From.Focus()
            End If
        End With
    End Sub
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e
            End Select
        End With

    End Sub
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        ' FormClosed sets gFrmプリント範囲 to Nothing, so a late lost-focus event must stop here.
        If gFrmプリント範囲 Is Nothing Then Exit Sub

        With gFrmプリント範囲
            If .mblnChk_Cancel = True Then
                '取消ボタン押されたら何もせず終了
            Else

                Select Case e

                End Select
            End If

            ' The cancel flag is cleared after every lost-focus event, so one cancel press
            ' suppresses only the next check.
            .mblnChk_Cancel = False
        End With
    End Sub
    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Select Case e
            Case 1
            Case 2
            Case 3
            Case 4
            Case 5
        End Select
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

    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)

    End Sub
    ''' <summary>
    ''' Sets up the save dialog through gobjCommDB and runs it. The dialog title is the header title
    ''' with half- and full-width spaces removed, followed by ＣＳＶ書出し. The default folder is the last
    ''' used one when gintIniCSV_WRITE_Last is 1, and the configured CSV folder otherwise. The file
    ''' name is the title plus "_" plus the program ID, with .csv appended.
    ''' </summary>
    Private Sub subＣＳＶ書出処理()

        Dim intStatus As Integer

        With gobjCommDB
            If .FncGET_MSG(26, 26) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '書き込み中……
            End If
        End With
        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＣＳＶ書出し"
        If gintIniCSV_WRITE_Last = 1 Then
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATHLast
        Else
            gobjCommDB.mstrCSV_Write_Path = gstrIniCSV_WRITE_PATH                                                       'コモンダイアログ　初期表示バス
        End If
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".csv"    'コモンダイアログ　初期表示ファイル名
        gobjCommDB.mstrCSV_Write_Filter = "CSVファイル(*.csv)|*.CSV"                                                    'コモンダイアログ　書出ファイルフィルター
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".CSV"                                                                'コモンダイアログ　書出ファイルフィルターチェク

        ' pfcCSV_Write_Main leaves its result in mintCSV_Write_Status. Status 0 continues the
        ' export, 1 shows message 21, 2 shows message 22, and any other value shows the cancel
        ' message 20.
        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0
                With gobjCommDB
                    If .FncGET_MSG(26, 26) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '書き込み中……
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                ' The heading lines are written first and the data rows second. Each step runs
                ' only if the one before it succeeded.
                If fncCSV_Write_Head() = True Then
                    If fncCSV_Write_Item() = True Then

                        With gobjCommDB
                            If .FncGET_MSG(27, 27) Then
                                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                            End If
                        End With
                        gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                        ' The chosen folder is remembered only after every row has been written.
                        ' FormClosed saves it for the next run.
                        gstrIniCSV_WRITE_PATHLast = gobjCommDB.mstrCSV_Write_Path
                    End If
                End If

            Case 1
                With gobjCommDB
                    If .FncGET_MSG(21, 21) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  'ファイル名が入力されていません
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case 2
                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1   'ファイル名が正しくありません
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With

            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '書込処理をキャンセルしました。
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select

    End Sub

    ''' <summary>
    ''' Writes the first CSV line, which is the space-stripped title followed by the program ID in
    ''' parentheses, and then the column-title line. Only this first call passes False as the second
    ''' argument of pfcCSV_Write_Item; every later line passes True. A failed write shows message 20
    ''' and returns False.
    ''' </summary>
    Private Function fncCSV_Write_Head() As Boolean
        Dim strCSV_Out As String
        strCSV_Out = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "(" & gstrPGMID & ")"
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, False, strCSV_Out) = True Then
            If fncCSV_Write_Title() = True Then
                Return True
            Else
                Return False
            End If
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)  '書込処理をキャンセルしました。
                End If
            End With
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds the column-title line from header record B (index 2). Each of the 16 titles is
    ''' followed by a comma, so the line ends with a trailing comma, just like the data rows.
    ''' </summary>
    Private Function fncCSV_Write_Title() As Boolean

        Dim strCSV_Out As String
        strCSV_Out = ""
        With gudt帳票ヘッダー項目Data(2)
            strCSV_Out = strCSV_Out & .mstrHeaderNm1 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm2 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm3 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm4 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm5 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm6 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm7 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm8 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm9 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm10 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm11 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm12 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm13 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm14 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm15 & ","
            strCSV_Out = strCSV_Out & .mstrHeaderNm16 & ","


        End With
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strCSV_Out) = True Then
            Return True
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)  '書込処理をキャンセルしました。
                End If
            End With
            Return False
        End If

    End Function
    ''' <summary>
    ''' Writes one CSV line per row of gdtbMain in its sorted order and updates the progress bar
    ''' with the row index. It stops at the first failed write and returns False. Zero rows would
    ''' write nothing and return True, but Fncデータ取得実行 has already returned False in that case.
    ''' </summary>
    Private Function fncCSV_Write_Item() As Boolean
        Dim lngTotalReccnt As Integer               '総レコード数
        Dim lngLoopCnt As Integer                   'レコードループ用ｶｳﾝﾀｰ

        Dim w_row As DataRow                        '明細データ行レコード
        Dim strCSV_Out As String                    'CSV書き出し用データバッファー
        lngTotalReccnt = gdtbMain.Rows.Count

        With gFrmプリント範囲
            ' The bar maximum is the row count minus one, so 250 rows run the bar from 0 to 249.
            gFrmプリント範囲.CntFP.mcntFPintPbar(0) = lngTotalReccnt - 1
            gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0

            fncCSV_Write_Item = True
            For lngLoopCnt = 0 To lngTotalReccnt - 1
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = lngLoopCnt
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)

                w_row = gdtbMain.Rows(lngLoopCnt)

                strCSV_Out = ""
                ' Codes are written as plain integers without padding. Names are written as they
                ' are in the row.
                strCSV_Out = strCSV_Out & Format(CInt(w_row("TENPO")), "0") & ","              '店舗コード
                strCSV_Out = strCSV_Out & Format(CInt(w_row("BUMON")), "0") & ","              '部門コード
                strCSV_Out = strCSV_Out & CStr(w_row("BNM")) & ","                             '部門名称
                strCSV_Out = strCSV_Out & Format(CLng(w_row("SYOHN")), "0") & ","              '商品コード
                strCSV_Out = strCSV_Out & CStr(w_row("SNM")) & ","                             '商品名称

                strCSV_Out = strCSV_Out & Format(CLng(w_row("CD")), "0") & ","                 'コード
                ' The start-date column is always written empty. STRDATE is neither selected nor
                ' output.
                strCSV_Out = strCSV_Out & ","                                                  '開始日付
                strCSV_Out = strCSV_Out & Format(CInt(w_row("URITAX")), "0") & ","             '売上税区分
                ' Cost prices keep two decimals, so 123.4 is written as 123.40.
                strCSV_Out = strCSV_Out & Format(CDec(w_row("DKIN")), "0.00") & ","                     '原価(抜き)
                strCSV_Out = strCSV_Out & Format(CDec(w_row("DKINS")), "0.00") & ","                    '原価(込み)
                ' Selling prices are rounded to whole numbers with CInt, which rounds halves to
                ' even, so 98.5 gives 98 and 99.5 gives 100.
                strCSV_Out = strCSV_Out & Format(CInt(w_row("UKIN")), "0") & ","               '税１売価(抜き)
                strCSV_Out = strCSV_Out & Format(CInt(w_row("UKINS")), "0") & ","              '税１売価(込み)
                strCSV_Out = strCSV_Out & Format(CInt(w_row("TAXRATE1")), "0") & ","           '税１率
                strCSV_Out = strCSV_Out & Format(CInt(w_row("UKIN_K2")), "0") & ","            '税２売価(抜き)
                strCSV_Out = strCSV_Out & Format(CInt(w_row("UKINS_K2")), "0") & ","           '税２売価(込み)
                strCSV_Out = strCSV_Out & Format(CInt(w_row("TAXRATE2")), "0") & ","           '税２率

                If FncCSV_Write(strCSV_Out) = False Then
                    fncCSV_Write_Item = False
                    Exit Function
                End If
            Next
        End With


    End Function
    ''' <summary>
    ''' Sends one data line with True as the second argument. On failure it shows message 20 and
    ''' returns False.
    ''' </summary>
    Private Function FncCSV_Write(ByVal strData As String) As Boolean
        FncCSV_Write = True
        If gobjCommDB.pfcCSV_Write_Item(gstrPGMID, True, strData) = True Then
        Else
            With gobjCommDB
                If .FncGET_MSG(20, 20) Then
                    MsgBox(.mstrMsg_1)  '書込処理をキャンセルしました。
                End If
            End With
            FncCSV_Write = False
            Exit Function
        End If
    End Function
    ''' <summary>
    ''' Adds the columns to gdtbMain, with TENPO plus SYOHN as the primary key and default values of
    ''' 0 or "". The query's column aliases must match these names. Load runs it once; adding the
    ''' columns a second time to the same table would throw on the duplicate names.
    ''' </summary>
    Private Sub subMainDataTable_Set()

        gdtbMain.Clear()
        Dim w_column(1) As DataColumn

        w_column(0) = gdtbMain.Columns.Add("TENPO", GetType(Integer))
        gdtbMain.Columns("TENPO").DefaultValue = 0
        w_column(1) = gdtbMain.Columns.Add("SYOHN", GetType(Long))
        gdtbMain.Columns("SYOHN").DefaultValue = 0
        gdtbMain.PrimaryKey = w_column
        gdtbMain.Columns.Add("BUMON", GetType(Integer)).DefaultValue = 0                  '部門コード
        gdtbMain.Columns.Add("BNM", GetType(String)).DefaultValue = ""                   '部門名称
        gdtbMain.Columns.Add("SNM", GetType(String)).DefaultValue = ""                   '商品名称
        gdtbMain.Columns.Add("CD", GetType(Long)).DefaultValue = 0                         'コード
        gdtbMain.Columns.Add("STRDATE", GetType(Integer)).DefaultValue = 0                  '開始日付
        gdtbMain.Columns.Add("URITAX", GetType(Integer)).DefaultValue = 0                   '売上税区分
        gdtbMain.Columns.Add("DKIN", GetType(Decimal)).DefaultValue = 0                   '原価(抜き)
        gdtbMain.Columns.Add("DKINS", GetType(Decimal)).DefaultValue = 0                  '原価(込み)
        gdtbMain.Columns.Add("UKIN", GetType(Decimal)).DefaultValue = 0                   '税１売価(抜き)
        gdtbMain.Columns.Add("UKINS", GetType(Decimal)).DefaultValue = 0                  '税１売価(込み)
        gdtbMain.Columns.Add("TAXRATE1", GetType(Integer)).DefaultValue = 0                '税１率
        gdtbMain.Columns.Add("UKIN_K2", GetType(Decimal)).DefaultValue = 0                '税２売価(抜き)
        gdtbMain.Columns.Add("UKINS_K2", GetType(Decimal)).DefaultValue = 0               '税２売価(込み)
        gdtbMain.Columns.Add("TAXRATE2", GetType(Integer)).DefaultValue = 0                '税２率

    End Sub

    ''' <summary>
    ''' Reads the ranges from the range form, fetches the current tax rates, builds and runs the
    ''' product query, sorts the result and counts the rows. The progress bar moves through steps 0
    ''' to 4. Each step runs only while the result is still True. When no rows are found it returns
    ''' False after showing the no-data message.
    ''' </summary>
    Private Function Fncデータ取得実行() As Boolean

        Dim strOrder As String = " TENPO ,SYOHN "     'デフォルト値

        Dim w_dtb As DataTable
        Dim w_viw As DataView
        Dim w_rowv As DataRowView

        '情報クリア
        Fncデータ取得実行 = True
        Dim strSQL As String = ""

        With gobjCommDB
            If .FncGET_MSG(37, 37) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1  '集計中……
            End If
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
        End With

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 4
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)                                '５．ＥＶＥＮＴ（メッセージ変更）
            .CntFP.Refresh()                                       '
            gdtbMain.Clear()                                       '

            ' With a nonzero store lock, the store range becomes 0..0. If the store item is
            ' enabled, the query then gets "A.TENPO = 0".
            If gintSyohnTenpoLock = 0 Then
                gintTenpoS = CInt(.txt店舗From.Text)
                gintTenpoE = CInt(.txt店舗To.Text)
            Else
                gintTenpoS = 0
                gintTenpoE = 0
            End If


            ' These text boxes are expected to hold numbers, because CInt throws on text it cannot
            ' convert.
            gintBunriS = CInt(.txt分類From.Text)
            gintBunriE = CInt(.txt分類To.Text)
            gintBumonS = CInt(.txt部門From.Text)
            gintBumonE = CInt(.txt部門To.Text)

            ' Slashes are removed from the date boxes, so yyyy/MM/dd becomes yyyyMMdd for the
            ' comparison with SETDATE.
            gintDateS = Replace(.txt年月日From.Text, "/", "")
            gintDateE = Replace(.txt年月日To.Text, "/", "")
            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 1
                .CntFP.cntsubFP_Disp(6)         '６．ＥＶＥＮＴ（レンジ指定）
                With gobjTaxmf
                    ' Tax rates 1 and 2 in effect today are read as whole numbers. They are
                    ' written into the SQL as literal values.
                    gintTaxRate1 = Convert.ToInt32(.GetTaxInfo(1, CInt(Format(Now, "yyyyMMdd"))).RITU)
                    gintTaxRate2 = Convert.ToInt32(.GetTaxInfo(2, CInt(Format(Now, "yyyyMMdd"))).RITU)
                End With
            End If

            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 2
                .CntFP.cntsubFP_Disp(6)         '９．ＥＶＥＮＴ（集計データ振分中）
                strSQL = ""
                strSQL = strSQL & " SELECT "                                                         'SQL文章作成
                strSQL = strSQL & "   Coalesce(A.TENPO   ,0   ) as TENPO "
                ' The product code CD is output both as SYOHN, which is part of the key, and as
                ' CD, which is written to the CSV.
                strSQL = strSQL & "  ,Coalesce(A.CD      ,0   ) as SYOHN "
                strSQL = strSQL & "  ,Coalesce(A.CD      ,0   ) as CD    "
                strSQL = strSQL & "  ,Coalesce(B.CD      ,0   ) as BUMON "
                strSQL = strSQL & "  ,Coalesce(B.NM      ,' ' ) as BNM "
                strSQL = strSQL & "  ,Coalesce(A.NM      ,' ' ) as SNM "
                strSQL = strSQL & "  ,Coalesce(A.URITAX  ,0   ) as URITAX "
                strSQL = strSQL & "  ,Coalesce(A.DKIN    ,0   ) as DKIN "
                strSQL = strSQL & "  ,Coalesce(A.DKINS   ,0   ) as DKINS "
                strSQL = strSQL & "  ,Coalesce(A.UKIN    ,0   ) as UKIN "
                strSQL = strSQL & "  ,Coalesce(A.UKINS   ,0   ) as UKINS "
                strSQL = strSQL & " ,CASE  "
                ' Each product's TAXNO picks which rate is output. TAXNO 1 gives gintTaxRate1, 2
                ' gives gintTaxRate2, and anything else, NULL included, gives 0. TAXNO2 is mapped
                ' the same way into TAXRATE2.
                strSQL = strSQL & "     When Coalesce(A.TAXNO  , 0 ) = 1 THEN " & gintTaxRate1
                strSQL = strSQL & "     When Coalesce(A.TAXNO  , 0 ) = 2 THEN " & gintTaxRate2
                strSQL = strSQL & "     Else  0 "
                strSQL = strSQL & "  END as TAXRATE1 "
                strSQL = strSQL & "  ,Coalesce(A.UKIN_K2 ,0   ) as UKIN_K2 "
                strSQL = strSQL & "  ,Coalesce(A.UKINS_K2,0   ) as UKINS_K2 "
                strSQL = strSQL & " ,CASE  "
                strSQL = strSQL & "     When Coalesce(A.TAXNO2 , 0 ) = 1 THEN " & gintTaxRate1
                strSQL = strSQL & "     When Coalesce(A.TAXNO2 , 0 ) = 2 THEN " & gintTaxRate2
                strSQL = strSQL & "     Else  0 "
                strSQL = strSQL & "  END as TAXRATE2 "
                strSQL = strSQL & "  FROM SYOHN A "
                ' Department name and group come from BUMON, matched on company and department
                ' code. Only rows of the configured company whose DELDATE is 0 are kept.
                strSQL = strSQL & "   LEFT JOIN BUMON B ON A.KAISYA = B.KAISYA AND A.BUMON = B.CD"
                strSQL = strSQL & "  WHERE A.KAISYA = " & gintIni会社
                strSQL = strSQL & "    AND A.DELDATE = 0 "

                ' Each enabled range adds one condition. The full range (store 0..99999,
                ' department and category 0..9999, date 0..99999999) adds nothing. Equal bounds
                ' add "=", so store 3..3 gives A.TENPO = 3. Other bounds add BETWEEN, so 1..10
                ' gives BETWEEN 1 AND 10.
                If gudt項目Data(1).mintFlag = 1 Then
                    If gintTenpoS = 0 And gintTenpoE = 99999 Then
                    Else
                        If gintTenpoS = gintTenpoE Then
                            strSQL = strSQL & "    AND A.TENPO  = " & gintTenpoS
                        Else
                            strSQL = strSQL & "    AND A.TENPO   BETWEEN " & gintTenpoS & " AND " & gintTenpoE
                        End If
                    End If
                End If


                If gudt項目Data(6).mintFlag = 1 Then
                    If gintBumonS = 0 And gintBumonE = 9999 Then
                    Else
                        If gintBumonS = gintBumonE Then
                            strSQL = strSQL & "    AND A.BUMON  = " & gintBumonS
                        Else
                            strSQL = strSQL & "    AND A.BUMON   BETWEEN " & gintBumonS & " AND " & gintBumonE
                        End If
                    End If
                End If
                If gudt項目Data(20).mintFlag = 1 Then
                    If gintDateS = 0 And gintDateE = 99999999 Then
                    Else
                        If gintDateS = gintDateE Then
                            strSQL = strSQL & "    AND A.SETDATE = " & gintDateS
                        Else
                            strSQL = strSQL & "    AND A.SETDATE BETWEEN " & gintDateS & " AND " & gintDateE
                        End If
                    End If
                End If

                ' The 分類 range filters on the department's GRUP column, not on the product row.
                If gudt項目Data(5).mintFlag = 1 Then
                    If gintBunriS = 0 And gintBunriE = 9999 Then
                    Else
                        If gintBunriS = gintBunriE Then
                            strSQL = strSQL & "    AND B.GRUP   = " & gintBunriS
                        Else
                            strSQL = strSQL & "    AND B.GRUP  BETWEEN " & gintBunriS & " AND " & gintBunriE
                        End If
                    End If
                End If

                Fncデータ取得実行 = fncSQL_DataTable_EXEC(strSQL, gdtbMain)
            End If

            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 3
                .CntFP.cntsubFP_Disp(6)    '１０．ＥＶＥＮＴ（ソート中）

                'ソート条件の設定
                w_viw = gdtbMain.DefaultView
                w_dtb = gdtbMain.Clone
                w_viw.Sort = strOrder

                'ソート後データの設定
                For Each w_rowv In w_viw
                    w_dtb.ImportRow(w_rowv.Row)
                Next
                gdtbMain.Clear()
                gdtbMain = w_dtb
            End If

            '件数取得
            If Fncデータ取得実行 = True Then
                .CntFP.mcntFPintPbar(1) = 4
                .CntFP.cntsubFP_Disp(6)      '１１．ＥＶＥＮＴ（件数ＣＯＵＮＴ中）

                mdecRec_Cnt = gdtbMain.Rows.Count

                ' An empty result shows the no-data message and returns False, so no CSV dialog
                ' opens.
                If mdecRec_Cnt = 0 Then
                    SubNo_Data()
                    Fncデータ取得実行 = False
                End If

            End If
            ' The progress bar and message line are cleared whether or not the fetch succeeded.
            .CntFP.mcntFPintPbar(0) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""  '
            .CntFP.cntsubFP_Disp(5)   '１２．ＥＶＥＮＴ（最終変更）

            .CntFP.Refresh()          '


        End With

    End Function

    ''' <summary>
    ''' Runs only if message 15 can be found. It shows the message, moves focus to the store From
    ''' box if that box is enabled and to 日付From otherwise, and resets the progress bar.
    ''' </summary>
    Private Sub SubNo_Data()

        With gobjCommDB
            If .FncGET_MSG(15, 15) Then
                '該当データはありません
                MsgBox(.mstrMsg_1)
                If gFrmプリント範囲.txt店舗From.Enabled Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If

                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0

                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Handles function keys from the range form, where e is the key number. The progress bar, with
    ''' maximum 20, and the message line are reset first. Key 17 opens the settings dialog modally
    ''' and redraws the keys afterwards. Key 1 copies the operator back from the range form and
    ''' closes both forms. Key 8 checks the conditions, fetches the data and writes the CSV,
    ''' stopping at the first step that returns False.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        Dim FrmPrint As New mFrmRptPrint
        Dim Frm設定 As FrmH0541MTA_設定

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 20
            .CntFP.mcntFPintPbar(1) = 0

            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""

            .CntFP.cntsubFP_Disp(5)

            Select Case e
                Case 17
                    '設定

                    Frm設定 = New FrmH0541MTA_設定
                    Frm設定.ShowDialog()
                    Frm設定.Dispose()
                    Frm設定 = Nothing
                    .CntFP.cntsubFP_Disp(1)

                ' The operator is copied back before closing, so FormClosed saves the one chosen
                ' on the range form.
                Case 1
                    '終了
                    glngIni担当者 = .glngIni担当者

                    .Close()
                    Me.Close()

                Case 5


                Case 6


                Case 7

                Case 8
                    'CSV

                    If fnc実行条件チェック() = True Then
                        If Fncデータ取得実行() = True Then
                            subＣＳＶ書出処理()
                        End If
                    End If
            End Select
        End With
        e = 0

    End Sub
    ''' <summary>
    ''' Blocks execution only when the range form has set mblnERR_On. In that case it shows warning
    ''' message 17 on the panel and returns False.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean

        fnc実行条件チェック = True
        With gFrmプリント範囲
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1   '警告！　条件が誤っていると思いますが・・・
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fnc実行条件チェック = False
            End If
        End With
    End Function
    ''' <summary>
    ''' Prepares the same save dialog as the CSV export, but for a PDF file and always starting in
    ''' the configured PDF folder. It returns the dialog status. Status 0 shows message 29, 1 shows
    ''' 22, 2 shows 23 and any other value shows 20.
    ''' </summary>
    Private Function subPDFFile_Out() As Integer


        Dim intStatus As Integer

        gobjCommDB.mstrCSV_Write_Title = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "ＰＤＦ書出し"
        gobjCommDB.mstrCSV_Write_Path = gstrIniPDF_PATH                                                       'コモンダイアログ　初期表示バス
        gobjCommDB.mstrCSV_Write_Name = Replace(Replace(gHeaderTitle, "　", ""), " ", "") & "_" & gstrPGMID & ".PDF"    'コモンダイアログ　初期表示ファイル名
        gobjCommDB.mstrCSV_Write_Filter = "PDFファイル(*.pdf)|*.PDF"                                                    'コモンダイアログ　書出ファイルフィルター
        gobjCommDB.mstrCSV_Write_Filter_Chk = ".PDF"                                                                'コモンダイアログ　書出ファイルフィルターチェク

        gobjCommDB.pfcCSV_Write_Main()

        intStatus = gobjCommDB.mintCSV_Write_Status

        Select Case intStatus
            Case 0

                With gobjCommDB
                    If .FncGET_MSG(29, 29) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                gFrmプリント範囲.CntFP.cntsubFP_Disp(5)


            Case 1

                With gobjCommDB
                    If .FncGET_MSG(22, 22) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)

                End With
            Case 2


                With gobjCommDB
                    If .FncGET_MSG(23, 23) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
            Case Else
                With gobjCommDB
                    If .FncGET_MSG(20, 20) Then
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                    gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
                End With
        End Select



        Return intStatus                 'リターン　ステータス
    End Function
#Region " プロパティ "

    ''' <summary>
    ''' XmlSerializer writes each public field as an element named after it. Renaming a field, or
    ''' leaving an element out of the file, leaves that record without its expected fields. The
    ''' parse then throws inside the Try in subXml_画面定義_Read, which shows message 90 and closes the
    ''' form.
    ''' </summary>
    Public Structure XmlData
        Public Xml名称 As String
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
        Public Xmlチェック1 As String
        Public Xmlチェック2 As String

        Public Xmlラジオ1 As String
        Public Xmlラジオ2 As String
        Public Xmlラジオ3 As String

        Public Xml帳票ヘッダーA As String
        Public Xml帳票ヘッダーB As String
        Public Xml帳票ヘッダーC As String
        Public Xml帳票ヘッダーD As String
        Public Xmlプリンター As String

    End Structure

#End Region

End Class
