''' <summary>
''' 別バージョンの画面「3-2 コマンド付き」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmAddCom
    Inherits System.Windows.Forms.Form
End Class
