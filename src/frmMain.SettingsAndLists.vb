' Moves settings between the main form's controls and a settings record, opens settings files,
' keeps a recent-files list of at most five entries with its menu, and reorders rows of paired
' list boxes. F_OpenB2iFile drives opening: it asks to confirm the current state, gets a path from
' a file picker or from the recent list, resets the dialog, puts the path at the front of
' g_MenuUsedFileList through F_UsedFile, rebuilds the menu through F_ViewMenu, loads the file into
' g_DialogPara and then pushes that record back into the controls. F_DialogToVariable goes the
' other way, reading every control into the record it is given. g_MenuUsedFileList is shared
' state: F_UsedFile and the open path change it, F_ViewMenu draws it, and the five menu handlers
' read it by fixed index. The up/down buttons swap the same row in several list boxes at once, so
' entries at one index stay matched across those lists.
Option Strict Off
Option Explicit On
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    '-----------------------------------------------------------------------------------------------------------
    '機能：パラメータ設定用変数値をダイアログ(プロパティ)から取得
    '   b2iFileName   In  設定ファイル名
    '   B2iParaName   Out 設定変数名
    '   ErrMessage    Out エラー内容
    '   戻り値        Out 成否(True:成功)
    '備考：
    '-----------------------------------------------------------------------------------------------------------
    Public Function F_DialogToVariable(ByVal b2iFileName As String, ByRef B2iParaName As IndexDialogPara, ByRef ErrMessage As String) As Boolean
        ' Reused as the loop index by each of the list-copy loops below.
        Dim i As Integer

        'エラーメッセージ初期化
        ErrMessage = ""

        '設定ファイル名
        B2iParaName.B2iName = b2iFileName

        'タブ位置
        Try
            ' Each setting is read in its own Try, so one failing control does not stop the rest.
            ' On failure the field gets a fallback value and a labelled line is appended to
            ' ErrMessage, and the return value at the end reports whether any block failed.
            B2iParaName.TabPosi = SSTab.SelectedIndex
        Catch ex As Exception
            B2iParaName.TabPosi = 0
            ErrMessage = ErrMessage & "「タブ位置」設定エラー" & vbCrLf
        End Try

        '一括処理(1.索引抽出)
        Try
            B2iParaName.BatchTab1 = mtab1.Checked
        Catch ex As Exception
            B2iParaName.BatchTab1 = False
            ErrMessage = ErrMessage & "「一括処理(1.索引抽出)」設定エラー" & vbCrLf
        End Try

        '一括処理(2.索引データ生成)
        Try
            B2iParaName.BatchTab2 = mtab2.Checked
        Catch ex As Exception
            B2iParaName.BatchTab2 = False
            ErrMessage = ErrMessage & "「一括処理(2.索引データ生成)」設定エラー" & vbCrLf
        End Try

        '一括処理(3.本文書き戻し)
        Try
            B2iParaName.BatchTab3 = mtab3.Checked
        Catch ex As Exception
            B2iParaName.BatchTab3 = False
            ErrMessage = ErrMessage & "「一括処理(3.本文書き戻し)」設定エラー" & vbCrLf
        End Try

        '1.索引抽出(入力ファイル)
        Try
            ' Every list setting uses the same sequence: one call with an empty string and True,
            ' then one call with False for each list item, in display order. The Catch assigns no
            ' fallback to the list, so after a failure the record keeps whatever the calls before
            ' the failure produced.
            F_SetArrayList(B2iParaName.P1_InFileList, "", True)
            For i = 0 To P1_InFileList.Items.Count - 1
                F_SetArrayList(B2iParaName.P1_InFileList, P1_InFileList.Items.Item(i), False)
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(入力ファイル)」設定エラー" & vbCrLf
        End Try

        '1.索引抽出(ID属性フラグ)
        Try
            B2iParaName.P1_IDUSECheck = P1_IDUSECheck.Checked
        Catch ex As Exception
            ' Fallback values differ by field. This flag and the other check flags defaulting to
            ' True keep True, while the batch and option flags defaulting to False keep False.
            B2iParaName.P1_IDUSECheck = True
            ErrMessage = ErrMessage & "「1.索引抽出(ID属性フラグ)」設定エラー" & vbCrLf
        End Try
        '1.索引抽出(ID属性ファイル)
        Try
            F_SetArrayList(B2iParaName.P1_IDFileList, "", True)
            For i = 0 To P1_IDFileList.Items.Count - 1
                F_SetArrayList(B2iParaName.P1_IDFileList, P1_IDFileList.Items.Item(i), False)
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(ID属性ファイル)」設定エラー" & vbCrLf
        End Try

        '1.索引抽出(校正用フラグ)
        Try
            B2iParaName.P1_MarkerUSECheck = P1_MarkerUSECheck.Checked
        Catch ex As Exception
            B2iParaName.P1_MarkerUSECheck = True
            ErrMessage = ErrMessage & "「1.索引抽出(校正用フラグ)」設定エラー" & vbCrLf
        End Try
        '1.索引抽出(校正用ファイル)
        Try
            F_SetArrayList(B2iParaName.P1_MarkerFileList, "", True)
            For i = 0 To P1_MarkerFileList.Items.Count - 1
                F_SetArrayList(B2iParaName.P1_MarkerFileList, P1_MarkerFileList.Items.Item(i), False)
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「1.索引抽出(校正用ファイル)」設定エラー" & vbCrLf
        End Try

        '1.索引抽出(出力ファイル)
        Try
            B2iParaName.P1_outFileNameText = P1_outFileNameText.Text
        Catch ex As Exception
            B2iParaName.P1_outFileNameText = ""
            ErrMessage = ErrMessage & "「1.索引抽出(出力ファイル)」設定エラー" & vbCrLf
        End Try

        '1.索引抽出(出力ファイル開くチェック)
        Try
            B2iParaName.P1_outFileOpenCheck = P1_outFileOpenCheck.Checked
        Catch ex As Exception
            B2iParaName.P1_outFileOpenCheck = True
            ErrMessage = ErrMessage & "「1.索引抽出(出力ファイル開くチェック)」設定エラー" & vbCrLf
        End Try

        '2.索引データ生成(生成基準)
        Try
            B2iParaName.P2_BunruiComb = P2_BunruiComb.Text
        Catch ex As Exception
            ' The fallback for the generation basis is the combo box's first list entry.
            B2iParaName.P2_BunruiComb = P2_BunruiComb.Items.Item(0)
            ErrMessage = ErrMessage & "「2.索引データ生成(生成基準)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(入力ファイル)
        Try
            B2iParaName.P2_inFileNameText = P2_inFileNameText.Text
        Catch ex As Exception
            B2iParaName.P2_inFileNameText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(入力ファイル)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ソート順)
        Try
            B2iParaName.P2_SortKeyComb = P2_SortKeyComb.Text
        Catch ex As Exception
            ' The fallback sort order is the combo box's second list entry (index 1), not its
            ' first.
            B2iParaName.P2_SortKeyComb = P2_SortKeyComb.Items.Item(1)
            ErrMessage = ErrMessage & "「2.索引データ生成(ソート順)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(同上処理チェック)
        Try
            B2iParaName.P2_SameCheck = P2_SameCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_SameCheck = False
            ErrMessage = ErrMessage & "「2.索引データ生成(同上処理チェック)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(同上マーク)
        Try
            B2iParaName.P2_SameMarkText = P2_SameMarkText.Text
        Catch ex As Exception
            B2iParaName.P2_SameMarkText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上マーク)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(同上開始位置)
        Try
            B2iParaName.P2_SameRangeStartText = P2_SameRangeStartText.Text
        Catch ex As Exception
            B2iParaName.P2_SameRangeStartText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上開始位置)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(同上終了位置)
        Try
            B2iParaName.P2_SameRangeEndText = P2_SameRangeEndText.Text
        Catch ex As Exception
            B2iParaName.P2_SameRangeEndText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(同上終了位置)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ノンブルに任意文字付加)
        Try
            B2iParaName.P2_NumAddCheck = P2_NumAddCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_NumAddCheck = False
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルに任意文字付加)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ノンブルに任意の文字)
        Try
            B2iParaName.P2_NumText = P2_NumText.Text
        Catch ex As Exception
            B2iParaName.P2_NumText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルに任意の文字)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ノンブルとノンブルの区切)
        Try
            B2iParaName.P2_KugiriText = P2_KugiriText.Text
        Catch ex As Exception
            B2iParaName.P2_KugiriText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルとノンブルの区切)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(連続するノンブル処理フラグ)
        Try
            B2iParaName.P2_DarcyCheck = P2_DarcyCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_DarcyCheck = False
            ErrMessage = ErrMessage & "「2.索引データ生成(連続するノンブル処理フラグ)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ダーシ文字)
        Try
            B2iParaName.P2_DarcyText = P2_DarcyText.Text
        Catch ex As Exception
            B2iParaName.P2_DarcyText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(ダーシ文字)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(連続時の先頭番号付加フラグ)
        Try
            B2iParaName.P2_DarcyAddCheck = P2_DarcyAddCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_DarcyAddCheck = False
            ErrMessage = ErrMessage & "「2.索引データ生成(連続時の先頭番号付加フラグ)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(付加文字指定の区切り文字)
        Try
            B2iParaName.P2_SPLITText = P2_SPLITText.Text
        Catch ex As Exception
            ' Unlike the other text fields, which fall back to an empty string, the separator
            ' falls back to a full-width slash.
            B2iParaName.P2_SPLITText = "／"
            ErrMessage = ErrMessage & "「2.索引データ生成(付加文字指定の区切り文字)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(出力ファイル)
        Try
            B2iParaName.P2_outFileNameText = P2_outFileNameText.Text
        Catch ex As Exception
            B2iParaName.P2_outFileNameText = ""
            ErrMessage = ErrMessage & "「2.索引データ生成(出力ファイル)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(出力ファイルを開くフラグ)
        Try
            B2iParaName.P2_outFileOpenCheck = P2_outFileOpenCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_outFileOpenCheck = True
            ErrMessage = ErrMessage & "「2.索引データ生成(出力ファイルを開くフラグ)」設定エラー" & vbCrLf
        End Try
        '2.索引データ生成(ノンブルを出力しないフラグ)
        Try
            B2iParaName.P2_NumbleUseCheck = P2_NumbleUseCheck.Checked
        Catch ex As Exception
            B2iParaName.P2_NumbleUseCheck = False
            ErrMessage = ErrMessage & "「2.索引データ生成(ノンブルを出力しないフラグ)」設定エラー" & vbCrLf
        End Try

        '3.本文書き戻し(入力ファイル)
        Try
            ' The write-back input list uses the same list-copy sequence as the extraction lists.
            ' Its rows are meant to stay aligned with P3_BackFileList, which the P3 up/down
            ' buttons keep in step.
            F_SetArrayList(B2iParaName.P3_IDFileList, "", True)
            For i = 0 To P3_IDFileList.Items.Count - 1
                F_SetArrayList(B2iParaName.P3_IDFileList, P3_IDFileList.Items.Item(i), False)
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「3.本文書き戻し(入力ファイル)」設定エラー" & vbCrLf
        End Try

        '3.本文書き戻し(索引情報ファイル)
        Try
            B2iParaName.P3_infoFileNameText = P3_infoFileNameText.Text
        Catch ex As Exception
            B2iParaName.P3_infoFileNameText = ""
            ErrMessage = ErrMessage & "「3.本文書き戻し(索引情報ファイル)」設定エラー" & vbCrLf
        End Try
        '3.本文書き戻し(ページ情報を残す)
        Try
            B2iParaName.P3_PageTagLeaveCheck = P3_PageTagLeaveCheck.Checked
        Catch ex As Exception
            B2iParaName.P3_PageTagLeaveCheck = False
            ErrMessage = ErrMessage & "「3.本文書き戻し(ページ情報を残す)」設定エラー" & vbCrLf
        End Try
        '3.本文書き戻し(出力ファイル)
        Try
            F_SetArrayList(B2iParaName.P3_BackFileList, "", True)
            For i = 0 To P3_BackFileList.Items.Count - 1
                F_SetArrayList(B2iParaName.P3_BackFileList, P3_BackFileList.Items.Item(i), False)
            Next
        Catch ex As Exception
            ErrMessage = ErrMessage & "「3.本文書き戻し(出力ファイル)」設定エラー" & vbCrLf
        End Try

        ' Success means no block appended a message. For example, if the tab position and the
        ' output file text both failed, ErrMessage holds two lines, each ending in vbCrLf, and the
        ' function returns False while the record still holds the fallbacks.
        If ErrMessage = "" Then
            F_DialogToVariable = True
        Else
            F_DialogToVariable = False
        End If

    End Function

    '-----------------------------------------------------------------------------------------------------------
    '機能：b2iファイルを開く（b2iファイル選択，保存，開く処理
    '       開くファイルアイコン，履歴開く時処理）
    '   SelParaName   In  設定ファイル名
    '   OpenMode      In  False:パラメータファイル指定 True:パラメータファイル選択
    '   index         In  使用済ファイル配列位置
    '   戻り値        Out 成否(True:成功)
    '備考：
    '-----------------------------------------------------------------------------------------------------------
    Public Function F_OpenB2iFile(ByVal SelParaName As String, ByVal OpenMode As Boolean, ByVal index As Short) As Boolean
        ' Starts as an empty string and is passed in turn to F_SaveKakunin, F_INIFileLoad and
        ' F_VariableToDialog.
        Dim B2iParaName As String

        '変換元フォルダパラメータ初期化
        B2iParaName = ""
        '前処理の確認メッセージ表示
        If F_SaveKakunin(B2iParaName) = False Then
            ' When the confirmation step returns False, the function leaves without assigning a
            ' result, so it returns the default False and nothing about the dialog or the recent
            ' list changes.
            Exit Function
        End If

        ' With OpenMode True, the SelParaName passed in is ignored and replaced by the picker's
        ' result. With OpenMode False, the recent-list entry at index must still exist on disk.
        If OpenMode = True Then
            '選択指定の場合
            SelParaName = ""
            SelParaName = F_ButtonSelect("B2-index設定ファイル（*.b2i）|*.b2i|全てのファイル（*.*）|*.*", "B2-index設定ファイルを開く", 0)
            ' An empty result from the picker is treated as a cancel, and nothing is reset.
            If SelParaName = "" Then
                F_OpenB2iFile = False
                Exit Function
            End If
        Else
            '履歴開く時チェック
            If F_ExistFile(CStr(g_MenuUsedFileList.Item(index)), True) = False Then
                MessageBox.Show(F_GetFileName(CStr(g_MenuUsedFileList.Item(index))) & " が見つかりません。" & vbCrLf & "ファイル名の変更、移動、または削除された可能性があります。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' A recent entry whose file is gone is removed before the menu is rebuilt. Removal
                ' shifts later entries up one place, and rebuilding right away keeps each menu
                ' item's fixed index pointing at the entry it shows.
                g_MenuUsedFileList.RemoveAt(index)
                Call F_ViewMenu()
                F_OpenB2iFile = False
                Exit Function
            End If
        End If

        'ダイアログ変数クリア
        F_DefaultSet()
        'ダイアログ設定ファイル名セット
        g_INISetName = SelParaName
        '使用済ファイルに追加
        F_UsedFile(SelParaName)
        'メニュー更新
        Call F_ViewMenu()

        'ファイル読み込み処理
        F_INIFileLoad(g_INISetName, B2iParaName, g_DialogPara)

        'ダイアログへセット
        F_VariableToDialog(g_DialogPara, B2iParaName)
        ' Reached only after the steps ran in this order: reset to defaults, set g_INISetName,
        ' move the path to the front of the recent list, refresh the menu, load the file into
        ' g_DialogPara, and fill the controls. The menu therefore already shows the new file when
        ' loading starts.
        F_OpenB2iFile = True
    End Function

    '-----------------------------------------------------------------------------------------------------------
    '機能：使用済ファイル処理
    '備考：
    '-----------------------------------------------------------------------------------------------------------
    Public Function F_UsedFile(ByVal ParaFileName As String) As Boolean
        ' Returns False only if an exception is raised while the list is being edited.
        Dim i As Short
        Try
            '重複削除
            For i = 0 To g_MenuUsedFileList.Count - 1
                ' Only the first matching entry is removed, and the loop exits at once, so the
                ' RemoveAt never shifts items under a loop that is still running. Combined with
                ' the Insert(0) that follows, a path already in the list moves to the front
                ' instead of appearing twice.
                If ParaFileName = g_MenuUsedFileList.Item(i) Then
                    g_MenuUsedFileList.RemoveAt(i)
                    Exit For
                End If
            Next i
            '先頭に追加
            g_MenuUsedFileList.Insert(0, ParaFileName)
            '最大指定数以降を削除
            For i = g_MenuUsedFileList.Count - 1 To 5 Step -1
                ' Counting down from the last index to 5 removes every entry beyond the fifth.
                ' Descending order means each removal leaves the indices still to visit unchanged.
                ' For example, six entries after the insert lose only index 5, and five or fewer
                ' entries skip the loop entirely.
                g_MenuUsedFileList.RemoveAt(i)
            Next
            ' True means the path is now at index 0 and the list holds at most five entries.
            F_UsedFile = True
        Catch ex As Exception
            F_UsedFile = False
        End Try
    End Function

    '-----------------------------------------------------------------------------------------------------------
    '機能：使用済ファイルのメニュー更新
    '備考：
    '-----------------------------------------------------------------------------------------------------------
    Private Sub F_ViewMenu()
        ' All five items, their tooltips and the mbar3 separator are first blanked and hidden. The
        ' loop below then shows only as many items as the list has entries, so a shorter list
        ' leaves no stale items from an earlier state.
        Dim i As Short
        '使用済ファイル
        MenuUsedFile1.Text = ""
        MenuUsedFile2.Text = ""
        MenuUsedFile3.Text = ""
        MenuUsedFile4.Text = ""
        MenuUsedFile5.Text = ""
        mbar3.Visible = False
        MenuUsedFile1.Visible = False
        MenuUsedFile2.Visible = False
        MenuUsedFile3.Visible = False
        MenuUsedFile4.Visible = False
        MenuUsedFile5.Visible = False
        MenuUsedFile1.ToolTipText = ""
        MenuUsedFile2.ToolTipText = ""
        MenuUsedFile3.ToolTipText = ""
        MenuUsedFile4.ToolTipText = ""
        MenuUsedFile5.ToolTipText = ""

        ' List positions 0 to 4 map one-to-one onto MenuUsedFile1 to MenuUsedFile5. A leading "&n
        ' " gives each item the access key n in front of the file name, and the tooltip holds the
        ' full stored path.
        For i = 0 To g_MenuUsedFileList.Count - 1
            If i = 0 Then
                MenuUsedFile1.Text = "&1 " & F_GetFileName(CStr(g_MenuUsedFileList.Item(i)))
                ' The separator becomes visible only when there is at least one entry.
                mbar3.Visible = True
                MenuUsedFile1.Visible = True
                MenuUsedFile1.ToolTipText = CStr(g_MenuUsedFileList.Item(i))
            End If
            If i = 1 Then
                MenuUsedFile2.Text = "&2 " & F_GetFileName(CStr(g_MenuUsedFileList.Item(i)))
                MenuUsedFile2.Visible = True
                MenuUsedFile2.ToolTipText = CStr(g_MenuUsedFileList.Item(i))
            End If
            If i = 2 Then
                MenuUsedFile3.Text = "&3 " & F_GetFileName(CStr(g_MenuUsedFileList.Item(i)))
                MenuUsedFile3.Visible = True
                MenuUsedFile3.ToolTipText = CStr(g_MenuUsedFileList.Item(i))
            End If
            If i = 3 Then
                MenuUsedFile4.Text = "&4 " & F_GetFileName(CStr(g_MenuUsedFileList.Item(i)))
                MenuUsedFile4.Visible = True
                MenuUsedFile4.ToolTipText = CStr(g_MenuUsedFileList.Item(i))
            End If
            If i = 4 Then
                MenuUsedFile5.Text = "&5 " & F_GetFileName(CStr(g_MenuUsedFileList.Item(i)))
                MenuUsedFile5.Visible = True
                MenuUsedFile5.ToolTipText = CStr(g_MenuUsedFileList.Item(i))
            End If
        Next
    End Sub
    Private Sub MenuUsedFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsedFile1.Click
        ' Each recent-file handler passes its own fixed position, both as the path and as the
        ' index. With OpenMode False, F_OpenB2iFile uses that index to check the file and, if the
        ' file is missing, to remove the entry.
        Call F_OpenB2iFile(CStr(g_MenuUsedFileList.Item(0)), False, 0)
    End Sub
    Private Sub MenuUsedFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsedFile2.Click
        Call F_OpenB2iFile(CStr(g_MenuUsedFileList.Item(1)), False, 1)
    End Sub

    Private Sub MenuUsedFile3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsedFile3.Click
        Call F_OpenB2iFile(CStr(g_MenuUsedFileList.Item(2)), False, 2)
    End Sub

    Private Sub MenuUsedFile4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsedFile4.Click
        Call F_OpenB2iFile(CStr(g_MenuUsedFileList.Item(3)), False, 3)
    End Sub

    Private Sub MenuUsedFile5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUsedFile5.Click
        Call F_OpenB2iFile(CStr(g_MenuUsedFileList.Item(4)), False, 4)
    End Sub
    Private Sub Button_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_New.Click
        ' The toolbar buttons only forward to the matching menu handlers, so both routes behave
        ' the same way.
        Call mnew_Click(sender, e)
    End Sub
    Private Sub Button_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Open.Click
        Call mopen_Click(sender, e)
    End Sub
    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save.Click
        Call msave_Click(sender, e)
    End Sub
    Private Sub Button_ListUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ListUp.Click
        Dim StartIndex As Integer
        Dim EndIndex As Integer

        ' The selection in P1_InFileList alone decides which row moves. The ID and marker lists
        ' are moved to the same index whether or not anything is selected in them.
        StartIndex = P1_InFileList.SelectedIndex
        If StartIndex = -1 Then
            Exit Sub
        End If

        ' The first row cannot move up, and an empty selection (-1) is ignored.
        If StartIndex = 0 Then
            Exit Sub
        End If

        EndIndex = StartIndex - 1
        ' The same swap is applied to all three extraction lists, so the nth input file keeps its
        ' nth ID and marker entries. If one list is shorter than the selected row, F_MoveList
        ' returns False for that list alone and leaves it as it is.
        Call F_MoveList(P1_InFileList, StartIndex, EndIndex)
        Call F_MoveList(P1_IDFileList, StartIndex, EndIndex)
        Call F_MoveList(P1_MarkerFileList, StartIndex, EndIndex)

        ' The selection follows the moved entry, so repeated clicks keep moving the same file.
        P1_InFileList.SelectedIndex = EndIndex
    End Sub
    Private Sub Button_ListDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ListDown.Click
        Dim StartIndex As Integer
        Dim EndIndex As Integer

        StartIndex = P1_InFileList.SelectedIndex
        If StartIndex = -1 Then
            Exit Sub
        End If

        ' The last row cannot move down.
        If StartIndex = P1_InFileList.Items.Count - 1 Then
            Exit Sub
        End If

        EndIndex = StartIndex + 1
        Call F_MoveList(P1_InFileList, StartIndex, EndIndex)
        Call F_MoveList(P1_IDFileList, StartIndex, EndIndex)
        Call F_MoveList(P1_MarkerFileList, StartIndex, EndIndex)

        P1_InFileList.SelectedIndex = EndIndex
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：ListBoxの移動
    '-----------------------------------------------------------------------------------------------------------
    Public Function F_MoveList(ByRef MoveList As ListBox, ByVal StartIndex As Long, ByVal EndIndex As Long) As Boolean

        ' The items are swapped rather than removed and re-inserted, so with adjacent indices the
        ' swap works as a one-step move. For example, items A, B, C with StartIndex 2 and EndIndex
        ' 1 become A, C, B.
        Dim StartString As String
        Dim EndString As String

        ' Returns False and leaves the list untouched when either index is -1 or is not below
        ' Items.Count. For example, with three items, index 3 is rejected.
        Try
            '未選択？
            If StartIndex = -1 Then
                F_MoveList = False
                Exit Function
            End If

            If EndIndex = -1 Then
                F_MoveList = False
                Exit Function
            End If

            'MoveList範囲外の場合
            If MoveList.Items.Count <= StartIndex Then
                F_MoveList = False
                Exit Function
            End If

            If MoveList.Items.Count <= EndIndex Then
                F_MoveList = False
                Exit Function
            End If

            ' Both values are read and converted with CStr before either slot is written, so
            ' neither value is overwritten before it has been saved.
            With MoveList
                'StartItemの内容を一時保存
                StartString = CStr(.Items.Item(StartIndex))
                'EndItemの内容を一時保存
                EndString = CStr(.Items.Item(EndIndex))
                'Startaの内容をEndへ
                .Items.Item(StartIndex) = EndString
                'EndItemの内容をStartへ
                .Items.Item(EndIndex) = StartString
            End With
            F_MoveList = True
        Catch ex As Exception
            F_MoveList = False
        End Try
    End Function

    '＜＜＜2.修正＜＜＜
    Private Sub Button_P3ListUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_P3ListUp.Click
        Dim StartIndex As Integer
        Dim EndIndex As Integer

        ' The write-back buttons keep P3_IDFileList and P3_BackFileList in step row by row, in the
        ' same way the extraction buttons handle their three lists.
        StartIndex = P3_IDFileList.SelectedIndex
        If StartIndex = -1 Then
            Exit Sub
        End If

        If StartIndex = 0 Then
            Exit Sub
        End If

        EndIndex = StartIndex - 1
        ' Swapping both lists keeps each write-back input paired with the output entry at the same
        ' index.
        Call F_MoveList(P3_IDFileList, StartIndex, EndIndex)
        Call F_MoveList(P3_BackFileList, StartIndex, EndIndex)

        P3_IDFileList.SelectedIndex = EndIndex
    End Sub

    Private Sub Button_P3ListDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_P3ListDown.Click
        Dim StartIndex As Integer
        Dim EndIndex As Integer

        StartIndex = P3_IDFileList.SelectedIndex
        If StartIndex = -1 Then
            Exit Sub
        End If

        ' The last row cannot move down.
        If StartIndex = P3_IDFileList.Items.Count - 1 Then
            Exit Sub
        End If

        EndIndex = StartIndex + 1
        Call F_MoveList(P3_IDFileList, StartIndex, EndIndex)
        Call F_MoveList(P3_BackFileList, StartIndex, EndIndex)

        P3_IDFileList.SelectedIndex = EndIndex
    End Sub
    '＞＞＞2.修正＞＞＞

    '+++120906コメント
    '1.索引抽出の校正用ファイルがチェックされている時、
    '背景色と校正用ファイルの編集ボタンをアクティブに設定。
    '校正用がチェックされていない時、背景色と校正用ファイルの編集ボタンを
    '非アクティブに設定する。
    Private Sub P1_MarkerUSECheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P1_MarkerUSECheck.CheckedChanged
        ' The flag turns the marker list and the ProofEdit command on or off together, and
        ' switches the list's background between g_BackColor(1) when enabled and g_BackColor(0)
        ' when disabled.
        If P1_MarkerUSECheck.Checked = True Then
            P1_MarkerFileList.Enabled = True
            P1_MarkerFileList.BackColor = g_BackColor(1)
            '+++ ##2007-02-22-02 ProofEditコマンドが表示されていない場合がある
            ProofEdit.Enabled = True
        Else
            P1_MarkerFileList.Enabled = False
            P1_MarkerFileList.BackColor = g_BackColor(0)
            ProofEdit.Enabled = False
        End If
    End Sub
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Dim pTextResize As Integer
        ' pTextResize is one third of the form width above 550, rounded by CInt. For example,
        ' Width 850 gives 100 and Width 851 gives 100 (100.33 rounded). A form narrower than 550
        ' gives a negative share, so the boxes shrink below their base sizes.
        pTextResize = CInt((Width - 550) / 3)
        ' The mark box and the start box each widen by one share, so the controls after each of
        ' them shift by the growth so far. The range label and the start box move right by one
        ' share, and the "between" label and the end box move right by two shares, while the end
        ' box also widens by one share.
        P2_SameMarkText.Width = 57 + pTextResize
        P2_SameRangeLabel.Left = 148 + pTextResize
        P2_SameRangeStartText.Width = 63 + pTextResize
        P2_SameRangeStartText.Left = 264 + pTextResize
        P2_SameRangeBetweenLabel.Left = 335 + pTextResize * 2
        P2_SameRangeEndText.Width = 63 + pTextResize
        P2_SameRangeEndText.Left = 356 + pTextResize * 2

    End Sub
End Class
