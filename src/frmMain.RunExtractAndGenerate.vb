' Runs the two batch jobs behind the form's run buttons: index extraction, and index data
' generation in two compile stages. Each handler copies the dialog settings into an
' IndexDialogPara and validates them. It then starts a fresh log in the temp folder and asks
' before deleting an output file that already exists. While the Run*_Compile steps do the work, a
' frmProgress window is shown and the form is disabled. Both handlers reset the global
' g_gblnCancelFlag before work starts and read it afterwards to tell a user cancel from a failure.
' Log entries carry a sequence number, logNum, that is raised before each write, so the order of
' the calls sets how entries are numbered.
Option Strict Off
Option Explicit On

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

	''****************************************************************
	'' 関 数 名 : RunBut0_Click
	''
	'' 機能摘要 : 索引抽出実行ボタン押下処理
	''
	'' 返り値   : なし
	''
	'' 機能説明 : 索引抽出処理を実行する。
	''****************************************************************
	Private Sub RunBut0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunBut0.Click
		' Holds the message shown to the user on failure; after F_TabErrorCheck1 returns False,
		' the text displayed comes from this variable.
		Dim strErrMsg As String = "" ''//エラーメッセージ
		Dim logMsg As String ''//ログファイル書込時のメッセージ
		' Starts at 1 for the start entry and is incremented before every later write, so one
		' run's entries are numbered 1, 2, 3 and so on in the order they are written.
		Dim logNum As Integer ''//ログファイル書込時の連番（実行処理ごと）
		Dim logFile As String ''//ログファイル格納パス

		Dim i As Integer
		Dim intButtonResult As Short ''//ダイアログの表示結果
		Dim DialogPara As IndexDialogPara ''「画面」から変数への移し込み変数
		' After validation this picks the failure dialog: False gives a plain OK message, True
		' offers to open the detail file in the editor.
		Dim blnDeleteError As Boolean ''//ファイル削除処理中にエラーが発生している場合、True
		' Collects, one per line, the output paths that could not be deleted; if it is non-empty
		' after the delete loop, the run stops.
		Dim strOutFileNameAll As String = "" ''//出力ファイル名称（フルパス）

        Dim strTempPath As String = "" ''//Tempフォルダフルパス
        ' The temp folder is resolved first because the log file path below is built from it.
        Call F_GetTempFolder(g_DefaultTempPath, strTempPath) ''//Tmpフォルダ取得

        DialogPara = New IndexDialogPara

        ''//対話ボックス のデータをグローバル変数にコピーする。
        Call F_DialogToVariable(g_INISetName, DialogPara, strErrMsg)

        ''-------------------------------------------------------------------
        '' ログファイル出力　開始
        ''-------------------------------------------------------------------
        logFile = strTempPath & "ログファイル_1索引抽出.log" ''
        ' The previous run's log is removed so this run's log starts again with entry 1.
        Call F_DeleteFile(logFile, True)
        logMsg = "索引抽出処理"
        logNum = 1
        ' Written before validation, so even a run that fails its checks leaves a start entry and
        ' an end entry in the log.
        Call F_WriteLogFile(logFile, logMsg, logNum, "□処理開始")

        ' Reset before validation so that only F_TabErrorCheck1 can switch the failure dialog to
        ' the detail-file variant.
        blnDeleteError = False

        ''//エラーチェック
        Dim tagListFile As String
        tagListFile = ""
        ' tagListFile receives a temp path based on TagCount.txt; validation writes its detail
        ' there, and that file is what the editor opens when the user answers Yes.
        Call F_GetTempFile(g_MYBasePath & "TagCount.txt", tagListFile)
        ' Filled during validation with the paths that the overwrite step below deletes as output
        ' files.
        Dim strList As New ArrayList
        If F_TabErrorCheck1(DialogPara, strErrMsg, blnDeleteError, tagListFile, strList) = False Then
            If blnDeleteError = False Then
                MessageBox.Show((strErrMsg & vbCrLf & "設定内容を確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Else
                ' Yes opens the detail file; either answer then falls through to the error and end
                ' log entries.
                intButtonResult = MessageBox.Show((strErrMsg & vbCrLf & "エラーの詳細を表示しますか？"), g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
                If intButtonResult = System.Windows.Forms.DialogResult.Yes Then
                    Call F_OpenTextEditor(tagListFile)
                End If
            End If

            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            strErrMsg = Replace(strErrMsg, vbCrLf, "")
            ' Line breaks were removed from the message just above so the ▲ entry fits on one log
            ' line; a failed validation ends the run with a ▲ entry and then a □ end entry.
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")

            Exit Sub
        End If

        ''//出力ファイル・フォルダチェック
        intButtonResult = 0
        Dim strTest As String
        If F_ExistFile(DialogPara.P1_outFileNameText, False) = True Then
            ' The prompt names only P1_outFileNameText, but answering Yes deletes every path held
            ' in strList.
            intButtonResult = MessageBox.Show(("実行後に生成されるファイルが存在します。" & vbCrLf & "以下のファイルを削除してよろしいですか？" & vbCrLf & vbCrLf & DialogPara.P1_outFileNameText), g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            strTest = strList.Item(0)
            ' Item 0 seeds the text, so the loop starts at index 1; with three entries the result
            ' is the three paths joined by line breaks.
            For i = 1 To strList.Count - 1
                strTest = strTest & vbCrLf & strList(i)
            Next
            ' Cleared so the Finally block below logs only if the delete step sets a message.
            strErrMsg = ""
            logNum = logNum + 1
            ' This △ entry is written before the answer is acted on, so it appears for Yes and No
            ' alike.
            Call F_WriteLogFile(logFile, logMsg, logNum, "△出力ファイル「" & DialogPara.P1_outFileNameText & "」が存在します。")
            If intButtonResult = DialogResult.Yes Then
                ''//チェックボックスあり（「はい」）
                blnDeleteError = False
                Try

                    ' A failed delete does not stop the loop, so every undeletable path is
                    ' gathered; if the second and third entries fail, strOutFileNameAll becomes
                    ' those two paths separated by a line break.
                    For i = 0 To strList.Count - 1
                        If F_DeleteFile(strList(i), True) = False Then
                            strErrMsg = "出力ファイルが削除できませんでした。"
                            If strOutFileNameAll = "" Then
                                strOutFileNameAll = strList(i)
                            Else
                                strOutFileNameAll = strOutFileNameAll & vbCrLf & strList(i)
                            End If
                        End If
                    Next

                Catch ex As Exception
                    ' An exception aborts the run, but the Finally block still runs on the Exit
                    ' Sub and logs this message and the end entry.
                    strErrMsg = "出力ファイルの削除処理でエラーが発生しました。"
                    MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Finally
                    ' Runs both after the loop and on the Catch's Exit Sub; when a delete failed
                    ' it closes the log here, before the dialog below is shown.
                    If strErrMsg <> "" Then
                        ''---------------------------------------------------------------
                        '' ログファイル出力　終了
                        ''---------------------------------------------------------------
                        logNum = logNum + 1
                        Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)
                        logNum = logNum + 1
                        Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")
                    End If
                End Try
                ' A non-empty list means at least one output file is still there; the log was
                ' already closed by the Finally block, so the handler only informs the user and
                ' leaves.
                If strOutFileNameAll <> "" Then
                    strErrMsg = "出力ファイルが削除できないため実行できません。処理を中断します。"
                    MessageBox.Show(strErrMsg & vbCrLf & vbCrLf & strOutFileNameAll, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                For i = 0 To strList.Count - 1
                    logNum = logNum + 1
                    Call F_WriteLogFile(logFile, logMsg, logNum, "△出力ファイル「" & strList(i) & "」を削除しました。")
                Next

            ElseIf intButtonResult = DialogResult.No Then
                ''//チェックボックスあり（「いいえ」）

                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                ' No leaves the existing file in place and ends the run with an interrupted end
                ' entry.
                Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了(処理中断)")

                Exit Sub
            End If
        End If

        ''//索引抽出実行 ''------------------------------------------------------------------------
        Dim objFrmProgress As frmProgress

        ' The bar runs from 1 to 7, and the same step count is passed to PROGRESSopen so the title
        ' and the bar agree.
        objFrmProgress = New frmProgress()
        ' Cleared so a cancel left over from an earlier run is not taken as one here; it is read
        ' after Run1_Compile.
        g_gblnCancelFlag = False ''//中止ボタン押下フラグ
        objFrmProgress.ProBar.Maximum = 7
        objFrmProgress.ProBar.Value = 1
        objFrmProgress.Show()
        objFrmProgress.PROGRESSopen("[１．索引抽出]　処理中", 7)
        objFrmProgress.Refresh()
        ' DoEvents and the 500 ms pause let the progress window paint before the form is disabled
        ' and the long work blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(500) ''// 500msスリープ
        ' Disabled to block a second click during the run; each exit path below sets Enabled back
        ' to True, either directly or through the Finally block further down.
        Me.Enabled = False

        Try
            ' Run1_Compile gets the progress window, the log file, the temp folder and the current
            ' logNum, so its own entries continue the same log.
            If Run1_Compile(DialogPara, strErrMsg, objFrmProgress, logFile, strTempPath, logNum) = False Then
                ''//実行ステータス: False（正常にコンパイルできなかった）

                If g_gblnCancelFlag = True Then
                    ' A False result with the cancel flag set is reported as an interruption
                    ' rather than as an error.
                    strErrMsg = "処理が中断されました。"
                Else
                    strErrMsg = "索引抽出が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
                End If

                ' The progress window is closed before the message box so it is not left open
                ' behind the dialog.
                objFrmProgress.Close()
                objFrmProgress.Dispose()
                MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")

                Me.Enabled = True
                Me.Activate()
                Exit Sub

            End If
        Catch ex As Exception
            ' An exception from the compile step ends the run like a False result, but also writes
            ' a ▲ entry with this message.
            strErrMsg = "索引抽出処理でエラーが発生しました。"
            objFrmProgress.Close()
            objFrmProgress.Dispose()
            MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")

            Me.Enabled = True
            Me.Activate()
            Exit Sub
        End Try
        ''------------------------------------------------------------------------------------------------------------------

        ''---------------------------------------------------------------
        '' ログファイル出力　終了
        ''---------------------------------------------------------------
        logNum = logNum + 1
        ' Written whether or not the user cancelled, because the cancel check comes after it.
        Call F_WriteLogFile(logFile, logMsg, logNum, "○索引抽出の実行が終わりました。")

        ''//中止ボタンが押された場合
        If (g_gblnCancelFlag = True) Then
            ' A cancel found after Run1_Compile returned True is logged as △ (interrupted) rather
            ' than ▲.
            objFrmProgress.Close()
            objFrmProgress.Dispose()

            strErrMsg = "処理が中断されました。"
            MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "△" & strErrMsg)
            logNum = logNum + 1
            Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")

            Me.Enabled = True
            Me.Activate()
        Else
            ' The bar is filled to its maximum and held for 500 ms so the user sees completion
            ' before the window closes.
            objFrmProgress.ProBar.Value = objFrmProgress.ProBar.Maximum
            System.Threading.Thread.Sleep(500)

            objFrmProgress.Close()
            objFrmProgress.Dispose()

            ''//処理実行後の最終チェック -------------------------------------------------------------------
            Try

                ''//出力ファイルが生成されていた場合
                If F_ExistFile(DialogPara.P1_outFileNameText, True) = True Then
                    ''//出力ファイル ファイル行数のチェック
                    Dim outFile1 As String = ""
                    Dim outFile2 As String = ""
                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    If F_CheckOutFile(1, DialogPara, outFile2, outFile1, strErrMsg) = False Then
                        ' When F_CheckOutFile, called here with 1, returns False, its own message
                        ' goes to the log and the user gets a generic one in its place.
                        logNum = logNum + 1
                        Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)

                        strErrMsg = "正常に処理できませんでした。"
                        MessageBox.Show((strErrMsg & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        ' This Exit Sub is inside the Try, so the Finally below still writes the
                        ' end entry, deletes temp files and re-enables the form.
                        Exit Sub
                    Else
                        ' F_CheckOutFile can return True and still name files in outFile1; a
                        ' non-empty value is treated as a failure and those files are listed for
                        ' the user.
                        If outFile1 <> "" Then
                            strErrMsg = "正常に処理できませんでした。"
                            MessageBox.Show((strErrMsg & vbCrLf & "以下のファイルに問題がないか確認してください。" & vbCrLf & outFile1), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            ''---------------------------------------------------------------
                            '' ログファイル出力　終了
                            ''---------------------------------------------------------------
                            logNum = logNum + 1
                            Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)
                        Else
                            ''//テキストエディタで開くチェックがあり
                            If DialogPara.P1_outFileOpenCheck = True Then
                                ''//エディタで開く
                                Call F_OpenTextEditor(DialogPara.P1_outFileNameText)

                                ' The Finally block repeats these settings, but they are set here
                                ' before leaving through Exit Sub.
                                Me.Enabled = True
                                Me.Activate()

                                ' When the editor is opened the completion message is skipped; the
                                ' Finally block still runs.
                                Exit Sub
                            Else
                                ''//処理終了メッセージ表示
                                MessageBox.Show(("処理が終了しました。" & vbCrLf & vbCrLf & DialogPara.P1_outFileNameText), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If

                Else
                    ' An output file that is missing after a run that reported success counts as a
                    ' failure.
                    strErrMsg = "正常に処理できませんでした。"
                    MessageBox.Show((strErrMsg & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    logNum = logNum + 1
                    Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)
                End If

            Catch ex As Exception
                ' The exception's own message is logged, and the user is shown a generic one in
                ' its place.
                strErrMsg = "出力ファイルの確認でエラーが発生しました。"
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                Call F_WriteLogFile(logFile, logMsg, logNum, "▲" & strErrMsg)

                strErrMsg = "正常に処理できませんでした。"
                MessageBox.Show((strErrMsg & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally

                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                ' Every path through the Try above, including its Exit Sub calls, ends here with
                ' the end entry, temp-file cleanup and re-enabling the form.
                Call F_WriteLogFile(logFile, logMsg, logNum, "□処理終了")

                ''//処理終了後、一時ファイル削除
                F_TempFileDelete(False)

                ''//フォーム有効化
                Me.Enabled = True
                Me.Activate()

            End Try ''-------------------------------------------------------------------
        End If

    End Sub
    '' END======================================================================================================================

    ''****************************************************************
    '' 関 数 名 : RunBut1_Click
    ''
    '' 機能摘要 : 索引データ生成実行ボタン押下処理
    ''
    '' 返り値   : なし
    ''
    '' 機能説明 : 2コンバート→2索引データ生成処理を実行する。
    ''****************************************************************
    Private Sub RunBut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RunBut1.Click
        ' Starts empty below; validation and the later steps fill it before it is shown or logged.
        Dim strErrMsg As String ''//エラーメッセージ
        Dim intButtonResult As Short ''//ダイアログの表示結果
        Dim DialogPara As IndexDialogPara ''//「画面」から変数への移し込み変数

        strErrMsg = ""
        ' A fresh IndexDialogPara per click, so settings from an earlier run do not carry over.
        DialogPara = New IndexDialogPara

        ''//対話ボックス のデータをグローバル変数にコピーする。
        Call F_DialogToVariable(g_INISetName, DialogPara, strErrMsg)

        ''//エラーチェック
        If F_TabErrorCheck2(DialogPara, strErrMsg, False) = False Then
            ' Validation runs before the log is created, so a failed check leaves the previous
            ' generation log untouched and writes nothing.
            MessageBox.Show((strErrMsg & vbCrLf & "設定内容を確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ''-------------------------------------------------------------------
        '' ログファイル出力　開始
        ''-------------------------------------------------------------------
        Dim logFileName As String ''//ログファイル名（ディレクトリとファイル名）
        Dim strTempPath As String = "" ''//Tempフォルダフルパス

        ''//Tmpフォルダ取得
        Call F_GetTempFolder(g_DefaultTempPath, strTempPath)

        ' A separate log file from the extraction handler, in the same temp folder, so the two
        ' jobs do not overwrite each other's logs.
        logFileName = strTempPath & "ログファイル_2索引データ生成.log"
        Dim logMsg As String ''//ログファイル書込時のメッセージ
        Dim logNum As Integer ''//ログファイル書込時の連番（実行処理ごと）
        ' The previous log is removed so numbering restarts at 1 for this run.
        Call F_DeleteFile(logFileName, True)
        logMsg = "索引データ生成処理"
        logNum = 1
        Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理開始")

        ''//出力フォルダ・ファイル存在チェック
        If F_ExistFile(DialogPara.P2_outFileNameText, False) = True Then
            ' Only the single file P2_outFileNameText is offered for deletion here.
            intButtonResult = MessageBox.Show(("実行後に生成されるファイルが存在します。" & vbCrLf & "以下のファイルを削除してよろしいですか？" & vbCrLf & vbCrLf & DialogPara.P2_outFileNameText), g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFileName, logMsg, logNum, "△出力ファイル「" & DialogPara.P2_outFileNameText & "」が既に存在します。")
            If intButtonResult = DialogResult.Yes Then
                ''//チェックボックスあり（「はい」）
                Try
                    ' A False return only records a message; whether the run goes on is decided by
                    ' the existence check after the Try.
                    If F_DeleteFile(DialogPara.P2_outFileNameText, True) = False Then
                        strErrMsg = "出力ファイルが削除できませんでした。"
                    End If
                Catch ex As Exception
                    ' On an exception the Finally block writes this message as a ▲ entry before
                    ' the Exit Sub leaves.
                    strErrMsg = "出力ファイルが削除できないため実行できません。処理を中断します。"
                    MessageBox.Show((strErrMsg & vbCrLf & vbCrLf & DialogPara.P2_outFileNameText), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Finally
                    ' Runs after a normal delete and after the Catch; it logs only when one of
                    ' them set a message.
                    If strErrMsg <> "" Then
                        ''---------------------------------------------------------------
                        '' ログファイル出力　終了
                        ''---------------------------------------------------------------
                        logNum = logNum + 1
                        Call F_WriteLogFile(logFileName, logMsg, logNum, "▲" & strErrMsg)
                    End If
                End Try
                ' The file's existence is checked again instead of relying on the delete result,
                ' so a file that is still present stops the run.
                If F_ExistFile(DialogPara.P2_outFileNameText, False) = True Then
                    strErrMsg = "出力ファイルが削除できないため実行できません。処理を中断します。"
                    MessageBox.Show((strErrMsg & vbCrLf & vbCrLf & DialogPara.P2_outFileNameText), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Else
                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    logNum = logNum + 1
                    ' Reached only when the file is gone, and recorded as ○ (success).
                    Call F_WriteLogFile(logFileName, logMsg, logNum, "○出力ファイル「" & DialogPara.P2_outFileNameText & "」を削除しました。")
                End If
            ElseIf intButtonResult = DialogResult.No Then
                ''//チェックボックスあり（「いいえ」）
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                ' No ends the run before any work, with an interrupted end entry.
                Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了(処理中断)")

                Exit Sub
            End If
        End If

        ''-------------------- ★★★ リスト内容チェック ★★★ --------------------

        If g_MakeIndexErrCheck = True Then

            ' Receives the format-check detail that the user can open in the editor.
            Dim strFileName2 As String

            strFileName2 = ""
            ' The detail file is based on B2indexTemp\B2indexTemp.txt under the base path.
            Call F_GetTempFile(g_MYBasePath & "B2indexTemp\" & "B2indexTemp.txt", strFileName2)

            Dim objFrmCheckProgress As frmProgress

            ' A second progress window just for the check; unlike the main one, no bar range is
            ' set here.
            objFrmCheckProgress = New frmProgress
            g_gblnCancelFlag = False ''//中止ボタン押下フラグ
            objFrmCheckProgress.Show()

            ''//<== 待機中表示
            Me.Enabled = False

            ' F_CheckSakuinFile checks the input file given by P2_inFileNameText and writes its
            ' findings to strFileName2; False means possible format problems.
            If F_CheckSakuinFile(DialogPara.P2_inFileNameText, strFileName2, objFrmCheckProgress) = False Then
                ' The check window is closed and the form re-enabled before asking, so the user
                ' can answer the dialog.
                objFrmCheckProgress.Close() ''//<== 待機中表示解除
                objFrmCheckProgress.Dispose()

                Me.Enabled = True
                Me.Activate()
                ' The default button is Yes, which shows the error detail and stops; No continues
                ' to data generation despite the possible problem.
                intButtonResult = MessageBox.Show("索引情報ファイルの書式に問題がある可能性があります。" & vbCrLf & "エラー内容を表示しますか？" & vbCrLf & "[いいえ] を選択した場合は、処理を続行します。" & vbCrLf & vbCrLf & DialogPara.P2_inFileNameText, g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                Call F_WriteLogFile(logFileName, logMsg, logNum, "▲索引情報ファイルの書式に問題がある可能性があります。")

                If intButtonResult = System.Windows.Forms.DialogResult.Yes Then
                    Call F_OpenTextEditor(strFileName2)

                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    logNum = logNum + 1
                    ' Choosing to view the detail ends the run with an interrupted end entry.
                    Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了(処理中断)")
                    Exit Sub
                End If
            Else
                ' Same teardown as the failure branch, so both paths leave the form enabled before
                ' the main run starts.
                objFrmCheckProgress.Close() ''//<== 待機中表示解除
                objFrmCheckProgress.Dispose()

                Me.Enabled = True
                Me.Activate()
                logNum = logNum + 1
                ' Logged as soon as the check returns True, even when that result came from a
                ' cancelled check, because the cancel test follows.
                Call F_WriteLogFile(logFileName, logMsg, logNum, "○索引情報ファイルの書式に問題はありませんでした。")
                ''//中止ボタンが押された場合
                If g_gblnCancelFlag = True Then
                    ''//中止ボタン押下フラグ
                    intButtonResult = MessageBox.Show("索引情報ファイルの書式チェックが中断されました。" & vbCrLf & "索引データ生成処理を行いますか？", g_AppliTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    ' After a cancelled check the user decides: No ends the run here, Yes carries
                    ' on to generation.
                    If intButtonResult = System.Windows.Forms.DialogResult.No Then ''//中止ボタンで処理を終了する場合
                        Exit Sub
                    End If
                End If
            End If
        End If
        ''--------------------------------------------------------------

        Dim objFrmProgress As frmProgress

        ' The main bar covers 10 steps over both compile stages, against 7 for extraction.
        objFrmProgress = New frmProgress()
        ' Reset again because the format check may have set the flag; only a cancel during the
        ' compile stages should count from here.
        g_gblnCancelFlag = False ''//中止ボタン押下フラグ
        objFrmProgress.ProBar.Maximum = 10
        objFrmProgress.ProBar.Value = 1
        objFrmProgress.Show()
        objFrmProgress.PROGRESSopen("[２．索引データ生成]　処理中", 10)
        objFrmProgress.Refresh()
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(500) ''// 500msスリープ
        ' Disabled again because the format-check branch re-enabled the form before its dialogs.
        Me.Enabled = False

        ''//索引データ生成実行 ''------------------------------------------------------------------------

        objFrmProgress.PROGRESSset()

        ''-----------------------------------------
        ''1CallFromFile.txt ==> 2CallFromFile.txt 相当処理
        Try
            ' Stage one of two; Run3_Compile below runs only if this returns True. Both stages
            ' share the same progress window, log file and logNum.
            If Run2_Compile(DialogPara, strErrMsg, objFrmProgress, logFileName, strTempPath, logNum) = False Then  ' ''//実処理 ★★★ *******************
                ''//実行ステータス: False（正常にコンパイルできなかった）
                If g_gblnCancelFlag = True Then
                    strErrMsg = "処理が中断されました。"
                Else
                    strErrMsg = "索引データ生成が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
                End If

                ' A failed stage ends the whole run; the second stage is not attempted.
                objFrmProgress.Close()
                objFrmProgress.Dispose()
                MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.Enabled = True
                Me.Activate()
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了")
                Exit Sub

            End If
        Catch ex As Exception
            ' An exception is reported with a generic message and logged with a fixed ▲ text
            ' instead of strErrMsg.
            objFrmProgress.Close()
            objFrmProgress.Dispose()

            Me.Enabled = True
            Me.Activate()

            MessageBox.Show(("正常に処理できませんでした。" & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFileName, logMsg, logNum, "▲実行で正常に処理できませんでした。")
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了")
            Exit Sub
        End Try

        ''-----------------------------------------
        ''2CallFromFile.txt ==> 3CallFromFile.txt 相当処理
        Try
            ' Stage two, reached only after Run2_Compile succeeded; it gets the same arguments, so
            ' its log entries follow those of stage one.
            If Run3_Compile(DialogPara, strErrMsg, objFrmProgress, logFileName, strTempPath, logNum) = False Then  ' ''//実処理 ★★★ *******************
                ''//実行ステータス: False（正常にコンパイルできなかった）
                If g_gblnCancelFlag = True Then
                    strErrMsg = "処理が中断されました。"
                Else
                    strErrMsg = "索引データ生成が正常に処理できませんでした。" & vbCrLf & "設定やデータに問題がないか確認してください。"
                End If

                objFrmProgress.Close()
                objFrmProgress.Dispose()
                MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.Enabled = True
                Me.Activate()
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了")
                Exit Sub

            End If
        Catch ex As Exception
            objFrmProgress.Close()
            objFrmProgress.Dispose()

            Me.Enabled = True
            Me.Activate()

            MessageBox.Show(("正常に処理できませんでした。" & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            ' Unlike stage one's Catch, this logs whatever strErrMsg holds at this point.
            Call F_WriteLogFile(logFileName, logMsg, logNum, "▲" & strErrMsg)
            ''---------------------------------------------------------------
            '' ログファイル出力　終了
            ''---------------------------------------------------------------
            logNum = logNum + 1
            Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了")
            Exit Sub
        End Try

        ''//中止ボタンが押された場合
        If (g_gblnCancelFlag = True) Then
            ' A cancel found after both stages returned True only informs the user and re-enables
            ' the form.
            objFrmProgress.Close()
            objFrmProgress.Dispose()
            strErrMsg = "処理が中断されました。"
            MessageBox.Show(strErrMsg, g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Me.Enabled = True
            Me.Activate()
        Else
            ' The bar is filled and held for 500 ms so the user sees completion before the window
            ' closes.
            objFrmProgress.ProBar.Value = objFrmProgress.ProBar.Maximum
            System.Threading.Thread.Sleep(500)

            objFrmProgress.Close()
            objFrmProgress.Dispose()

            ''//処理実行後の最終チェック -------------------------------------------------------------------
            Try

                ''//出力ファイルが生成されていた場合
                If F_ExistFile(DialogPara.P2_outFileNameText, True) = True Then
                    ''//出力ファイル ファイル行数のチェック
                    Dim outFile1 As String = ""
                    Dim outFile2 As String = ""
                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    If F_CheckOutFile(2, DialogPara, outFile2, outFile1, strErrMsg) = False Then
                        ' F_CheckOutFile is called here with 2; its failure message is logged and
                        ' the user gets a generic one in its place.
                        logNum = logNum + 1
                        Call F_WriteLogFile(logFileName, logMsg, logNum, "▲" & strErrMsg)

                        strErrMsg = "索引データ生成処理でエラーが発生しました。"
                        MessageBox.Show(("処理は正常に終了しませんでした。" & vbCrLf & strErrMsg), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

                        ' Re-enabled here because this handler's Finally block only writes the end
                        ' entry.
                        Me.Enabled = True
                        Me.Activate()

                        Exit Sub
                    Else
                        ' Files named in outFile1 mark the run as not completed even when the
                        ' check itself returned True.
                        If outFile1 <> "" Then
                            MessageBox.Show(("正常に処理できませんでした。" & vbCrLf & "以下のファイルに問題がないかご確認ください。" & vbCrLf & outFile1), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            ''---------------------------------------------------------------
                            '' ログファイル出力　終了
                            ''---------------------------------------------------------------
                            logNum = logNum + 1
                            Call F_WriteLogFile(logFileName, logMsg, logNum, "▲正常に処理できませんでした。")
                        Else

                            ''//テキストエディタで開くチェックがあり
                            If DialogPara.P2_outFileOpenCheck = True Then
                                ''//エディタで開く
                                Call F_OpenTextEditor(DialogPara.P2_outFileNameText)

                                ' Returning here writes the Finally end entry, so the temp files
                                ' are deleted here before leaving.
                                F_TempFileDelete(False)
                                ' Re-enabled before leaving because the Finally block below does
                                ' not do it in this handler.
                                Me.Enabled = True
                                Me.Activate()

                                Exit Sub
                            Else
                                ''//終了メッセージ表示
                                MessageBox.Show(("処理が終了しました。" & vbCrLf & vbCrLf & DialogPara.P2_outFileNameText), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                Else

                    ' The output file is missing after both stages reported success, so the run is
                    ' treated as a failure.
                    MessageBox.Show(("正常に処理できませんでした。" & vbCrLf & "データに問題がないか確認してください。"), g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ''---------------------------------------------------------------
                    '' ログファイル出力　終了
                    ''---------------------------------------------------------------
                    logNum = logNum + 1
                    Call F_WriteLogFile(logFileName, logMsg, logNum, "▲正常に処理できませんでした。")
                End If


            Catch ex As Exception
                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                ' An unexpected exception during the final check is only logged; no dialog is
                ' shown for it.
                Call F_WriteLogFile(logFileName, logMsg, logNum, "▲予期せぬエラーが発生し、正常に処理できませんでした。")

            Finally

                ''---------------------------------------------------------------
                '' ログファイル出力　終了
                ''---------------------------------------------------------------
                logNum = logNum + 1
                ' Runs for every path through the Try above, including its Exit Sub calls, so each
                ' of them ends the log with the end entry.
                Call F_WriteLogFile(logFileName, logMsg, logNum, "□処理終了")
            End Try ''-------------------------------------------------------------------

            ''//処理終了後、一時ファイル削除
            F_TempFileDelete(False)

            ''//フォーム有効化
            Me.Enabled = True
            ' Cleanup and re-enabling after the Try are reached only when the Try finishes without
            ' an Exit Sub.
            Me.Activate()
        End If

    End Sub
    '' END======================================================================================================================

End Class
