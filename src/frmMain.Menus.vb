' Runs a batch of up to three processing stages under a progress form, and manages the settings
' file through new, open, save and save-as menu items. The batch handler validates every selected
' stage first, then deletes earlier outputs, runs the stages in order, checks their outputs and
' reports. The save handlers share two pieces of state. g_INISetName stays equal to g_NewNameB2i
' while the settings are untitled. g_DialogPara holds the last saved values, and F_SaveKakunin
' compares it with the dialog to detect unsaved changes. Save-as updates both only after a
' successful write, and save and F_SaveKakunin rely on that.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' SPLITText_TextChanged rebuilds this label's text each time the separator text changes.
	''' </summary>
	Public WithEvents NumLabel1 As System.Windows.Forms.Label
	
	'乱択処理にて重複する番号のリストを作成する。
	
	'分割文字を使用し、ファイル単位で文字列を変更する
	
	'動的番号の定義（最大ケタ数）
	
	'追加された項目を優先にする
	
	'作成するHTMLファイル名を指定する
	
	'小見出しファイル名を指定する
	
	'書き戻し対象ファイルの一覧
	
	'校正用ファイル名の一覧
	
	'同一文字の場合にだけ変換を行う
	
	'基準となる同一文字を指定
	
	'基準となる同一文字の囲い始め記号を指定
	
	'基準となる同一文字の囲い終わり記号を指定
	Public Sub mbatrun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mbatrun.Click
		Dim CheckFile As String
		Dim TagCountFile As String
		Dim msg As String
		Dim Check As Integer
		Dim IndexFileList As New ArrayList
		
		Dim i, j As Integer
		Dim FuncName1, FuncName2 As String
		Dim Para As IndexDialogPara
		Dim OutMsg1 As String
		Dim OutMsg2 As String
		Dim TempPath As String = ""
		
		msg = "" '処理結果メッセージ
		
		'テンポラリファイル用フォルダを取得する
		Call F_GetTempFolder(g_DefaultTempPath, TempPath)
		'ログファイル出力
		CheckFile = TempPath & "ログファイル_一括実行.log"
		' The old log is deleted first, so each batch run writes a fresh log.
		Call F_DeleteFile(CheckFile, True)
		FuncName1 = "一括実行処理"
		' j numbers the log entries. It is incremented before every F_WriteLogFile call, so
		' entries are numbered 1, 2, 3 in the order they are written.
		j = 1
		Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理開始")
		
		' When none of the three menu check marks is set, nothing is run. The run is logged and
		' left before any file is touched.
		If (Not (mtab1.Checked) And Not (mtab2.Checked) And Not (mtab3.Checked)) Then
			Windows.Forms.MessageBox.Show("処理を行う項目にチェックを入れてください。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
			msg = "処理を行う項目にチェックがありません。"
			j = j + 1
			Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
			j = j + 1
			Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
			Exit Sub
		End If
		
		'入力されているデータをチェックする
		'処理中止かどうか
		
		'データをＣＳＶファイルに書き出すため、値を取得する
		Call F_DialogToVariable(g_INISetName, Para, msg)
		
		'Tab1
		If Para.BatchTab1 Then
			' Stop_flg only selects which dialog is shown. When it stays False, a settings error
			' is shown. When it is True, the user is offered the details in TagCountFile. The
			' batch ends in both cases.
			Dim Stop_flg As Boolean = False
			TagCountFile = ""
			Call F_GetTempFile(g_MYBasePath & "TagCount.txt", TagCountFile)
			' Besides validating, this call fills IndexFileList, which is later used to delete
			' stage 1's earlier output files.
			If Not (F_TabErrorCheck1(Para, msg, Stop_flg, TagCountFile, IndexFileList)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				If Stop_flg = False Then 'エラー中止
					Windows.Forms.MessageBox.Show(msg & vbCrLf & "設定内容を確認してください。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				Else 'エラー続行
					Check = Windows.Forms.MessageBox.Show(msg & vbCrLf & "エラーの詳細を表示しますか？", g_AppliTitle, MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation)
					If Check = MsgBoxResult.Yes Then
						Call F_OpenTextEditor(TagCountFile)
					End If
				End If
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Exit Sub
			End If
		End If
		
		'Tab2
		If Para.BatchTab2 Then
			' The stage 2 and stage 3 checks also receive whether stage 1 is selected, so their
			' validation can take account of stage 1 running earlier in the same batch.
			If Not (F_TabErrorCheck2(Para, msg, Para.BatchTab1)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				Windows.Forms.MessageBox.Show(msg & vbCrLf & "設定内容を確認してください。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Exit Sub
			End If
		End If
		
		'Tab3
		If Para.BatchTab3 Then
			If Not (F_TabErrorCheck3(Para, msg, Para.BatchTab1)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				Windows.Forms.MessageBox.Show(msg & vbCrLf & "設定内容を確認してください。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Exit Sub
			End If
		End If
		
		
		'進捗状況表示フォーム
		Dim formProgress1 As frmProgress
		' The progress form is created only after all validation has passed, so the earlier exits
		' have no form to close. The cancel flag is cleared here and then read between stages.
		formProgress1 = New frmProgress
		g_gblnCancelFlag = False
		
		' The maximum is kept equal to the count passed to every PROGRESSopen call in this method.
		formProgress1.ProBar.Maximum = 19
		formProgress1.ProBar.Value = 1
		formProgress1.Show()
		formProgress1.PROGRESSopen("[一括処理]　処理中", 19)
		formProgress1.Refresh()
		System.Windows.Forms.Application.DoEvents()
		' DoEvents and the short pause let the progress form paint before the main form is
		' disabled.
		System.Threading.Thread.Sleep(500)
		
		'処理を行っている間は、メインフォームのコントロールを利用できなくする
		Me.Enabled = False

		
		'Tab1: 削除確認（本工程以前の出力ファイルを削除する）
		If Para.BatchTab1 Then
			' A failed deletion is only logged and the batch continues. A stale file can therefore
			' remain until the output check.
			For i = 0 To IndexFileList.Count - 1
				If Not (F_DeleteFile(IndexFileList(i), True)) Then
					msg = "索引情報の出力ファイルの削除に失敗しました。"
					j = j + 1
					Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				End If
			Next
		End If
		'Tab2: 削除確認（本工程以前の出力ファイルを削除する）
		If Para.BatchTab2 Then
			If Not (F_DeleteFile(Para.P2_outFileNameText, True)) Then
				msg = "索引データ生成の出力ファイルの削除に失敗しました。"
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
			End If
		End If
		'Tab3: 削除確認（本工程以前の出力ファイルを削除する）
		If Para.BatchTab3 Then
			Try
				' Any exception while walking the write-back list is logged rather than raised,
				' and the batch still continues.
				For i = 0 To Para.P3_BackFileList.Count - 1
					If Not (F_DeleteFile(Para.P3_BackFileList.Item(i), True)) Then
						msg = "本文書き戻しの出力ファイルの削除に失敗しました。"
						j = j + 1
						Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
					End If
				Next
			Catch ex As Exception
				msg = "本文書き戻しの出力ファイルの削除でエラーが発生しました。「" & ex.Message & "」"
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
			End Try
		End If
		
	
		'プログレスバーの停止
		formProgress1.PROGRESSset()
		
		
		'Tab1: 索引抽出
		If Para.BatchTab1 And g_gblnCancelFlag = False Then
			
			formProgress1.PROGRESSopen("[１．索引抽出]　処理中", 19)
			
			' The stage receives the same log file, temp folder and counter, so its entries are
			' added to this run's log.
			If Not (Run1_Compile(Para, msg, formProgress1, CheckFile, TempPath, j)) Then
				
				' A False result is reported as an interruption when the cancel flag is set, and
				' as a processing error otherwise. In both cases the form is closed and the main
				' form is re-enabled before leaving.
				If g_gblnCancelFlag = True Then
					msg = "処理が中断されました。"
				Else
					msg = "索引抽出が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
				End If
				formProgress1.Close()
				formProgress1.Dispose()
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Me.Enabled = True
				Call Activate()
				Exit Sub
				
			End If
			
        End If
		
		'Tab2: 索引データ生成
		If Para.BatchTab2 And g_gblnCancelFlag = False Then
			
			formProgress1.PROGRESSopen("[２．索引データ生成]　処理中", 19)
			
			'プログレスバーの停止
			formProgress1.PROGRESSset()
			
			' Stage 2 makes two passes, Run2_Compile and then Run3_Compile. Both must succeed, and
			' a failure in either gives the same message.
			If Not (Run2_Compile(Para, msg, formProgress1, CheckFile, TempPath, j)) Then
				
				If g_gblnCancelFlag = True Then
					msg = "処理が中断されました。"
				Else
					msg = "索引データ生成が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
				End If
				formProgress1.Close()
				formProgress1.Dispose()
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				
				Me.Enabled = True
				Call Activate()
				
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Exit Sub
				
            End If
            ' Run3_Compile runs only when Run2_Compile has returned True.
            If Not (Run3_Compile(Para, msg, formProgress1, CheckFile, TempPath, j)) Then
                If g_gblnCancelFlag = True Then
                    msg = "処理が中断されました。"
                Else
                    msg = "索引データ生成が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
                End If
                formProgress1.Close()
                formProgress1.Dispose()
                Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)

                Me.Enabled = True
                Call Activate()

                j = j + 1
                Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
                Exit Sub

            End If
        End If
		
		'Tab3: 本文書き戻し
		If Para.BatchTab3 And g_gblnCancelFlag = False Then
			
			formProgress1.PROGRESSopen("[３．本文書き戻し]　処理中", 19)
			
			'プログレスバーの停止
			formProgress1.PROGRESSset()
			
			' Stage 3, the write-back, is carried out by Run4_Compile.
			If Not (Run4_Compile(Para, msg, formProgress1, CheckFile, TempPath, j)) Then
				
				If g_gblnCancelFlag = True Then
					msg = "処理が中断されました。"
				Else
					msg = "本文書き戻しが正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
				End If
				formProgress1.Close()
				formProgress1.Dispose()
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				
				Me.Enabled = True
				Call Activate()
				
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "□処理終了")
				Exit Sub

			End If
			
        End If
		
		'中止かどうか
        If g_gblnCancelFlag = True Then
            ' This branch is reached when a stage returned True but the cancel flag was set, so
            ' the remaining stages were skipped. It is logged with △ rather than ▲.
            formProgress1.Close()
            formProgress1.Dispose()
            msg = "処理が中断されました。"
            Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            j = j + 1
            Call F_WriteLogFile(CheckFile, FuncName1, j, "△" & msg)
            Me.Enabled = True
            Call Activate()
            Exit Sub
        End If

        ' The progress form is closed before the output checks, because those checks may end the
        ' method with their own dialogs.
        formProgress1.Close()
        formProgress1.Dispose()
		
		'出力ファイル一覧を取得する
		OutMsg2 = ""
		' Each F_CheckOutFile call adds to both strings. The final dialogs list OutMsg2 as created
		' files and OutMsg1 as files not created.
		OutMsg1 = ""
		If Para.BatchTab1 Then
			' F_CheckOutFile's own message goes to the log and is then replaced by a per-stage
			' message for the dialog.
			If Not (F_CheckOutFile(1, Para, OutMsg2, OutMsg1, msg)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				msg = "索引抽出処理でエラーが発生しました。"
				Windows.Forms.MessageBox.Show("処理は正常に終了しませんでした。" & vbCrLf & msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
				Me.Enabled = True
				Call Activate()
				Exit Sub
			Else
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "○索引抽出の出力ファイルチェックを行いました。")
			End If
		End If
		If Para.BatchTab2 Then
			If Not (F_CheckOutFile(2, Para, OutMsg2, OutMsg1, msg)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				msg = "索引データ生成処理でエラーが発生しました。"
				Windows.Forms.MessageBox.Show("処理は正常に終了しませんでした。" & vbCrLf & msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
				Me.Enabled = True
				Call Activate()
				Exit Sub
			Else
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "○索引データ生成の出力ファイルチェックを行いました。")
			End If
		End If
		If Para.BatchTab3 Then
			If Not (F_CheckOutFile(3, Para, OutMsg2, OutMsg1, msg)) Then
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "▲" & msg)
				msg = "本文書き戻し処理でエラーが発生しました。"
				Windows.Forms.MessageBox.Show("処理は正常に終了しませんでした。" & vbCrLf & msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
				Me.Enabled = True
				Call Activate()
				Exit Sub
			Else
				j = j + 1
				Call F_WriteLogFile(CheckFile, FuncName1, j, "○本文書き戻しの出力ファイルチェックを行いました。")
			End If
		End If
		
		'TEMPファイル削除
		Call F_TempFileDelete(False)
		
		' An empty OutMsg1 means every expected file exists. Otherwise the dialog lists only
		' missing files when OutMsg2 is empty, or both lists. For example, one file created and
		' one missing gives the third form.
		If OutMsg1 = "" Then
			Windows.Forms.MessageBox.Show("処理が終了しました。" & vbCrLf & "以下のファイルが作成されました。" & vbCrLf & vbCrLf & OutMsg2, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
		Else
			If OutMsg2 = "" Then
				Windows.Forms.MessageBox.Show("処理は正常に終了しませんでした。" & vbCrLf & "以下のファイルは作成されませんでした。" & vbCrLf & vbCrLf & OutMsg1, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
			Else
				Windows.Forms.MessageBox.Show("処理は正常に終了しませんでした。" & vbCrLf & "以下のファイルが作成されました。" & vbCrLf & vbCrLf & OutMsg2 & vbCrLf & vbCrLf & "以下のファイルは作成されませんでした。" & vbCrLf & vbCrLf & OutMsg1, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
			End If
		End If
		
		'メインフォームのコントロールを利用できるようにする
		Me.Enabled = True
		Call Activate()
		
	End Sub
	
	''' <summary>
	''' Cancel is 0, so the event args are created with Cancel set to False. The closing handler is
	''' then called directly, as if the form were closing.
	''' </summary>
	Public Sub mclose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mclose.Click
		Dim Cancel As Short = 0
		Call frmMain_Closing(Me, New System.ComponentModel.CancelEventArgs(Cancel <> 0))
	End Sub
	
	''' <summary>
	''' Help opens only when the help file exists. Any exception is ignored, so this menu item shows
	''' no error.
	''' </summary>
	Public Sub mhelps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mhelps.Click
		Try
			If F_ExistFile(g_HelpFile, True) Then
				Call F_OpenFile(g_HelpFile)
			End If
			
		Catch ex As Exception
			
		End Try
	End Sub
	
	''' <summary>
	''' Returns False when the user chooses Cancel, cancels the Save As dialog, or the save fails.
	''' It returns True when nothing changed, when the user answers No, or after a successful save.
	''' </summary>
	Public Function F_SaveKakunin(ByRef ErrMessage As String) As Boolean
		' ErrMessage is cleared first and then filled by the read and compare calls.
		ErrMessage = "" '戻り値
		
		Dim MsgRet As Short
        Dim CheckPara As IndexDialogPara
		
		CheckPara = New IndexDialogPara
		Call F_DialogToVariable(g_INISetName, CheckPara, ErrMessage)
		
		' g_DialogPara holds the values last saved, so any difference from the current dialog
		' counts as an unsaved change.
		If Not (F_ComparePara(g_DialogPara, CheckPara, ErrMessage)) Then '設定が変更されていた場合
			MsgRet = Windows.Forms.MessageBox.Show("保存されていない設定内容があります。" & vbCrLf & "上書き保存しますか？", g_AppliTitle, MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Exclamation)
			
			If MsgRet = MsgBoxResult.Cancel Then '中止
				F_SaveKakunin = False
				Exit Function
			ElseIf MsgRet = MsgBoxResult.Yes Then '上書き保存
				' When the settings are untitled, msave_Click goes through save-as. If that dialog
				' is cancelled, g_INISetName remains the new-file name, and that is treated as a
				' cancel here.
				Call msave_Click(msave, New System.EventArgs())
				If g_INISetName = g_NewNameB2i Then 'キャンセルされた場合
					F_SaveKakunin = False
					Exit Function
				End If
				' msave_Click reports failures only through message boxes, so the dialog is read
				' and compared again. A save succeeded only if g_DialogPara now matches it.
				CheckPara = New IndexDialogPara
				Call F_DialogToVariable(g_INISetName, CheckPara, ErrMessage)
				If Not (F_ComparePara(g_DialogPara, CheckPara, ErrMessage)) Then '保存できなかった場合
					F_SaveKakunin = False
					Exit Function
				End If
			End If
			
		End If
		
		F_SaveKakunin = True
		
	End Function
	
	
	
	Public Sub mnew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnew.Click
		Dim msg As String
		Dim ret As Boolean
		
		'設定内容変更があった場合
		msg = "" '戻り値
		' A False result means the user cancelled or a save failed, so the current settings are
		' kept.
		ret = F_SaveKakunin(msg)
		If ret = False Then
			'キャンセルされた場合
			Exit Sub
		End If
		
		Call F_DefaultSet()
		
	End Sub
	
	Public Sub mopen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mopen.Click
		Call F_OpenB2iFile("", True, -1)
	End Sub
	
	Public Function F_TitleSet(ByVal SetFile As String) As Boolean
		
		Try
			' If the file name cannot be extracted, the title falls back to the new-file name.
			Me.Text = "B2-index" & " - [" & F_GetFileName(SetFile) & "]"
		Catch ex As Exception
			Me.Text = "B2-index" & " - [" & g_NewNameB2i & "]"
		End Try
		
	End Function
	
	Public Sub msave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msave.Click
		Dim msg As String
		
		' Save falls back to save-as when the settings are untitled or the file no longer exists.
		If g_INISetName = g_NewNameB2i Or Not (F_ExistFile(g_INISetName, False)) Then
			Call msaveas_Click(msaveas, New System.EventArgs())
			' The name is still the new-file name only when save-as was cancelled, so the
			' recent-file list is left unchanged.
			If g_INISetName = g_NewNameB2i Then
				Exit Sub
			End If
		Else
			msg = ""
			' SavePara takes the current dialog values before saving. g_DialogPara takes them
			' after a successful save, and F_ComparePara later measures unsaved changes against it.
			Dim SavePara As New IndexDialogPara
			Call F_DialogToVariable(g_INISetName, SavePara, msg)
			
			' The existing file is copied to a temp file, deleted and copied back. If the delete
			' fails, the file cannot be written, so the save stops before F_INIFileSave runs.
			If F_ExistFile(g_INISetName, True) Then
				'readonly属性を解除し、上書き確認する
				Dim tmpname As String
				tmpname = ""
				Call F_GetTempFile(g_DefaultTempPath & F_GetFileName(g_INISetName), tmpname)
				Call F_CopyFile(g_INISetName, tmpname, True)
				If Not (F_DeleteFile(g_INISetName, False)) Then
					msg = "設定ファイルを保存できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。"
					Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					Exit Sub
				End If
				Call F_CopyFile(tmpname, g_INISetName, True)
			Else
				' F_MakeFile proves the folder is writable. The test file is then removed so that
				' F_INIFileSave creates the file itself.
				If Not (F_MakeFile(g_INISetName)) Then
					msg = "設定ファイルを保存できませんでした。" & vbCrLf & "フォルダが書き込み可能か確認してください。"
					Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					Exit Sub
				Else
					Call F_DeleteFile(g_INISetName, True)
				End If
			End If
			
			'上書き保存実施
			If Not (F_INIFileSave(g_INISetName, msg, SavePara)) Then
				msg = "設定ファイルを保存できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。"
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				Exit Sub
			End If
			' g_DialogPara is replaced only after a successful write, so a failed save still
			' counts as unsaved in F_SaveKakunin.
			g_DialogPara = SavePara
			
			Call F_TitleSet(g_INISetName)
			
		End If
		
		Call F_UsedFile(g_INISetName) '最近使用したファイル
		Call F_ViewMenu()
		
		
	End Sub
	
	Public Sub msaveas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msaveas.Click
		Dim CheckFile As String
		Dim msg As String
		
		' An empty path means the dialog was cancelled. g_INISetName is then left unchanged, which
		' msave_Click and F_SaveKakunin use to detect the cancel.
		CheckFile = F_ButtonSelect("B2-index設定ファイル（*.b2i）|*.b2i", "B2-index設定ファイルを保存", 1)
		If CheckFile = "" Then
			Exit Sub
		End If
		
		msg = "" '戻り値
		Dim SavePara As New IndexDialogPara
		' The values are read for the chosen path rather than for g_INISetName.
		Call F_DialogToVariable(CheckFile, SavePara, msg)
		
		' This uses the same copy, delete and restore sequence as msave_Click, and the same
		' test-file check for a new file.
		If F_ExistFile(CheckFile, True) Then
			'readonly属性を解除し、上書き確認する
			Dim tmpname As String
			tmpname = ""
			Call F_GetTempFile(g_DefaultTempPath & F_GetFileName(CheckFile), tmpname)
			Call F_CopyFile(CheckFile, tmpname, True)
			If Not (F_DeleteFile(CheckFile, False)) Then
				msg = "設定ファイルを保存できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。"
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				Exit Sub
			End If
			Call F_CopyFile(tmpname, CheckFile, True)
		Else
			If Not (F_MakeFile(CheckFile)) Then
				msg = "設定ファイルを保存できませんでした。" & vbCrLf & "フォルダが書き込み可能か確認してください。"
				Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
				Exit Sub
			Else
				Call F_DeleteFile(CheckFile, True)
			End If
		End If
		
		'別名で保存
		If Not (F_INIFileSave(CheckFile, msg, SavePara)) Then
			msg = "設定ファイルを保存できませんでした。" & vbCrLf & "ファイルが書き込み可能か確認してください。"
			Windows.Forms.MessageBox.Show(msg, g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
		Else
			
			' The current file name and the saved snapshot change together, and only after the
			' write succeeds.
			g_INISetName = CheckFile
			g_DialogPara = SavePara
			Call F_TitleSet(g_INISetName)
			
			Call F_UsedFile(g_INISetName) '最近使用したファイル
			Call F_ViewMenu()
			
		End If
		
	End Sub
	
	
	''' <summary>
	''' Each click toggles the check mark. mbatrun_Click refuses to run when all three marks are
	''' cleared.
	''' </summary>
	Public Sub mtab1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtab1.Click
		If Not (mtab1.Checked) Then
			mtab1.Checked = True
		Else
			mtab1.Checked = False
		End If
	End Sub
	
	Public Sub mtab2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtab2.Click
		If Not (mtab2.Checked) Then
			mtab2.Checked = True
		Else
			mtab2.Checked = False
		End If
	End Sub
	
	Public Sub mtab3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mtab3.Click
		If Not (mtab3.Checked) Then
			mtab3.Checked = True
		Else
			mtab3.Checked = False
		End If
	End Sub
	
	Public Sub mversion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mversion.Click
		'バージョン情報
		Dim AboutFrm As frmAbout
		' The About form is shown modally and disposed once it closes.
		AboutFrm = New frmAbout
		AboutFrm.ShowDialog()
		AboutFrm.Dispose()
		AboutFrm = Nothing
	End Sub
	
	Private Sub NumAddCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles P2_NumAddCheck.CheckedChanged
		' Numbering controls the number text, separator text and the extra check box together.
		' g_BackColor(1) marks enabled boxes and g_BackColor(0) disabled ones.
		If P2_NumAddCheck.Checked Then 
			P2_NumText.Enabled = True
			P2_NumText.BackColor = g_BackColor(1)
			P2_SPLITText.Enabled = True
			P2_SPLITText.BackColor = g_BackColor(1)
			P2_DarcyAddCheck.Enabled = True
		Else
			P2_NumText.Enabled = False
			P2_NumText.BackColor = g_BackColor(0)
			P2_SPLITText.Enabled = False
			P2_SPLITText.BackColor = g_BackColor(0)
			P2_DarcyAddCheck.Enabled = False
		End If
	End Sub
	
	''' <summary>
	''' Also reached through ProofreadingList_DoubleClick.
	''' </summary>
	Private Sub ProofEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProofEdit.Click
		Dim NewName As String
		
		' With no entry selected there is nothing to rename.
		If P1_MarkerFileList.SelectedIndex = - 1 Then
			Exit Sub
		End If
		
		' The current entry is offered as the default. An empty result, which is also what Cancel
		' returns, leaves the entry unchanged.
		NewName = InputBox("ファイル名を変更してください", "ファイル名の変更", P1_MarkerFileList.Items(P1_MarkerFileList.SelectedIndex)) '変更するファイル名を指定
		If NewName = "" Then
			Exit Sub
		End If
		
		' A name that differs only in letter case counts as unchanged.
		If LCase(NewName) = LCase(P1_MarkerFileList.Items(P1_MarkerFileList.SelectedIndex)) Then
			Exit Sub
		End If
		
		If Not (F_GetDriveExistence(NewName)) Then
			Windows.Forms.MessageBox.Show("指定されているファイル名のドライブが存在しないため、ファイル名を変更できません。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
			Exit Sub
		End If
		
		' The duplicate check ignores letter case and skips the selected entry itself.
		For i As Int16 = 0 To P1_MarkerFileList.Items.Count - 1
			If i <> P1_MarkerFileList.SelectedIndex Then
				If LCase(NewName) = LCase(P1_MarkerFileList.Items(i)) Then
					Call Windows.Forms.MessageBox.Show("校正用のファイル名に同じファイル名が存在するため、" & vbCrLf & "ファイル名を変更できません。", g_AppliTitle, MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					Exit Sub
				End If
			End If
		Next 
		
		' Only the list entry is replaced. This method does not touch any file.
		P1_MarkerFileList.Items(P1_MarkerFileList.SelectedIndex) = NewName
		
	End Sub
	
	''' <summary>
	''' A double-click gives the same rename prompt as the edit button.
	''' </summary>
	Private Sub ProofreadingList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P1_MarkerFileList.DoubleClick
		Call ProofEdit_Click(sender, e)
	End Sub
	
	''' <summary>
	''' An empty result means the dialog was cancelled and the text box is kept.
	''' </summary>
	Private Sub ReplaceBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplaceBut.Click
		Dim GetFile As String
		' The filter offers text files first and all files second.
		GetFile = F_ButtonSelect("テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*", "書き戻す索引データファイルを指定", 0)
		If GetFile = "" Then 
			Exit Sub
		End If
		
		P3_infoFileNameText.Text = GetFile
	End Sub
	
	Private Sub SameCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles P2_SameCheck.CheckedChanged
		' Same-character conversion enables or disables its mark, start and end boxes together,
		' using the same colour indexes as numbering.
		If P2_SameCheck.Checked Then 
			P2_SameMarkText.Enabled = True
			P2_SameMarkText.BackColor = g_BackColor(1)
			P2_SameRangeStartText.Enabled = True
			P2_SameRangeStartText.BackColor = g_BackColor(1)
			P2_SameRangeEndText.Enabled = True
			P2_SameRangeEndText.BackColor = g_BackColor(1)
		Else
			P2_SameMarkText.Enabled = False
			P2_SameMarkText.BackColor = g_BackColor(0)
			P2_SameRangeStartText.Enabled = False
			P2_SameRangeStartText.BackColor = g_BackColor(0)
			P2_SameRangeEndText.Enabled = False
			P2_SameRangeEndText.BackColor = g_BackColor(0)
		End If
	End Sub
	
	Private Sub SPLITText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_SPLITText.TextChanged
		' The example in the label uses the current separator. A separator of "," shows
		' "上%N-%D,中%N-%D,下%N-%D". The run of full-width spaces is part of the label text.
		NumLabel1.Text = "ファイルごとに付加する文字列を変更する場合は、索引抽出順に" & "　　　　　" & "で区切ってファイル数分入力してください。　（上%N-%D" & P2_SPLITText.Text & "中%N-%D" & P2_SPLITText.Text & "下%N-%D)"
	End Sub
	
End Class
