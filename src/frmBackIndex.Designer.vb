<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackIndex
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

    Friend WithEvents MokuButton As System.Windows.Forms.Button
    Friend WithEvents MokuCanselButton As System.Windows.Forms.Button
    Friend WithEvents Lbl_Title As System.Windows.Forms.Label
    Friend WithEvents GB_IDSet As System.Windows.Forms.GroupBox
    Friend WithEvents Btn_Run As System.Windows.Forms.Button
    Friend WithEvents GB_Backup As System.Windows.Forms.GroupBox
    Friend WithEvents CB_Backup As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LV_BackFile As System.Windows.Forms.ListView
    Friend WithEvents LB_BackFile As System.Windows.Forms.ListBox
    Friend WithEvents CB_OpenOutFile As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GB_IDNoSet As System.Windows.Forms.GroupBox
    Friend WithEvents CB_IDNo As System.Windows.Forms.CheckBox
    Friend WithEvents CB_PageInfo As System.Windows.Forms.CheckBox
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBackIndex))
        Me.MokuButton = New System.Windows.Forms.Button
        Me.MokuCanselButton = New System.Windows.Forms.Button
        Me.Lbl_Title = New System.Windows.Forms.Label
        Me.GB_IDSet = New System.Windows.Forms.GroupBox
        Me.CB_PageInfo = New System.Windows.Forms.CheckBox
        Me.Btn_Run = New System.Windows.Forms.Button
        Me.GB_Backup = New System.Windows.Forms.GroupBox
        Me.CB_Backup = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LV_BackFile = New System.Windows.Forms.ListView
        Me.LB_BackFile = New System.Windows.Forms.ListBox
        Me.CB_OpenOutFile = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GB_IDNoSet = New System.Windows.Forms.GroupBox
        Me.CB_IDNo = New System.Windows.Forms.CheckBox
        Me.GB_IDSet.SuspendLayout()
        Me.GB_Backup.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GB_IDNoSet.SuspendLayout()
        Me.SuspendLayout()
        '
        'MokuButton
        '
        Me.MokuButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MokuButton.Location = New System.Drawing.Point(312, 520)
        Me.MokuButton.Name = "MokuButton"
        Me.MokuButton.Size = New System.Drawing.Size(64, 24)
        Me.MokuButton.TabIndex = 15
        Me.MokuButton.Text = "OK"
        '
        'MokuCanselButton
        '
        Me.MokuCanselButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MokuCanselButton.Location = New System.Drawing.Point(376, 520)
        Me.MokuCanselButton.Name = "MokuCanselButton"
        Me.MokuCanselButton.Size = New System.Drawing.Size(64, 24)
        Me.MokuCanselButton.TabIndex = 16
        Me.MokuCanselButton.Text = "キャンセル"
        '
        'Lbl_Title
        '
        Me.Lbl_Title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_Title.BackColor = System.Drawing.Color.Silver
        Me.Lbl_Title.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Lbl_Title.Image = CType(resources.GetObject("Lbl_Title.Image"), System.Drawing.Image)
        Me.Lbl_Title.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Lbl_Title.Location = New System.Drawing.Point(0, 0)
        Me.Lbl_Title.Name = "Lbl_Title"
        Me.Lbl_Title.Size = New System.Drawing.Size(500, 36)
        Me.Lbl_Title.TabIndex = 0
        Me.Lbl_Title.Text = "　　　索引情報書戻し"
        Me.Lbl_Title.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GB_IDSet
        '
        Me.GB_IDSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GB_IDSet.Controls.Add(Me.CB_PageInfo)
        Me.GB_IDSet.Location = New System.Drawing.Point(17, 49)
        Me.GB_IDSet.Name = "GB_IDSet"
        Me.GB_IDSet.Size = New System.Drawing.Size(464, 43)
        Me.GB_IDSet.TabIndex = 1
        Me.GB_IDSet.TabStop = False
        Me.GB_IDSet.Text = "ページ情報タグ設定"
        '
        'CB_PageInfo
        '
        Me.CB_PageInfo.AutoSize = True
        Me.CB_PageInfo.Enabled = False
        Me.CB_PageInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CB_PageInfo.Location = New System.Drawing.Point(20, 18)
        Me.CB_PageInfo.Name = "CB_PageInfo"
        Me.CB_PageInfo.Size = New System.Drawing.Size(217, 16)
        Me.CB_PageInfo.TabIndex = 0
        Me.CB_PageInfo.Text = "書戻しファイルにページ情報タグを残す(&K)"
        '
        'Btn_Run
        '
        Me.Btn_Run.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Run.Location = New System.Drawing.Point(398, 481)
        Me.Btn_Run.Name = "Btn_Run"
        Me.Btn_Run.Size = New System.Drawing.Size(90, 25)
        Me.Btn_Run.TabIndex = 6
        Me.Btn_Run.Text = "実行(&E)"
        Me.Btn_Run.UseVisualStyleBackColor = True
        '
        'GB_Backup
        '
        Me.GB_Backup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GB_Backup.Controls.Add(Me.CB_Backup)
        Me.GB_Backup.Location = New System.Drawing.Point(17, 423)
        Me.GB_Backup.Name = "GB_Backup"
        Me.GB_Backup.Size = New System.Drawing.Size(464, 52)
        Me.GB_Backup.TabIndex = 4
        Me.GB_Backup.TabStop = False
        Me.GB_Backup.Text = "バックアップ"
        Me.GB_Backup.Visible = False
        '
        'CB_Backup
        '
        Me.CB_Backup.AutoSize = True
        Me.CB_Backup.Location = New System.Drawing.Point(19, 23)
        Me.CB_Backup.Name = "CB_Backup"
        Me.CB_Backup.Size = New System.Drawing.Size(223, 16)
        Me.CB_Backup.TabIndex = 0
        Me.CB_Backup.Text = "入力ファイルをバックアップフォルダに残す(&B)"
        Me.CB_Backup.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LV_BackFile)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 98)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 183)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "索引情報書戻しファイル一覧"
        '
        'LV_BackFile
        '
        Me.LV_BackFile.AllowDrop = True
        Me.LV_BackFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LV_BackFile.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.LV_BackFile.FullRowSelect = True
        Me.LV_BackFile.GridLines = True
        Me.LV_BackFile.HideSelection = False
        Me.LV_BackFile.Location = New System.Drawing.Point(15, 18)
        Me.LV_BackFile.Name = "LV_BackFile"
        Me.LV_BackFile.ShowGroups = False
        Me.LV_BackFile.Size = New System.Drawing.Size(429, 150)
        Me.LV_BackFile.TabIndex = 50
        Me.LV_BackFile.UseCompatibleStateImageBehavior = False
        '
        'LB_BackFile
        '
        Me.LB_BackFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LB_BackFile.BackColor = System.Drawing.SystemColors.Control
        Me.LB_BackFile.Enabled = False
        Me.LB_BackFile.FormattingEnabled = True
        Me.LB_BackFile.ItemHeight = 12
        Me.LB_BackFile.Location = New System.Drawing.Point(32, 365)
        Me.LB_BackFile.Name = "LB_BackFile"
        Me.LB_BackFile.Size = New System.Drawing.Size(435, 52)
        Me.LB_BackFile.TabIndex = 3
        Me.LB_BackFile.Visible = False
        '
        'CB_OpenOutFile
        '
        Me.CB_OpenOutFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CB_OpenOutFile.AutoSize = True
        Me.CB_OpenOutFile.Location = New System.Drawing.Point(17, 486)
        Me.CB_OpenOutFile.Name = "CB_OpenOutFile"
        Me.CB_OpenOutFile.Size = New System.Drawing.Size(144, 16)
        Me.CB_OpenOutFile.TabIndex = 5
        Me.CB_OpenOutFile.Text = "処理後、ファイルを開く(&P)"
        Me.CB_OpenOutFile.UseVisualStyleBackColor = True
        '
        'GB_IDNoSet
        '
        Me.GB_IDNoSet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GB_IDNoSet.Controls.Add(Me.CB_IDNo)
        Me.GB_IDNoSet.Location = New System.Drawing.Point(17, 300)
        Me.GB_IDNoSet.Name = "GB_IDNoSet"
        Me.GB_IDNoSet.Size = New System.Drawing.Size(464, 42)
        Me.GB_IDNoSet.TabIndex = 17
        Me.GB_IDNoSet.TabStop = False
        Me.GB_IDNoSet.Text = "ID番号設定"
        Me.GB_IDNoSet.Visible = False
        '
        'CB_IDNo
        '
        Me.CB_IDNo.AutoSize = True
        Me.CB_IDNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CB_IDNo.Location = New System.Drawing.Point(19, 18)
        Me.CB_IDNo.Name = "CB_IDNo"
        Me.CB_IDNo.Size = New System.Drawing.Size(177, 16)
        Me.CB_IDNo.TabIndex = 0
        Me.CB_IDNo.Text = "書戻しファイルにID番号を残す(&I)"
        '
        'frmBackIndex
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(500, 518)
        Me.Controls.Add(Me.GB_IDNoSet)
        Me.Controls.Add(Me.CB_OpenOutFile)
        Me.Controls.Add(Me.LB_BackFile)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GB_Backup)
        Me.Controls.Add(Me.Btn_Run)
        Me.Controls.Add(Me.GB_IDSet)
        Me.Controls.Add(Me.Lbl_Title)
        Me.Controls.Add(Me.MokuCanselButton)
        Me.Controls.Add(Me.MokuButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBackIndex"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "本文書き戻し"
        Me.GB_IDSet.ResumeLayout(False)
        Me.GB_IDSet.PerformLayout()
        Me.GB_Backup.ResumeLayout(False)
        Me.GB_Backup.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GB_IDNoSet.ResumeLayout(False)
        Me.GB_IDNoSet.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
