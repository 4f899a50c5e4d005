<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmB2indexInfo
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmB2indexInfo))
        Me.Lbl_Info = New System.Windows.Forms.Label()
        Me.Lbl_Title = New System.Windows.Forms.Label()
        Me.Link_Input = New System.Windows.Forms.LinkLabel()
        Me.Link_Edit = New System.Windows.Forms.LinkLabel()
        Me.Link_inFile = New System.Windows.Forms.LinkLabel()
        Me.Link_IndexEdit = New System.Windows.Forms.LinkLabel()
        Me.Link_Back = New System.Windows.Forms.LinkLabel()
        Me.Lbl_Hajime = New System.Windows.Forms.Label()
        Me.Lbl_HajimeText = New System.Windows.Forms.Label()
        Me.Lbl_inFileText = New System.Windows.Forms.Label()
        Me.Lbl_ComFileText = New System.Windows.Forms.Label()
        Me.Lbl_TabFileText = New System.Windows.Forms.Label()
        Me.Lbl_BackText = New System.Windows.Forms.Label()
        Me.Link_OutInfo = New System.Windows.Forms.LinkLabel()
        Me.Lbl_bar1 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Lbl_bar3 = New System.Windows.Forms.Label()
        Me.Link_Marker = New System.Windows.Forms.LinkLabel()
        Me.Lbl_IndexEditText = New System.Windows.Forms.Label()
        Me.Lbl_MarkerText = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Link_TabFile = New System.Windows.Forms.LinkLabel()
        Me.Link_ComFile = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'Lbl_Info
        '
        Me.Lbl_Info.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_Info.Location = New System.Drawing.Point(16, 47)
        Me.Lbl_Info.Name = "Lbl_Info"
        Me.Lbl_Info.Size = New System.Drawing.Size(433, 30)
        Me.Lbl_Info.TabIndex = 1
        Me.Lbl_Info.Text = "MC-B2文書または、B2-ex出力したテキストから、索引情報を抽出し、索引情報のソート、同上処理、連番処理を行った索引データを作成するソフトウェアです。"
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
        Me.Lbl_Title.Text = "　　　B2-index"
        Me.Lbl_Title.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Link_Input
        '
        Me.Link_Input.AutoSize = True
        Me.Link_Input.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_Input.Location = New System.Drawing.Point(16, 194)
        Me.Link_Input.Name = "Link_Input"
        Me.Link_Input.Size = New System.Drawing.Size(45, 12)
        Me.Link_Input.TabIndex = 5
        Me.Link_Input.TabStop = True
        Me.Link_Input.Text = "１．入力"
        '
        'Link_Edit
        '
        Me.Link_Edit.AutoSize = True
        Me.Link_Edit.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_Edit.Location = New System.Drawing.Point(16, 288)
        Me.Link_Edit.Name = "Link_Edit"
        Me.Link_Edit.Size = New System.Drawing.Size(45, 12)
        Me.Link_Edit.TabIndex = 11
        Me.Link_Edit.TabStop = True
        Me.Link_Edit.Text = "２．編集"
        '
        'Link_inFile
        '
        Me.Link_inFile.AutoSize = True
        Me.Link_inFile.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_inFile.Location = New System.Drawing.Point(35, 214)
        Me.Link_inFile.Name = "Link_inFile"
        Me.Link_inFile.Size = New System.Drawing.Size(87, 12)
        Me.Link_inFile.TabIndex = 7
        Me.Link_inFile.TabStop = True
        Me.Link_inFile.Text = "1-1. 入力ファイル"
        '
        'Link_IndexEdit
        '
        Me.Link_IndexEdit.AutoSize = True
        Me.Link_IndexEdit.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_IndexEdit.Location = New System.Drawing.Point(35, 309)
        Me.Link_IndexEdit.Name = "Link_IndexEdit"
        Me.Link_IndexEdit.Size = New System.Drawing.Size(81, 12)
        Me.Link_IndexEdit.TabIndex = 13
        Me.Link_IndexEdit.TabStop = True
        Me.Link_IndexEdit.Text = "2-1. データ編集"
        '
        'Link_Back
        '
        Me.Link_Back.AutoSize = True
        Me.Link_Back.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_Back.Location = New System.Drawing.Point(35, 341)
        Me.Link_Back.Name = "Link_Back"
        Me.Link_Back.Size = New System.Drawing.Size(110, 12)
        Me.Link_Back.TabIndex = 15
        Me.Link_Back.TabStop = True
        Me.Link_Back.Text = "2-2. 索引情報書戻し"
        '
        'Lbl_Hajime
        '
        Me.Lbl_Hajime.AutoSize = True
        Me.Lbl_Hajime.Location = New System.Drawing.Point(16, 81)
        Me.Lbl_Hajime.Name = "Lbl_Hajime"
        Me.Lbl_Hajime.Size = New System.Drawing.Size(59, 12)
        Me.Lbl_Hajime.TabIndex = 2
        Me.Lbl_Hajime.Text = "０．はじめに"
        '
        'Lbl_HajimeText
        '
        Me.Lbl_HajimeText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_HajimeText.Location = New System.Drawing.Point(35, 100)
        Me.Lbl_HajimeText.Name = "Lbl_HajimeText"
        Me.Lbl_HajimeText.Size = New System.Drawing.Size(430, 85)
        Me.Lbl_HajimeText.TabIndex = 4
        Me.Lbl_HajimeText.Text = resources.GetString("Lbl_HajimeText.Text")
        '
        'Lbl_inFileText
        '
        Me.Lbl_inFileText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_inFileText.Location = New System.Drawing.Point(45, 229)
        Me.Lbl_inFileText.Name = "Lbl_inFileText"
        Me.Lbl_inFileText.Size = New System.Drawing.Size(420, 16)
        Me.Lbl_inFileText.TabIndex = 8
        Me.Lbl_inFileText.Text = "MC-B2文書、または、MC-B2テキストを指定します。"
        '
        'Lbl_ComFileText
        '
        Me.Lbl_ComFileText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_ComFileText.Location = New System.Drawing.Point(47, 453)
        Me.Lbl_ComFileText.Name = "Lbl_ComFileText"
        Me.Lbl_ComFileText.Size = New System.Drawing.Size(402, 28)
        Me.Lbl_ComFileText.TabIndex = 22
        Me.Lbl_ComFileText.Text = "索引情報に対して、ノンブル加工や連番処理を行い、組版に必要なMC-B2コマンドを付加した索引ファイルを出力します。"
        '
        'Lbl_TabFileText
        '
        Me.Lbl_TabFileText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_TabFileText.Location = New System.Drawing.Point(45, 420)
        Me.Lbl_TabFileText.Name = "Lbl_TabFileText"
        Me.Lbl_TabFileText.Size = New System.Drawing.Size(404, 15)
        Me.Lbl_TabFileText.TabIndex = 20
        Me.Lbl_TabFileText.Text = "索引のソートやノンブル加工を行った索引データのタブ区切りテキストを出力します。"
        '
        'Lbl_BackText
        '
        Me.Lbl_BackText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_BackText.Location = New System.Drawing.Point(46, 358)
        Me.Lbl_BackText.Name = "Lbl_BackText"
        Me.Lbl_BackText.Size = New System.Drawing.Size(420, 15)
        Me.Lbl_BackText.TabIndex = 16
        Me.Lbl_BackText.Text = "編集した索引情報を入力ファイルに反映したファイルを作成します。"
        '
        'Link_OutInfo
        '
        Me.Link_OutInfo.AutoSize = True
        Me.Link_OutInfo.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_OutInfo.Location = New System.Drawing.Point(16, 385)
        Me.Link_OutInfo.Name = "Link_OutInfo"
        Me.Link_OutInfo.Size = New System.Drawing.Size(45, 12)
        Me.Link_OutInfo.TabIndex = 17
        Me.Link_OutInfo.TabStop = True
        Me.Link_OutInfo.Text = "３．出力"
        '
        'Lbl_bar1
        '
        Me.Lbl_bar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_bar1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lbl_bar1.Location = New System.Drawing.Point(85, 88)
        Me.Lbl_bar1.Name = "Lbl_bar1"
        Me.Lbl_bar1.Size = New System.Drawing.Size(390, 2)
        Me.Lbl_bar1.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(70, 200)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(400, 2)
        Me.Label1.TabIndex = 6
        '
        'Lbl_bar3
        '
        Me.Lbl_bar3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_bar3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Lbl_bar3.Location = New System.Drawing.Point(70, 292)
        Me.Lbl_bar3.Name = "Lbl_bar3"
        Me.Lbl_bar3.Size = New System.Drawing.Size(400, 2)
        Me.Lbl_bar3.TabIndex = 12
        '
        'Link_Marker
        '
        Me.Link_Marker.AutoSize = True
        Me.Link_Marker.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_Marker.Location = New System.Drawing.Point(35, 247)
        Me.Link_Marker.Name = "Link_Marker"
        Me.Link_Marker.Size = New System.Drawing.Size(99, 12)
        Me.Link_Marker.TabIndex = 9
        Me.Link_Marker.TabStop = True
        Me.Link_Marker.Text = "1-2. 校正用ファイル"
        '
        'Lbl_IndexEditText
        '
        Me.Lbl_IndexEditText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_IndexEditText.Location = New System.Drawing.Point(45, 323)
        Me.Lbl_IndexEditText.Name = "Lbl_IndexEditText"
        Me.Lbl_IndexEditText.Size = New System.Drawing.Size(404, 14)
        Me.Lbl_IndexEditText.TabIndex = 14
        Me.Lbl_IndexEditText.Text = "入力ファイルから抽出した索引情報の編集を行うことができます。"
        '
        'Lbl_MarkerText
        '
        Me.Lbl_MarkerText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lbl_MarkerText.Location = New System.Drawing.Point(45, 263)
        Me.Lbl_MarkerText.Name = "Lbl_MarkerText"
        Me.Lbl_MarkerText.Size = New System.Drawing.Size(404, 14)
        Me.Lbl_MarkerText.TabIndex = 10
        Me.Lbl_MarkerText.Text = "校正用のマーカー付ファイルを作成します。"
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Location = New System.Drawing.Point(70, 391)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(400, 2)
        Me.Label5.TabIndex = 18
        '
        'Link_TabFile
        '
        Me.Link_TabFile.AutoSize = True
        Me.Link_TabFile.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_TabFile.Location = New System.Drawing.Point(35, 406)
        Me.Link_TabFile.Name = "Link_TabFile"
        Me.Link_TabFile.Size = New System.Drawing.Size(102, 12)
        Me.Link_TabFile.TabIndex = 19
        Me.Link_TabFile.TabStop = True
        Me.Link_TabFile.Text = "3-1. タブ区切り索引"
        '
        'Link_ComFile
        '
        Me.Link_ComFile.AutoSize = True
        Me.Link_ComFile.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.Link_ComFile.Location = New System.Drawing.Point(35, 437)
        Me.Link_ComFile.Name = "Link_ComFile"
        Me.Link_ComFile.Size = New System.Drawing.Size(109, 12)
        Me.Link_ComFile.TabIndex = 21
        Me.Link_ComFile.TabStop = True
        Me.Link_ComFile.Text = "3-2. コマンド付き索引"
        '
        'frmB2indexInfo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(500, 518)
        Me.Controls.Add(Me.Link_ComFile)
        Me.Controls.Add(Me.Link_TabFile)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Lbl_MarkerText)
        Me.Controls.Add(Me.Lbl_IndexEditText)
        Me.Controls.Add(Me.Link_Marker)
        Me.Controls.Add(Me.Lbl_bar3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Lbl_bar1)
        Me.Controls.Add(Me.Link_OutInfo)
        Me.Controls.Add(Me.Lbl_ComFileText)
        Me.Controls.Add(Me.Lbl_BackText)
        Me.Controls.Add(Me.Lbl_TabFileText)
        Me.Controls.Add(Me.Lbl_inFileText)
        Me.Controls.Add(Me.Lbl_HajimeText)
        Me.Controls.Add(Me.Lbl_Hajime)
        Me.Controls.Add(Me.Link_Back)
        Me.Controls.Add(Me.Link_IndexEdit)
        Me.Controls.Add(Me.Link_inFile)
        Me.Controls.Add(Me.Link_Edit)
        Me.Controls.Add(Me.Link_Input)
        Me.Controls.Add(Me.Lbl_Title)
        Me.Controls.Add(Me.Lbl_Info)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmB2indexInfo"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lbl_Title As System.Windows.Forms.Label
    Friend WithEvents Link_Input As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_Edit As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_inFile As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_IndexEdit As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_Back As System.Windows.Forms.LinkLabel
    Friend WithEvents Lbl_Hajime As System.Windows.Forms.Label
    Friend WithEvents Lbl_HajimeText As System.Windows.Forms.Label
    Friend WithEvents Lbl_inFileText As System.Windows.Forms.Label
    Friend WithEvents Lbl_ComFileText As System.Windows.Forms.Label
    Friend WithEvents Lbl_TabFileText As System.Windows.Forms.Label
    Friend WithEvents Lbl_BackText As System.Windows.Forms.Label
    Friend WithEvents Link_OutInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents Lbl_bar1 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Lbl_bar3 As System.Windows.Forms.Label
    Friend WithEvents Link_Marker As System.Windows.Forms.LinkLabel
    Friend WithEvents Lbl_IndexEditText As System.Windows.Forms.Label
    Friend WithEvents Lbl_MarkerText As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Link_TabFile As System.Windows.Forms.LinkLabel
    Friend WithEvents Link_ComFile As System.Windows.Forms.LinkLabel
    Friend WithEvents Lbl_Info As System.Windows.Forms.Label
End Class
