Option Strict Off
Option Explicit On

'******************************************************************************
'ジョブごとのテスト（ホストの起動から範囲ダイアログの操作まで）
'******************************************************************************
Public Class JobTests

    ''' <summary>
    ''' Plain start with fresh data. It checks the title, program ID and 担当者 00001 in the header,
    ''' which keys are enabled, the default ranges and which date boxes show. It then checks that
    ''' the deleted screen definition was recreated and no other form opened.
    ''' </summary>
    <Fact>
    Public Sub 起動_設定とマスターを読み画面定義を作り範囲ダイアログを出す()
        subData()
        subIni()
        subStart(Sub(frm)
                     Assert.Equal("価格変更CSV作成", frm.Text)
                     Assert.Equal("H0541MTA", frm.CntHP.mcntHP_NAME(1))
                     Assert.Equal("00001", frm.CntHP.mcntHP_NAME(8))
                     Assert.Equal({True, True, True, True, True}, {frm.Fkey(1), frm.Fkey(3), frm.Fkey(8), frm.Fkey(13), frm.Fkey(17)})
                     Assert.Equal({False, False, False, False}, {frm.Fkey(5), frm.Fkey(6), frm.Fkey(7), frm.Fkey(12)})
                     Assert.Equal({"1", "99999", "0", "9999"}, {frm.txt店舗From.Text, frm.txt店舗To.Text, frm.txt部門From.Text, frm.txt部門To.Text})
                     Assert.True(frm.txt年月日To.Visible)
                     Assert.False(frm.txt日付From.Visible)
                     ' 4 and 20 match the SYSTM row (1,4,20), and 3 matches the last value of
                     ' SNAME row (1,999,79,3).
                     Assert.Equal({3, 0, 4, 20}, {gintTANI, gintSyohnTenpoLock, gint期首, gint締日})
                 End Sub)
        Assert.True(IO.File.Exists(strDef))
        Assert.Empty(glstModal)
    End Sub

    ''' <summary>
    ''' F8 with a queued save gives one file dialog, message 27 and the remembered folder, and the
    ''' Shift_JIS file is checked line by line.
    ''' </summary>
    <Fact>
    Public Sub F8_抽出した商品を表題と見出しB付きでShiftJISのCSVに書く()
        Dim strFile As String = IO.Path.GetTempPath() & "h0541mta_f8.csv"

        subData()
        ' Adds a store-3, department-20 product with a 13-digit code, which must appear as the
        ' last CSV row.
        subSQL("INSERT INTO SYOHN VALUES (1,3,4901234567894,'ノート',20,1,100,110,200,220,2,200,216,1,0,20240105)")
        subIni()
        IO.File.Delete(strFile)
        subStart(Sub(frm)
                     ' The save action must be queued before F8, because the timer only acts on a
                     ' dialog that is already open.
                     subSave(strFile)
                     subKey(frm, Keys.F8)
                     Assert.Equal({"DialogForm"}, glstModal)
                     Assert.Equal(fncMsg(27), frm.CntFP.mcntFPstrMsg)
                     Assert.Equal(IO.Path.GetDirectoryName(strFile), gstrIniCSV_WRITE_PATHLast)
                 End Sub)
        ' Rows come out ordered by store, not in insertion order. 1004, which has a deletion date,
        ' and company 2's 1006 are absent. Department 99 has no BUMON row, so its name is a single
        ' space. Costs keep two decimals and 129.6 becomes 130. Each rate is looked up by tax
        ' number: 1 gives 8 and 2 gives 10, while 3 and 0 have no TAXMF row and give 0.
        Assert.Equal({"価格変更CSV作成(H0541MTA)",
                      "店舗,部門,部門名称,商品,商品名称,コード,開始日,売上税区分,原価(抜き),原価(込み),税１売価(抜き),税１売価(込み),税１率,税２売価(抜き),税２売価(込み),税２率,",
                      "1,10,食品,1001,おにぎり,1001,,1,80.00,86.40,120,130,8,120,132,10,",
                      "1,20,日用品,1002,洗剤,1002,,1,200.00,220.00,300,330,10,300,324,8,",
                      "2,0, ,1003,消しゴム,1003,,1,50.00,55.00,100,110,0,100,110,0,",
                      "3,10,食品,1005,パン,1005,,1,90.00,97.20,150,162,8,150,165,10,",
                      "3,20,日用品,4901234567894,ノート,4901234567894,,1,100.00,110.00,200,220,10,200,216,8,"}, IO.File.ReadAllLines(strFile, Shift_JIS))
    End Sub

    ''' <summary>
    ''' A From above To and a blank From both stop F8 with message 17 before any file dialog, so
    ''' nothing is recorded.
    ''' </summary>
    <Fact>
    Public Sub F8_範囲が誤っていれば警告17を出しCSVダイアログを開かない()
        subData()
        subIni()
        subStart(Sub(frm)
                     frm.txt部門From.Text = "50"
                     frm.txt部門To.Text = "10"
                     subKey(frm, Keys.F8)
                     Assert.Equal(fncMsg(17), frm.CntFP.mcntFPstrMsg)
                     frm.txt部門From.Text = ""
                     frm.txt部門To.Text = "10"
                     subKey(frm, Keys.F8)
                     Assert.Equal(fncMsg(17), frm.CntFP.mcntFPstrMsg)
                 End Sub)
        Assert.Empty(glstModal)
    End Sub

    <Fact>
    Public Sub ShiftF5_設定で変えた画面定義を書き戻し次の起動で読む()
        ' Position of Xml帳票ヘッダーB among XmlData's fields, used to index the settings form's mtxt値
        ' boxes, which the test takes to follow field order.
        Dim intB As Integer = Array.FindIndex(GetType(mFrmH0541MTA.XmlData).GetFields(), Function(f) f.Name = "Xml帳票ヘッダーB")

        subData()
        subIni()
        subStart(Sub(frm)
                     gdicModal("FrmH0541MTA_設定") = Sub(frmSet)
                                                       Dim txtB As TextBox = fncField(frmSet, "mtxt値")(intB)
                                                       ' Renames the first real column of header B; 'Dummy'
                                                       ' stays as the leading placeholder.
                                                       txtB.Text = txtB.Text.Replace("Dummy,店舗,", "Dummy,店舗番号,")
                                                       frmSet.Controls.OfType(Of Button)().First(Function(b) b.Text = "ＯＫ").PerformClick()
                                                   End Sub
                     subKey(frm, Keys.F5 Or Keys.Shift)
                     Assert.Equal({"FrmH0541MTA_設定"}, glstModal)
                 End Sub)
        Assert.Contains("<Xml帳票ヘッダーB>Dummy,店舗番号,部門,", IO.File.ReadAllText(strDef, Shift_JIS))
        subStart(Sub(frm)
                     ' The next start reads the saved file, so header set B in element 2 now
                     ' begins with 店舗番号.
                     Assert.Equal("店舗番号", gudt帳票ヘッダー項目Data(2).mstrHeaderNm1)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ShiftF1とF1_担当者を変えて終了すると担当者と最後のCSVフォルダを保存する()
        ' Queues an answer for the next input form named Form: it types into the first text box
        ' and presses OK.
        Dim subAnswer = Sub(strAns As String)
                            gdicModal("Form") = Sub(frmInput)
                                                    frmInput.Controls.OfType(Of TextBox)().First().Text = strAns
                                                    frmInput.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                                End Sub
                        End Sub
        Dim strXml As String

        subData()
        subIni()
        subStart(Sub(frm)
                     subAnswer("abc")
                     ' 'abc' is refused: the header keeps 00001 and a 担当者 message appears.
                     subKey(frm, Keys.F1 Or Keys.Shift)
                     Assert.Equal("00001", frm.CntHP.mcntHP_NAME(8))
                     Assert.Contains("担当者", frm.CntFP.mcntFPstrMsg)
                     subAnswer("42")
                     subKey(frm, Keys.F1 Or Keys.Shift)
                     Assert.Equal("00042", frm.CntHP.mcntHP_NAME(8))
                     ' Set directly, so the check proves the F1 exit writes whatever value the
                     ' global holds.
                     gstrIniCSV_WRITE_PATHLast = "/tmp/h0541mta_last"
                 End Sub)
        strXml = IO.File.ReadAllText(strINI & "初期設定.xml")
        Assert.Contains("<Xml担当者>00042</Xml担当者>", strXml)
        Assert.Contains("<XmlCSV_WRITE_PATHLast>/tmp/h0541mta_last</XmlCSV_WRITE_PATHLast>", strXml)
    End Sub

    <Fact>
    Public Sub F3_入力を初期値に戻しエラーを消す()
        subData()
        subIni()
        subStart(Sub(frm)
                     frm.txt部門From.Text = "abc"
                     ' Invokes the private lost-focus handler directly to raise the input error.
                     fncCall(frm, "subTxt_Lost", frm.txt部門From, EventArgs.Empty)
                     Assert.True(frm.mblnERR_On)
                     ' F3 restores the default 0 and clears both the error flag and the cancel
                     ' flag.
                     subKey(frm, Keys.F3)
                     Assert.False(frm.mblnERR_On)
                     Assert.False(frm.mblnChk_Cancel)
                     Assert.Equal("0", frm.txt部門From.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub コマンド_最初の値を処理タイプにする()
        subData()
        subIni()
        subStart(Sub(frm)
                     ' Writes the private command text by reflection, then rebuilds item data
                     ' before running command handling.
                     frmHost.GetType().GetField("mstrCommand", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frmHost, "2,B")
                     fncCall(frmHost, "subXml_to_項目Data")
                     fncCall(frmHost, "subCommand_処理")
                     Assert.Equal(2, gint処理タイプ)
                     Assert.Equal("B", gudtCommandData(2).mstrCommand)
                 End Sub)
    End Sub

End Class
