Option Strict Off
Option Explicit On

'******************************************************************************
'クラス　：cls日付管理
'機能　　：日付管理（このプログラムでは週開始・期首・締日の受け渡しのみ）
'******************************************************************************
Public Class cls日付管理

    ''' <summary>
    ''' Plain values assigned and read elsewhere; this class stores them without checking or
    ''' deriving anything.
    ''' </summary>
    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer

End Class
