<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectSheet
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LB_SheetName = New System.Windows.Forms.ListBox()
        Me.TB_ExcelName = New System.Windows.Forms.TextBox()
        Me.Btn_OK = New System.Windows.Forms.Button()
        Me.Lbl_ExcelName = New System.Windows.Forms.Label()
        Me.Lbl_SheetName = New System.Windows.Forms.Label()
        Me.Btn_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LB_SheetName
        '
        Me.LB_SheetName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LB_SheetName.FormattingEnabled = True
        Me.LB_SheetName.ItemHeight = 12
        Me.LB_SheetName.Location = New System.Drawing.Point(12, 70)
        Me.LB_SheetName.Name = "LB_SheetName"
        Me.LB_SheetName.Size = New System.Drawing.Size(346, 172)
        Me.LB_SheetName.TabIndex = 3
        '
        'TB_ExcelName
        '
        Me.TB_ExcelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB_ExcelName.Enabled = False
        Me.TB_ExcelName.Location = New System.Drawing.Point(12, 24)
        Me.TB_ExcelName.Name = "TB_ExcelName"
        Me.TB_ExcelName.Size = New System.Drawing.Size(346, 19)
        Me.TB_ExcelName.TabIndex = 1
        '
        'Btn_OK
        '
        Me.Btn_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_OK.Location = New System.Drawing.Point(202, 248)
        Me.Btn_OK.Name = "Btn_OK"
        Me.Btn_OK.Size = New System.Drawing.Size(75, 23)
        Me.Btn_OK.TabIndex = 4
        Me.Btn_OK.Text = "OK"
        Me.Btn_OK.UseVisualStyleBackColor = True
        '
        'Lbl_ExcelName
        '
        Me.Lbl_ExcelName.AutoSize = True
        Me.Lbl_ExcelName.Location = New System.Drawing.Point(12, 9)
        Me.Lbl_ExcelName.Name = "Lbl_ExcelName"
        Me.Lbl_ExcelName.Size = New System.Drawing.Size(79, 12)
        Me.Lbl_ExcelName.TabIndex = 0
        Me.Lbl_ExcelName.Text = "Excelファイル名"
        '
        'Lbl_SheetName
        '
        Me.Lbl_SheetName.AutoSize = True
        Me.Lbl_SheetName.Location = New System.Drawing.Point(12, 55)
        Me.Lbl_SheetName.Name = "Lbl_SheetName"
        Me.Lbl_SheetName.Size = New System.Drawing.Size(45, 12)
        Me.Lbl_SheetName.TabIndex = 2
        Me.Lbl_SheetName.Text = "シート名"
        '
        'Btn_Cancel
        '
        Me.Btn_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Cancel.Location = New System.Drawing.Point(283, 248)
        Me.Btn_Cancel.Name = "Btn_Cancel"
        Me.Btn_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Btn_Cancel.TabIndex = 5
        Me.Btn_Cancel.Text = "キャンセル"
        Me.Btn_Cancel.UseVisualStyleBackColor = True
        '
        'frmSelectSheet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(370, 309)
        Me.ControlBox = False
        Me.Controls.Add(Me.Btn_Cancel)
        Me.Controls.Add(Me.Lbl_SheetName)
        Me.Controls.Add(Me.Lbl_ExcelName)
        Me.Controls.Add(Me.Btn_OK)
        Me.Controls.Add(Me.TB_ExcelName)
        Me.Controls.Add(Me.LB_SheetName)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(378, 317)
        Me.Name = "frmSelectSheet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Excelシート選択"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LB_SheetName As System.Windows.Forms.ListBox
    Friend WithEvents TB_ExcelName As System.Windows.Forms.TextBox
    Friend WithEvents Btn_OK As System.Windows.Forms.Button
    Friend WithEvents Lbl_ExcelName As System.Windows.Forms.Label
    Friend WithEvents Lbl_SheetName As System.Windows.Forms.Label
    Friend WithEvents Btn_Cancel As System.Windows.Forms.Button
End Class
