' Runs the main form's startup, shutdown and several option-tab reactions. On load it claims a
' named mutex to block a second instance, runs install checks that end the program on failure,
' loads settings and control defaults, restores up to five recent-file entries and applies an ini
' file given on the command line. Tab-two handlers rebuild the sort-key list and suggested output
' name when the classification mode changes, and keep two preview labels in step with the
' separator and range text. On closing it confirms saving, writes the recent-file list back to
' settings, clears temp files and shared tables, then releases the mutex and ends.
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    '=======================================================================
    '     多重起動防止
    '=======================================================================
    Private objMutex As System.Threading.Mutex

    ''' <summary>
    ''' Disabled on load when ExcelCheck returns False; its click runs the input-file edit sequence
    ''' below.
    ''' </summary>
    Public WithEvents InFileEditBut As System.Windows.Forms.Button
    ''' <summary>
    ''' Preview text rebuilt by KugiriText_TextChanged whenever the separator changes.
    ''' </summary>
    Public WithEvents KugiriLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' Preview text rebuilt by DarcyText_TextChanged, and also indirectly when the separator
    ''' changes.
    ''' </summary>
    Public WithEvents DarcyLabel As System.Windows.Forms.Label
    Public WithEvents SSTab As System.Windows.Forms.TabControl
    ''' <summary>
    ''' Enabled and disabled together with P1_IDFileList by P1_IDUSECheck_CheckedChanged.
    ''' </summary>
    Public WithEvents B2FileEdit0 As System.Windows.Forms.Button

    '=======================================================================
    '     索引指定
    '       分類
    '=======================================================================
    Private Sub BunruiCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_BunruiComb.SelectedIndexChanged
        ' Rebuilds the sort-key choices for the chosen mode, then replaces the output name only
        ' when it is empty or still holds the other mode's suggestion.
        Dim Instr As String

        '分類コンボ項目の再設定
        Try
            ' "索引ID" mode offers keys 0,4,2,5,3 and preselects g_SortName(4); "分類" mode offers
            ' 1,2,5,3 and preselects g_SortName(1); any other text leaves the list as it was.
            If P2_BunruiComb.Text = "索引ID" Then
                P2_SortKeyComb.Items.Clear()
                P2_SortKeyComb.Items.Add(g_SortName(0))
                P2_SortKeyComb.Items.Add(g_SortName(4))
                P2_SortKeyComb.Items.Add(g_SortName(2))
                P2_SortKeyComb.Items.Add(g_SortName(5))
                P2_SortKeyComb.Items.Add(g_SortName(3))
                P2_SortKeyComb.SelectedIndex = 1
            ElseIf P2_BunruiComb.Text = "分類" Then
                P2_SortKeyComb.Items.Clear()
                P2_SortKeyComb.Items.Add(g_SortName(1))
                P2_SortKeyComb.Items.Add(g_SortName(2))
                P2_SortKeyComb.Items.Add(g_SortName(5))
                P2_SortKeyComb.Items.Add(g_SortName(3))
                P2_SortKeyComb.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' On any error the list falls back to the "索引ID" set, the same one F_DefaultSet
            ' builds.
            P2_SortKeyComb.Items.Clear()
            P2_SortKeyComb.Items.Add(g_SortName(0))
            P2_SortKeyComb.Items.Add(g_SortName(4))
            P2_SortKeyComb.Items.Add(g_SortName(2))
            P2_SortKeyComb.Items.Add(g_SortName(5))
            P2_SortKeyComb.Items.Add(g_SortName(3))
            P2_SortKeyComb.SelectedIndex = 1
        End Try
        '出力ファイル名の再設定
        If P2_inFileNameText.Text = "" Then
            'ファイル名が選択されていない
            Exit Sub
        End If
        Try
            Instr = P2_inFileNameText.Text
            With Me
                Dim InName1 As String = F_SetFileNameAdd(Instr, "_分類")
                Dim InName2 As String = F_SetFileNameAdd(Instr, "_索引")
                ' Example: index 0 ("索引ID") with an empty output box, or one holding the "_分類"
                ' suggestion, gets the "_索引" name; a name the user typed that matches neither
                ' suggestion is kept unchanged.
                If .P2_BunruiComb.SelectedIndex = 0 And _
                (.P2_outFileNameText.Text = "" Or .P2_outFileNameText.Text = InName1) Then
                    .P2_outFileNameText.Text = InName2
                ElseIf .P2_BunruiComb.SelectedIndex = 1 And _
                (.P2_outFileNameText.Text = "" Or .P2_outFileNameText.Text = InName2) Then
                    .P2_outFileNameText.Text = InName1
                End If
            End With
        Catch ex As Exception
            ' Any failure building the names leaves the output box empty rather than holding a
            ' stale suggestion.
            P2_outFileNameText.Text = ""
        End Try
    End Sub
    Private Sub DarcyCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_DarcyCheck.CheckedChanged
        ' The range text box is editable only while the box is checked; background colour index 1
        ' marks enabled and 0 disabled.
        If P2_DarcyCheck.Checked = True Then
            P2_DarcyText.Enabled = True
            P2_DarcyText.BackColor = g_BackColor(1)
        ElseIf P2_DarcyCheck.Checked = False Then
            P2_DarcyText.Enabled = False
            P2_DarcyText.BackColor = g_BackColor(0)
        End If
    End Sub
    Private Sub DarcyText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_DarcyText.TextChanged
        DarcyLabel.Text = ""
        DarcyLabel.Text = "(1" & P2_KugiriText.Text & _
        "2" & P2_KugiriText.Text & _
        "3" & P2_KugiriText.Text & _
        "4" & P2_KugiriText.Text & _
        "5　→　1" & P2_DarcyText.Text & "5)"
    End Sub
    '====================
    'フォーム初期化・終了処理
    '====================
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' WaitOne(0) returns at once; if another process already owns the named mutex, the user is
        ' warned and the process ends. Ownership is kept until frmMain_Closing closes the mutex.
        objMutex = New System.Threading.Mutex(False, "B2index")
        If objMutex.WaitOne(0, False) = False Then
            MessageBox.Show("既に起動しています", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End
        End If

        Dim errlist() As String
        Dim inifilename As String = ""
        Dim ienc As String = ""

        Try
            ' Element 0 is the executable path; element 1, if present, is read further down as an
            ' ini file name.
            errlist = System.Environment.GetCommandLineArgs()
        Catch ex As Exception
            ' The fallback array has two elements; element 1 stays Nothing, which VB compares
            ' equal to "", so no ini file is loaded.
            ReDim errlist(1)
            errlist(0) = ""
        End Try
        '実行ファイルパス設定
        F_MYBasePathSet()
        '外部参照ファイル名設定
        F_FNAMESet()
        'Perl実行時込みパスの設定　今はPerlは使わず
        F_PerlPathSet()
        'セキュリティチェック
        If F_CheckSecurity() = False Then
            MessageBox.Show("セキュリティに問題があります。" & vbCrLf & "B2-indexが正しくインストールされているか確認してください。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End
        End If
        '実行のために必要なファイルがあるか調査
        If F_CheckAppliFile() = False Then
            MessageBox.Show("B2-indexに必要なファイルが足りません。" & vbCrLf & "B2-indexが正しくインストールされているか確認してください。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            End
        End If
        'ini読み込み
        inifilename = ""
        ienc = ""

        ' Defaults are set after F_INISet; F_DefaultSet resets every tab, so an ini file from the
        ' command line, loaded later, overrides them.
        SheetNameSet()

        F_INISet()
        F_DefaultSet()

        ' Rebuilds the recent-file list from the five settings slots in order, skipping empty ones
        ' so gaps close up, before F_ViewMenu shows it.
        If g_MenuUsedFileList.Count > 0 Then g_MenuUsedFileList.Clear()
        If My.Settings.MenuUsedFile1 <> "" Then g_MenuUsedFileList.Add(My.Settings.MenuUsedFile1)
        If My.Settings.MenuUsedFile2 <> "" Then g_MenuUsedFileList.Add(My.Settings.MenuUsedFile2)
        If My.Settings.MenuUsedFile3 <> "" Then g_MenuUsedFileList.Add(My.Settings.MenuUsedFile3)
        If My.Settings.MenuUsedFile4 <> "" Then g_MenuUsedFileList.Add(My.Settings.MenuUsedFile4)
        If My.Settings.MenuUsedFile5 <> "" Then g_MenuUsedFileList.Add(My.Settings.MenuUsedFile5)
        F_ViewMenu()

        If ExcelCheck() = False Then
            InFileEditBut.Enabled = False
        End If

        'コマンドラインにファイル名があればそのiniファイルを読む
        If UBound(errlist) >= 1 Then
            ' Only the first argument is used; later ones are ignored.
            inifilename = errlist(1)
        End If
        If inifilename <> "" Then
            If F_ExistFile(inifilename, True) = True Then
                ' Strips surrounding quotes: a 10-character value quoted at both ends becomes
                ' Mid(value, 2, 8), its 8 inner characters.
                If Microsoft.VisualBasic.Left(inifilename, 1) = """" And _
                Microsoft.VisualBasic.Right(inifilename, 1) = """" Then
                    inifilename = Mid(inifilename, 2, Len(inifilename) - 2)
                End If
                ' The loaded file becomes the current settings name, then its values are pushed
                ' into the dialog controls.
                g_INISetName = inifilename
                F_INIFileLoad(inifilename, ienc, g_DialogPara)
                F_VariableToDialog(g_DialogPara, ienc)
            End If
        End If
        '一時フォルダ内のファイル削除
        F_TempFileDelete(True)
        'Excel用変換テーブル読み込み
        F_LoadTable()

        '----環境設定readmeのデフォルト設定  2012/07/03 ADD----
        If F_ExistFile(g_KankyoSetFile, True) = False Then
            ' A missing environment settings file is created with EXCEL/SORTMODE set to True.
            F_WriteIniFileValue(g_KankyoSetFile, "EXCEL", "SORTMODE", "True", False)
        End If

        'CSVモードのデフォルト設定　2013/11/23 ADD
        Dim TempCsvDir As String = ""
        ' The temp CSV folder is deleted and recreated so each run starts with it empty.
        Call F_GetTempFolder(g_DefaultTempPath, TempCsvDir)
        Call F_DeleteDirectory(TempCsvDir)
        Call F_MakeFolder(TempCsvDir)

    End Sub
    ''' <summary>
    ''' Each tab is reset in its own Try, so a failure on one tab does not skip the others; the
    ''' blank state is then recorded under the new-file name.
    ''' </summary>
    Function F_DefaultSet() As Boolean

        'タブ１のデフォルト設定
        Try

            P1_InFileList.Items.Clear()
            P1_IDUSECheck.Checked = True
            P1_IDFileList.Items.Clear()
            P1_outFileNameText.Text = ""
            P1_outFileOpenCheck.Checked = False
            P1_MarkerFileList.Items.Clear()
            P1_MarkerUSECheck.Checked = False
        Catch ex As Exception

        End Try
        'タブ２のデフォルト設定
        Try
            P2_BunruiComb.Items.Clear()
            P2_BunruiComb.Items.Add("索引ID")
            P2_BunruiComb.Items.Add("分類")
            ' Changing SelectedIndex from -1 to 0 raises BunruiCombo_SelectedIndexChanged, which
            ' rebuilds P2_SortKeyComb; the explicit list below then sets the same contents again.
            P2_BunruiComb.SelectedIndex = 0
            P2_inFileNameText.Text = ""
            P2_SortKeyComb.Items.Clear()
            P2_SortKeyComb.Items.Add(g_SortName(0))
            P2_SortKeyComb.Items.Add(g_SortName(4))
            P2_SortKeyComb.Items.Add(g_SortName(2))
            P2_SortKeyComb.Items.Add(g_SortName(5))
            P2_SortKeyComb.Items.Add(g_SortName(3))
            P2_SortKeyComb.SelectedIndex = 1
            P2_SameCheck.Checked = False
            P2_SameMarkText.Text = ""
            P2_SameRangeStartText.Text = ""
            P2_SameRangeEndText.Text = ""

            P2_NumAddCheck.Checked = False
            ' Changing the separator and range texts raises their TextChanged handlers, which
            ' refresh both preview labels.
            P2_NumText.Text = "%N-%D"
            P2_KugiriText.Text = ","
            P2_DarcyCheck.Checked = False
            P2_DarcyText.Text = "-"
            P2_outFileNameText.Text = ""
            P2_outFileOpenCheck.Checked = False
            P2_DarcyAddCheck.Checked = False
            P2_SPLITText.Text = "／"
            P2_NumbleUseCheck.Checked = False

        Catch ex As Exception

        End Try
        'タブ３のデフォルト設定　テンプレート
        Try
            P3_IDFileList.Items.Clear()
            P3_infoFileNameText.Text = ""

            '3.1.0.0 ADD
            P3_BackFileList.Items.Clear()
            P3_PageTagLeaveCheck.Checked = False
            '
            SSTab.SelectedIndex = 0
            mtab1.Checked = False
            mtab2.Checked = False
            mtab3.Checked = False
        Catch ex As Exception

        End Try
        Try
            Dim INIMessage As String
            ' Resets the current settings name to the new-file name and shows it in the title.
            g_INISetName = g_NewNameB2i
            F_TitleSet(g_INISetName)
            INIMessage = ""
            ' Copies the freshly reset control values into the shared g_DialogPara.
            F_DialogToVariable(g_INISetName, g_DialogPara, INIMessage)
        Catch ex As Exception

        End Try

    End Function
    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim i As Short
        Dim SaveKakunin As Boolean

        Dim datamessage As String = ""

        ' F_SaveKakunin returning False cancels the close and leaves the form open.
        SaveKakunin = F_SaveKakunin(datamessage)
        If SaveKakunin = False Then
            e.Cancel = True
            Exit Sub
        End If
        Dim DialogData As New IndexDialogPara
        F_DialogToVariable(g_INISetName, DialogData, datamessage)

        ' All five slots are cleared first so a shorter list leaves no stale entries; the loop
        ' writes at most five, and any items past the fifth are not saved.
        My.Settings.MenuUsedFile1 = ""
        My.Settings.MenuUsedFile2 = ""
        My.Settings.MenuUsedFile3 = ""
        My.Settings.MenuUsedFile4 = ""
        My.Settings.MenuUsedFile5 = ""
        For i = 0 To g_MenuUsedFileList.Count - 1
            Select Case i
                Case 0
                    My.Settings.MenuUsedFile1 = g_MenuUsedFileList.Item(i)
                Case 1
                    My.Settings.MenuUsedFile2 = g_MenuUsedFileList.Item(i)
                Case 2
                    My.Settings.MenuUsedFile3 = g_MenuUsedFileList.Item(i)
                Case 3
                    My.Settings.MenuUsedFile4 = g_MenuUsedFileList.Item(i)
                Case 4
                    My.Settings.MenuUsedFile5 = g_MenuUsedFileList.Item(i)
            End Select
        Next
        ' Persists the recent-file slots for the next launch.
        My.Settings.Save()
        '一時ファイルの削除
        F_TempFileDelete(True)

        ' Drops references to the shared tables before the process ends.
        g_indexAllData = Nothing
        g_GAIJITableData = Nothing
        g_KATATableData = Nothing
        g_SAKUIDTableData = Nothing
        g_NUMBERTableData = Nothing
        g_NUMBERTableKUGIRI = Nothing
        g_KASHIRATableData = Nothing
        g_SAKULAYOUTTableData = Nothing

        ' Closing the mutex lets a new instance start.
        objMutex.Close()
        End
    End Sub
    '=======================================================================
    '     全般設定
    '=======================================================================
    Private Sub P1_IDUSECheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P1_IDUSECheck.CheckedChanged
        ' The ID file list and its edit button are usable only while the checkbox is ticked.
        If P1_IDUSECheck.Checked = True Then
            P1_IDFileList.Enabled = True
            P1_IDFileList.BackColor = g_BackColor(1)
            B2FileEdit0.Enabled = True
        Else
            P1_IDFileList.Enabled = False
            P1_IDFileList.BackColor = g_BackColor(0)
            B2FileEdit0.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Requires a named, existing input file, then preprocesses it with F_ImportFileEdit and opens
    ''' g_ExcelFile; each failure shows a message and stops the sequence.
    ''' </summary>
    Private Sub InFileEditBut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InFileEditBut.Click
        '入力ファイルを指定されている
        If P2_inFileNameText.Text = "" Then
            MessageBox.Show("入力ファイルが指定されていないため、編集できません。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        '入力ファイルは存在している
        If F_ExistFile(P2_inFileNameText.Text, True) = False Then
            MessageBox.Show("入力ファイルが指定されていないため、編集できません。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Excelで読み込めない文字修正
        If F_ImportFileEdit(P2_inFileNameText.Text) = False Then
            ' The message shows the folder of g_IMFileName, where the preprocessed output is
            ' written.
            MessageBox.Show("Excelファイルの前処理で失敗しました。" & vbCrLf & "以下のフォルダに書き込み許可があるか確認してください。" & vbCrLf & F_GetFolderPath(g_IMFileName), g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If F_OpenFile(g_ExcelFile) = False Then
            MessageBox.Show("Excelにエラーが発生したため、起動できませんでした。", g_AppliTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
        End If

    End Sub
    Private Sub KugiriText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_KugiriText.TextChanged
        KugiriLabel.Text = ""
        KugiriLabel.Text = "(1" & P2_KugiriText.Text & _
        "2" & P2_KugiriText.Text & _
        "3)"
        ' The range preview also embeds the separator, so it is rebuilt here by calling its
        ' handler directly.
        DarcyText_TextChanged(P2_DarcyText, New System.EventArgs)
    End Sub
End Class
