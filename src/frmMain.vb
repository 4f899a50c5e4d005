' Holds the field declarations for the controls of frmMain, grouped into regions by page, plus a
' hidden-labelled input list, a toolbar and a menu strip. Each field is declared WithEvents, so a
' method with a Handles clause naming the field receives that control's events, and assigning a
' different control to the field moves the wiring to it. No control is created or laid out here,
' so every field is Nothing until code in another part of the class assigns it. Option Strict Off
' permits late binding and implicit narrowing conversions throughout this file.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
#Region "ページ1 コントロール"

#Region "ページ1 索引付け 起動ボタン"
	''' <summary>
	''' The page control fields are Public, so any code holding a frmMain reference can read or
	''' replace them; replacing one detaches the events bound through Handles from the old control.
	''' </summary>
	Public WithEvents RunBut0 As System.Windows.Forms.Button
#End Region
#Region "ページ1 索引付け 保存ボタン"
	Public WithEvents SaveBut0 As System.Windows.Forms.Button
#End Region
#Region "ページ1 索引付け 保存ラベル"
	Public WithEvents SaveLabel0 As System.Windows.Forms.Label
#End Region

#End Region
#Region "ページ2 コントロール"
#Region "ページ2 語尾抽出 入力ファイル追加ボタン"
	''' <summary>
	''' Page 2 declares two buttons with the same roles as page 1, plus an extra button and label
	''' for adding input files.
	''' </summary>
	Public WithEvents InputBut1 As System.Windows.Forms.Button
#End Region
#Region "ページ2 索引付け 保存ボタン"
	Public WithEvents SaveBut1 As System.Windows.Forms.Button
#End Region
#Region "ページ2 索引付け 起動ボタン"
	Public WithEvents RunBut1 As System.Windows.Forms.Button
#End Region
#Region "ページ2 語尾抽出 入力ラベル"
	Public WithEvents InputLabel1 As System.Windows.Forms.Label
#End Region

#Region "ページ2 索引付け 保存ラベル"
	Public WithEvents SaveLabel1 As System.Windows.Forms.Label
#End Region

#End Region
#Region "ページ3 コントロール"

#Region "ページ3 分かち 最後に改行を出力するラベル"
	Public WithEvents Label21 As System.Windows.Forms.Label
#End Region
#Region "ページ3 分かち 最後に改行を出力するチェックボックス"
	''' <summary>
	''' The P2_ prefix does not follow the region page numbers: it is used under page 3 and again
	''' under page 6, while P1_ appears under page 5 and P3_ under page 4, so the prefix alone does
	''' not identify which page a control belongs to.
	''' </summary>
	Public WithEvents P2_NumAddCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ3 分かち 削除文字列テキスト"
	Public WithEvents P2_SPLITText As System.Windows.Forms.TextBox
#End Region
#Region "ページ3 分かち 削除開始数字テキスト"
	Public WithEvents P2_NumText As System.Windows.Forms.TextBox
#End Region
#Region "ページ3 分かち 語尾生成チェックボックス"
	Public WithEvents P2_DarcyAddCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ3 分かち 分かち文字列テキスト"
	Public WithEvents P2_KugiriText As System.Windows.Forms.TextBox
#End Region
#Region "ページ3 分かち 語尾有りチェックボックス"
	Public WithEvents P2_DarcyCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ3 分かち 語尾文字列テキスト"
	Public WithEvents P2_DarcyText As System.Windows.Forms.TextBox
#End Region
#Region "ページ3 分かち 数字を含めるチェックボックス"
	Public WithEvents P2_NumbleUseCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ3 分かち出力ファイルテキスト"
	Public WithEvents P2_outFileNameText As System.Windows.Forms.TextBox
#End Region
#Region "ページ3 分かち終了後開くチェックボックス"
	Public WithEvents P2_outFileOpenCheck As System.Windows.Forms.CheckBox
#End Region

#End Region
#Region "ページ4 コントロール"

#Region "ページ4 登録番号 登録ファイルリスト"
	''' <summary>
	''' Page 5 also declares a field named IDFileList, but with the P1_ prefix, so the two lists are
	''' separate fields that share a suffix.
	''' </summary>
	Public WithEvents P3_IDFileList As System.Windows.Forms.ListBox
#End Region
#Region "ページ4 登録番号 情報出力ファイル名テキスト"
	Public WithEvents P3_infoFileNameText As System.Windows.Forms.TextBox
#End Region
#Region "ページ4 登録番号 「/*ページ*/」タグを残すかチェックボックス"
	Public WithEvents P3_PageTagLeaveCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ4 登録番号 登録ファイル群リスト"
	Public WithEvents P3_BackFileList As System.Windows.Forms.ListBox
#End Region

#End Region
#Region "ページ5 コントロール"

#Region "ページ5 校正作成 マーカーファイルリスト"
	Public WithEvents P1_MarkerFileList As System.Windows.Forms.ListBox
#End Region
#Region "ページ5 校正作成 マーカーファイル使用チェックボックス"
	Public WithEvents P1_MarkerUSECheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ5 校正作成 登録ファイルリスト"
	Public WithEvents P1_IDFileList As System.Windows.Forms.ListBox
#End Region
#Region "ページ5 校正作成 終了後開くチェックボックス"
	Public WithEvents P1_outFileOpenCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ5 校正作成 出力ファイルテキスト"
	Public WithEvents P1_outFileNameText As System.Windows.Forms.TextBox
#End Region
#Region "ページ5 校正作成 メタデータを残すチェックボックス"
	Public WithEvents P1_IDUSECheck As System.Windows.Forms.CheckBox
#End Region


#End Region
#Region "ページ6 コントロール"

#Region "ページ6 出現語索引 記録するようマークした語チェックボックス"
	Public WithEvents P2_SameCheck As System.Windows.Forms.CheckBox
#End Region
#Region "ページ6 出現語索引 記録見出し語追加テキスト"
	Public WithEvents P2_inFileNameText As System.Windows.Forms.TextBox
#End Region
#Region "ページ6 出現語索引 記録するようマークした語テキスト"
	Public WithEvents P2_SameMarkText As System.Windows.Forms.TextBox
#End Region
#Region "ページ6 出現語索引 記録するようマークした語範囲開始テキスト"
	''' <summary>
	''' The start and end range boxes are plain TextBox fields, so no numeric type or ordering of
	''' the two values is enforced by these declarations.
	''' </summary>
	Public WithEvents P2_SameRangeStartText As System.Windows.Forms.TextBox
#End Region
#Region "ページ6 出現語索引 記録するようマークした語範囲終了テキスト"
	Public WithEvents P2_SameRangeEndText As System.Windows.Forms.TextBox
#End Region
#Region "ページ6 出現語索引 分類コンボボックス"
	Public WithEvents P2_BunruiComb As System.Windows.Forms.ComboBox
#End Region
#Region "ページ6 出現語索引 並び順コンボボックス"
	Public WithEvents P2_SortKeyComb As System.Windows.Forms.ComboBox
#End Region

#End Region

#Region "メインコントロール"
#Region "ページ1‐1索引付け　入力ファイルリスト(非表示)"
	''' <summary>
	''' This list is grouped with the main controls rather than with any page, although its name
	''' carries the P1_ prefix.
	''' </summary>
	Public WithEvents P1_InFileList As System.Windows.Forms.ListBox
#End Region
#Region "toolStrip1"
	''' <summary>
	''' Unlike the page controls, the toolbar and menu fields are Friend, so only code in the same
	''' assembly can reach them.
	''' </summary>
	Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
	Friend WithEvents Button_New As System.Windows.Forms.ToolStripButton
	Friend WithEvents Button_Open As System.Windows.Forms.ToolStripButton
	Friend WithEvents Button_Save As System.Windows.Forms.ToolStripButton
#End Region
#Region "メニューストリップコントロール"
	Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
	Friend WithEvents mfile As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnew As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mopen As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mbar0 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents msave As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents msaveas As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mbar2 As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' Five numbered menu items are declared, MenuUsedFile1 to MenuUsedFile5, each a separate
	''' field, so code handling them must refer to each name or collect them itself.
	''' </summary>
	Friend WithEvents MenuUsedFile1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuUsedFile2 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuUsedFile3 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuUsedFile4 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents MenuUsedFile5 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mbar3 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mclose As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mbatset As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mbatrun As System.Windows.Forms.ToolStripMenuItem
	''' <summary>
	''' This separator is named in the designer's default style, unlike mbar0, mbar2 and mbar3.
	''' </summary>
	Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mtab1 As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mtab2 As System.Windows.Forms.ToolStripMenuItem
#End Region
#End Region
End Class
