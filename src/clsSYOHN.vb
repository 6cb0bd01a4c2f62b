Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：clsSYOHN
'機能　　：商品マスター（このプログラムでは接続と店舗ロックの受け渡しのみ）
'******************************************************************************
Public Class clsSYOHN

    ''' <summary>
    ''' Fields only. The caller sets them to share the connection, the common object and the store
    ''' lock value.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB
    Public mintSyohnTenpoLock As Integer

End Class
