Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents mtab3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mKankyo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mhelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mhelps As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mversion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button_ListDown As System.Windows.Forms.Button
    Friend WithEvents Button_ListUp As System.Windows.Forms.Button
    Friend WithEvents Button_P3ListDown As System.Windows.Forms.Button
    Friend WithEvents Button_P3ListUp As System.Windows.Forms.Button
    Public WithEvents RunBut2 As System.Windows.Forms.Button
End Class
