Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：CntFP
'機能　　：ファンクションキーバー（キー 1～12:F1～F12 13～24:Shift+F1～F12）
'　　　　　メッセージ欄と進行状況バー
'******************************************************************************
Public Class CntFP
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Indexed by key number: 1 to 12 are F1 to F12 and 13 to 24 are Shift+F1 to F12. Index 0 is
    ''' never read. Mode 1 of cntsubFP_Disp copies each entry into the matching label's Enabled, so
    ''' a false entry greys out the key.
    ''' </summary>
    Public mcntFPintF_FUNC(24) As Boolean           '押下可能
    Public mcntFPstrL_NAME(24) As String            'キー名
    Public mcntFPstrB_NAME(24) As String            'ボタン名
    ''' <summary>
    ''' Back and fore colours per key number, with the same 1 to 24 indexing. After mcntFP_Init
    ''' every entry is Color.Empty until the caller fills it.
    ''' </summary>
    Public mcntFPcolBColor(24) As Color
    Public mcntFPcolFColor(24) As Color
    ''' <summary>
    ''' Shown only when cntsubFP_Disp(5) runs. Assigning it alone changes nothing on screen.
    ''' </summary>
    Public mcntFPstrMsg As String = ""
    ''' <summary>
    ''' Element 0 is the maximum and element 1 the current value. cntsubFP_Disp(6) clamps both
    ''' before use, so negative or too-large values are accepted.
    ''' </summary>
    Public mcntFPintPbar(1) As Integer              '0:最大値 1:現在値

    'ボタンのクリック（キー番号）
    Public Event cntFP_Click(ByVal intKey As Integer)

    ''' <summary>
    ''' Slots 1 to 12 hold the on-screen keys. Slot 0 stays Nothing.
    ''' </summary>
    Private mlblKey(12) As Label
    Private lblMsg As New Label
    Private pbrBar As New ProgressBar
    ''' <summary>
    ''' Set only by cntsubFP_Disp(1) and added to the clicked label's tag. A click therefore reports
    ''' the row last drawn, not the Shift state at the moment of the click.
    ''' </summary>
    Private mintShift As Integer                    '表示中のキー番号のずれ（0 または 12）

    Public Sub New()
        Dim intI As Integer

        Me.Dock = DockStyle.Bottom
        Me.Height = 84
        With lblMsg
            .SetBounds(4, 2, 800, 20)
            .ForeColor = Color.Blue
        End With
        pbrBar.SetBounds(808, 4, 196, 14)
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(pbrBar)
        For intI = 1 To 12
            mlblKey(intI) = New Label
            With mlblKey(intI)
                ' Keys are 80 wide on an 84 pitch. Key 1 starts at x=4 and key 12 at 4+11*84=928,
                ' ending at 1008.
                .SetBounds(4 + (intI - 1) * 84, 26, 80, 52)
                .BorderStyle = BorderStyle.Fixed3D
                .TextAlign = ContentAlignment.MiddleCenter
                ' The tag holds the on-screen position 1 to 12. subKey_Click reads it back to
                ' build the key number.
                .Tag = intI
            End With
            AddHandler mlblKey(intI).Click, AddressOf subKey_Click
            Me.Controls.Add(mlblKey(intI))
        Next
    End Sub

    ''' <summary>
    ''' ReDim drops every setting. Flags become False, names Nothing, colours Empty and progress 0.
    ''' Nothing is redrawn until cntsubFP_Disp is called.
    ''' </summary>
    Public Sub mcntFP_Init()
        ReDim mcntFPintF_FUNC(24)
        ReDim mcntFPstrL_NAME(24)
        ReDim mcntFPstrB_NAME(24)
        ReDim mcntFPcolBColor(24)
        ReDim mcntFPcolFColor(24)
        ReDim mcntFPintPbar(1)
        mcntFPstrMsg = ""
    End Sub

    '******************************************************************************
    '機能　　：表示（1:ボタン Shift 押下中は 13～24 5:メッセージ 6:進行状況バー）
    '******************************************************************************
    Public Sub cntsubFP_Disp(ByVal intMode As Integer)
        Dim intI As Integer

        Select Case intMode
            Case 1
                ' Shift is read at display time through Control.ModifierKeys. Calling mode 1 on
                ' Shift down and on Shift up switches the row.
                mintShift = If((Control.ModifierKeys And Keys.Shift) = Keys.Shift, 12, 0)
                For intI = 1 To 12
                    With mlblKey(intI)
                        ' Example: with Shift held, label 1 shows key 13's key name and button
                        ' name on two lines.
                        .Text = mcntFPstrL_NAME(intI + mintShift) & vbCrLf & mcntFPstrB_NAME(intI + mintShift)
                        .BackColor = mcntFPcolBColor(intI + mintShift)
                        .ForeColor = mcntFPcolFColor(intI + mintShift)
                        .Enabled = mcntFPintF_FUNC(intI + mintShift)
                    End With
                Next
            Case 5
                lblMsg.Text = mcntFPstrMsg
                ' Refresh repaints at once, so the message appears even while the caller is still
                ' busy.
                lblMsg.Refresh()
            Case 6
                ' Maximum is set before Value so Value is checked against the new range. Example:
                ' max 100 and current 150 show 100, current -5 shows 0, and max -3 becomes 0.
                pbrBar.Maximum = Math.Max(mcntFPintPbar(0), 0)
                pbrBar.Value = Math.Min(Math.Max(mcntFPintPbar(1), 0), pbrBar.Maximum)
                pbrBar.Refresh()
        End Select
    End Sub

    Private Sub subKey_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Example: label 3 with the Shift row shown raises key 15.
        RaiseEvent cntFP_Click(CInt(sender.Tag) + mintShift)
    End Sub

End Class
