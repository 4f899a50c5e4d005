<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKankyo
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Lbl_TableFolder As System.Windows.Forms.Label
    Friend WithEvents Txt_TableFolder As System.Windows.Forms.TextBox
    Friend WithEvents Chk_MakeIndexErrCheck As System.Windows.Forms.CheckBox
    Friend WithEvents Btn_OK As System.Windows.Forms.Button
    Friend WithEvents Btn_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl_TableFolder = New System.Windows.Forms.Label
        Me.Txt_TableFolder = New System.Windows.Forms.TextBox
        Me.Chk_MakeIndexErrCheck = New System.Windows.Forms.CheckBox
        Me.Btn_OK = New System.Windows.Forms.Button
        Me.Btn_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Lbl_TableFolder
        '
        Me.Lbl_TableFolder.AutoSize = True
        Me.Lbl_TableFolder.Location = New System.Drawing.Point(12, 15)
        Me.Lbl_TableFolder.Name = "Lbl_TableFolder"
        Me.Lbl_TableFolder.TabIndex = 0
        Me.Lbl_TableFolder.Text = "設定テーブルのフォルダ"
        '
        'Txt_TableFolder
        '
        Me.Txt_TableFolder.Location = New System.Drawing.Point(12, 34)
        Me.Txt_TableFolder.Name = "Txt_TableFolder"
        Me.Txt_TableFolder.Size = New System.Drawing.Size(376, 19)
        Me.Txt_TableFolder.TabIndex = 1
        '
        'Chk_MakeIndexErrCheck
        '
        Me.Chk_MakeIndexErrCheck.AutoSize = True
        Me.Chk_MakeIndexErrCheck.Location = New System.Drawing.Point(12, 68)
        Me.Chk_MakeIndexErrCheck.Name = "Chk_MakeIndexErrCheck"
        Me.Chk_MakeIndexErrCheck.TabIndex = 2
        Me.Chk_MakeIndexErrCheck.Text = "索引データ生成の前に索引情報ファイルの書式をチェックする"
        '
        'Btn_OK
        '
        Me.Btn_OK.Location = New System.Drawing.Point(232, 104)
        Me.Btn_OK.Name = "Btn_OK"
        Me.Btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.Btn_OK.TabIndex = 3
        Me.Btn_OK.Text = "OK"
        '
        'Btn_Cancel
        '
        Me.Btn_Cancel.Location = New System.Drawing.Point(313, 104)
        Me.Btn_Cancel.Name = "Btn_Cancel"
        Me.Btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Btn_Cancel.TabIndex = 4
        Me.Btn_Cancel.Text = "キャンセル"
        '
        'frmKankyo
        '
        Me.AcceptButton = Me.Btn_OK
        Me.CancelButton = Me.Btn_Cancel
        Me.ClientSize = New System.Drawing.Size(400, 139)
        Me.Controls.Add(Me.Btn_Cancel)
        Me.Controls.Add(Me.Btn_OK)
        Me.Controls.Add(Me.Chk_MakeIndexErrCheck)
        Me.Controls.Add(Me.Txt_TableFolder)
        Me.Controls.Add(Me.Lbl_TableFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKankyo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "環境設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
