Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：FrmMs_Get
'機能　　：マスター検索フォーム（このプログラムでは接続の受け渡しのみ）
'******************************************************************************
Public Class FrmMs_Get
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the connection handed over by the caller. No code in this class uses it.
    ''' </summary>
    Public mcnnMate As OracleConnection

End Class
