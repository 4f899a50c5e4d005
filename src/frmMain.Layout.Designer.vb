Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナで生成されたコード "
    Public Sub New()
        MyBase.New()
        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub
    'Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Public SSTab_TabPage0 As System.Windows.Forms.TabPage
    Public SSTab_TabPage1 As System.Windows.Forms.TabPage
    Public SSTab_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents ProofEdit As System.Windows.Forms.Button
    Public WithEvents B2FileDel0 As System.Windows.Forms.Button
    Public WithEvents B2FileAdd0 As System.Windows.Forms.Button
    Public Label8 As System.Windows.Forms.Label
    Public B2FileLabel0 As System.Windows.Forms.Label
    Public Frame3 As System.Windows.Forms.GroupBox
    Public Label14 As System.Windows.Forms.Label
    Public P2_SameRangeLabel As System.Windows.Forms.Label
    Public P2_SameRangeBetweenLabel As System.Windows.Forms.Label
    Public Label17 As System.Windows.Forms.Label
    Public Frame4 As System.Windows.Forms.GroupBox
    Public Label3 As System.Windows.Forms.Label
    Public Label4 As System.Windows.Forms.Label
    Public Label10 As System.Windows.Forms.Label
    Public Label1 As System.Windows.Forms.Label
    Public B2FileLabel2 As System.Windows.Forms.Label
    Public Label6 As System.Windows.Forms.Label
    Public Label7 As System.Windows.Forms.Label
    Public SaveLabel4 As System.Windows.Forms.Label
    Public WithEvents B2FileEdit2 As System.Windows.Forms.Button
    Public WithEvents B2FileDel2 As System.Windows.Forms.Button
    Public WithEvents B2FileAdd2 As System.Windows.Forms.Button
    Public WithEvents ReplaceBut As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SSTab_TabPage0 = New System.Windows.Forms.TabPage
        Me.Button_ListDown = New System.Windows.Forms.Button
        Me.Button_ListUp = New System.Windows.Forms.Button
        Me.ProofEdit = New System.Windows.Forms.Button
        Me.P1_MarkerFileList = New System.Windows.Forms.ListBox
        Me.P1_MarkerUSECheck = New System.Windows.Forms.CheckBox
        Me.B2FileEdit0 = New System.Windows.Forms.Button
        Me.P1_IDFileList = New System.Windows.Forms.ListBox
        Me.P1_outFileOpenCheck = New System.Windows.Forms.CheckBox
        Me.RunBut0 = New System.Windows.Forms.Button
        Me.SaveBut0 = New System.Windows.Forms.Button
        Me.P1_outFileNameText = New System.Windows.Forms.TextBox
        Me.P1_IDUSECheck = New System.Windows.Forms.CheckBox
        Me.B2FileDel0 = New System.Windows.Forms.Button
        Me.B2FileAdd0 = New System.Windows.Forms.Button
        Me.P1_InFileList = New System.Windows.Forms.ListBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.SaveLabel0 = New System.Windows.Forms.Label
        Me.B2FileLabel0 = New System.Windows.Forms.Label
        Me.SSTab_TabPage1 = New System.Windows.Forms.TabPage
        Me.InFileEditBut = New System.Windows.Forms.Button
        Me.P2_SameCheck = New System.Windows.Forms.CheckBox
        Me.P2_outFileOpenCheck = New System.Windows.Forms.CheckBox
        Me.InputBut1 = New System.Windows.Forms.Button
        Me.P2_inFileNameText = New System.Windows.Forms.TextBox
        Me.SaveBut1 = New System.Windows.Forms.Button
        Me.Frame3 = New System.Windows.Forms.GroupBox
        Me.P2_SameMarkText = New System.Windows.Forms.TextBox
        Me.P2_SameRangeStartText = New System.Windows.Forms.TextBox
        Me.P2_SameRangeEndText = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.P2_SameRangeLabel = New System.Windows.Forms.Label
        Me.P2_SameRangeBetweenLabel = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.P2_NumbleUseCheck = New System.Windows.Forms.CheckBox
        Me.P2_NumText = New System.Windows.Forms.TextBox
        Me.P2_NumAddCheck = New System.Windows.Forms.CheckBox
        Me.P2_KugiriText = New System.Windows.Forms.TextBox
        Me.P2_DarcyCheck = New System.Windows.Forms.CheckBox
        Me.P2_DarcyText = New System.Windows.Forms.TextBox
        Me.P2_DarcyAddCheck = New System.Windows.Forms.CheckBox
        Me.P2_SPLITText = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.KugiriLabel = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.DarcyLabel = New System.Windows.Forms.Label
        Me.NumLabel1 = New System.Windows.Forms.Label
        Me.P2_BunruiComb = New System.Windows.Forms.ComboBox
        Me.P2_outFileNameText = New System.Windows.Forms.TextBox
        Me.RunBut1 = New System.Windows.Forms.Button
        Me.P2_SortKeyComb = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.InputLabel1 = New System.Windows.Forms.Label
        Me.SaveLabel1 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.SSTab_TabPage2 = New System.Windows.Forms.TabPage
        Me.Button_P3ListDown = New System.Windows.Forms.Button
        Me.Button_P3ListUp = New System.Windows.Forms.Button
        Me.P3_PageTagLeaveCheck = New System.Windows.Forms.CheckBox
        Me.P3_infoFileNameText = New System.Windows.Forms.TextBox
        Me.B2FileLabel2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.SaveLabel4 = New System.Windows.Forms.Label
        Me.B2FileEdit2 = New System.Windows.Forms.Button
        Me.P3_BackFileList = New System.Windows.Forms.ListBox
        Me.B2FileDel2 = New System.Windows.Forms.Button
        Me.B2FileAdd2 = New System.Windows.Forms.Button
        Me.P3_IDFileList = New System.Windows.Forms.ListBox
        Me.ReplaceBut = New System.Windows.Forms.Button
        Me.RunBut2 = New System.Windows.Forms.Button
        Me.SSTab = New System.Windows.Forms.TabControl
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.Button_New = New System.Windows.Forms.ToolStripButton
        Me.Button_Open = New System.Windows.Forms.ToolStripButton
        Me.Button_Save = New System.Windows.Forms.ToolStripButton
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mfile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnew = New System.Windows.Forms.ToolStripMenuItem
        Me.mopen = New System.Windows.Forms.ToolStripMenuItem
        Me.mbar0 = New System.Windows.Forms.ToolStripSeparator
        Me.msave = New System.Windows.Forms.ToolStripMenuItem
        Me.msaveas = New System.Windows.Forms.ToolStripMenuItem
        Me.mbar2 = New System.Windows.Forms.ToolStripSeparator
        Me.MenuUsedFile1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuUsedFile2 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuUsedFile3 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuUsedFile4 = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuUsedFile5 = New System.Windows.Forms.ToolStripMenuItem
        Me.mbar3 = New System.Windows.Forms.ToolStripSeparator
        Me.mclose = New System.Windows.Forms.ToolStripMenuItem
        Me.mbatset = New System.Windows.Forms.ToolStripMenuItem
        Me.mbatrun = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.mtab1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mtab2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mtab3 = New System.Windows.Forms.ToolStripMenuItem
        Me.mTool = New System.Windows.Forms.ToolStripMenuItem
        Me.mKankyo = New System.Windows.Forms.ToolStripMenuItem
        Me.mhelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mhelps = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mversion = New System.Windows.Forms.ToolStripMenuItem
        Me.SSTab_TabPage0.SuspendLayout()
        Me.SSTab_TabPage1.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.SSTab_TabPage2.SuspendLayout()
        Me.SSTab.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SSTab_TabPage0
        '
        Me.SSTab_TabPage0.BackColor = System.Drawing.Color.Transparent
        Me.SSTab_TabPage0.Controls.Add(Me.Button_ListDown)
        Me.SSTab_TabPage0.Controls.Add(Me.Button_ListUp)
        Me.SSTab_TabPage0.Controls.Add(Me.ProofEdit)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_MarkerFileList)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_MarkerUSECheck)
        Me.SSTab_TabPage0.Controls.Add(Me.B2FileEdit0)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_IDFileList)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_outFileOpenCheck)
        Me.SSTab_TabPage0.Controls.Add(Me.RunBut0)
        Me.SSTab_TabPage0.Controls.Add(Me.SaveBut0)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_outFileNameText)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_IDUSECheck)
        Me.SSTab_TabPage0.Controls.Add(Me.B2FileDel0)
        Me.SSTab_TabPage0.Controls.Add(Me.B2FileAdd0)
        Me.SSTab_TabPage0.Controls.Add(Me.P1_InFileList)
        Me.SSTab_TabPage0.Controls.Add(Me.Label8)
        Me.SSTab_TabPage0.Controls.Add(Me.SaveLabel0)
        Me.SSTab_TabPage0.Controls.Add(Me.B2FileLabel0)
        Me.SSTab_TabPage0.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.SSTab_TabPage0, "SSTab_TabPage0")
        Me.SSTab_TabPage0.Name = "SSTab_TabPage0"
        Me.ToolTip1.SetToolTip(Me.SSTab_TabPage0, resources.GetString("SSTab_TabPage0.ToolTip"))
        Me.SSTab_TabPage0.UseVisualStyleBackColor = True
        '
        'Button_ListDown
        '
        resources.ApplyResources(Me.Button_ListDown, "Button_ListDown")
        Me.Button_ListDown.Name = "Button_ListDown"
        Me.Button_ListDown.UseVisualStyleBackColor = True
        '
        'Button_ListUp
        '
        resources.ApplyResources(Me.Button_ListUp, "Button_ListUp")
        Me.Button_ListUp.Name = "Button_ListUp"
        Me.Button_ListUp.UseVisualStyleBackColor = True
        '
        'ProofEdit
        '
        resources.ApplyResources(Me.ProofEdit, "ProofEdit")
        Me.ProofEdit.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProofEdit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProofEdit.Name = "ProofEdit"
        Me.ProofEdit.UseVisualStyleBackColor = False
        '
        'P1_MarkerFileList
        '
        resources.ApplyResources(Me.P1_MarkerFileList, "P1_MarkerFileList")
        Me.P1_MarkerFileList.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_MarkerFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P1_MarkerFileList.Name = "P1_MarkerFileList"
        '
        'P1_MarkerUSECheck
        '
        resources.ApplyResources(Me.P1_MarkerUSECheck, "P1_MarkerUSECheck")
        Me.P1_MarkerUSECheck.Checked = True
        Me.P1_MarkerUSECheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.P1_MarkerUSECheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_MarkerUSECheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P1_MarkerUSECheck.Name = "P1_MarkerUSECheck"
        Me.P1_MarkerUSECheck.UseVisualStyleBackColor = False
        '
        'B2FileEdit0
        '
        resources.ApplyResources(Me.B2FileEdit0, "B2FileEdit0")
        Me.B2FileEdit0.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileEdit0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileEdit0.Name = "B2FileEdit0"
        Me.B2FileEdit0.UseVisualStyleBackColor = False
        '
        'P1_IDFileList
        '
        resources.ApplyResources(Me.P1_IDFileList, "P1_IDFileList")
        Me.P1_IDFileList.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_IDFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P1_IDFileList.Name = "P1_IDFileList"
        '
        'P1_outFileOpenCheck
        '
        resources.ApplyResources(Me.P1_outFileOpenCheck, "P1_outFileOpenCheck")
        Me.P1_outFileOpenCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_outFileOpenCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P1_outFileOpenCheck.Name = "P1_outFileOpenCheck"
        Me.P1_outFileOpenCheck.UseVisualStyleBackColor = False
        '
        'RunBut0
        '
        resources.ApplyResources(Me.RunBut0, "RunBut0")
        Me.RunBut0.Cursor = System.Windows.Forms.Cursors.Default
        Me.RunBut0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RunBut0.Name = "RunBut0"
        Me.RunBut0.UseVisualStyleBackColor = False
        '
        'SaveBut0
        '
        resources.ApplyResources(Me.SaveBut0, "SaveBut0")
        Me.SaveBut0.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveBut0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveBut0.Name = "SaveBut0"
        Me.SaveBut0.UseVisualStyleBackColor = False
        '
        'P1_outFileNameText
        '
        Me.P1_outFileNameText.AcceptsReturn = True
        resources.ApplyResources(Me.P1_outFileNameText, "P1_outFileNameText")
        Me.P1_outFileNameText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P1_outFileNameText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P1_outFileNameText.Name = "P1_outFileNameText"
        '
        'P1_IDUSECheck
        '
        resources.ApplyResources(Me.P1_IDUSECheck, "P1_IDUSECheck")
        Me.P1_IDUSECheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_IDUSECheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P1_IDUSECheck.Name = "P1_IDUSECheck"
        Me.P1_IDUSECheck.UseVisualStyleBackColor = False
        '
        'B2FileDel0
        '
        resources.ApplyResources(Me.B2FileDel0, "B2FileDel0")
        Me.B2FileDel0.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileDel0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileDel0.Name = "B2FileDel0"
        Me.B2FileDel0.UseVisualStyleBackColor = False
        '
        'B2FileAdd0
        '
        resources.ApplyResources(Me.B2FileAdd0, "B2FileAdd0")
        Me.B2FileAdd0.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileAdd0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileAdd0.Name = "B2FileAdd0"
        Me.B2FileAdd0.UseVisualStyleBackColor = False
        '
        'P1_InFileList
        '
        resources.ApplyResources(Me.P1_InFileList, "P1_InFileList")
        Me.P1_InFileList.BackColor = System.Drawing.Color.White
        Me.P1_InFileList.Cursor = System.Windows.Forms.Cursors.Default
        Me.P1_InFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P1_InFileList.Name = "P1_InFileList"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label8.Name = "Label8"
        '
        'SaveLabel0
        '
        resources.ApplyResources(Me.SaveLabel0, "SaveLabel0")
        Me.SaveLabel0.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveLabel0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveLabel0.Name = "SaveLabel0"
        '
        'B2FileLabel0
        '
        resources.ApplyResources(Me.B2FileLabel0, "B2FileLabel0")
        Me.B2FileLabel0.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileLabel0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileLabel0.Name = "B2FileLabel0"
        '
        'SSTab_TabPage1
        '
        Me.SSTab_TabPage1.BackColor = System.Drawing.Color.Transparent
        Me.SSTab_TabPage1.Controls.Add(Me.InFileEditBut)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_SameCheck)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_outFileOpenCheck)
        Me.SSTab_TabPage1.Controls.Add(Me.InputBut1)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_inFileNameText)
        Me.SSTab_TabPage1.Controls.Add(Me.SaveBut1)
        Me.SSTab_TabPage1.Controls.Add(Me.Frame3)
        Me.SSTab_TabPage1.Controls.Add(Me.Frame4)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_BunruiComb)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_outFileNameText)
        Me.SSTab_TabPage1.Controls.Add(Me.RunBut1)
        Me.SSTab_TabPage1.Controls.Add(Me.P2_SortKeyComb)
        Me.SSTab_TabPage1.Controls.Add(Me.Label1)
        Me.SSTab_TabPage1.Controls.Add(Me.InputLabel1)
        Me.SSTab_TabPage1.Controls.Add(Me.SaveLabel1)
        Me.SSTab_TabPage1.Controls.Add(Me.Label21)
        resources.ApplyResources(Me.SSTab_TabPage1, "SSTab_TabPage1")
        Me.SSTab_TabPage1.Name = "SSTab_TabPage1"
        Me.ToolTip1.SetToolTip(Me.SSTab_TabPage1, resources.GetString("SSTab_TabPage1.ToolTip"))
        Me.SSTab_TabPage1.UseVisualStyleBackColor = True
        '
        'InFileEditBut
        '
        resources.ApplyResources(Me.InFileEditBut, "InFileEditBut")
        Me.InFileEditBut.Cursor = System.Windows.Forms.Cursors.Default
        Me.InFileEditBut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InFileEditBut.Name = "InFileEditBut"
        Me.InFileEditBut.UseVisualStyleBackColor = False
        '
        'P2_SameCheck
        '
        resources.ApplyResources(Me.P2_SameCheck, "P2_SameCheck")
        Me.P2_SameCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_SameCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_SameCheck.Name = "P2_SameCheck"
        Me.P2_SameCheck.UseVisualStyleBackColor = False
        '
        'P2_outFileOpenCheck
        '
        resources.ApplyResources(Me.P2_outFileOpenCheck, "P2_outFileOpenCheck")
        Me.P2_outFileOpenCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_outFileOpenCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_outFileOpenCheck.Name = "P2_outFileOpenCheck"
        Me.P2_outFileOpenCheck.UseVisualStyleBackColor = False
        '
        'InputBut1
        '
        resources.ApplyResources(Me.InputBut1, "InputBut1")
        Me.InputBut1.Cursor = System.Windows.Forms.Cursors.Default
        Me.InputBut1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InputBut1.Name = "InputBut1"
        Me.InputBut1.UseVisualStyleBackColor = False
        '
        'P2_inFileNameText
        '
        Me.P2_inFileNameText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_inFileNameText, "P2_inFileNameText")
        Me.P2_inFileNameText.BackColor = System.Drawing.Color.White
        Me.P2_inFileNameText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_inFileNameText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_inFileNameText.Name = "P2_inFileNameText"
        '
        'SaveBut1
        '
        resources.ApplyResources(Me.SaveBut1, "SaveBut1")
        Me.SaveBut1.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveBut1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveBut1.Name = "SaveBut1"
        Me.SaveBut1.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        resources.ApplyResources(Me.Frame3, "Frame3")
        Me.Frame3.Controls.Add(Me.P2_SameMarkText)
        Me.Frame3.Controls.Add(Me.P2_SameRangeStartText)
        Me.Frame3.Controls.Add(Me.P2_SameRangeEndText)
        Me.Frame3.Controls.Add(Me.Label14)
        Me.Frame3.Controls.Add(Me.P2_SameRangeLabel)
        Me.Frame3.Controls.Add(Me.P2_SameRangeBetweenLabel)
        Me.Frame3.Controls.Add(Me.Label17)
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Name = "Frame3"
        Me.Frame3.TabStop = False
        '
        'P2_SameMarkText
        '
        Me.P2_SameMarkText.AcceptsReturn = True
        Me.P2_SameMarkText.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.P2_SameMarkText, "P2_SameMarkText")
        Me.P2_SameMarkText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_SameMarkText.Name = "P2_SameMarkText"
        '
        'P2_SameRangeStartText
        '
        Me.P2_SameRangeStartText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_SameRangeStartText, "P2_SameRangeStartText")
        Me.P2_SameRangeStartText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_SameRangeStartText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_SameRangeStartText.Name = "P2_SameRangeStartText"
        '
        'P2_SameRangeEndText
        '
        Me.P2_SameRangeEndText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_SameRangeEndText, "P2_SameRangeEndText")
        Me.P2_SameRangeEndText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_SameRangeEndText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_SameRangeEndText.Name = "P2_SameRangeEndText"
        '
        'Label14
        '
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'P2_SameRangeLabel
        '
        resources.ApplyResources(Me.P2_SameRangeLabel, "P2_SameRangeLabel")
        Me.P2_SameRangeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_SameRangeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_SameRangeLabel.Name = "P2_SameRangeLabel"
        '
        'P2_SameRangeBetweenLabel
        '
        resources.ApplyResources(Me.P2_SameRangeBetweenLabel, "P2_SameRangeBetweenLabel")
        Me.P2_SameRangeBetweenLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_SameRangeBetweenLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_SameRangeBetweenLabel.Name = "P2_SameRangeBetweenLabel"
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Name = "Label17"
        '
        'Frame4
        '
        resources.ApplyResources(Me.Frame4, "Frame4")
        Me.Frame4.Controls.Add(Me.P2_NumbleUseCheck)
        Me.Frame4.Controls.Add(Me.P2_NumText)
        Me.Frame4.Controls.Add(Me.P2_NumAddCheck)
        Me.Frame4.Controls.Add(Me.P2_KugiriText)
        Me.Frame4.Controls.Add(Me.P2_DarcyCheck)
        Me.Frame4.Controls.Add(Me.P2_DarcyText)
        Me.Frame4.Controls.Add(Me.P2_DarcyAddCheck)
        Me.Frame4.Controls.Add(Me.P2_SPLITText)
        Me.Frame4.Controls.Add(Me.Label3)
        Me.Frame4.Controls.Add(Me.Label4)
        Me.Frame4.Controls.Add(Me.KugiriLabel)
        Me.Frame4.Controls.Add(Me.Label10)
        Me.Frame4.Controls.Add(Me.DarcyLabel)
        Me.Frame4.Controls.Add(Me.NumLabel1)
        Me.Frame4.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Frame4.Name = "Frame4"
        Me.Frame4.TabStop = False
        '
        'P2_NumbleUseCheck
        '
        resources.ApplyResources(Me.P2_NumbleUseCheck, "P2_NumbleUseCheck")
        Me.P2_NumbleUseCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_NumbleUseCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_NumbleUseCheck.Name = "P2_NumbleUseCheck"
        Me.P2_NumbleUseCheck.UseVisualStyleBackColor = False
        '
        'P2_NumText
        '
        Me.P2_NumText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_NumText, "P2_NumText")
        Me.P2_NumText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_NumText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_NumText.Name = "P2_NumText"
        '
        'P2_NumAddCheck
        '
        resources.ApplyResources(Me.P2_NumAddCheck, "P2_NumAddCheck")
        Me.P2_NumAddCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_NumAddCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_NumAddCheck.Name = "P2_NumAddCheck"
        Me.P2_NumAddCheck.UseVisualStyleBackColor = False
        '
        'P2_KugiriText
        '
        Me.P2_KugiriText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_KugiriText, "P2_KugiriText")
        Me.P2_KugiriText.BackColor = System.Drawing.Color.White
        Me.P2_KugiriText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_KugiriText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_KugiriText.Name = "P2_KugiriText"
        '
        'P2_DarcyCheck
        '
        resources.ApplyResources(Me.P2_DarcyCheck, "P2_DarcyCheck")
        Me.P2_DarcyCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_DarcyCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_DarcyCheck.Name = "P2_DarcyCheck"
        Me.P2_DarcyCheck.UseVisualStyleBackColor = False
        '
        'P2_DarcyText
        '
        Me.P2_DarcyText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_DarcyText, "P2_DarcyText")
        Me.P2_DarcyText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_DarcyText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_DarcyText.Name = "P2_DarcyText"
        '
        'P2_DarcyAddCheck
        '
        resources.ApplyResources(Me.P2_DarcyAddCheck, "P2_DarcyAddCheck")
        Me.P2_DarcyAddCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_DarcyAddCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P2_DarcyAddCheck.Name = "P2_DarcyAddCheck"
        Me.P2_DarcyAddCheck.UseVisualStyleBackColor = False
        '
        'P2_SPLITText
        '
        Me.P2_SPLITText.AcceptsReturn = True
        Me.P2_SPLITText.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.P2_SPLITText, "P2_SPLITText")
        Me.P2_SPLITText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_SPLITText.Name = "P2_SPLITText"
        '
        'Label3
        '
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Name = "Label4"
        '
        'KugiriLabel
        '
        resources.ApplyResources(Me.KugiriLabel, "KugiriLabel")
        Me.KugiriLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.KugiriLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.KugiriLabel.Name = "KugiriLabel"
        '
        'Label10
        '
        Me.Label10.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'DarcyLabel
        '
        resources.ApplyResources(Me.DarcyLabel, "DarcyLabel")
        Me.DarcyLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.DarcyLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DarcyLabel.Name = "DarcyLabel"
        '
        'NumLabel1
        '
        resources.ApplyResources(Me.NumLabel1, "NumLabel1")
        Me.NumLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.NumLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NumLabel1.Name = "NumLabel1"
        '
        'P2_BunruiComb
        '
        Me.P2_BunruiComb.BackColor = System.Drawing.Color.White
        Me.P2_BunruiComb.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_BunruiComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.P2_BunruiComb.ForeColor = System.Drawing.SystemColors.WindowText
        resources.ApplyResources(Me.P2_BunruiComb, "P2_BunruiComb")
        Me.P2_BunruiComb.Name = "P2_BunruiComb"
        '
        'P2_outFileNameText
        '
        Me.P2_outFileNameText.AcceptsReturn = True
        resources.ApplyResources(Me.P2_outFileNameText, "P2_outFileNameText")
        Me.P2_outFileNameText.BackColor = System.Drawing.Color.White
        Me.P2_outFileNameText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P2_outFileNameText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_outFileNameText.Name = "P2_outFileNameText"
        '
        'RunBut1
        '
        resources.ApplyResources(Me.RunBut1, "RunBut1")
        Me.RunBut1.Cursor = System.Windows.Forms.Cursors.Default
        Me.RunBut1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RunBut1.Name = "RunBut1"
        Me.RunBut1.UseVisualStyleBackColor = False
        '
        'P2_SortKeyComb
        '
        resources.ApplyResources(Me.P2_SortKeyComb, "P2_SortKeyComb")
        Me.P2_SortKeyComb.BackColor = System.Drawing.Color.White
        Me.P2_SortKeyComb.Cursor = System.Windows.Forms.Cursors.Default
        Me.P2_SortKeyComb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.P2_SortKeyComb.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P2_SortKeyComb.Name = "P2_SortKeyComb"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Name = "Label1"
        '
        'InputLabel1
        '
        resources.ApplyResources(Me.InputLabel1, "InputLabel1")
        Me.InputLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.InputLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.InputLabel1.Name = "InputLabel1"
        '
        'SaveLabel1
        '
        resources.ApplyResources(Me.SaveLabel1, "SaveLabel1")
        Me.SaveLabel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveLabel1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveLabel1.Name = "SaveLabel1"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Name = "Label21"
        '
        'SSTab_TabPage2
        '
        Me.SSTab_TabPage2.BackColor = System.Drawing.Color.Transparent
        Me.SSTab_TabPage2.Controls.Add(Me.Button_P3ListDown)
        Me.SSTab_TabPage2.Controls.Add(Me.Button_P3ListUp)
        Me.SSTab_TabPage2.Controls.Add(Me.P3_PageTagLeaveCheck)
        Me.SSTab_TabPage2.Controls.Add(Me.P3_infoFileNameText)
        Me.SSTab_TabPage2.Controls.Add(Me.B2FileLabel2)
        Me.SSTab_TabPage2.Controls.Add(Me.Label6)
        Me.SSTab_TabPage2.Controls.Add(Me.Label7)
        Me.SSTab_TabPage2.Controls.Add(Me.SaveLabel4)
        Me.SSTab_TabPage2.Controls.Add(Me.B2FileEdit2)
        Me.SSTab_TabPage2.Controls.Add(Me.P3_BackFileList)
        Me.SSTab_TabPage2.Controls.Add(Me.B2FileDel2)
        Me.SSTab_TabPage2.Controls.Add(Me.B2FileAdd2)
        Me.SSTab_TabPage2.Controls.Add(Me.P3_IDFileList)
        Me.SSTab_TabPage2.Controls.Add(Me.ReplaceBut)
        Me.SSTab_TabPage2.Controls.Add(Me.RunBut2)
        resources.ApplyResources(Me.SSTab_TabPage2, "SSTab_TabPage2")
        Me.SSTab_TabPage2.Name = "SSTab_TabPage2"
        Me.ToolTip1.SetToolTip(Me.SSTab_TabPage2, resources.GetString("SSTab_TabPage2.ToolTip"))
        Me.SSTab_TabPage2.UseVisualStyleBackColor = True
        '
        'Button_P3ListDown
        '
        resources.ApplyResources(Me.Button_P3ListDown, "Button_P3ListDown")
        Me.Button_P3ListDown.Name = "Button_P3ListDown"
        Me.Button_P3ListDown.UseVisualStyleBackColor = True
        '
        'Button_P3ListUp
        '
        resources.ApplyResources(Me.Button_P3ListUp, "Button_P3ListUp")
        Me.Button_P3ListUp.Name = "Button_P3ListUp"
        Me.Button_P3ListUp.UseVisualStyleBackColor = True
        '
        'P3_PageTagLeaveCheck
        '
        resources.ApplyResources(Me.P3_PageTagLeaveCheck, "P3_PageTagLeaveCheck")
        Me.P3_PageTagLeaveCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.P3_PageTagLeaveCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.P3_PageTagLeaveCheck.Name = "P3_PageTagLeaveCheck"
        Me.P3_PageTagLeaveCheck.UseVisualStyleBackColor = False
        '
        'P3_infoFileNameText
        '
        Me.P3_infoFileNameText.AcceptsReturn = True
        resources.ApplyResources(Me.P3_infoFileNameText, "P3_infoFileNameText")
        Me.P3_infoFileNameText.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.P3_infoFileNameText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P3_infoFileNameText.Name = "P3_infoFileNameText"
        '
        'B2FileLabel2
        '
        resources.ApplyResources(Me.B2FileLabel2, "B2FileLabel2")
        Me.B2FileLabel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileLabel2.Name = "B2FileLabel2"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Name = "Label6"
        '
        'Label7
        '
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'SaveLabel4
        '
        resources.ApplyResources(Me.SaveLabel4, "SaveLabel4")
        Me.SaveLabel4.Cursor = System.Windows.Forms.Cursors.Default
        Me.SaveLabel4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SaveLabel4.Name = "SaveLabel4"
        '
        'B2FileEdit2
        '
        resources.ApplyResources(Me.B2FileEdit2, "B2FileEdit2")
        Me.B2FileEdit2.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileEdit2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileEdit2.Name = "B2FileEdit2"
        Me.B2FileEdit2.UseVisualStyleBackColor = False
        '
        'P3_BackFileList
        '
        resources.ApplyResources(Me.P3_BackFileList, "P3_BackFileList")
        Me.P3_BackFileList.Cursor = System.Windows.Forms.Cursors.Default
        Me.P3_BackFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P3_BackFileList.Name = "P3_BackFileList"
        '
        'B2FileDel2
        '
        resources.ApplyResources(Me.B2FileDel2, "B2FileDel2")
        Me.B2FileDel2.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileDel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileDel2.Name = "B2FileDel2"
        Me.B2FileDel2.UseVisualStyleBackColor = False
        '
        'B2FileAdd2
        '
        resources.ApplyResources(Me.B2FileAdd2, "B2FileAdd2")
        Me.B2FileAdd2.Cursor = System.Windows.Forms.Cursors.Default
        Me.B2FileAdd2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.B2FileAdd2.Name = "B2FileAdd2"
        Me.B2FileAdd2.UseVisualStyleBackColor = False
        '
        'P3_IDFileList
        '
        resources.ApplyResources(Me.P3_IDFileList, "P3_IDFileList")
        Me.P3_IDFileList.Cursor = System.Windows.Forms.Cursors.Default
        Me.P3_IDFileList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.P3_IDFileList.Name = "P3_IDFileList"
        '
        'ReplaceBut
        '
        resources.ApplyResources(Me.ReplaceBut, "ReplaceBut")
        Me.ReplaceBut.Cursor = System.Windows.Forms.Cursors.Default
        Me.ReplaceBut.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ReplaceBut.Name = "ReplaceBut"
        Me.ReplaceBut.UseVisualStyleBackColor = False
        '
        'RunBut2
        '
        resources.ApplyResources(Me.RunBut2, "RunBut2")
        Me.RunBut2.Cursor = System.Windows.Forms.Cursors.Default
        Me.RunBut2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RunBut2.Name = "RunBut2"
        Me.RunBut2.UseVisualStyleBackColor = False
        '
        'SSTab
        '
        resources.ApplyResources(Me.SSTab, "SSTab")
        Me.SSTab.Controls.Add(Me.SSTab_TabPage0)
        Me.SSTab.Controls.Add(Me.SSTab_TabPage1)
        Me.SSTab.Controls.Add(Me.SSTab_TabPage2)
        Me.SSTab.Name = "SSTab"
        Me.SSTab.SelectedIndex = 2
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Multiselect = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Button_New, Me.Button_Open, Me.Button_Save})
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'Button_New
        '
        Me.Button_New.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.Button_New, "Button_New")
        Me.Button_New.Name = "Button_New"
        '
        'Button_Open
        '
        Me.Button_Open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.Button_Open, "Button_Open")
        Me.Button_Open.Name = "Button_Open"
        '
        'Button_Save
        '
        Me.Button_Save.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.Button_Save, "Button_Save")
        Me.Button_Save.Name = "Button_Save"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mfile, Me.mbatset, Me.mTool, Me.mhelp})
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'mfile
        '
        Me.mfile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnew, Me.mopen, Me.mbar0, Me.msave, Me.msaveas, Me.mbar2, Me.MenuUsedFile1, Me.MenuUsedFile2, Me.MenuUsedFile3, Me.MenuUsedFile4, Me.MenuUsedFile5, Me.mbar3, Me.mclose})
        Me.mfile.Name = "mfile"
        resources.ApplyResources(Me.mfile, "mfile")
        '
        'mnew
        '
        resources.ApplyResources(Me.mnew, "mnew")
        Me.mnew.Name = "mnew"
        '
        'mopen
        '
        resources.ApplyResources(Me.mopen, "mopen")
        Me.mopen.Name = "mopen"
        '
        'mbar0
        '
        Me.mbar0.Name = "mbar0"
        resources.ApplyResources(Me.mbar0, "mbar0")
        '
        'msave
        '
        resources.ApplyResources(Me.msave, "msave")
        Me.msave.Name = "msave"
        '
        'msaveas
        '
        Me.msaveas.Name = "msaveas"
        resources.ApplyResources(Me.msaveas, "msaveas")
        '
        'mbar2
        '
        Me.mbar2.Name = "mbar2"
        resources.ApplyResources(Me.mbar2, "mbar2")
        '
        'MenuUsedFile1
        '
        Me.MenuUsedFile1.Name = "MenuUsedFile1"
        resources.ApplyResources(Me.MenuUsedFile1, "MenuUsedFile1")
        Me.MenuUsedFile1.Text = My.MySettings.Default.MenuUsedFile1
        '
        'MenuUsedFile2
        '
        Me.MenuUsedFile2.Name = "MenuUsedFile2"
        resources.ApplyResources(Me.MenuUsedFile2, "MenuUsedFile2")
        Me.MenuUsedFile2.Text = My.MySettings.Default.MenuUsedFile2
        '
        'MenuUsedFile3
        '
        Me.MenuUsedFile3.Name = "MenuUsedFile3"
        resources.ApplyResources(Me.MenuUsedFile3, "MenuUsedFile3")
        Me.MenuUsedFile3.Text = My.MySettings.Default.MenuUsedFile3
        '
        'MenuUsedFile4
        '
        Me.MenuUsedFile4.Name = "MenuUsedFile4"
        resources.ApplyResources(Me.MenuUsedFile4, "MenuUsedFile4")
        Me.MenuUsedFile4.Text = My.MySettings.Default.MenuUsedFile4
        '
        'MenuUsedFile5
        '
        Me.MenuUsedFile5.Name = "MenuUsedFile5"
        resources.ApplyResources(Me.MenuUsedFile5, "MenuUsedFile5")
        Me.MenuUsedFile5.Text = My.MySettings.Default.MenuUsedFile5
        '
        'mbar3
        '
        Me.mbar3.Name = "mbar3"
        resources.ApplyResources(Me.mbar3, "mbar3")
        '
        'mclose
        '
        Me.mclose.Name = "mclose"
        resources.ApplyResources(Me.mclose, "mclose")
        '
        'mbatset
        '
        Me.mbatset.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mbatrun, Me.ToolStripMenuItem2, Me.mtab1, Me.mtab2, Me.mtab3})
        Me.mbatset.Name = "mbatset"
        resources.ApplyResources(Me.mbatset, "mbatset")
        '
        'mbatrun
        '
        Me.mbatrun.Name = "mbatrun"
        resources.ApplyResources(Me.mbatrun, "mbatrun")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'mtab1
        '
        Me.mtab1.Name = "mtab1"
        resources.ApplyResources(Me.mtab1, "mtab1")
        '
        'mtab2
        '
        Me.mtab2.Name = "mtab2"
        resources.ApplyResources(Me.mtab2, "mtab2")
        '
        'mtab3
        '
        Me.mtab3.Name = "mtab3"
        resources.ApplyResources(Me.mtab3, "mtab3")
        '
        'mTool
        '
        Me.mTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mKankyo})
        Me.mTool.Name = "mTool"
        resources.ApplyResources(Me.mTool, "mTool")
        '
        'mKankyo
        '
        Me.mKankyo.Name = "mKankyo"
        resources.ApplyResources(Me.mKankyo, "mKankyo")
        '
        'mhelp
        '
        Me.mhelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mhelps, Me.ToolStripMenuItem1, Me.mversion})
        Me.mhelp.Name = "mhelp"
        resources.ApplyResources(Me.mhelp, "mhelp")
        '
        'mhelps
        '
        Me.mhelps.Name = "mhelps"
        resources.ApplyResources(Me.mhelps, "mhelps")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'mversion
        '
        Me.mversion.Name = "mversion"
        resources.ApplyResources(Me.mversion, "mversion")
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.SSTab)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.SSTab_TabPage0.ResumeLayout(False)
        Me.SSTab_TabPage0.PerformLayout()
        Me.SSTab_TabPage1.ResumeLayout(False)
        Me.SSTab_TabPage1.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me.SSTab_TabPage2.ResumeLayout(False)
        Me.SSTab_TabPage2.PerformLayout()
        Me.SSTab.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
