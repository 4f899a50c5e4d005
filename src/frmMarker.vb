''' <summary>
''' 別バージョンの画面「1-2 校正用ファイル」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmMarker
    Inherits System.Windows.Forms.Form
End Class
