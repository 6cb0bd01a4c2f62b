Option Strict Off
Option Explicit On

Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'******************************************************************************
'テスト用の起動と操作：ホストフォームを既定インスタンスとして開き、
'範囲ダイアログの表示中にテストの操作を行い、最後に F1 で終了する
'******************************************************************************
Friend Module TestHost

    Friend ReadOnly strINI As String = Application.StartupPath & "\INI\"
    ''' <summary>
    ''' Screen-definition file. subIni deletes it so each start recreates the default, and the tests
    ''' edit or read it in Shift_JIS.
    ''' </summary>
    Friend ReadOnly strDef As String = strINI & "H0541MTA_価格変更CSV作成.xml"
    Friend ReadOnly Shift_JIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Reaches private instance members so tests can call handlers and read fields the forms do not
    ''' expose.
    ''' </summary>
    Private Const ALL As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    '次に開くモーダルフォームの型名ごとの操作（一度だけ。操作のない型は閉じる）と、開いたフォームの記録
    Friend gdicModal As New Dictionary(Of String, Action(Of Form))
    ''' <summary>
    ''' Type name of each extra visible form the timer found, in the order opened; tests compare it
    ''' to know which dialogs appeared.
    ''' </summary>
    Friend glstModal As New List(Of String)

    '初期設定ファイル（同梱のものの接続先をテスト用データベースにし、strReplace を "元|先" で置換）
    'と、既定の画面定義（ファイルを消し、起動時に作らせる）
    Friend Sub subIni(ParamArray strReplace() As String)
        ' Starts from the shipped settings each time, so edits from earlier tests do not carry
        ' over.
        Dim strXml As String = IO.File.ReadAllText(Application.StartupPath & "\初期設定.shipped.xml")
        ' Points the connection string at the test database named by H0541MTA_TEST_DB.
        strXml = Text.RegularExpressions.Regex.Replace(strXml, "<Xmlオラクル>.*</Xmlオラクル>",
            "<Xmlオラクル>" & Environment.GetEnvironmentVariable("H0541MTA_TEST_DB") & "</Xmlオラクル>")
        For Each strRep As String In strReplace
            ' Each 'from|to' string splits at '|' and only the first two parts are used; a 'from'
            ' absent from the file changes nothing.
            strXml = strXml.Replace(Split(strRep, "|")(0), Split(strRep, "|")(1))
        Next
        IO.File.WriteAllText(strINI & "初期設定.xml", strXml)
        IO.File.Delete(strDef)
    End Sub

    Friend Sub subSQL(ParamArray strSQL() As String)
        Using cnn As New Npgsql.NpgsqlConnection(Environment.GetEnvironmentVariable("H0541MTA_TEST_DB"))
            cnn.Open()
            For Each strOne As String In strSQL
                Using cmd As New Npgsql.NpgsqlCommand(strOne, cnn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    '基本データ：会社1の商品（店舗1～3・部門10/20/99・削除済み1件、順不同）と会社2の商品、税率、部門、システム
    Friend Sub subData()
        ' TRUNCATE first so each test starts from exactly these rows; 1004 has a deletion date and
        ' 1006 belongs to company 2, and neither is in the tests' expected results.
        subSQL("TRUNCATE SYOHN, BUMON, SNAME, SYSTM, TAXMF",
            "INSERT INTO TAXMF VALUES (1,20140401,5),(1,20191001,8),(1,29991231,9),(2,20191001,10)",
            "INSERT INTO BUMON VALUES (1,10,'食品',1),(1,20,'日用品',2),(2,10,'他社',1)",
            "INSERT INTO SYSTM VALUES (1,4,20)",
            "INSERT INTO SNAME VALUES (1,999,79,3)",
            "INSERT INTO SYOHN VALUES (1,3,1005,'パン',10,1,90,97.2,150,162,1,150,165,2,0,20250101)," &
            "(1,2,1003,'消しゴム',99,1,50,55,100,110,3,100,110,0,0,20240301)," &
            "(1,1,1002,'洗剤',20,1,200,220,300,330,2,300,324,1,0,20240210)," &
            "(1,1,1001,'おにぎり',10,1,80,86.4,120,129.6,1,120,132,2,0,20240105)," &
            "(1,2,1004,'削除品',10,1,50,55,100,110,1,100,110,1,20240401,20240301)," &
            "(2,1,1006,'他社品',10,1,90,97.2,150,162,1,150,165,2,0,20240105)")
    End Sub

    '******************************************************************************
    '起動：新しいプロセスと同じ状態から既定インスタンスのホストを開き、ダイアログ表示中に actDialog
    '******************************************************************************
    Friend Sub subStart(ByVal actDialog As Action(Of Frmプリント範囲))
        Dim exErr As Exception = Nothing
        Dim frmDialog As Frmプリント範囲
        ' A Windows Forms timer ticks on the UI thread, so it keeps firing while a modal dialog's
        ' loop waits and can drive that dialog.
        Dim tmrModal As New Timer With {.Interval = 100}

        ' Rebuilds every shared object and array as a new process would have them, so no state
        ' leaks between tests; the bounds match the module's declarations.
        gobjCommDB = New clsCommDB : gobjTenpo = New clsTENPO : gobjTanto = New clsTANTO
        gobjSystm = New clsSYSTM : gobjSyohn = New clsSYOHN : gobjTaxmf = New clsTAXMF
        gobjSNAME = New clsSNAME : gobj日付管理 = New cls日付管理 : gFrmMs_Get = New FrmMs_Get
        gFrmプリント範囲 = New Frmプリント範囲
        mcnnMate = New Npgsql.NpgsqlConnection : mcmdMate = New Npgsql.NpgsqlCommand : gdtbMain = New DataTable
        ReDim gudt項目Data(23) : ReDim gudtチェックボックス項目Data(2) : ReDim gudtラジオボックス項目Data(3)
        ReDim gudt帳票ヘッダー項目Data(4) : ReDim gudtCommandData(5)
        glstModal.Clear()

        frmDialog = gFrmプリント範囲
        ' When the range dialog first shows, runs the test's actions and keeps any exception for
        ' later. It then presses F1 to end the run unless the dialog is already gone.
        AddHandler frmDialog.Shown, Sub()
                                        Try
                                            actDialog(frmDialog)
                                        Catch ex As Exception
                                            ' Stored rather than rethrown, so the message loop can
                                            ' still close and subStart can report the exception
                                            ' afterwards.
                                            exErr = ex
                                        End Try
                                        If gFrmプリント範囲 IsNot Nothing Then subKey(frmDialog, Keys.F1)
                                    End Sub
        ' Each tick handles at most one stray visible form. It records the form's type, then runs
        ' and removes its queued action, or closes the form when no action is queued.
        AddHandler tmrModal.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms
                                          If frmOpen IsNot frmDialog AndAlso Not TypeOf frmOpen Is mFrmH0541MTA AndAlso frmOpen.Visible Then
                                              glstModal.Add(frmOpen.GetType().Name)
                                              Try
                                                  Dim actModal As Action(Of Form) = gdicModal(frmOpen.GetType().Name)
                                                  gdicModal.Remove(frmOpen.GetType().Name)
                                                  actModal(frmOpen)
                                              Catch ex As Exception
                                                  ' A missing entry only means no action was queued;
                                                  ' the form is closed either way, which the
                                                  ' file-dialog tests see as a cancel.
                                                  If Not TypeOf ex Is KeyNotFoundException Then exErr = ex
                                                  frmOpen.Close()
                                              End Try
                                              Exit For
                                          End If
                                      Next
                                  End Sub
        tmrModal.Start()
        ' Clears the default instance so frmHost builds a new host form for this run.
        fncForms().GetType().GetProperty("mFrmH0541MTA").SetValue(fncForms(), Nothing)
        ' Blocks until the host form closes.
        Application.Run(frmHost)
        tmrModal.Stop()
        gdicModal.Clear()
        If exErr IsNot Nothing Then
            ' Rethrows on the test's own call path, with the stored exception as the inner
            ' exception.
            Throw New Exception(exErr.Message, exErr)
        End If
    End Sub

    'My.Forms（既定インスタンス）
    Private Function fncForms() As Object
        ' Private static Forms property of the project's My.MyProject type, reached by reflection
        ' from the test assembly.
        Return Type.GetType("H0541MTA.My.MyProject, H0541MTA").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    Friend Function frmHost() As mFrmH0541MTA
        ' Reading the default-instance property creates the form when it is Nothing, so this
        ' returns the running host or a new one.
        Return fncForms().GetType().GetProperty("mFrmH0541MTA").GetValue(fncForms())
    End Function

    '次に開くファイル保存ダイアログでファイル名を入れて保存を押す
    Friend Sub subSave(ByVal strFile As String)
        gdicModal("DialogForm") = Sub(frmFile)
                                      ' The file-name box is the combo whose text ends in .csv;
                                      ' the given path replaces that text before Save is pressed.
                                      frmFile.Controls.OfType(Of ComboBox)().First(Function(c) c.Text.EndsWith(".csv")).Text = strFile
                                      frmFile.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                  End Sub
    End Sub

    'ダイアログのキー押下（F1～F12、Shift 付き）
    Friend Sub subKey(ByVal frm As Frmプリント範囲, ByVal keyData As Keys)
        ' Calls the private KeyDown handler directly, bypassing focus and key routing.
        fncCall(frm, "Frmプリント範囲_KeyDown", frm, New KeyEventArgs(keyData))
    End Sub

    Friend Function fncCall(ByVal obj As Object, ByVal strName As String, ParamArray objArgs() As Object) As Object
        Return obj.GetType().GetMethod(strName, ALL).Invoke(obj, objArgs)
    End Function

    Friend Function fncField(ByVal obj As Object, ByVal strName As String) As Object
        Return obj.GetType().GetField(strName, ALL).GetValue(obj)
    End Function

    '抽出を実行し、抽出した商品コードを返す
    Friend Function fnc抽出() As Long()
        ' Asserts that extraction succeeded, then lists the product codes in row order.
        Assert.True(fncCall(frmHost, "Fncデータ取得実行"))
        Return gdtbMain.Rows.Cast(Of DataRow)().Select(Function(r) CLng(r("SYOHN"))).ToArray()
    End Function

    Friend Function fncMsg(ByVal intNo As Integer) As String
        ' Reads message intNo from the message files beside the executable and returns its first
        ' text.
        Dim objCommDB As New clsCommDB With {.mstrPATH = Application.StartupPath}
        objCommDB.FncGET_MSG(intNo, intNo)
        Return objCommDB.mstrMsg_1
    End Function

End Module
