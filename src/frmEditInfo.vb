''' <summary>
''' 別バージョンの画面「２．編集」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmEditInfo
    Inherits System.Windows.Forms.Form
End Class
