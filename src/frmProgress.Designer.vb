<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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

    Friend WithEvents Lbl_Caption As System.Windows.Forms.Label
    Public WithEvents ProBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Btn_Cancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Lbl_Caption = New System.Windows.Forms.Label
        Me.ProBar = New System.Windows.Forms.ProgressBar
        Me.Btn_Cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Lbl_Caption
        '
        Me.Lbl_Caption.Location = New System.Drawing.Point(12, 12)
        Me.Lbl_Caption.Name = "Lbl_Caption"
        Me.Lbl_Caption.Size = New System.Drawing.Size(336, 18)
        Me.Lbl_Caption.TabIndex = 0
        '
        'ProBar
        '
        Me.ProBar.Location = New System.Drawing.Point(12, 36)
        Me.ProBar.Name = "ProBar"
        Me.ProBar.Size = New System.Drawing.Size(336, 20)
        Me.ProBar.TabIndex = 1
        '
        'Btn_Cancel
        '
        Me.Btn_Cancel.Location = New System.Drawing.Point(273, 66)
        Me.Btn_Cancel.Name = "Btn_Cancel"
        Me.Btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Btn_Cancel.TabIndex = 2
        Me.Btn_Cancel.Text = "中止"
        '
        'frmProgress
        '
        Me.ClientSize = New System.Drawing.Size(360, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.Btn_Cancel)
        Me.Controls.Add(Me.ProBar)
        Me.Controls.Add(Me.Lbl_Caption)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmProgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "B2-index"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
