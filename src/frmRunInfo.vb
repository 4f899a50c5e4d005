''' <summary>
''' 別バージョンの画面「３．出力」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmRunInfo
    Inherits System.Windows.Forms.Form
End Class
