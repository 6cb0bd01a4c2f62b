Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsTENPO
'機能　　：店舗マスター（このプログラムでは接続の受け渡しのみ）
'******************************************************************************
Public Class clsTENPO

    ''' <summary>
    ''' Set from outside and only held here; nothing in this class opens, queries or closes it.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB

End Class
