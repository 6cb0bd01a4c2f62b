Option Strict Off
Option Explicit On

Namespace NnsTextBox

    '******************************************************************************
    'クラス　：NnsTextBox
    '機能　　：範囲入力ボックス
    '******************************************************************************
    Public Class NnsTextBox
        Inherits System.Windows.Forms.TextBox

    End Class

End Namespace
