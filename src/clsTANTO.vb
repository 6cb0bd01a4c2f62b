Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsTANTO
'機能　　：担当者マスター（このプログラムでは接続の受け渡しのみ）
'******************************************************************************
Public Class clsTANTO

    ''' <summary>
    ''' Set from outside and only held here; no code in this class opens, uses or closes the
    ''' connection.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

End Class
