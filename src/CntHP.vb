Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：CntHP
'機能　　：ヘッダー（0:タイトル 1:プログラムID 2:バージョン 3～8:店舗・端末・担当者 11:プリンター）
'******************************************************************************
Public Class CntHP
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Slot 0 is the title. Slots 1 to 11 are joined into the right-hand info text, and slot 8
    ''' holds the staff number set by the range form.
    ''' </summary>
    Public mcntHP_NAME(11) As String

    Private lblTitle As New Label
    Private lblInfo As New Label

    Public Sub New()
        Me.Dock = DockStyle.Top
        Me.Height = 40
        Me.BackColor = Color.Navy
        Me.ForeColor = Color.White
        With lblTitle
            .Dock = DockStyle.Left
            .AutoSize = True
            .Font = New Font(Me.Font.FontFamily, 16, FontStyle.Bold)
        End With
        With lblInfo
            .Dock = DockStyle.Fill
            .TextAlign = ContentAlignment.MiddleRight
        End With
        ' The Fill label is added first, so docking places the title on the left and the info
        ' label takes the space that remains.
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(lblTitle)
    End Sub

    Public Sub mcntHP_Init()
        ReDim mcntHP_NAME(11)
    End Sub

    Public Sub mcntHP_Disp()
        lblTitle.Text = mcntHP_NAME(0)
        ' Joins elements 1 to 11 with single spaces. Unset slots count as empty strings, so they
        ' leave double spaces.
        lblInfo.Text = String.Join(" ", mcntHP_NAME, 1, 11)
        ' Also sets the caption of the hosting form to the title when the control is on one.
        If Me.FindForm() IsNot Nothing Then
            Me.FindForm().Text = mcntHP_NAME(0)
        End If
    End Sub

End Class
