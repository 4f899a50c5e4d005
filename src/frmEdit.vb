''' <summary>
''' 別バージョンの画面「2-1 データ編集」。このプログラムでは mdlglobal が生成し、カーソルを設定するだけ。
''' </summary>
Public Class frmEdit
    Inherits System.Windows.Forms.Form
End Class
