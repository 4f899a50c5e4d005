' Runs the third step, writing the body text back, when its button is clicked, and loads a saved
' parameter set into the form's controls. The run first reads the dialog into an IndexDialogPara
' and validates it. It then offers to delete any output files that already exist, runs
' Run4_Compile behind a progress form, and finally checks the outputs and reports the result. Each
' run writes a fresh log file in the temp folder and numbers its entries with LogLineNo.
' Cancellation is signalled through the shared g_gblnCancelFlag. F_VariableToDialog loads each
' setting separately and gathers every failure into one message instead of stopping at the first.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO.File
Imports System.Drawing.Text
Imports System.Threading

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    '処理実行ボタン用
    Private Sub RunBut2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RunBut2.Click

        ' Collects the message from whichever check or step fails, and is shown to the user or
        ' written to the log after that step.
        Dim D3_gErrInfo As String
        D3_gErrInfo = ""

        '本文書き戻し処理'２００８／２／６追加

        '処理中断用'２００８／１／３１追加
        Dim ans As Short

        ' F_GetTempFolder fills this from g_DefaultTempPath, and it becomes the folder prefix for
        ' the log file name built below.
        Dim IniSetName As String
        IniSetName = ""
        Call F_GetTempFolder(g_DefaultTempPath, IniSetName)

        Dim LogFileName As String, LogProName As String
        Dim LogLineNo As Integer
        LogFileName = IniSetName & "ログファイル_3本文書き戻し.log"
        ' The previous log for this step is deleted first, so the log only ever holds the entries
        ' of the latest run.
        Call F_DeleteFile(LogFileName, True)
        LogProName = "本文書き戻し処理"
        ' Log entries are numbered in sequence: the start marker is 1, and every later write
        ' increments LogLineNo first. Marks used are □ for start and end, ▲ for errors and △ for a
        ' user interruption.
        LogLineNo = 1
        Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理開始")

        Dim D3_val As IndexDialogPara
        D3_val = New IndexDialogPara

        ' Reads the current dialog settings into D3_val, so the rest of the run works from this
        ' snapshot rather than from the controls.
        Call F_DialogToVariable(g_INISetName, D3_val, D3_gErrInfo)

        ' On a validation failure the run stops before any file is touched or the form is
        ' disabled, so nothing needs restoring here.
        If F_TabErrorCheck3(D3_val, D3_gErrInfo, False) = False Then
            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)

            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
            MessageBox.Show(D3_gErrInfo & vbNewLine & "設定内容を確認してください。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim linebuf4 As String
        Dim idx4 As Integer

        ' ans is a Short, so the DialogResult from MessageBox.Show is narrowed into it under
        ' Option Strict Off. Yes and No keep the same numeric values as MsgBoxResult.Yes and
        ' MsgBoxResult.No, which makes the later comparisons work.
        ans = 0
        linebuf4 = ""

        Try
            ' Builds a CRLF-separated list of the output paths that already exist. For example,
            ' with three outputs of which two exist, linebuf4 ends up holding those two paths, one
            ' per line.
            For idx4 = 0 To D3_val.P3_BackFileList.Count - 1
                '一応ここでファイル存在チェック
                If F_ExistFile(D3_val.P3_BackFileList.Item(idx4), False) = True Then
                    linebuf4 = linebuf4 & D3_val.P3_BackFileList.Item(idx4) & vbCrLf
                End If
            Next
        Catch ex As Exception
            ' An error during the existence check is logged but does not stop the run; whatever
            ' paths were collected before the error are still offered for deletion.
            D3_gErrInfo = "出力ファイルの存在チェックでエラーが発生しました。"
            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)
        End Try

        Dim idx As Integer

        ' The confirmation appears only when at least one output file already exists; otherwise
        ' the run goes straight to processing.
        If linebuf4 <> "" Then
            ans = MessageBox.Show("" & _
                    "実行後に生成されるファイルが存在します。" & vbNewLine & _
                    "以下のファイルを削除してよろしいですか？" & vbNewLine & _
                    vbNewLine & _
                    linebuf4 & _
                    "", g_AppliTitle, _
                    System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information)

            If ans = MsgBoxResult.Yes Then

                Try
                    ' Deletes every output that still exists. The first one that cannot be deleted
                    ' ends the whole run, so processing never begins with stale outputs in place.
                    For idx = 0 To D3_val.P3_BackFileList.Count - 1
                        If F_ExistFile(D3_val.P3_BackFileList.Item(idx), False) Then
                            '読み取り専用は削除前に解除しておかないといけない
                            If F_DeleteFile(D3_val.P3_BackFileList.Item(idx), True) = False Then
                                D3_gErrInfo = "出力ファイルが削除できないため、実行できません。"
                                MessageBox.Show("" & _
                                    D3_gErrInfo & vbNewLine & _
                                    "処理を中断します。" & vbNewLine & _
                                    "" & vbNewLine & _
                                    P3_BackFileList.Items(idx) _
                                    , g_AppliTitle, _
                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                                LogLineNo = LogLineNo + 1
                                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)

                                LogLineNo = LogLineNo + 1
                                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
                                Exit Sub
                            End If
                        End If
                    Next
                Catch ex As Exception
                    D3_gErrInfo = "出力ファイルの削除でエラーが発生しました。"
                    LogLineNo = LogLineNo + 1
                    Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)

                    LogLineNo = LogLineNo + 1
                    Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
                    Exit Sub
                End Try
            ElseIf ans = MsgBoxResult.No Then
                ' Choosing No leaves the existing files alone and ends the run, recorded with the
                ' △ interruption mark.
                LogLineNo = LogLineNo + 1
                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "△処理が中断されました。")

                LogLineNo = LogLineNo + 1
                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
                Exit Sub
            End If
        End If

        Dim frmProgressBar3 As frmProgress

        frmProgressBar3 = New frmProgress()

        ' The flag is read after Run4_Compile returns to tell a user cancel from a failure, so it
        ' is cleared before the run starts.
        g_gblnCancelFlag = False
        ' The bar is sized for six steps and starts at 1 so it shows movement at once; on success
        ' it is pushed to Maximum further down.
        frmProgressBar3.ProBar.Maximum = 6
        frmProgressBar3.ProBar.Value = 1
        frmProgressBar3.Show()

        frmProgressBar3.PROGRESSopen("[３．本文書き戻し]　処理中", 6)

        frmProgressBar3.Refresh()

        ' DoEvents lets the progress form paint before the long-running work blocks the UI thread,
        ' and the short sleep keeps it visible briefly.
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(500)

        ' The main form is disabled while processing so its buttons cannot start a second run.
        ' Every exit path below sets Enabled back to True.
        Me.Enabled = False
        frmProgressBar3.PROGRESSset()

        Try
            ' Run4_Compile takes the progress form, the log file and the running LogLineNo, so its
            ' own steps update the bar and continue the same numbered log.
            If Run4_Compile(D3_val, D3_gErrInfo, frmProgressBar3, LogFileName, IniSetName, LogLineNo) = False Then
                ' A False return is reported as an interruption when the cancel flag is set, and
                ' as a processing error otherwise.
                If g_gblnCancelFlag = True Then
                    'キャンセル処理
                    D3_gErrInfo = "処理が中断されました。"
                Else
                    'エラー
                    D3_gErrInfo = "本文書き戻しが正常に処理できませんでした。" & vbNewLine & "設定やデータに問題がないか確認してください。"
                End If

                frmProgressBar3.Close()
                frmProgressBar3.Dispose()

                MessageBox.Show(D3_gErrInfo, g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)

                LogLineNo = LogLineNo + 1
                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")

                Me.Enabled = True
                Activate()
                Exit Sub

            End If
            ' On a normal finish the bar is filled to Maximum and held for half a second so the
            ' user sees completion before the form closes.
            If g_gblnCancelFlag = False Then
                frmProgressBar3.ProBar.Value = frmProgressBar3.ProBar.Maximum
                frmProgressBar3.Refresh()
                System.Threading.Thread.Sleep(500)
            End If
        Catch ex As Exception
            D3_gErrInfo = "本文書き戻しの実行処理でエラーが発生しました。"
            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)

            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
            Exit Sub
        Finally
            frmProgressBar3.Close()
            frmProgressBar3.Dispose()
            Me.Enabled = True
            Activate()
        End Try

        ' This second check covers a cancel that happened even though Run4_Compile returned True.
        If g_gblnCancelFlag = True Then
            'キャンセル処理
            D3_gErrInfo = "処理が中断されました。"
            MessageBox.Show(D3_gErrInfo, g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "△" & D3_gErrInfo)

            LogLineNo = LogLineNo + 1
            Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
            frmProgressBar3.Close()
            frmProgressBar3.Dispose()
            Me.Enabled = True
            Activate()

            Exit Sub
        Else
            frmProgressBar3.Close()
            frmProgressBar3.Dispose()

            Dim OutListArray As String, outFileNameStr As String

            Try
                OutListArray = ""
                outFileNameStr = ""

                ' F_CheckOutFile with 3 (the third step) fills two strings: OutListArray, listed
                ' in the success message, and outFileNameStr, which is non-empty only when some
                ' output needs checking.
                If F_CheckOutFile(3, D3_val, OutListArray, outFileNameStr, D3_gErrInfo) = False Then
                    LogLineNo = LogLineNo + 1
                    Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)

                    D3_gErrInfo = "本文書き戻し処理でエラーが発生しました。"
                    MessageBox.Show("処理は正常に終了しませんでした。" & vbNewLine & D3_gErrInfo, g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    ' Because this Exit Sub is inside the Try, the Finally below still writes the
                    ' end marker, deletes temp files and re-enables the form.
                    Exit Sub
                End If

                ' A non-empty outFileNameStr means the run finished but some data needs checking,
                ' so a warning is shown instead of the success message.
                If outFileNameStr <> "" Then
                    D3_gErrInfo = "正常に処理できませんでした。"
                    MessageBox.Show(D3_gErrInfo & vbNewLine & "以下のデータに問題がないか確認してください。" & vbNewLine & outFileNameStr, g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    LogLineNo = LogLineNo + 1
                    Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)
                Else
                    MessageBox.Show("処理が終了しました。" & vbNewLine & OutListArray, g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If

                Exit Sub
            Catch ex As Exception
                D3_gErrInfo = "出力ファイルチェックでエラーが発生しました。"
                LogLineNo = LogLineNo + 1
                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "▲" & D3_gErrInfo)
                Exit Sub
            Finally
                LogLineNo = LogLineNo + 1
                Call F_WriteLogFile(LogFileName, LogProName, CStr(LogLineNo), "□処理終了")
                Call F_TempFileDelete(False)
                Me.Enabled = True
                Activate()
            End Try
        End If
    End Sub

    Private Sub SaveBut0_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveBut0.Click
        Dim ButtonStr As String
        ' Mid(...,3) drops the first two characters of the tab caption, so a caption like "1.索引抽出"
        ' gives a dialog title starting with "索引抽出". Cancelling the dialog returns an empty string
        ' and leaves the text box unchanged.
        ButtonStr = F_ButtonSelect("テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*", Mid(SSTab.TabPages.Item(0).Text, 3) & "の出力ファイルを指定", 1)
        If ButtonStr = "" Then Exit Sub
        P1_outFileNameText.Text = ButtonStr
    End Sub

    Private Sub SaveBut1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveBut1.Click

        Dim ButtonStr As String
        ' Same as the tab 0 handler, but uses the second tab's caption and fills the output field
        ' of step 2.
        ButtonStr = F_ButtonSelect("テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*", Mid(SSTab.TabPages.Item(1).Text, 3) & "の出力ファイルを指定", 1)
        If ButtonStr = "" Then Exit Sub
        P2_outFileNameText.Text = ButtonStr
    End Sub
    Private Sub mKankyo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mKankyo.Click
        ' The dialog is shown modally and disposed of right after it closes, so each click creates
        ' a new instance.
        Dim fKankyo As New frmKankyo
        fKankyo.ShowDialog()
        fKankyo.Dispose()
    End Sub


    ''' <summary>
    ''' Copies a saved parameter set into the form. It sets g_INISetName and the window title first.
    ''' Each control is then assigned in its own Try, so a bad value falls back to a default for
    ''' that control only and appends a named line to ErrMessage. It returns True only when no
    ''' setting failed.
    ''' </summary>
    Public Function F_VariableToDialog(ByRef B2iParaName As IndexDialogPara, ByRef ErrMessage As String) As Boolean

        ErrMessage = ""
        g_INISetName = B2iParaName.B2iName
        Call F_TitleSet(g_INISetName)

        Try
            ' An index outside the tab range throws here, and the form then falls back to the
            ' first tab.
            SSTab.SelectedIndex = B2iParaName.TabPosi
        Catch ex As Exception
            SSTab.SelectedIndex = 0
            ErrMessage = ErrMessage & "「タブ位置」設定エラー" & vbNewLine
        End Try

        Try
            mtab1.Checked = B2iParaName.BatchTab1
        Catch ex As Exception
            mtab1.Checked = False
            ErrMessage = ErrMessage & "「一括処理(1.索引抽出)」設定エラー" & vbNewLine
        End Try

        Try
            mtab2.Checked = B2iParaName.BatchTab2
        Catch ex As Exception
            mtab2.Checked = False
            ErrMessage = ErrMessage & "「一括処理(2.索引データ生成)」設定エラー" & vbNewLine
        End Try

        Try
            mtab3.Checked = B2iParaName.BatchTab3
        Catch ex As Exception
            mtab3.Checked = False
            ErrMessage = ErrMessage & "「一括処理(3.本文書き戻し)」設定エラー" & vbNewLine
        End Try

        Dim i As Integer
        Try
            ' List boxes are cleared before they are filled. A failure partway through leaves the
            ' items added so far, and no default is applied.
            P1_InFileList.Items.Clear()
            For i = 0 To B2iParaName.P1_InFileList.Count - 1
                P1_InFileList.Items.Add(B2iParaName.P1_InFileList.Item(i))
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(入力ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P1_IDUSECheck.Checked = B2iParaName.P1_IDUSECheck
        Catch ex As Exception
            P1_IDUSECheck.Checked = True
            ErrMessage = ErrMessage & "「1.索引抽出(ID属性フラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P1_IDFileList.Items.Clear()
            For i = 0 To B2iParaName.P1_IDFileList.Count - 1
                P1_IDFileList.Items.Add(B2iParaName.P1_IDFileList.Item(i))
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(ID付加ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P1_MarkerUSECheck.Checked = B2iParaName.P1_MarkerUSECheck
        Catch ex As Exception
            P1_MarkerUSECheck.Checked = True
            ErrMessage = ErrMessage & "「1.索引抽出(校正用フラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P1_MarkerFileList.Items.Clear()
            For i = 0 To B2iParaName.P1_MarkerFileList.Count - 1
                P1_MarkerFileList.Items.Add(B2iParaName.P1_MarkerFileList.Item(i))
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(校正用ファイル名)」設定エラー" & vbNewLine
        End Try

        Try
            P1_outFileNameText.Text = B2iParaName.P1_outFileNameText
        Catch ex As Exception
            P1_outFileNameText.Text = ""
            ErrMessage = ErrMessage & "「1.索引抽出(出力ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P1_outFileOpenCheck.Checked = B2iParaName.P1_outFileOpenCheck
        Catch ex As Exception
            P1_outFileOpenCheck.Checked = True
            ErrMessage = ErrMessage & "「1.索引抽出(出力ファイルを開くフラグ)」設定エラー" & vbNewLine
        End Try

        Try
            ' Selects the first item whose text matches the saved value exactly. If none matches,
            ' the Text comparison after the loop forces index 0, so an unknown saved value never
            ' survives.
            For i = 0 To P2_BunruiComb.Items.Count - 1
                If P2_BunruiComb.Items.Item(i) = B2iParaName.P2_BunruiComb Then
                    P2_BunruiComb.SelectedIndex = i
                    Exit For
                End If
            Next
            If P2_BunruiComb.Text <> B2iParaName.P2_BunruiComb Then
                P2_BunruiComb.SelectedIndex = 0
            End If
        Catch ex As Exception
            P2_BunruiComb.SelectedIndex = 0
            ErrMessage = ErrMessage & "「2.索引データ生成(生成基準)」設定エラー" & vbNewLine
        End Try

        Try
            P2_inFileNameText.Text = B2iParaName.P2_inFileNameText
        Catch ex As Exception
            P2_inFileNameText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(生成基準)」設定エラー" & vbNewLine
        End Try

        Try
            ' Same matching as the previous combo, but an unmatched sort order falls back to index
            ' 1 instead of 0.
            For i = 0 To P2_SortKeyComb.Items.Count - 1
                If P2_SortKeyComb.Items.Item(i) = B2iParaName.P2_SortKeyComb Then
                    P2_SortKeyComb.SelectedIndex = i
                    Exit For
                End If
            Next
            If P2_SortKeyComb.Text <> B2iParaName.P2_SortKeyComb Then
                P2_SortKeyComb.SelectedIndex = 1
            End If
        Catch ex As Exception
            P2_SortKeyComb.SelectedIndex = 1
            ErrMessage = ErrMessage & "「2.索引データ生成(ソート順)」設定エラー" & vbNewLine
        End Try

        Try
            P2_SameCheck.Checked = B2iParaName.P2_SameCheck
        Catch ex As Exception
            P2_SameCheck.Checked = False
            ErrMessage = ErrMessage & "「2.索引データ生成(同上処理チェック)」設定エラー" & vbNewLine
        End Try

        Try
            P2_SameMarkText.Text = B2iParaName.P2_SameMarkText
        Catch ex As Exception
            P2_SameMarkText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上マーク)」設定エラー" & vbNewLine
        End Try

        Try
            P2_SameRangeStartText.Text = B2iParaName.P2_SameRangeStartText
        Catch ex As Exception
            P2_SameRangeStartText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上開始位置)」設定エラー" & vbNewLine
        End Try

        Try
            P2_SameRangeEndText.Text = B2iParaName.P2_SameRangeEndText
        Catch ex As Exception
            P2_SameRangeEndText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上終了位置)」設定エラー" & vbNewLine
        End Try

        Try
            P2_NumAddCheck.Checked = B2iParaName.P2_NumAddCheck
        Catch ex As Exception
            P2_NumAddCheck.Checked = False
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルに任意の文字列付加フラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P2_NumText.Text = B2iParaName.P2_NumText
        Catch ex As Exception
            P2_NumText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルの任意の文字列)」設定エラー" & vbNewLine
        End Try

        Try
            P2_KugiriText.Text = B2iParaName.P2_KugiriText
        Catch ex As Exception
            P2_KugiriText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルとノンブルの区切)」設定エラー" & vbNewLine
        End Try

        Try
            P2_DarcyCheck.Checked = B2iParaName.P2_DarcyCheck
        Catch ex As Exception
            P2_DarcyCheck.Checked = False
            ErrMessage = ErrMessage & "「2.索引データ生成(連続するノンブル処理フラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P2_DarcyText.Text = B2iParaName.P2_DarcyText
        Catch ex As Exception
            P2_DarcyText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ダーシ文字)」設定エラー" & vbNewLine
        End Try

        Try
            P2_DarcyAddCheck.Checked = B2iParaName.P2_DarcyAddCheck
        Catch ex As Exception
            P2_DarcyAddCheck.Checked = False
            ErrMessage = ErrMessage & "「2.索引データ生成(連続時の先頭番号付加フラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P2_SPLITText.Text = B2iParaName.P2_SPLITText
        Catch ex As Exception
            ' This is the only text field whose fallback is a non-empty value, the full-width
            ' slash.
            P2_SPLITText.Text = "／"
            ErrMessage = ErrMessage & "「2.索引データ生成(付加文字指定の区切り文字)」設定エラー" & vbNewLine
        End Try

        Try
            P2_outFileNameText.Text = B2iParaName.P2_outFileNameText
        Catch ex As Exception
            P2_outFileNameText.Text = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(出力ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P2_outFileOpenCheck.Checked = B2iParaName.P2_outFileOpenCheck
        Catch ex As Exception
            P2_outFileOpenCheck.Checked = True
            ErrMessage = ErrMessage & "「2.索引データ生成(出力ファイルを開くフラグ)」設定エラー" & vbNewLine
        End Try

        Try
            P2_NumbleUseCheck.Checked = B2iParaName.P2_NumbleUseCheck
        Catch ex As Exception
            P2_NumbleUseCheck.Checked = False
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルを出力しないフラグ)」設定エラー" & vbNewLine
        End Try

        '本文書き戻し処理'２００８／２／６追加
        Try
            P3_IDFileList.Items.Clear()
            For i = 0 To B2iParaName.P3_IDFileList.Count - 1
                P3_IDFileList.Items.Add(B2iParaName.P3_IDFileList.Item(i))
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「3.本文書き戻し(入力ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P3_infoFileNameText.Text = B2iParaName.P3_infoFileNameText
        Catch ex As Exception
            P3_infoFileNameText.Text = ""
            ErrMessage = ErrMessage & "「3.本文書き戻し(索引情報ファイル)」設定エラー" & vbNewLine
        End Try

        Try
            P3_PageTagLeaveCheck.Checked = B2iParaName.P3_PageTagLeaveCheck
        Catch ex As Exception
            P3_PageTagLeaveCheck.Checked = False
            ErrMessage = ErrMessage & "「3.本文書き戻し(ページ情報を残す)」設定エラー" & vbNewLine
        End Try

        Try
            ' These are the output files that RunBut2_Click checks and offers to delete before a
            ' run.
            P3_BackFileList.Items.Clear()
            For i = 0 To B2iParaName.P3_BackFileList.Count - 1
                P3_BackFileList.Items.Add(B2iParaName.P3_BackFileList.Item(i))
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「3.本文書き戻し(出力ファイル)」設定エラー" & vbNewLine
        End Try

        ' The result depends only on whether any setting appended an error, so callers can still
        ' use the partly loaded form and show ErrMessage.
        If ErrMessage = "" Then
            F_VariableToDialog = True
        Else
            F_VariableToDialog = False
        End If

    End Function


End Class
