''' <summary>
''' 環境設定画面。g_KankyoSetFile（[KANKYO] TableFolder, MakeIndexErrCheck）を OK で保存し、
''' F_INISet と同じ値を g_TABLEfolderName, g_MakeIndexErrCheck に反映する。キャンセルでは何も変えない。
''' </summary>
Public Class frmKankyo

    'フォームロード時：今の設定を表示
    Private Sub frmKankyo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Txt_TableFolder.Text = g_TABLEfolderName
        Chk_MakeIndexErrCheck.Checked = g_MakeIndexErrCheck
    End Sub

    'OK：環境設定ファイルに保存して反映
    Private Sub Btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_OK.Click
        Call F_WriteIniFileValue(g_KankyoSetFile, "KANKYO", "TableFolder", Txt_TableFolder.Text, False)
        Call F_WriteIniFileValue(g_KankyoSetFile, "KANKYO", "MakeIndexErrCheck", CStr(Chk_MakeIndexErrCheck.Checked), False)

        g_MakeIndexErrCheck = Chk_MakeIndexErrCheck.Checked
        ' The table folder decides the five table paths and the tables loaded at start, so both
        ' follow a new folder.
        If g_TABLEfolderName <> Txt_TableFolder.Text Then
            g_TABLEfolderName = Txt_TableFolder.Text
            Call F_TableFNAMESet()
            Call F_LoadTable()
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    'キャンセル
    Private Sub Btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
