Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsTAXMF
'機能　　：税率マスター（TAXMF）の読込
'******************************************************************************
Public Class clsTAXMF

    ''' <summary>
    ''' Must already be open when GetTaxInfo runs, because the query executes on it directly and
    ''' never opens it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

    Public Structure TaxInfo
        Public RITU As Decimal
    End Structure

    '******************************************************************************
    '機能　　：税番号 intTaxNo の intDate（yyyyMMdd）時点の税率（開始日が最も新しいもの）
    '　　　　　該当なしは RITU 0
    '******************************************************************************
    Public Function GetTaxInfo(ByVal intTaxNo As Integer, ByVal intDate As Integer) As TaxInfo
        Dim objRitu As Object

        ' Takes the rate with the latest start date not after intDate. For tax 1 starting 20140401
        ' at 5 and 20191001 at 8, 20190930 gives 5 and 20191001 gives 8.
        Using cmdTAXMF As New OracleCommand("SELECT RITU FROM TAXMF WHERE TAXNO = :TAXNO AND STRDATE <= :STRDATE ORDER BY STRDATE DESC LIMIT 1", mcnnMate)
            cmdTAXMF.Parameters.AddWithValue("TAXNO", intTaxNo)
            cmdTAXMF.Parameters.AddWithValue("STRDATE", intDate)
            objRitu = cmdTAXMF.ExecuteScalar()
        End Using
        ' No matching row returns Nothing and a null rate returns DBNull; both leave RITU at its
        ' default 0.
        If objRitu IsNot Nothing AndAlso Not IsDBNull(objRitu) Then
            GetTaxInfo.RITU = CDec(objRitu)
        End If
    End Function

End Class
