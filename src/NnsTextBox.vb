Option Strict Off
Option Explicit On

Namespace NnsTextBox
    '**********************************************************
    '　　入力テキストボックス（プリント範囲画面の各項目）
    '**********************************************************
    Public Class NnsTextBox
        Inherits TextBox
    End Class
End Namespace
