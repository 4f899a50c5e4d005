''' <summary>
''' A modal sheet-picker dialog whose caller reads DialogResult: it is OK only when a sheet name is
''' selected in the list, and Cancel when the cancel button closes it. Double-clicking the list runs
''' the same check as the OK button, so both confirmation paths share one validation.
''' </summary>
Public Class frmSelectSheet

    '****************************************************************************
    '* メソッド名 　:　Btn_Cancel_Click
    '*
    '* 機能　      :　キャンセル時の処理
    '*
    '* 引数        :　sender
    '*			   :　e
    '****************************************************************************
    Private Sub Btn_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Cancel.Click
        ' Setting DialogResult before Close lets the caller tell a cancel apart from a
        ' confirmation.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    '****************************************************************************
    '* メソッド名 　:　Btn_OK_Click
    '*
    '* 機能　      :　OK押下時の処理
    '*
    '* 引数        :　sender
    '*			   :　e
    '****************************************************************************
    Private Sub Btn_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_OK.Click
        ' With nothing selected, a warning is shown and the dialog stays open, so OK is never
        ' returned without a selection.
        If (LB_SheetName.SelectedItems.Count = 0) Then
            Call mdlSetting.F_MessageShow("シート名が選択されていません。", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    '****************************************************************************
    '* メソッド名 　:　LB_SheetName_DoubleClick
    '*
    '* 機能　      :　シート一覧ダブルクリック時の処理
    '*
    '* 引数        :　sender
    '*			   :　e
    '****************************************************************************
    Private Sub LB_SheetName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LB_SheetName.DoubleClick
        ' Reusing the OK handler keeps the double-click path under the empty-selection check; a
        ' double-click with no item selected only shows the warning.
        Call Btn_OK_Click(sender, e)
    End Sub

End Class
