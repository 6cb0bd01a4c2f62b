Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：FrmH0541MTA_設定
'機能　　：設定（画面定義ファイルの各行を編集し、ＯＫで画面定義ファイルへ書き戻す）
'******************************************************************************
Public Class FrmH0541MTA_設定
    Inherits System.Windows.Forms.Form

    Private pnl画面定義 As New Panel
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button
    ''' <summary>
    ''' One row per public field of XmlData. The same array drives both building the rows and
    ''' writing them back, so indexes line up.
    ''' </summary>
    Private mfld画面定義() As System.Reflection.FieldInfo = GetType(mFrmH0541MTA.XmlData).GetFields()
    ''' <summary>
    ''' Parallel to mfld画面定義: text box i edits field i.
    ''' </summary>
    Private mtxt値() As TextBox

    Public Sub New()
        ' A boxed copy, used only for reading initial values.
        Dim objXml As Object = mFrmH0541MTA.mXml画面定義
        Dim intI As Integer

        Me.Text = "設定"
        Me.ClientSize = New Size(900, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        pnl画面定義.SetBounds(0, 0, 900, 560)
        pnl画面定義.AutoScroll = True
        ReDim mtxt値(mfld画面定義.Length - 1)
        For intI = 0 To mfld画面定義.Length - 1
            ' Rows are 26 pixels apart. For example, row 3 puts its label at y=84 and its text box
            ' at y=82.
            pnl画面定義.Controls.Add(New Label With {.Text = mfld画面定義(intI).Name, .Bounds = New Rectangle(4, 6 + intI * 26, 140, 20)})
            ' The field value is converted to text implicitly, so each field must be convertible
            ' to and from a string.
            mtxt値(intI) = New TextBox With {.Text = mfld画面定義(intI).GetValue(objXml), .Bounds = New Rectangle(148, 4 + intI * 26, 720, 22)}
            pnl画面定義.Controls.Add(mtxt値(intI))
        Next
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(700, 566, 90, 28)
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(800, 566, 90, 28)
        ' Cancel closes through its DialogResult. OK has none; its handler sets the result only
        ' after the file is written.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {pnl画面定義, btnOK, btnCancel})
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        'Object 型では値の受け渡しで構造体が複写されるため、ValueType 型で持つ
        Dim objXml As ValueType = mFrmH0541MTA.mXml画面定義
        Dim intI As Integer

        For intI = 0 To mfld画面定義.Length - 1
            ' SetValue on the boxed ValueType changes the box itself, so every field lands in the
            ' same copy.
            mfld画面定義(intI).SetValue(objXml, mtxt値(intI).Text)
        Next
        ' Append is False, so the whole file is replaced in Shift_JIS.
        Using sw As New System.IO.StreamWriter(mFrmH0541MTA.mstrXml画面定義_File, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Call New System.Xml.Serialization.XmlSerializer(GetType(mFrmH0541MTA.XmlData)).Serialize(sw, objXml)
        End Using
        ' The module copy is replaced only after serialization succeeds. If writing throws, the
        ' old definition stays and the dialog stays open.
        mFrmH0541MTA.mXml画面定義 = objXml
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
