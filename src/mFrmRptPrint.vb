Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：mFrmRptPrint
'機能　　：帳票印刷フォーム（このプログラムでは表示・即印字・ＰＤＦを使わないため作成のみ）
'******************************************************************************
Public Class mFrmRptPrint
    Inherits System.Windows.Forms.Form

End Class
