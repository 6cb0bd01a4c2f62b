Option Strict Off
Option Explicit On

'******************************************************************************
'ジョブが頼る規則・分岐・エラー処理のテスト
'******************************************************************************
Public Class RuleTests

    <Fact>
    Public Sub 入力チェック_表示中の項目の数値と初期範囲とFrom以下To()
        subData()
        subIni()
        subStart(Sub(frm)
                     ' Sets 部門 From and To, fires the private lost-focus check and returns the
                     ' error flag.
                     Dim fncErr = Function(strFrom As String, strTo As String) As Boolean
                                      frm.txt部門From.Text = strFrom
                                      frm.txt部門To.Text = strTo
                                      fncCall(frm, "subTxt_Lost", frm.txt部門From, EventArgs.Empty)
                                      Return frm.mblnERR_On
                                  End Function
                     ' Non-numeric input fails and shows item 6's trimmed mstrMemo1 as the
                     ' message.
                     Assert.True(fncErr("abc", "20"))
                     Assert.Equal(gudt項目Data(6).mstrMemo1.Trim, frm.CntFP.mcntFPstrMsg)
                     ' Equal From and To pass. A blank From fails, 10000 exceeds the 0–9999
                     ' default, and 30 above 20 fails.
                     Assert.False(fncErr("10", "10"))
                     Assert.True(fncErr("", "20"))
                     Assert.True(fncErr("10", "10000"))
                     Assert.True(fncErr("30", "20"))
                     frm.txt年月日From.Text = "2024/01/01"
                     frm.txt年月日To.Text = "2024/12/31"
                     ' 日付From is hidden on the default screen, so its bad text is not checked and
                     ' 0–9999 passes.
                     frm.txt日付From.Text = "abc"
                     Assert.False(fncErr("0", "9999"))
                     ' mblnChk_Cancel skips one check and is cleared by it, so the same bad input
                     ' fails on the next call.
                     frm.mblnChk_Cancel = True
                     Assert.False(fncErr("abc", "20"))
                     Assert.False(frm.mblnChk_Cancel)
                     Assert.True(fncErr("abc", "20"))
                 End Sub)
    End Sub

    ''' <summary>
    ''' Covers the extraction filters, then a failing query: renaming BUMON makes the SELECT fail,
    ''' Fncデータ取得実行 returns False, and the log gets a line with the program ID and the SQL.
    ''' </summary>
    <Fact>
    Public Sub 抽出_店舗部門分類日付の範囲で絞り失敗はログに残す()
        Dim strLog As String = IO.Path.GetTempPath() & "H0541MTA.log"

        subData()
        ' Points the log folder at the temp folder so the log file can be read back after the run.
        subIni("<XmlLOG_PATH>/tmp<|<XmlLOG_PATH>" & IO.Path.GetTempPath().TrimEnd("/"c) & "<")
        IO.File.Delete(strLog)
        subStart(Sub(frm)
                     frm.txt店舗From.Text = "2"
                     frm.txt店舗To.Text = "3"
                     ' Stores 2–3 give 1003 and 1005; 1004 is excluded by its deletion date.
                     Assert.Equal({1003L, 1005L}, fnc抽出())
                     frm.txt店舗From.Text = "1"
                     frm.txt部門From.Text = "10"
                     frm.txt部門To.Text = "10"
                     ' Department 10 in stores 1–3 gives 1001 and 1005; 1006 belongs to company 2.
                     Assert.Equal({1001L, 1005L}, fnc抽出())
                     frm.txt部門From.Text = "0"
                     frm.txt部門To.Text = "9999"
                     frm.txt分類From.Text = "2"
                     frm.txt分類To.Text = "2"
                     ' 分類 2 matches only department 20, whose BUMON row carries 2, so just 1002
                     ' remains.
                     Assert.Equal({1002L}, fnc抽出())
                     frm.txt分類From.Text = "0"
                     frm.txt分類To.Text = "9999"
                     frm.txt年月日From.Text = "2024/01/01"
                     frm.txt年月日To.Text = "2024/02/29"
                     ' Dates up to 2024/02/29 keep 1001 (20240105) and 1002 (20240210) and drop
                     ' 1003 (20240301) and 1005 (20250101).
                     Assert.Equal({1001L, 1002L}, fnc抽出())
                     subSQL("ALTER TABLE BUMON RENAME TO BUMON_X")
                     Try
                         Assert.False(fncCall(frmHost, "Fncデータ取得実行"))
                     Finally
                         subSQL("ALTER TABLE BUMON_X RENAME TO BUMON")
                     End Try
                 End Sub)
        Assert.Contains(",H0541MTA, SELECT ", IO.File.ReadAllText(strLog))
    End Sub

    <Fact>
    Public Sub 店舗固定_商品の店舗ロックは店舗0だけ_処理店舗は入力を固定する()
        subData()
        ' SNAME row 999/40 with value 1 turns the product store lock on; the only product then
        ' extracted is store-0 product 1000, none from stores 1–3.
        subSQL("INSERT INTO SNAME VALUES (1,999,40,1)",
               "INSERT INTO SYOHN VALUES (1,0,1000,'共通品',10,1,80,86.4,120,129.6,1,120,132,2,0,20240105)")
        subIni()
        subStart(Sub(frm)
                     Assert.Equal(1, gobjSyohn.mintSyohnTenpoLock)
                     Assert.Equal({1000L}, fnc抽出())
                 End Sub)
        subData()
        ' With processing store 2, F3 fixes the 店舗 range at 2–2 and disables it, leaving only
        ' 1003.
        subIni("<Xml処理店舗>99999<|<Xml処理店舗>2<")
        subStart(Sub(frm)
                     subKey(frm, Keys.F3)
                     Assert.Equal({"2", "2"}, {frm.txt店舗From.Text, frm.txt店舗To.Text})
                     Assert.False(frm.txt店舗From.Enabled)
                     Assert.Equal({1003L}, fnc抽出())
                 End Sub)
    End Sub

    <Fact>
    Public Sub 画面定義_消した項目は表示も条件もなく点けたチェックは出る()
        Dim strXml As String

        subData()
        subIni()
        subStart(Sub(frm)
                 End Sub)
        strXml = IO.File.ReadAllText(strDef, Shift_JIS)
        ' Edits the file written by the first start: the first replacement hides the 部門 item, and
        ' the second shows the check-box group with its first box checked.
        strXml = strXml.Replace(",0001,006,", ",0000,006,").Replace(",0,対象商品　　,220,500,590,062,1,152,024,実デーダー,", ",1,対象商品　　,220,500,590,062,2,152,024,実デーダー,")
        IO.File.WriteAllText(strDef, strXml, Shift_JIS)
        subStart(Sub(frm)
                     Dim gbxChk As GroupBox = frm.Controls.OfType(Of GroupBox)().Single()
                     Assert.False(frm.txt部門From.Visible)
                     frm.txt部門From.Text = "50"
                     frm.txt部門To.Text = "60"
                     ' The hidden 部門 item adds no condition, so its 50–60 range is ignored and all
                     ' four live products return.
                     Assert.Equal({1001L, 1002L, 1003L, 1005L}, fnc抽出())
                     Assert.Equal("対象商品", gbxChk.Text)
                     Assert.Equal({"実デーダー", "商品マスター"}, gbxChk.Controls.OfType(Of CheckBox)().Select(Function(c) c.Text))
                     Assert.Equal({True, False}, gbxChk.Controls.OfType(Of CheckBox)().Select(Function(c) c.Checked))
                 End Sub)
    End Sub

    <Fact>
    Public Sub F8_該当なしは15_違う拡張子は22_キャンセルは20()
        Dim strFile As String = IO.Path.GetTempPath() & "h0541mta_f8.txt"

        subData()
        subIni()
        subStart(Sub(frm)
                     frm.txt部門From.Text = "50"
                     frm.txt部門To.Text = "60"
                     ' No product lies in 50–60, so message 15 goes through a message box and no
                     ' file dialog opens.
                     subKey(frm, Keys.F8)
                     Assert.Equal(fncMsg(15), gobjCommDB.mstrMsg_1)
                     Assert.Equal(1, glstModal.Count)
                     frm.txt部門From.Text = "0"
                     subSave(strFile)
                     subKey(frm, Keys.F8)
                     ' A .txt name is refused with message 22.
                     Assert.Equal(fncMsg(22), frm.CntFP.mcntFPstrMsg)
                     ' No action is queued this time, so the host closes the dialog, which counts
                     ' as a cancel and shows message 20.
                     subKey(frm, Keys.F8)
                     Assert.Equal(fncMsg(20), frm.CntFP.mcntFPstrMsg)
                     Assert.Equal({"MessageBoxForm", "DialogForm", "DialogForm"}, glstModal)
                 End Sub)
        ' None of the three attempts wrote a file.
        Assert.False(IO.File.Exists(strFile))
    End Sub

    ''' <summary>
    ''' Failure paths: a missing or truncated settings file, missing message files, an unwritable
    ''' CSV path and an unreachable database each give False. The test then runs master lookups on
    ''' the test database.
    ''' </summary>
    <Fact>
    Public Sub 共通とマスター_ないものや失敗はFalseか0を返す()
        Dim objCommDB As New clsCommDB With {.mstrPATH = IO.Path.GetTempPath() & "h0541mta_ini"}

        subData()
        IO.Directory.CreateDirectory(objCommDB.mstrPATH & "\INI")
        IO.File.Delete(objCommDB.mstrPATH & "\INI\初期設定.xml")
        Assert.False(objCommDB.pfc共通開始(Nothing))
        IO.File.WriteAllText(objCommDB.mstrPATH & "\INI\初期設定.xml", "<XmlIniData><Xml会社>")
        Assert.False(objCommDB.pfc共通開始(Nothing))
        Assert.False(objCommDB.FncGET_MSG(15, 15))
        objCommDB.mstrPATH = Application.StartupPath
        Assert.False(objCommDB.FncGET_MSG(99, 99))
        objCommDB.mstrCSV_Write_File_Name = "/nonexistent/h0541mta.csv"
        Assert.False(objCommDB.pfcCSV_Write_Item("H0541MTA", False, "a"))
        objCommDB.Xml初期設定.Xmlオラクル = "Host=localhost;Port=1;Database=none;Username=none"
        Assert.False(objCommDB.pfcDBOpen())

        Using cnn As New Npgsql.NpgsqlConnection(Environment.GetEnvironmentVariable("H0541MTA_TEST_DB"))
            cnn.Open()
            Dim objTaxmf As New clsTAXMF With {.mcnnMate = cnn}
            Dim objSNAME As New clsSNAME With {.mcnnMate = cnn}
            Dim objSystm As New clsSYSTM With {.mcnnMate = cnn}
            ' Tax 1 switches from 5 to 8 on 20191001. 20140331 is before its first start date and
            ' tax 3 has no rows, so both give 0.
            Assert.Equal({5D, 8D, 0D, 0D}, {objTaxmf.GetTaxInfo(1, 20190930).RITU, objTaxmf.GetTaxInfo(1, 20191001).RITU,
                                            objTaxmf.GetTaxInfo(1, 20140331).RITU, objTaxmf.GetTaxInfo(3, 20240101).RITU})
            objSNAME.mudtSNAME(0).mintKAISYA = 1
            objSNAME.mudtSNAME(0).mintMAIN = 999
            objSNAME.mudtSNAME(0).mlngSUB = 40
            ' The base data has no SNAME row 1/999/40, so the lookup returns False.
            Assert.False(objSNAME.fncその他名_get())
            objSystm.mudtSYSTM(0).mintKAISYA = 2
            ' SYSTM holds only company 1, so company 2 is not found.
            Assert.False(objSystm.fncシステム_get())
        End Using
    End Sub

End Class
