''' <summary>
''' 別バージョンの画面「3-1 タブ区切り」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmSplitTab
    Inherits System.Windows.Forms.Form
End Class
