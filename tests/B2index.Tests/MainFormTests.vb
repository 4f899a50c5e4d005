Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

''' <summary>
''' 主画面（frmMain）の起動処理の後半、画面の配置、進捗画面の中止、環境設定とバージョン情報。
''' </summary>
<Collection("serial")>
Public Class MainFormTests

    <Fact>
    Public Sub Start_FillsTheThreeTabsWithTheirDefaults()
        Dim frm As frmMain = F_StartMain()
        Try
            ' The expected title is the program name followed by the settings file name in
            ' brackets, and "新規.bi4" is the name a file gets when it has not been opened or saved;
            ' the settings-file tests build the same pattern from Path.GetFileName.
            Assert.Equal("B2-index - [新規.bi4]", frm.Text)
            Assert.Equal(0, frm.SSTab.SelectedIndex)
            'タブ１
            Assert.True(frm.P1_IDUSECheck.Checked)
            ' The test pairs each tab 1 check box with a control: the checked P1_IDUSECheck goes
            ' with an enabled B2FileEdit0, and the unchecked P1_MarkerUSECheck goes with a
            ' disabled ProofEdit.
            Assert.True(frm.B2FileEdit0.Enabled)
            Assert.False(frm.P1_MarkerUSECheck.Checked)
            Assert.False(frm.ProofEdit.Enabled)
            'タブ２
            Assert.Equal(New String() {"索引ID", "分類"}, frm.P2_BunruiComb.Items.Cast(Of String)().ToArray())
            Assert.Equal("索引ID", frm.P2_BunruiComb.Text)
            ' The sort-key combo lists five g_SortName entries in the order 0, 4, 2, 5, 3, not in
            ' index order, and entry 4 is the one selected, so reordering g_SortName changes both
            ' expectations.
            Assert.Equal(New String() {g_SortName(0), g_SortName(4), g_SortName(2), g_SortName(5), g_SortName(3)},
                         frm.P2_SortKeyComb.Items.Cast(Of String)().ToArray())
            Assert.Equal(g_SortName(4), frm.P2_SortKeyComb.Text)
            Assert.Equal("%N-%D", frm.P2_NumText.Text)
            Assert.Equal(",", frm.P2_KugiriText.Text)
            Assert.Equal("-", frm.P2_DarcyText.Text)
            Assert.Equal("／", frm.P2_SPLITText.Text)
            ' KugiriLabel previews the separator on sample numbers: with "," in P2_KugiriText it
            ' reads "(1,2,3)".
            Assert.Equal("(1,2,3)", frm.KugiriLabel.Text)
            ' Only a substring is checked, so the label can hold more text around the three-part
            ' preview built from "%N-%D" and "／".
            Assert.Contains("上%N-%D／中%N-%D／下%N-%D", frm.NumLabel1.Text)
            ' Options that are off leave their boxes unusable.
            Assert.False(frm.P2_NumText.Enabled)
            Assert.False(frm.P2_DarcyText.Enabled)
            Assert.False(frm.P2_SameMarkText.Enabled)
            ' The Excel edit is on only where Excel is found.
            Assert.Equal(g_ExcleInstall, frm.InFileEditBut.Enabled)
            'タブ３
            Assert.Equal(0, frm.P3_IDFileList.Items.Count)
            Assert.False(frm.P3_PageTagLeaveCheck.Checked)
            ' The defaults are the saved state of a new file.
            Assert.Equal(g_NewNameB2i, g_INISetName)
            Assert.Equal(g_NewNameB2i, g_DialogPara.B2iName)
            Assert.Equal("%N-%D", g_DialogPara.P2_NumText)
            ' The start-up paths.
            Assert.Equal(g_MYBasePath & "PropertyFile.ini", g_KankyoSetFile)
            Assert.Equal(g_MYBasePath & "Table\索引IDテーブル.txt", g_SAKUIDTable)
            Assert.Equal(g_MYBasePath & "Table\外字ソートテーブル.txt", g_GAIJITable)
            Assert.False(g_MakeIndexErrCheck)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Window_ShowsThreeTabsMenusAndToolbarLaidOut()
        Dim frm As frmMain = F_StartMain()
        Try
            ' Mid(…, 3) drops the first two characters of each tab caption, so only the text from
            ' the third character on is compared.
            Assert.Equal(New String() {"索引抽出", "索引データ生成", "本文書き戻し"},
                         frm.SSTab.TabPages.Cast(Of TabPage)().Select(Function(p) Mid(p.Text, 3)).ToArray())
            For Each page As TabPage In frm.SSTab.TabPages
                Assert.NotEqual("", frm.ToolTip1.GetToolTip(page))
                ' A page is selected and messages are pumped before its layout is checked, so the
                ' controls on the page have their final bounds when they are read.
                frm.SSTab.SelectedTab = page
                Application.DoEvents()
                F_CheckLaidOut(page)
            Next
            ' frmMain_Resize spreads the 同上 boxes over a wider window.
            Dim endLeft As Integer = frm.P2_SameRangeEndText.Left
            ' Making the window 150 pixels wider moves P2_SameRangeEndText right by exactly 100.
            ' For example, a box at Left 300 must be at Left 400 afterwards.
            frm.Width = frm.Width + 150
            Application.DoEvents()
            Assert.Equal(endLeft + 100, frm.P2_SameRangeEndText.Left)
            ' Tab index 1 is checked again at the new width, so that the moved 同上 boxes still fit
            ' inside the page and do not overlap.
            frm.SSTab.SelectedIndex = 1
            Application.DoEvents()
            F_CheckLaidOut(frm.SSTab_TabPage1)

            ' Menu above toolbar above tabs, each item captioned.
            Assert.True(frm.MenuStrip1.Bottom <= frm.ToolStrip1.Top)
            Assert.True(frm.ToolStrip1.Bottom <= frm.SSTab.Top)
            Assert.True(frm.SSTab.Bottom <= frm.ClientSize.Height)
            For Each item As ToolStripItem In F_MenuItems(frm.MenuStrip1.Items)
                ' Separators and the MenuUsedFile entries are exempt from the caption rule, and
                ' item.Name is the failure message so the offending item is named.
                If Not TypeOf item Is ToolStripSeparator AndAlso Not item.Name.StartsWith("MenuUsedFile") Then
                    Assert.False(item.Text = "", item.Name)
                End If
            Next
            Assert.Equal(3, frm.ToolStrip1.Items.Count)
            For Each item As ToolStripItem In frm.ToolStrip1.Items
                Assert.NotNull(item.Image)
                Assert.NotEqual("", item.Text)
            Next
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>
    ''' No two controls of a container overlap, each lies inside it, and each caption fits its control.
    ''' </summary>
    Private Sub F_CheckLaidOut(ByVal box As Control)
        ' Only visible controls take part, so hidden controls may overlap. A container with
        ' nothing visible fails NotEmpty.
        Dim shown As List(Of Control) = box.Controls.Cast(Of Control)().Where(Function(c) c.Visible).ToList()
        Assert.NotEmpty(shown)
        For i As Integer = 0 To shown.Count - 1
            Dim c As Control = shown(i)
            ' Bounds are in the parent's client coordinates, so each control is tested against a
            ' rectangle that starts at the origin and has the size of ClientSize.
            Assert.True(New Rectangle(Point.Empty, box.ClientSize).Contains(c.Bounds), c.Name & " " & c.Bounds.ToString() & " in " & box.Name)
            ' Each pair is tested once, with j > i, so n controls give n(n-1)/2 checks; for
            ' example, 4 controls give 6. Rectangle.IntersectsWith uses strict comparisons, so
            ' controls that only share an edge pass.
            For j As Integer = i + 1 To shown.Count - 1
                Assert.False(c.Bounds.IntersectsWith(shown(j).Bounds), c.Name & " overlaps " & shown(j).Name)
            Next
            ' Buttons and fixed-size labels are measured. AutoSize labels resize to fit their
            ' text, so they are skipped, and other control types are not measured.
            If TypeOf c Is Button OrElse (TypeOf c Is Label AndAlso Not c.AutoSize) Then
                ' The text is measured with word wrap at the control's own width and no height
                ' limit. A single word wider than the control makes need.Width exceed c.Width, and
                ' too many wrapped lines make the height fail.
                Dim need As Size = TextRenderer.MeasureText(c.Text, c.Font, New Size(c.Width, 0), TextFormatFlags.WordBreak)
                Assert.True(need.Width <= c.Width AndAlso need.Height <= c.Height, c.Name & " text does not fit")
            End If
            ' The check recurses only into GroupBox controls, whose children are tested against
            ' the group box's ClientSize; children of other containers are not checked.
            If TypeOf c Is GroupBox Then
                F_CheckLaidOut(c)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The items are collected depth first: each item comes before its drop-down items, at every
    ''' level of nesting.
    ''' </summary>
    Private Function F_MenuItems(ByVal items As ToolStripItemCollection) As List(Of ToolStripItem)
        Dim all As New List(Of ToolStripItem)
        For Each item As ToolStripItem In items
            all.Add(item)
            If TypeOf item Is ToolStripMenuItem Then
                all.AddRange(F_MenuItems(DirectCast(item, ToolStripMenuItem).DropDownItems))
            End If
        Next
        Return all
    End Function

    <Fact>
    Public Sub MainButtonsAndTabChange_AreWired()
        Dim frm As frmMain = F_StartMain()
        Try
            ' The ID and marker names come from the same input name through F_SetFileNameAdd, so
            ' the three lists line up row by row.
            For Each name As String In {Path.Combine(WorkDir, "a.txt"), Path.Combine(WorkDir, "b.txt")}
                frm.P1_InFileList.Items.Add(name)
                frm.P1_IDFileList.Items.Add(F_SetFileNameAdd(name, "_ID"))
                frm.P1_MarkerFileList.Items.Add(F_SetFileNameAdd(name, "_マーカー"))
            Next
            frm.P1_InFileList.SelectedIndex = 0
            ' Deleting the selected row 0 of the input list must also remove row 0 from the ID and
            ' marker lists, which leaves only the b.txt entries.
            frm.B2FileDel0.PerformClick()
            Assert.Equal(New String() {Path.Combine(WorkDir, "b.txt")}, frm.P1_InFileList.Items.Cast(Of String)().ToArray())
            Assert.Equal(New String() {F_SetFileNameAdd(Path.Combine(WorkDir, "b.txt"), "_ID")}, frm.P1_IDFileList.Items.Cast(Of String)().ToArray())
            Assert.Equal(New String() {F_SetFileNameAdd(Path.Combine(WorkDir, "b.txt"), "_マーカー")}, frm.P1_MarkerFileList.Items.Cast(Of String)().ToArray())

            ' When the selected tab changes to index 1, the tab 1 output name is copied into the
            ' tab 2 input name.
            frm.P1_outFileNameText.Text = "x_索引情報.txt"
            frm.SSTab.SelectedIndex = 1
            Assert.Equal("x_索引情報.txt", frm.P2_inFileNameText.Text)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub ProgressCancel_StopsTheIndexFileCheck()
        ' The GUID in format "N" (32 hex digits, no hyphens) gives each run its own temporary
        ' folder.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "b2i_prog_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Rows without 索引ID fail the check.
        Dim info As String = Path.Combine(dir, "info.txt")
        ' Each of the 50 rows starts with a tab, so its first field is empty; the file is written
        ' in the system default encoding.
        File.WriteAllLines(info, Enumerable.Repeat(vbTab & "よみ", 50).ToArray(), System.Text.Encoding.Default)

        Dim prog As New frmProgress
        Try
            prog.Show()
            ' g_gblnCancelFlag is global and is reset before each call, so a cancel from an
            ' earlier test cannot end this check early.
            g_gblnCancelFlag = False
            Assert.False(F_CheckSakuinFile(info, Path.Combine(dir, "r1.txt"), prog))

            g_gblnCancelFlag = False
            ' A Forms Timer ticks on the UI thread, so the Cancel click can only run while
            ' F_CheckSakuinFile pumps messages. The handler stops the timer first so that the
            ' click happens only once.
            Dim tm As New Timer With {.Interval = 50}
            AddHandler tm.Tick, Sub()
                                    tm.Stop()
                                    prog.Btn_Cancel.PerformClick()
                                End Sub
            tm.Start()
            ' Cancelled, the check ends as if nothing were wrong.
            Assert.True(F_CheckSakuinFile(info, Path.Combine(dir, "r2.txt"), prog))
            Assert.True(g_gblnCancelFlag)
            tm.Dispose()
        Finally
            ' The flag is reset even when an assertion fails, so later tests do not start in the
            ' cancelled state.
            g_gblnCancelFlag = False
            prog.Close()
            prog.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Kankyo_OkSavesToTheFileAndGlobals_CancelKeepsThem()
        Dim frm As frmMain = F_StartMain()
        Try
            Directory.CreateDirectory(Path.Combine(WorkDir, "Table2"))
            Dim shown As New List(Of String)
            ' The handler records what frmKankyo shows each time it opens, changes both settings
            ' and presses OK, and answers any message box with OK.
            F_RunWithDialogs(Sub() frm.mKankyo.PerformClick(),
                Sub(f)
                    If TypeOf f Is frmKankyo Then
                        Dim k As frmKankyo = DirectCast(f, frmKankyo)
                        shown.Add(k.Txt_TableFolder.Text & "," & k.Chk_MakeIndexErrCheck.Checked)
                        k.Txt_TableFolder.Text = "Table2"
                        k.Chk_MakeIndexErrCheck.Checked = True
                        k.Btn_OK.PerformClick()
                    ElseIf F_IsMessageBox(f) Then
                        f.DialogResult = DialogResult.OK
                        f.Close()
                    End If
                End Sub)
            ' A single recorded entry proves that the dialog opened once and showed the current
            ' globals, "Table" and False.
            Assert.Equal(New String() {"Table,False"}, shown.ToArray())
            Assert.True(g_MakeIndexErrCheck)
            Assert.Equal("Table2", g_TABLEfolderName)
            ' The table paths are rebuilt from the new folder name, so g_SAKUIDTable moves under
            ' Table2.
            Assert.Equal(g_MYBasePath & "Table2\索引IDテーブル.txt", g_SAKUIDTable)
            ' Read back from g_KankyoSetFile as the next start does.
            g_MakeIndexErrCheck = False
            g_TABLEfolderName = "Table"
            F_INISet()
            Assert.True(g_MakeIndexErrCheck)
            Assert.Equal("Table2", g_TABLEfolderName)

            ' After Cancel, the edited values are dropped, and both the globals and the file still
            ' hold Table2 and True.
            F_RunWithDialogs(Sub() frm.mKankyo.PerformClick(),
                Sub(f)
                    If TypeOf f Is frmKankyo Then
                        Dim k As frmKankyo = DirectCast(f, frmKankyo)
                        k.Txt_TableFolder.Text = "Table"
                        k.Chk_MakeIndexErrCheck.Checked = False
                        k.Btn_Cancel.PerformClick()
                    End If
                End Sub)
            Assert.True(g_MakeIndexErrCheck)
            Assert.Equal("Table2", g_TABLEfolderName)
            F_INISet()
            Assert.True(g_MakeIndexErrCheck)
            Assert.Equal("Table2", g_TABLEfolderName)
        Finally
            ' The defaults are restored and F_TableFNAMESet rebuilds the table paths from them, so
            ' later tests see the paths under Table again.
            g_TABLEfolderName = "Table"
            g_MakeIndexErrCheck = False
            F_TableFNAMESet()
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Version_ShowsTheProgramNameAndVersion()
        Dim frm As frmMain = F_StartMain()
        Try
            Dim shown As String = ""
            F_RunWithDialogs(Sub() frm.mversion.PerformClick(),
                Sub(f)
                    ' DirectCast expects every form opened here to be frmAbout; any other form
                    ' throws InvalidCastException and fails the test.
                    Dim about As frmAbout = DirectCast(f, frmAbout)
                    shown = about.Lbl_Title.Text & " " & about.Lbl_Version.Text
                    about.Btn_OK.PerformClick()
                End Sub)
            ' The expected text joins the title label and the version label with one space.
            Assert.Equal("B2-index バージョン " & g_B2indexVersion, shown)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

End Class
