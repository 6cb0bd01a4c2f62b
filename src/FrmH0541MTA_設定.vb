Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：FrmH0541MTA_設定
'機能　　：設定（画面定義ファイルの各行を編集し、ＯＫで画面定義ファイルへ書き戻す）
'******************************************************************************
Public Class FrmH0541MTA_設定
    Inherits System.Windows.Forms.Form

    Private dgv画面定義 As New DataGridView
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button
    Private mfld画面定義() As System.Reflection.FieldInfo = GetType(mFrmH0541MTA.XmlData).GetFields()

    Public Sub New()
        Dim objXml As Object = mFrmH0541MTA.mXml画面定義

        Me.Text = "設定"
        Me.ClientSize = New Size(900, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        With dgv画面定義
            .SetBounds(0, 0, 900, 560)
            .AllowUserToAddRows = False
            .Columns.Add("項目", "項目")
            .Columns.Add("値", "値")
            .Columns(0).ReadOnly = True
            .Columns(0).Width = 150
            .Columns(1).Width = 700
            For Each fld As System.Reflection.FieldInfo In mfld画面定義
                .Rows.Add(fld.Name, fld.GetValue(objXml))
            Next
        End With
        btnOK.Text = "ＯＫ"
        btnOK.SetBounds(700, 566, 90, 28)
        btnCancel.Text = "キャンセル"
        btnCancel.SetBounds(800, 566, 90, 28)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {dgv画面定義, btnOK, btnCancel})
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim objXml As Object = mFrmH0541MTA.mXml画面定義
        Dim intI As Integer

        dgv画面定義.EndEdit()
        For intI = 0 To mfld画面定義.Length - 1
            mfld画面定義(intI).SetValue(objXml, dgv画面定義.Rows(intI).Cells(1).Value & "")
        Next
        Using sw As New System.IO.StreamWriter(mFrmH0541MTA.mstrXml画面定義_File, False, System.Text.Encoding.GetEncoding("Shift_JIS"))
            Call New System.Xml.Serialization.XmlSerializer(GetType(mFrmH0541MTA.XmlData)).Serialize(sw, objXml)
        End Using
        mFrmH0541MTA.mXml画面定義 = objXml
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
