''' <summary>
''' バージョン情報画面。プログラム名（g_AppliTitle）と g_B2indexVersion を表示する。
''' </summary>
Public Class frmAbout

    ''' <summary>
    ''' On load, the window caption and both labels are filled from g_AppliTitle and
    ''' g_B2indexVersion.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = g_AppliTitle & " のバージョン情報"
        Lbl_Title.Text = g_AppliTitle
        Lbl_Version.Text = "バージョン " & g_B2indexVersion
    End Sub

End Class
