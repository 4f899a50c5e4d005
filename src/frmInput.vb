''' <summary>
''' 別バージョンの画面「1-1 入力ファイル」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmInput
    Inherits System.Windows.Forms.Form
End Class
