''' <summary>
''' A Windows form that runs the back-index write operation: it builds a list of output files, asks
''' the user to confirm risky cases, runs the job and writes a timed log. On load it fills the
''' controls from the shared g_B2iPARAData settings through F_LoadGlobalData. The checkbox handlers
''' and F_SaveGlobalData write those controls back to the same shared structure. Btn_Run_Click
''' validates the settings and asks for confirmations before calling F_DoBackIndexFile, and its
''' Finally block cleans up on every exit path. A mouse-move handler on the list shows each row's
''' full path as a tooltip.
''' </summary>
Public Class frmBackIndex

#Region "変数定義"

    ''' <summary>
    ''' The list row under the pointer at the last mouse move, or Nothing. It lets
    ''' LV_BackFile_MouseMove change the tooltip only when the hovered row changes, not on every
    ''' pixel of movement.
    ''' </summary>
    Dim lastListViewItem As ListViewItem = Nothing

#End Region

#Region "事前処理"

    Private Sub frmMokujiD_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '基本設定
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Dock = DockStyle.Fill
        Me.ControlBox = False

        Dim bKomeSave As Boolean = g_Komeflg
        g_Komeflg = True

        With LV_BackFile
            .View = View.Details

            .Columns.Add("ファイル名", 100, HorizontalAlignment.Left)
            .Columns.Add("セクション", 70, HorizontalAlignment.Left)
            ' Columns are file name, section and full path. The tooltip code reads SubItems(2), so
            ' it depends on the full path staying in the third column.
            .Columns.Add("パス", 500, HorizontalAlignment.Left)
        End With

        '保存されたデータを入れる
        Call F_LoadGlobalData()

        '初期動作
        Call CB_PageInfo_CheckedChanged(sender, e)

        g_Komeflg = False

        If bKomeSave = True Then
            g_Komeflg = True
        End If


    End Sub

#End Region

#Region "OK"

    Private Sub Btn_Run_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Run.Click

        Dim sErr As String = ""
        Dim i As Integer
        Dim k As Integer
        Dim bMCB2Start As Boolean = False

        Dim sLogFile As String = ""

        Dim lNowTicks As Long = 0
        Dim dtSyoyouJikan As DateTime
        Dim lStartTicks As Long = 0


        Dim dlgRes As DialogResult
        Dim bNow As Boolean = False

        lNowTicks = 0
        lStartTicks = 0


        ' The start time is taken before any check, so every exit path logs the elapsed time from
        ' this point.
        lStartTicks = Date.Now.Ticks

        '作業フォルダの設定によってログファイルの場所を決める
        If g_B2iPARAData.Para_OutFolder.SagyoFolder <> "" Then
            Call F_GetLogFileName(2, "")
            sLogFile = g_LogFile
        Else
            Call F_GetTempFile(g_DefaultTempPath & "TempFile.txt", sLogFile)
        End If

        Dim sFileName_For_Log As String = "新規設定"
        If g_B2iFilename <> "" Then
            sFileName_For_Log = g_B2iFilename
        End If
        Call F_WriteLog("索引情報書戻し：開始［" & sFileName_For_Log & "］", sLogFile)

        Try
            If F_ErrCheckBackIndex(g_B2iPARAData.Para_Main_Back, bMCB2Start, sErr) = False Then
                Call F_WriteLog("索引情報書戻し：作成できませんでした。（" & sErr & "）", sLogFile)
                Call F_WriteLog("索引情報書戻し：終了", sLogFile)

                lNowTicks = Date.Now.Ticks
                ' The tick difference is wrapped in a DateTime that starts at the minimum date, so
                ' the log shows a time of day equal to the elapsed time. For example, 25,000,000
                ' ticks prints as 0:00:02.5 on that date.
                dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
                Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

                Call F_MessageShow(sErr, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                ' Exit Sub inside Try still runs the Finally block, which removes the log if
                ' logging is off and resets the cursor and progress flag.
                Exit Sub '例外が起きるとFinallyする
            End If

            '入力ファイルと出力ファイルが同じ場合は確認
            For i = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1
                If g_B2iPARAData.Para_Main_Input.InFileList(i).FileName = g_B2iPARAData.Para_Main_Back.BackFileList(i).FileName Then
                    dlgRes = F_MessageShow("入力ファイル名と出力ファイル名が同じです。" & vbCrLf & "実行してよろしいですか？", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    If dlgRes = DialogResult.Yes Then
                        ' Answering Yes skips the overwrite check below, since the user has
                        ' already agreed to replace a file.
                        bNow = True
                    ElseIf dlgRes = DialogResult.No Then
                        Call F_WriteLog("索引情報書戻し：終了", sLogFile)

                        lNowTicks = Date.Now.Ticks
                        dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
                        Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

                        Exit Sub '例外が起きるとFinallyする

                    End If
                    Exit For
                End If
            Next


            If bNow = False Then

                ' The user is asked at most once, for the first output file that already exists.
                ' Yes then applies to every output file.
                For k = 0 To g_B2iPARAData.Para_Main_Back.BackFileList.Count - 1
                    If F_ExistFile(g_B2iPARAData.Para_Main_Back.BackFileList(k).FileName, True) = True Then
                        dlgRes = F_MessageShow("作成される出力ファイルが既に存在しています。" & vbCrLf & "ファイルが上書きされますが、よろしいですか？", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        If dlgRes = DialogResult.No Then
                            Call F_WriteLog("索引情報書戻し：終了", sLogFile)

                            lNowTicks = Date.Now.Ticks
                            dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
                            Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

                            Exit Sub '例外が起きるとFinallyする

                        End If
                        Exit For
                    End If
                Next
            End If

            ' bMCB2Start comes from F_ErrCheckBackIndex. The user is asked to allow ending the
            ' running process only when the job needs it and F_CheckProcesseMCB2 reports it
            ' running.
            If bMCB2Start = True And F_CheckProcesseMCB2() = True Then
                dlgRes = F_MessageShow("MC-B2が起動しています。" & vbCrLf & "MC-B2を強制終了してよろしいですか？", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                If dlgRes = DialogResult.No Then
                    Call F_WriteLog("索引情報書戻し：終了", sLogFile)

                    lNowTicks = Date.Now.Ticks
                    dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
                    Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

                    Exit Sub '例外が起きるとFinallyする

                End If
            End If

            '開始 プログレスバー

            Me.Cursor = Cursors.WaitCursor
            ' g_ProgressVisible stays True only while F_DoBackIndexFile runs. The Finally block
            ' always clears it.
            g_ProgressVisible = True

            If F_DoBackIndexFile(bMCB2Start, sErr, sLogFile) = False Then

                Me.Cursor = Cursors.Default
                Call F_WriteLog("索引情報書戻し：" & sErr, sLogFile)

                Call F_WriteLog("索引情報書戻し：終了", sLogFile)

                lNowTicks = Date.Now.Ticks
                dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
                Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

                ' The detailed error returned in sErr has already been logged. The user sees only
                ' a general failure message.
                sErr = "索引情報書戻しファイルの生成ができませんでした。"
                Call F_MessageShow(sErr, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub '例外が起きるとFinallyする

            End If

            Me.Cursor = Cursors.Default
            Call F_WriteLog("索引情報書戻し：終了", sLogFile)


            lNowTicks = Date.Now.Ticks
            dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
            Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)


            'ログファイルを消す
            If g_B2iPARAData.Para_KANKYO.Log_SuccessDel = True Then
                Call F_DeleteFile(sLogFile, True)
            End If


            'ファイル開く
            If CB_OpenOutFile.Checked = True Then

                '開く前にMCB2を起動
                If bMCB2Start = True Then
                    ' When the job used the external application, it is started again before its
                    ' output files are opened.
                    Call F_LoadMCB2(g_AppMCB2, True, False, True)
                End If


                For j As Integer = 0 To g_B2iPARAData.Para_Main_Back.BackFileList.Count - 1
                    If F_ExistFile(g_B2iPARAData.Para_Main_Back.BackFileList(j).FileName, True) = True Then
                        ' The extension test ignores case. Files ending in mcd open through
                        ' F_OpenMCB2oneFile at their section, and all other files open through
                        ' F_OpenFile. Output files that do not exist are skipped.
                        If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Back.BackFileList(j).FileName, False)) = LCase("mcd") Then
                            Call F_OpenMCB2oneFile(g_B2iPARAData.Para_Main_Back.BackFileList(j).FileName, g_B2iPARAData.Para_Main_Back.BackFileList(j).SectionName, False)
                        Else
                            Call F_OpenFile(g_B2iPARAData.Para_Main_Back.BackFileList(j).FileName)
                        End If
                    End If
                Next
                ' After opening the files, the method exits without showing the completion
                ' message.
                Exit Sub '例外が起きるとFinallyする
            End If


            sErr = "索引情報書戻しファイルの生成が終了しました。"
            Call F_MessageShow(sErr, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Exit Sub '例外が起きるとFinallyする

        Catch ex As Exception
            Call F_WriteLog("索引情報書戻し：" & ex.Message, sLogFile)
            Call F_WriteLog("索引情報書戻し：終了", sLogFile)

            lNowTicks = Date.Now.Ticks
            dtSyoyouJikan = New DateTime(lNowTicks - lStartTicks)
            Call F_WriteLog("---所要時間--- " & dtSyoyouJikan, sLogFile)

            sErr = "索引情報書戻しファイルの生成ができませんでした。"
            Call F_MessageShow(sErr, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Exit Sub '例外が起きるとFinallyする
        Finally

            ' This runs after success, cancellation, handled failure or an exception alike. It
            ' also restores the application version when the job needed it and g_ChangeMCB2Version
            ' is set.
            If g_B2iPARAData.Para_KANKYO.Log_Output = False Then
                Call F_DeleteFile(sLogFile, True)
            End If
            Me.Cursor = Cursors.Default
            g_ProgressVisible = False
            If bMCB2Start = True And g_ChangeMCB2Version = True Then
                Call F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow)
            End If
        End Try

    End Sub

#End Region

#Region "グローバル変数 再ロード 保存"

    Public Sub F_LoadGlobalData()

        Dim backlist As New T_FileList
        Dim i As Integer, j As Integer
        Dim itemno As Integer = 0
        j = 0

        'PageINFO
        CB_PageInfo.Enabled = False
        If g_B2iPARAData.Para_Main_Input.InFileList.Count = 0 Then
            CB_PageInfo.Enabled = False
        Else

            For j = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1
                ' Extensions are lowercased, so "MCD" and "mcd" both count as mcd here.
                If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Input.InFileList(j).FileName, False)) <> LCase("mcd") Then
                    CB_PageInfo.Enabled = True
                    Exit For
                End If
            Next

        End If

        ' Setting Checked can raise CB_PageInfo_CheckedChanged, which writes the same value back
        ' and calls F_MainAddKome.
        CB_PageInfo.Checked = g_B2iPARAData.Para_Main_Back.CPOSIkeep

        'Backファイル一覧の書き込み
        LV_BackFile.Items.Clear()

        For i = 0 To g_B2iPARAData.Para_Main_Back.BackFileList.Count - 1

            backlist = g_B2iPARAData.Para_Main_Back.BackFileList(i)

            itemno = LV_BackFile.Items.Count
            ' Each row's image index equals its position. The text shows only the file name, while
            ' the full path is kept in the third column.
            LV_BackFile.Items.Add(F_GetFileName(backlist.FileName), itemno)
            If backlist.SectionName = "" Then
                ' An empty section name is shown as the "not specified" placeholder text in the
                ' list.
                backlist.SectionName = "(指定なし)"
            End If
            LV_BackFile.Items(itemno).SubItems.Add(backlist.SectionName)
            LV_BackFile.Items(itemno).SubItems.Add(backlist.FileName)
        Next i

        CB_OpenOutFile.Checked = g_B2iPARAData.Para_Main_Back.OpenOutFile

    End Sub

    ''' <summary>
    ''' 引数なしグローバル変数保存　（各画面）
    ''' </summary>
    ''' <remarks>各画面で書き換える</remarks>
    Public Sub F_SaveGlobalData()
        ' Both handlers below already write these values as the boxes change. This method stores
        ' the current states in one call.
        g_B2iPARAData.Para_Main_Back.CPOSIkeep = CB_PageInfo.Checked

        g_B2iPARAData.Para_Main_Back.OpenOutFile = CB_OpenOutFile.Checked
    End Sub

#End Region

#Region "共通コントロール操作処理【オプション】"

    Private Sub CB_PageInfo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_PageInfo.CheckedChanged
        g_B2iPARAData.Para_Main_Back.CPOSIkeep = CB_PageInfo.Checked

        ' Each change is pushed straight into g_B2iPARAData, and F_MainAddKome is called with the
        ' current g_Komeflg. During form load that flag is True.
        Call F_MainAddKome(g_Komeflg)
    End Sub

    Private Sub CB_OpenOutFile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CB_OpenOutFile.CheckedChanged
        g_B2iPARAData.Para_Main_Back.OpenOutFile = CB_OpenOutFile.Checked
        Call F_MainAddKome(g_Komeflg)
    End Sub

#End Region

#Region "リストビュー関連"

    Private Sub LV_BackFile_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LV_BackFile.MouseMove
        If Not ToolTip1 Is Nothing Then
            Dim lv As ListView = CType(sender, ListView)

            Dim item As ListViewItem = lv.GetItemAt(e.X, e.Y)
            ' The tooltip is rebuilt only when the pointer moves to a different row or off all
            ' rows. Moving onto empty space turns the tooltip off and records Nothing.
            If Not (item Is lastListViewItem) Then

                If ToolTip1.Active Then ToolTip1.Active = False

                If Not (item Is Nothing) Then
                    ToolTip1.SetToolTip(lv, item.SubItems(2).Text)
                    ToolTip1.Active = True
                End If
                lastListViewItem = item
            End If
        End If

    End Sub

    Private Sub LV_BackFile_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles LV_BackFile.Resize

    End Sub

#End Region

End Class
