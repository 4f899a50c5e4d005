''' <summary>
''' 別バージョンの画面「タグの読換」。このプログラムでは mdlSetting.F_UpdateFileName が生成し、
''' 表示せずに出力ファイルリストの更新だけに使う。
''' </summary>
Public Class frmConvTag
    Inherits System.Windows.Forms.Form

    '出力ファイルリストを入力ファイルリストから作り直す（Mode は呼び出し元が 0 を渡すだけ）
    Public Sub F_UpdataOutFileList(ByVal Mode As Integer)
        F_UpdateOnlyFolder()
    End Sub
End Class
