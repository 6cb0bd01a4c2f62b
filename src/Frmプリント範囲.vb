Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：Frmプリント範囲
'機能　　：印刷範囲指定（共通）。画面定義の項目・チェック・ラジオを並べ、入力をチェックし、
'　　　　　ファンクションキーを呼出し元へ知らせる（F3 中止・Shift+F1 担当者はここで処理）
'******************************************************************************
Public Class Frmプリント範囲
    Inherits System.Windows.Forms.Form

    Public mcnnMate As OracleConnection
    Public gobjCommDB As clsCommDB
    Public mstr画面定義_File As String
    Public gudtCommandData() As udtCommandData
    Public gudtチェックボックス項目Data() As udtボックス項目Data
    Public gudtラジオボックス項目Data() As udtボックス項目Data
    Public gudt項目Data() As udt項目Data
    ''' <summary>
    ''' Indexed by key number 1 to 24, like CntFP. subFkey_Go ignores a False key, and
    ''' subFkey_Function copies this array to the key bar.
    ''' </summary>
    Public Fkey(24) As Boolean                      'キー押下可能
    ''' <summary>
    ''' Raised by sub中止 while it resets the inputs. subTxt_Lost then skips sub入力チェック.
    ''' </summary>
    Public mblnChk_Cancel As Boolean                '次の入力チェックをしない
    ''' <summary>
    ''' Set by sub入力チェック. While it is True, entering a box does not overwrite the error message.
    ''' </summary>
    Public mblnERR_On As Boolean                    '入力エラーあり
    ''' <summary>
    ''' Copied from modH0541MTA when the form loads and changed only by Shift+F1.
    ''' </summary>
    Public glngIni担当者 As Long

    Public CntHP As New CntHP
    Public WithEvents CntFP As New CntFP

    ''' <summary>
    ''' Named handles to fixed rows: 1 store, 3 date, 5 class, 6 department and 20 year-month-day.
    ''' Each points at the same box as the row array.
    ''' </summary>
    Public txt店舗From As NnsTextBox.NnsTextBox
    Public txt店舗To As NnsTextBox.NnsTextBox
    Public txt日付From As NnsTextBox.NnsTextBox
    Public txt分類From As NnsTextBox.NnsTextBox
    Public txt分類To As NnsTextBox.NnsTextBox
    Public txt部門From As NnsTextBox.NnsTextBox
    Public txt部門To As NnsTextBox.NnsTextBox
    Public txt年月日From As NnsTextBox.NnsTextBox
    Public txt年月日To As NnsTextBox.NnsTextBox

    Public Event Frmプリント範囲_ShownGo()
    Public Event Frmプリント範囲_Disp_New_Go()
    ''' <summary>
    ''' Out carries a key number. The text-box events carry the row number, and the button events
    ''' carry the button number 1 to 8.
    ''' </summary>
    Public Event Frmプリント範囲_Out(ByVal e As Integer)
    Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
    Public Event Frmプリント範囲_Lost(ByVal e As Integer)
    Public Event Frmプリント範囲_Got(ByVal e As Integer)
    Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
    Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

    '項目 1～23 の名称・From・To
    Private mlbl項目(23) As Label
    ''' <summary>
    ''' Rows 1 to 23. Slot 0 is unused.
    ''' </summary>
    Private mtxtFrom(23) As NnsTextBox.NnsTextBox
    Private mtxtTo(23) As NnsTextBox.NnsTextBox

    Public Sub New()
        Dim intI As Integer

        Me.ClientSize = New Size(1012, 700)
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ControlBox = False
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        For intI = 1 To 23
            mlbl項目(intI) = New Label With {.AutoSize = True, .Visible = False}
            ' From and To share the row number as Tag. Handlers can tell the row but not which of
            ' the two boxes fired.
            mtxtFrom(intI) = New NnsTextBox.NnsTextBox With {.Tag = intI, .Visible = False}
            mtxtTo(intI) = New NnsTextBox.NnsTextBox With {.Tag = intI, .Visible = False}
            For Each txtBox As NnsTextBox.NnsTextBox In {mtxtFrom(intI), mtxtTo(intI)}
                AddHandler txtBox.Enter, AddressOf subTxt_Got
                AddHandler txtBox.Leave, AddressOf subTxt_Lost
                AddHandler txtBox.TextChanged, AddressOf subTxt_Chg
                ' All 46 boxes share these four handlers.
                AddHandler txtBox.KeyDown, AddressOf subTxt_KeyDown
            Next
            Me.Controls.AddRange(New Control() {mlbl項目(intI), mtxtFrom(intI), mtxtTo(intI)})
        Next
        txt店舗From = mtxtFrom(1) : txt店舗To = mtxtTo(1)
        txt日付From = mtxtFrom(3)
        txt分類From = mtxtFrom(5) : txt分類To = mtxtTo(5)
        txt部門From = mtxtFrom(6) : txt部門To = mtxtTo(6)
        txt年月日From = mtxtFrom(20) : txt年月日To = mtxtTo(20)
        ' The header and key bar are added after the rows.
        Me.Controls.Add(CntHP)
        Me.Controls.Add(CntFP)
    End Sub

    '******************************************************************************
    '機能　　：画面定義に従って項目・チェックボックス・ラジオボックスを並べる
    '******************************************************************************
    Private Sub Frmプリント範囲_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim intI As Integer

        glngIni担当者 = modH0541MTA.glngIni担当者
        For intI = 1 To 23
            ' gudt項目Data must be filled for rows 1 to 23 before the form loads.
            With gudt項目Data(intI)
                mlbl項目(intI).Text = .mstrName.Trim
                ' The label sits 150 pixels left of the From box and 3 pixels lower.
                mlbl項目(intI).Location = New Point(.mintPosX - 150, .mintPosY + 3)
                ' Width is 10 pixels per byte plus 12. For 8 bytes the width is 92, so the To box
                ' starts at mintPosX+112.
                mtxtFrom(intI).SetBounds(.mintPosX, .mintPosY, .mintNnsMaxByte * 10 + 12, 22)
                mtxtTo(intI).SetBounds(.mintPosX + mtxtFrom(intI).Width + 20, .mintPosY, mtxtFrom(intI).Width, 22)
                mtxtFrom(intI).MaxLength = .mintNnsMaxByte
                mtxtTo(intI).MaxLength = .mintNnsMaxByte
                ' From gets 2n and To gets 2n+1. Tab order follows mintIndex, with From before To
                ' in each row.
                mtxtFrom(intI).TabIndex = .mintIndex * 2
                mtxtTo(intI).TabIndex = .mintIndex * 2 + 1
                mlbl項目(intI).Visible = (.mintFlag = 1)
                mtxtFrom(intI).Visible = (.mintFlag = 1)
                ' The To box shows only when the row is shown and its To flag is 1.
                mtxtTo(intI).Visible = (.mintFlag = 1 And .mintToTxtFlag = 1)
            End With
        Next
        For intI = 1 To 2
            ' The loop number becomes the GroupBox tag. sub選択_Chg uses it to pick which event to
            ' raise.
            subグループ_Set(gudtチェックボックス項目Data(intI), intI, False)
        Next
        For intI = 1 To 3
            subグループ_Set(gudtラジオボックス項目Data(intI), intI, True)
        Next
        ' Runs after layout, so text changes go to boxes that are already placed.
        sub初期値_Set()
    End Sub

    Private Sub subグループ_Set(ByVal udtData As udtボックス項目Data, ByVal intNo As Integer, ByVal blnRadio As Boolean)
        Dim gbxGroup As GroupBox
        Dim btnItem As ButtonBase
        ' Boxed once so fnc定義値 can read numbered fields by name.
        Dim objData As Object = udtData
        Dim intK As Integer

        ' A group whose flag is not 1 gets no GroupBox at all.
        If udtData.mintFlag <> 1 Then Exit Sub
        gbxGroup = New GroupBox With {.Text = udtData.mstrGbxNm.Trim, .Tag = intNo,
            .Location = New Point(udtData.mintLocationX, udtData.mintLocationY),
            .Size = New Size(udtData.mintSizeWidth, udtData.mintSizeHeight)}
        ' Up to 8 buttons per group. Field names are built from the number, for example
        ' "mblnchkNm3Flag", "mstrchkNm3" and "mintchkNm3_X".
        For intK = 1 To 8
            If fnc定義値(objData, "mblnchkNm" & intK & "Flag") Then
                If blnRadio Then
                    ' Checked is set in the initializer before the handler is attached, so the
                    ' defined start state raises no change event. Radio buttons in one GroupBox
                    ' are mutually exclusive.
                    btnItem = New RadioButton With {.Checked = fnc定義値(objData, "mblnchkNm" & intK & "_Chk")}
                    AddHandler CType(btnItem, RadioButton).CheckedChanged, AddressOf sub選択_Chg
                Else
                    btnItem = New CheckBox With {.Checked = fnc定義値(objData, "mblnchkNm" & intK & "_Chk")}
                    AddHandler CType(btnItem, CheckBox).CheckedChanged, AddressOf sub選択_Chg
                End If
                ' The button number 1 to 8 is passed on in the change events.
                btnItem.Tag = intK
                btnItem.Text = fnc定義値(objData, "mstrchkNm" & intK)
                btnItem.AutoSize = True
                btnItem.Location = New Point(fnc定義値(objData, "mintchkNm" & intK & "_X"), fnc定義値(objData, "mintchkNm" & intK & "_Y"))
                gbxGroup.Controls.Add(btnItem)
            End If
        Next
        Me.Controls.Add(gbxGroup)
    End Sub

    Private Function fnc定義値(ByVal objData As Object, ByVal strName As String) As Object
        ' strName must match a public field exactly. GetField looks it up by case-sensitive name.
        Return objData.GetType().GetField(strName).GetValue(objData)
    End Function

    '******************************************************************************
    '機能　　：入力ボックスを初期範囲にする（処理店舗が 99999 以外なら店舗はその店舗で固定）
    '******************************************************************************
    Private Sub sub初期値_Set()
        Dim intI As Integer

        For intI = 1 To 23
            With gudt項目Data(intI)
                ' Row 16 is text and keeps its stored strings, with only From trimmed. The other
                ' rows show their numeric initial limits.
                If intI = 16 Then
                    mtxtFrom(intI).Text = .mstrInitFrom.Trim
                    mtxtTo(intI).Text = .mstrInitTo
                Else
                    mtxtFrom(intI).Text = CStr(.mlngInitFrom)
                    mtxtTo(intI).Text = CStr(.mlngInitTo)
                End If
            End With
        Next
        ' 99999 means every store. Any other value locks both store boxes to it; for example, 12
        ' sets both to "12" and disables them.
        If gintIni処理店舗 <> 99999 Then
            txt店舗From.Text = CStr(gintIni処理店舗)
            txt店舗To.Text = CStr(gintIni処理店舗)
            txt店舗From.Enabled = False
            txt店舗To.Enabled = False
        End If
    End Sub

    Private Sub Frmプリント範囲_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        ' ShownGo is always raised before Disp_New_Go.
        RaiseEvent Frmプリント範囲_ShownGo()
        RaiseEvent Frmプリント範囲_Disp_New_Go()
    End Sub

    Private Sub subTxt_Got(ByVal sender As Object, ByVal e As EventArgs)
        'エラー表示中はエラーのメッセージを残す
        If mblnERR_On = False Then
            ' The hint is the entered row's Memo1.
            CntFP.mcntFPstrMsg = gudt項目Data(sender.Tag).mstrMemo1.Trim
            CntFP.cntsubFP_Disp(5)
        End If
        RaiseEvent Frmプリント範囲_Got(sender.Tag)
    End Sub

    Private Sub subTxt_Lost(ByVal sender As Object, ByVal e As EventArgs)
        If mblnChk_Cancel = False Then
            ' Checks every shown row, not only the one being left.
            sub入力チェック()
        End If
        RaiseEvent Frmプリント範囲_Lost(sender.Tag)
    End Sub

    Private Sub subTxt_Chg(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Frmプリント範囲_Txtchg(sender.Tag)
    End Sub

    Private Sub subTxt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress swallows the Enter. TxtIn is raised before focus moves on, and
            ' focus wraps from the last box to the first.
            e.SuppressKeyPress = True
            RaiseEvent Frmプリント範囲_TxtIn(sender.Tag)
            Me.SelectNextControl(sender, True, True, True, True)
        End If
    End Sub

    Private Sub sub選択_Chg(ByVal sender As Object, ByVal e As EventArgs)
        Dim intK As Integer = sender.Tag

        ' The key is the button type plus the group number. For example, a radio button in group 2
        ' gives "Rbn2".
        Select Case If(TypeOf sender Is RadioButton, "Rbn", "Chk") & sender.Parent.Tag
            Case "Rbn1" : RaiseEvent Frmプリント範囲_Rbn1Chg(intK)
            Case "Rbn2" : RaiseEvent Frmプリント範囲_Rbn2Chg(intK)
            Case "Rbn3" : RaiseEvent Frmプリント範囲_Rbn3Chg(intK)
            Case "Chk1" : RaiseEvent Frmプリント範囲_Chk1Chg(intK)
            Case "Chk2" : RaiseEvent Frmプリント範囲_Chk2chg(intK)
        End Select
    End Sub

    '******************************************************************************
    '機能　　：表示中の項目の入力チェック（数値・初期範囲内・From≦To）
    '　　　　　誤りがあれば mblnERR_On を立て、その項目の Memo1 をメッセージ欄に出す
    '******************************************************************************
    Private Sub sub入力チェック()
        Dim intI As Integer

        ' Cleared first, so a passing check removes the error state. Only the first failing row in
        ' number order sets the message.
        mblnERR_On = False
        For intI = 1 To 23
            If gudt項目Data(intI).mintFlag = 1 AndAlso fnc範囲チェック(intI) = False Then
                mblnERR_On = True
                CntFP.mcntFPstrMsg = gudt項目Data(intI).mstrMemo1.Trim
                CntFP.cntsubFP_Disp(5)
                Exit Sub
            End If
        Next
    End Sub

    Private Function fnc範囲チェック(ByVal intI As Integer) As Boolean
        ' Slashes are stripped, so "12/34" is checked as 1234.
        Dim strFrom As String = Replace(mtxtFrom(intI).Text, "/", "")
        Dim strTo As String = Replace(mtxtTo(intI).Text, "/", "")
        Dim lngFrom As Long
        Dim lngTo As Long

        With gudt項目Data(intI)
            ' With no To box, From is checked as both ends.
            If .mintToTxtFlag <> 1 Then
                strTo = strFrom
            End If
            '品番は英数字のため大小のみ
            If intI = 16 Then
                ' Row 16 has no bounds and is compared by ordinal order only. "A1" to "B0" passes,
                ' and two empty boxes pass.
                Return String.CompareOrdinal(strFrom, strTo) <= 0
            End If
            ' An empty or non-numeric box fails.
            If Long.TryParse(strFrom, lngFrom) = False OrElse Long.TryParse(strTo, lngTo) = False Then
                Return False
            End If
            ' Example with an initial range of 1 to 999: From 5 To 3 fails, From 0 fails, and 5 to
            ' 999 passes.
            Return lngFrom >= .mlngInitFrom AndAlso lngTo <= .mlngInitTo AndAlso lngFrom <= lngTo
        End With
    End Function

    '******************************************************************************
    '機能　　：ファンクションキー（F1～F12:1～12 Shift+F1～F12:13～24）
    '******************************************************************************
    Private Sub Frmプリント範囲_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
            ' Handled stops the key from reaching the focused box.
            e.Handled = True
            ' Example: Shift+F5 gives 116-112+1+12 = 17.
            subFkey_Go(e.KeyCode - Keys.F1 + 1 + If(e.Shift, 12, 0))
        ElseIf e.KeyCode = Keys.ShiftKey Then
            ' The row is redrawn on Shift down and up, so the labels follow the modifier.
            CntFP.cntsubFP_Disp(1)
        End If
    End Sub

    Private Sub Frmプリント範囲_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.ShiftKey Then
            CntFP.cntsubFP_Disp(1)
        End If
    End Sub

    Private Sub CntFP_cntFP_Click(ByVal intKey As Integer) Handles CntFP.cntFP_Click
        subFkey_Go(intKey)
    End Sub

    Private Sub subFkey_Go(ByVal intKey As Integer)
        ' Applies to both keyboard and label clicks. Fkey must be sized for index 24.
        If Fkey(intKey) = False Then Exit Sub
        Select Case intKey
            Case 3
                sub中止()
            Case 13
                ' The dialog title is key 13's button name and the default is the current number
                ' as five digits, for example 42 becomes "00042". Cancel returns an empty string,
                ' which sub担当者_Set rejects.
                sub担当者_Set(InputBox("担当者番号を入力してください。（０－９９９９９）", CntFP.mcntFPstrB_NAME(13), Format(glngIni担当者, "00000")))
            Case Else
                ' The check runs before Out, so the caller's handler can read mblnERR_On.
                sub入力チェック()
                RaiseEvent Frmプリント範囲_Out(intKey)
        End Select
    End Sub

    '******************************************************************************
    '機能　　：中止（入力を初期値に戻し、エラーとメッセージを消す）
    '******************************************************************************
    Private Sub sub中止()
        ' The flag spans the reset and the caller's Disp_New_Go handler, so no check fires on
        ' half-reset values.
        mblnChk_Cancel = True
        sub初期値_Set()
        mblnERR_On = False
        CntFP.mcntFPstrMsg = ""
        CntFP.cntsubFP_Disp(5)
        RaiseEvent Frmプリント範囲_Disp_New_Go()
        mblnChk_Cancel = False
    End Sub

    '******************************************************************************
    '機能　　：担当者変更（0～99999 以外は変更しない）
    '******************************************************************************
    Private Sub sub担当者_Set(ByVal str担当者 As String)
        Dim lng担当者 As Long

        ' Accepts 0 to 99999. For example, "100000" or "abc" leaves the staff number unchanged and
        ' shows the error text.
        If Long.TryParse(str担当者, lng担当者) AndAlso lng担当者 >= 0 AndAlso lng担当者 <= 99999 Then
            glngIni担当者 = lng担当者
            ' Header slot 8 shows the staff number.
            CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            CntHP.mcntHP_Disp()
            CntFP.mcntFPstrMsg = ""
        Else
            CntFP.mcntFPstrMsg = "担当者番号が正しくありません。担当者は変更していません。"
        End If
        CntFP.cntsubFP_Disp(5)
        ' The key row is redrawn from the Shift state read now.
        CntFP.cntsubFP_Disp(1)
    End Sub

    Public Sub subFkey_Function()
        Dim intI As Integer

        ' The caller must run this after changing Fkey. Until then the bar shows the old
        ' enablement.
        For intI = 1 To 24
            CntFP.mcntFPintF_FUNC(intI) = Fkey(intI)
        Next
        CntFP.cntsubFP_Disp(1)
    End Sub

End Class
