Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsSNAME
'機能　　：その他名称マスター（SNAME）の読込
'******************************************************************************
Public Class clsSNAME

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    ''' <summary>
    ''' Element 0 carries the keys in and the value out.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
    End Structure

    '******************************************************************************
    '機能　　：mudtSNAME(0) の会社・主・副コードの値１を読む（該当なしは False）
    '******************************************************************************
    Public Function fncその他名_get() As Boolean
        Dim objValue As Object

        With mudtSNAME(0)
            ' The three keys are bound as parameters.
            Using cmdSNAME As New OracleCommand("SELECT VALUE1 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB", mcnnMate)
                cmdSNAME.Parameters.AddWithValue("KAISYA", .mintKAISYA)
                cmdSNAME.Parameters.AddWithValue("MAIN", .mintMAIN)
                cmdSNAME.Parameters.AddWithValue("SUB", .mlngSUB)
                ' ExecuteScalar gives the first column of the first row, and Nothing when no row
                ' matches.
                objValue = cmdSNAME.ExecuteScalar()
            End Using
            If objValue Is Nothing Then
                Return False
            End If
            ' On a miss, mdecVALUE1 keeps its previous value.
            .mdecVALUE1 = CDec(objValue)
        End With
        Return True
    End Function

End Class
