Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsCommDB
'機能　　：共通処理（初期設定・データベース接続・メッセージ・ログ・ＣＳＶ書出し）
'******************************************************************************
Public Class clsCommDB

    ''' <summary>
    ''' The file names start with a backslash, so this path must have no trailing one. For example,
    ''' "C:\App" gives "C:\App\INI\初期設定.xml".
    ''' </summary>
    Public mstrPATH As String                       '実行ファイルのパス
    ''' <summary>
    ''' Created with the object but opened only by pfcDBOpen.
    ''' </summary>
    Public mcnnMate As New OracleConnection
    Public Xml初期設定 As XmlIniData
    ''' <summary>
    ''' Filled by pfcGetSysdate from the database clock, not the PC clock.
    ''' </summary>
    Public mintSYSDATE As Integer                   'yyyyMMdd
    Public mintSYSDATE_Time As Integer              'HHmmss
    Public gintSYS_TYPE As Integer
    Public mstrSYSTEM_DIR As String = ""
    Public mstrMsg_1 As String

    'ＣＳＶ書出しダイアログ
    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    ''' <summary>
    ''' Set by pfcCSV_Write_Main. pfcCSV_Write_Item uses mstrCSV_Write_File_Name only when the
    ''' status is 0.
    ''' </summary>
    Public mintCSV_Write_Status As Integer

    Private mstr初期設定_File As String = "\INI\初期設定.xml"
    Private mstrメッセージ_File As String = "\INI\メッセージ.csv"
    ''' <summary>
    ''' One serializer serves both reading and writing the settings file.
    ''' </summary>
    Private serializer As New System.Xml.Serialization.XmlSerializer(GetType(XmlIniData))
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")

    '******************************************************************************
    '機能　　：初期設定ファイルを読み込む（ファイルがない・読めない時は False）
    '******************************************************************************
    Public Function pfc共通開始(ByVal obj As Object) As Boolean
        Try
            ' Any failure, such as a missing file or bad XML, returns False and leaves Xml初期設定 as
            ' it was.
            Using stmIni As New System.IO.FileStream(mstrPATH & mstr初期設定_File, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Xml初期設定 = CType(serializer.Deserialize(stmIni), XmlIniData)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '******************************************************************************
    '機能　　：初期設定ファイルを書き戻す（担当者・最終ＣＳＶ書出しフォルダ）
    '******************************************************************************
    Public Sub psb共通終了()
        ' FileMode.Create truncates the file. Unlike reading, failures here are not caught.
        Using stmIni As New System.IO.FileStream(mstrPATH & mstr初期設定_File, System.IO.FileMode.Create)
            serializer.Serialize(stmIni, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            ' Needs pfc共通開始 to have loaded the settings. Open failures return False.
            mcnnMate.ConnectionString = Xml初期設定.Xmlオラクル
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '******************************************************************************
    '機能　　：データベースの日付・時刻を取得する
    '******************************************************************************
    Public Sub pfcGetSysdate()
        Using cmdSys As New OracleCommand("SELECT TO_CHAR(LOCALTIMESTAMP,'YYYYMMDD') AS SYSD, TO_CHAR(LOCALTIMESTAMP,'HH24MISS') AS SYST", mcnnMate)
            Using rdrSys As OracleDataReader = cmdSys.ExecuteReader()
                rdrSys.Read()
                ' The values arrive as digit strings. A time of "093015" becomes 93015, losing its
                ' leading zero.
                mintSYSDATE = CInt(rdrSys("SYSD"))
                mintSYSDATE_Time = CInt(rdrSys("SYST"))
            End Using
        End Using
    End Sub

    '******************************************************************************
    '機能　　：メッセージ番号 intMsg_1 の文言を mstrMsg_1 に入れる（ない時は False）
    '******************************************************************************
    Public Function FncGET_MSG(ByVal intMsg_1 As Integer, ByVal intMsg_2 As Integer) As Boolean
        Dim strLine As String
        Dim strData() As String

        ' With a missing file the result is False and mstrMsg_1 is empty.
        FncGET_MSG = False
        mstrMsg_1 = ""
        If Not System.IO.File.Exists(mstrPATH & mstrメッセージ_File) Then Exit Function
        For Each strLine In System.IO.File.ReadAllLines(mstrPATH & mstrメッセージ_File)
            ' Splitting at the first comma only lets the text contain commas. For example,
            ' "12,abc,def" gives 12 and "abc,def".
            strData = Split(strLine, ",", 2)
            ' The first matching line wins.
            If strData.Length = 2 AndAlso Val(strData(0)) = intMsg_1 Then
                mstrMsg_1 = strData(1)
                Return True
            End If
        Next
    End Function

    '******************************************************************************
    '機能　　：エラーログ出力（ログフォルダの <プログラムID>.log に追記）
    '******************************************************************************
    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strData As String, ByVal obj As Object)
        Try
            ' Each line is timestamp, program ID and text. Any write error is swallowed.
            System.IO.File.AppendAllText(Xml初期設定.XmlLOG_PATH & "\" & strPGMID & ".log",
                Format(Now, "yyyy/MM/dd HH:mm:ss") & "," & strPGMID & "," & strData & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    '******************************************************************************
    '機能　　：書出しファイル選択（Status 0:選択 1:ファイル名なし 2:拡張子誤り 9:キャンセル）
    '******************************************************************************
    Public Sub pfcCSV_Write_Main()
        Using dlgSave As New SaveFileDialog
            With dlgSave
                .Title = mstrCSV_Write_Title
                .InitialDirectory = mstrCSV_Write_Path
                .FileName = mstrCSV_Write_Name
                .Filter = mstrCSV_Write_Filter
                .OverwritePrompt = True
                If .ShowDialog() <> DialogResult.OK Then
                    mintCSV_Write_Status = 9
                ElseIf System.IO.Path.GetFileName(.FileName) = "" Then
                    mintCSV_Write_Status = 1
                ElseIf Not .FileName.ToUpper.EndsWith(mstrCSV_Write_Filter_Chk.ToUpper) Then
                    mintCSV_Write_Status = 2
                Else
                    mintCSV_Write_Status = 0
                    mstrCSV_Write_File_Name = .FileName
                    ' The chosen folder becomes the next call's InitialDirectory.
                    mstrCSV_Write_Path = System.IO.Path.GetDirectoryName(.FileName)
                End If
            End With
        End Using
    End Sub

    '******************************************************************************
    '機能　　：ＣＳＶ１行書出し（Shift_JIS、blnAppend False で新規作成）
    '******************************************************************************
    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strData As String) As Boolean
        Try
            ' The file is opened and closed on every line. The first call passes False to create
            ' the file, and later calls pass True.
            Using swCSV As New System.IO.StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                swCSV.WriteLine(strData)
            End Using
            Return True
        Catch ex As Exception
            ' The error message is logged under strPGMID before False is returned.
            psbログ出力ERR(strPGMID, ex.Message, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 初期設定ファイル（INI\初期設定.xml）の内容。要素名はフィールド名のまま。
    ''' </summary>
    Public Structure XmlIniData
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

End Class
