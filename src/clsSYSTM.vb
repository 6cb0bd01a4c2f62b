Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsSYSTM
'機能　　：システムマスター（SYSTM）の読込
'******************************************************************************
Public Class clsSYSTM

    Public mcnnMate As OracleConnection
    ''' <summary>
    ''' Element 0 carries the company in and the period start and closing day out.
    ''' </summary>
    Public mudtSYSTM(0) As udtSYSTM

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer                '期首
        Public mintSIME As Integer                  '締日
    End Structure

    Public Sub subシステム_Clear_All()
        ' ReDim zeroes the company code too, so set mintKAISYA after clearing.
        ReDim mudtSYSTM(0)
    End Sub

    '******************************************************************************
    '機能　　：mudtSYSTM(0) の会社のシステムマスターを読む（該当なしは False）
    '******************************************************************************
    Public Function fncシステム_get() As Boolean
        With mudtSYSTM(0)
            Using cmdSYSTM As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :KAISYA", mcnnMate)
                cmdSYSTM.Parameters.AddWithValue("KAISYA", .mintKAISYA)
                Using rdrSYSTM As OracleDataReader = cmdSYSTM.ExecuteReader()
                    ' With no row, False is returned and HAJIME and SIME keep their old values.
                    ' Leaving inside Using still disposes the reader and command.
                    If rdrSYSTM.Read() = False Then
                        Return False
                    End If
                    ' Only the first row is read if several match.
                    .mintHAJIME = CInt(rdrSYSTM("HAJIME"))
                    .mintSIME = CInt(rdrSYSTM("SIME"))
                End Using
            End Using
        End With
        Return True
    End Function

End Class
