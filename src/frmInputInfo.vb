''' <summary>
''' 別バージョンの画面「１．入力」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmInputInfo
    Inherits System.Windows.Forms.Form
End Class
