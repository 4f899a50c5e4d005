Imports System.Text
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' タブ２「索引データ生成」：主画面から入力・出力の選択、オプション、Excelで編集、実行（索引情報ファイルのチェック、
''' Run2_Compile + Run3_Compile）と、並べ替え・ノンブル加工・同上の規則。
''' 並べ替え（F_KakoDefSortKey2）と書式チェックの報告（WritePrivateProfileString）は
''' stubs の libCodeConvert.so / libkernel32.so がテストの出力フォルダにあるときに動く。
''' </summary>
<Collection("serial")>
Public Class Tab2Tests

    '索引ID|よみ|キー|印刷|関係|ノンブル不使用|分類|id|索引対象|ノンブル|段|索引削除|メイン（ファイル1 と 2）
    Private Shared ReadOnly InfoRows() As String = {
        "大|やま||山||N|ちめい|1_1|山|3|1|N|N",
        "中|き||木||N|しょくぶつ|1_2|木|3|2|N|N",
        "大|やま||山||N|ちめい|1_3|山|4|1|N|N",
        "大|いち||一||N|すうじ|1_4|一|4|2|N|N",
        "大|やま||山||N|ちめい|1_5|山|5|1|N|N",
        "大|とうきょう||東京||N|ちめい|1_6|東京|6|1|N|N",
        "大|かわ||川||N|ちめい|1_7|河|7|1|N|N",
        "大|ねこ||猫||N|どうぶつ|1_8|猫|8|1|Y|N",
        "大|とうきょうと||〔東京〕都||N|ちめい|2_1|東京都|9|1|N|N",
        "大|やま||山||N|ちめい|2_2|山|9|2|N|N",
        "中|き||木||N|しょくぶつ|2_3|木|10|1|N|N",
        "大|やま|b|山地|1|N|ちめい|2_4|山地|11|1|N|N",
        "大|やま|a|山脈|2|N|ちめい|2_5|山脈|12|1|N|N",
        "大|かわ||河||N|ちめい|2_6|川|13|1|N|N"}

    ''' <summary>
    ''' The base path becomes the test output folder ending in exactly one "\", whichever slash it
    ''' had, and is set before F_LoadTable runs. The shared cancel flag is cleared. Rows are written
    ''' with "|" turned into tabs, CRLF endings and a final newline.
    ''' </summary>
    Private Shared Function NewDirWithInfo() As String
        g_MYBasePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        g_gblnCancelFlag = False
        Call F_LoadTable()
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_tab2_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, "info.txt"), Join(InfoRows, vbCrLf).Replace("|", vbTab) & vbCrLf, Encoding.Default)
        Return d
    End Function

    ''' <summary>
    ''' These are the option texts every run here uses: "," joins nombres, "-" marks ranges, "／"
    ''' splits the per-file texts, "%N-%D" is the template, "―" is the ditto mark, and 〔 and 〕 bound
    ''' the ditto range. The check boxes stay False until a test sets them.
    ''' </summary>
    Private Shared Function NewPara(ByVal d As String, ByVal Mode As String, ByVal SortName As String) As IndexDialogPara
        Dim p As New IndexDialogPara
        p.P2_inFileNameText = Path.Combine(d, "info.txt")
        p.P2_outFileNameText = Path.Combine(d, "info_索引.txt")
        p.P2_BunruiComb = Mode
        p.P2_SortKeyComb = SortName
        p.P2_KugiriText = ","
        p.P2_DarcyText = "-"
        p.P2_SPLITText = "／"
        p.P2_NumText = "%N-%D"
        p.P2_SameMarkText = "―"
        p.P2_SameRangeStartText = "〔"
        p.P2_SameRangeEndText = "〕"
        Return p
    End Function

    Private Shared Function RunTab2(ByRef p As IndexDialogPara) As String()
        Dim msg As String = ""
        Dim logNo As Integer = 0
        ' The log goes beside the info file. Run2_Compile and then Run3_Compile share msg, the
        ' progress form, the log and logNo, and the output is read only after both pass.
        Dim logFile As String = Path.Combine(F_GetFolderPath(p.P2_inFileNameText), "tab2.log")
        Dim prog As New frmProgress
        Try
            Assert.True(Run2_Compile(p, msg, prog, logFile, Path.GetTempPath(), logNo), msg)
            Assert.True(Run3_Compile(p, msg, prog, logFile, Path.GetTempPath(), logNo), msg)
        Finally
            prog.Dispose()
        End Try
        Return File.ReadAllLines(p.P2_outFileNameText)
    End Function

    ''' <summary>項目命令の行（■索引ID・□頭文字の行を除く）の印刷</summary>
    Private Shared Function Headwords(ByVal Lines() As String) As String
        ' This keeps the lines not starting with ■ or □ and takes the text before the first tab,
        ' so "山<tab>3,4,5,9" contributes "山".
        Return Join(Lines.Where(Function(l) Not l.StartsWith("■") AndAlso Not l.StartsWith("□")).Select(Function(l) l.Split(CChar(vbTab))(0)).ToArray(), " ")
    End Function

    ''' <summary>
    ''' 猫 has 索引削除 = Y and never appears, and the four 山 rows merge, so merging keys give 10 names.
    ''' Keys 0 and 4 keep 中's 木 last and differ only on 山地 (キー b, 関係 1) and 山脈 (キー a, 関係 2). Keys 2
    ''' and 5 place 木 by its reading among the 大 rows. Key 3 keeps all 13 rows in input order,
    ''' unmerged. 分類 key 1 orders しょくぶつ, すうじ, ちめい, so 木 comes first.
    ''' </summary>
    <Theory>
    <InlineData("索引ID", 0, "一 川 河 東京 〔東京〕都 山 山地 山脈 木")>
    <InlineData("索引ID", 4, "一 川 河 東京 〔東京〕都 山 山脈 山地 木")>
    <InlineData("索引ID", 2, "一 河 川 木 東京 〔東京〕都 山 山地 山脈")>
    <InlineData("索引ID", 5, "一 川 河 木 東京 〔東京〕都 山 山地 山脈")>
    <InlineData("索引ID", 3, "山 木 山 一 山 東京 川 〔東京〕都 山 木 山地 山脈 河")>
    <InlineData("分類", 1, "木 一 川 河 東京 〔東京〕都 山 山地 山脈")>
    <InlineData("分類", 2, "一 河 川 木 東京 〔東京〕都 山 山地 山脈")>
    <InlineData("分類", 5, "一 川 河 木 東京 〔東京〕都 山 山地 山脈")>
    <InlineData("分類", 3, "山 木 山 一 山 東京 川 〔東京〕都 山 木 山地 山脈 河")>
    Public Sub Tab2_SortsByEachOfferedKey_MergingRepeatedHeadwords(ByVal Mode As String, ByVal SortNo As Integer, ByVal Expected As String)
        Dim d As String = NewDirWithInfo()
        ' g_SortName turns the number into the name the sort combo box offers, so the data picks
        ' keys by position.
        Dim p As IndexDialogPara = NewPara(d, Mode, g_SortName(SortNo))

        Assert.Equal(Expected, Headwords(RunTab2(p)))
    End Sub

    ''' <summary>よみの「ー」は直前のかなの母音で並べる：ぞー は ぞお として ぞか より前。</summary>
    <Fact>
    Public Sub Tab2_SortsALongVowelMarkAsTheVowelOfTheKanaBefore()
        Dim d As String = NewDirWithInfo()
        ' 象貝 comes first in the file, so the expected order cannot come from input order.
        File.WriteAllText(Path.Combine(d, "info.txt"), ("大|ぞか||象貝||N|どうぶつ|1_1|象貝|3|1|N|N" & vbCrLf &
                                                        "大|ぞー||ゾーン||N|ちめい|1_2|ゾーン|4|1|N|N" & vbCrLf).Replace("|", vbTab), Encoding.Default)

        Assert.Equal("ゾーン 象貝", Headwords(RunTab2(NewPara(d, "索引ID", g_SortName(0)))))
    End Sub

    <Fact>
    Public Sub Tab2_JoinsNombres_MakesRanges_AddsTextPerFile_AndMarksDitto()
        Dim d As String = NewDirWithInfo()
        Dim p As IndexDialogPara = NewPara(d, "索引ID", g_SortName(0))
        ' Traced for the first run: ■ opens an index ID group, and □ opens the kana row of the
        ' readings below it (いち under あ, やま under や). 山's four rows join as 3,4,5,9. 川 (page 7)
        ' and 河 (page 13) stay separate headings although both read かわ.
        Dim lines() As String

        '索引ID命令・頭文字命令・項目命令（索引ID書式テーブル）、ノンブルは区切り文字でつなぐ
        Assert.Equal(New String() {"■大", "□あ", "一" & vbTab & "4", "□か", "川" & vbTab & "7", "河" & vbTab & "13",
                                   "□た", "東京" & vbTab & "6", "〔東京〕都" & vbTab & "9",
                                   "□や", "山" & vbTab & "3,4,5,9", "山地" & vbTab & "11", "山脈" & vbTab & "12",
                                   "■中", "□か", "木" & vbTab & "3,10"}, RunTab2(p))

        '連続するノンブルは範囲
        p.P2_DarcyCheck = True
        ' 3, 4 and 5 are consecutive and become 3-5, while 9 stays alone.
        Assert.Contains("山" & vbTab & "3-5,9", RunTab2(p))

        'ファイルごとの付加文字列（%N ノンブル、%D 段番号）
        p.P2_DarcyCheck = False
        p.P2_NumAddCheck = True
        ' The ／ splits the template into one part per input file, taken from the number before "_"
        ' in id: 1_1 (p3, b1) gives 上3-1, and 2_2 (p9, b2) gives 下9-2.
        p.P2_NumText = "上%N-%D／下%N-%D"
        lines = RunTab2(p)
        Assert.Contains("山" & vbTab & "上3-1,上4-1,上5-1,下9-2", lines)
        Assert.Contains("木" & vbTab & "上3-2,下10-1", lines)
        '連続時の先頭番号に付加する：同じ付加文字列のノンブルが続くときは先頭にだけ付ける
        p.P2_NumText = "上%N／下%N"
        p.P2_DarcyAddCheck = True
        ' DarcyCheck is off here, so 3, 4 and 5 stay listed. Only the repeated 上 is dropped after
        ' the first, and 下 appears again at 9 because that file's text differs.
        Assert.Contains("山" & vbTab & "上3,4,5,下9", RunTab2(p))
        '…続くノンブルには、そのファイルの付加文字列にある番号だけ（ほかのファイルの段番号は付けない）
        Dim p2 As IndexDialogPara = NewPara(NewDirWithInfo(), "索引ID", g_SortName(0))
        File.AppendAllText(p2.P2_inFileNameText, "中|き||木||N|しょくぶつ|2_7|木|14|1|N|N".Replace("|", vbTab) & vbCrLf, Encoding.Default)
        p2.P2_NumAddCheck = True
        p2.P2_DarcyAddCheck = True
        p2.P2_NumText = "上%N-%D／下%N"
        Assert.Contains("木" & vbTab & "上3-2,下10,14", RunTab2(p2))
        ' This option is reset so the later runs on p do not inherit it.
        p.P2_DarcyAddCheck = False

        'ノンブルを出力しない
        p.P2_NumbleUseCheck = True
        lines = RunTab2(p)
        Assert.Contains("山", lines)
        ' With nombres off no line contains a tab, so each heading stands alone.
        Assert.DoesNotContain(lines, Function(l) l.Contains(vbTab))
        p.P2_NumbleUseCheck = False

        '同上：範囲の文字で囲んだ部分が直前の見出しと同じなら同上マーク、違えば見出しの行を足す
        p.P2_NumAddCheck = False
        ' In this order 〔東京〕都 follows 東京. The part inside 〔〕 equals that heading, so the bracketed
        ' part, brackets included, becomes ―.
        p.P2_SameCheck = True
        lines = RunTab2(p)
        Assert.Contains("東京" & vbTab & "6", lines)
        Assert.Contains("―都" & vbTab & "9", lines)
        '終了文字だけ：先頭から終了文字までが範囲、終了文字の無い見出しはそのまま
        p.P2_SameRangeStartText = ""
        ' The range now starts at the beginning of the line, still covers 〔東京〕, and gives the same
        ' ―都.
        lines = RunTab2(p)
        Assert.Contains("―都" & vbTab & "9", lines)
        Assert.Contains("山" & vbTab & "3,4,5,9", lines)
        p.P2_SameRangeStartText = "〔"
        ' Key 3 keeps input order, where 〔東京〕都 follows 川. The previous heading differs, so a bare
        ' "東京" line is inserted and ―都 comes right after it.
        p.P2_SortKeyComb = g_SortName(3)
        lines = RunTab2(p)
        Assert.Equal("―都" & vbTab & "9", lines(Array.IndexOf(lines, "東京") + 1))

        '中止ボタン
        g_gblnCancelFlag = True
        Dim msg As String = ""
        Dim prog As New frmProgress
        ' The flag is set before the call, so Run2_Compile returns False; an empty log name is
        ' passed.
        Assert.False(Run2_Compile(p, msg, prog, "", Path.GetTempPath(), 0))
        prog.Dispose()
        ' The flag is cleared so later tests start uncancelled; NewDirWithInfo also clears it.
        g_gblnCancelFlag = False
    End Sub

    '----- 主画面（frmMain）のタブ２のジョブ -----

    ''' <summary>起動した主画面をタブ２にし、作業フォルダに索引情報ファイル info.txt を置く。</summary>
    Private Shared Function StartTab2(ByRef Info As String) As frmMain
        ' SelectedIndex 1 is the second tab, and info.txt is written into WorkDir with the same
        ' rows as InfoRows.
        Dim frm As frmMain = F_StartMain()
        Info = Path.Combine(WorkDir, "info.txt")
        File.WriteAllText(Info, Join(InfoRows, vbCrLf).Replace("|", vbTab) & vbCrLf, Encoding.Default)
        frm.SSTab.SelectedIndex = 1
        Return frm
    End Function

    ''' <summary>ファイル選択ダイアログ（Mono）のファイル名欄に FileName を入れて「開く／保存」を押す。</summary>
    Private Shared Sub AnswerFileDialog(ByVal Dialog As FileDialog, ByVal FileName As String)
        ' Two private instance fields of FileDialog are read by name through reflection. If a name
        ' is absent, GetField returns Nothing and GetValue throws a NullReferenceException.
        ' Setting the combo text and clicking the button accepts the name as if it had been typed.
        Dim field As Func(Of String, Object) = Function(n) GetType(FileDialog).GetField(n, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Dialog)
        DirectCast(field("fileNameComboBox"), ComboBox).Text = FileName
        DirectCast(field("openSaveButton"), Button).PerformClick()
    End Sub

    ''' <summary>開いたファイルの記録（stubs/opener.sh が STUB_OPEN_LOG に書き足す）の１行目を、書かれるまで待って返す。</summary>
    Private Shared Function WaitOpened(ByVal LogFile As String) As String
        For i As Integer = 1 To 100
            ' This waits only for a non-empty file and returns its first line, again at most 100
            ' tries of 100 ms.
            If File.Exists(LogFile) AndAlso File.ReadAllText(LogFile) <> "" Then Return File.ReadAllLines(LogFile)(0)
            System.Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub Tab2Job_ChooseInput_OutputNameFollowsTheMode_WhichSetsTheSortKeys_ChooseOutput()
        Dim info As String = ""
        Dim frm As frmMain = StartTab2(info)
        Try
            Dim titles As New List(Of String)
            ' F_RunWithDialogs hands each dialog form opened by the click to the handler. Its
            ' title is recorded so the end of the test can check which dialogs appeared, in order.
            F_RunWithDialogs(Sub() frm.InputBut1.PerformClick(), Sub(f)
                                                                     titles.Add(f.Text)
                                                                     AnswerFileDialog(frm.OpenFileDialog, info)
                                                                 End Sub)
            Assert.Equal(info, frm.P2_inFileNameText.Text)
            ' While the mode is index 0, the output name follows the input through
            ' F_SetFileNameAdd with "_索引".
            Assert.Equal(F_SetFileNameAdd(info, "_索引"), frm.P2_outFileNameText.Text)

            ' Mode index 1 switches the suffix to "_分類" and replaces the sort list.
            frm.P2_BunruiComb.SelectedIndex = 1
            Assert.Equal(F_SetFileNameAdd(info, "_分類"), frm.P2_outFileNameText.Text)
            Assert.Equal(New String() {g_SortName(1), g_SortName(2), g_SortName(5), g_SortName(3)}, frm.P2_SortKeyComb.Items.Cast(Of String)().ToArray())
            Assert.Equal(g_SortName(1), frm.P2_SortKeyComb.Text)

            '選んだ出力ファイル名は生成基準を変えても残る
            Dim outFile As String = Path.Combine(WorkDir, "索引データ.txt")
            ' An output name chosen by dialog stays fixed: switching back to mode 0 keeps outFile,
            ' while the sort key still changes, to g_SortName(4).
            F_RunWithDialogs(Sub() frm.SaveBut1.PerformClick(), Sub(f)
                                                                    titles.Add(f.Text)
                                                                    AnswerFileDialog(frm.SaveFileDialog, outFile)
                                                                End Sub)
            frm.P2_BunruiComb.SelectedIndex = 0
            Assert.Equal(outFile, frm.P2_outFileNameText.Text)
            Assert.Equal(g_SortName(4), frm.P2_SortKeyComb.Text)
            Assert.Equal(New String() {"索引情報ファイルを指定", "索引データ生成の出力ファイルを指定"}, titles.ToArray())
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Tab2Job_Options_EnableTheirBoxes_AndUpdateThePreviews()
        Dim info As String = ""
        Dim frm As frmMain = StartTab2(info)
        Try
            ' Each preview label is rebuilt as its text box is edited; NumLabel1 shows three
            ' templates joined by the split text "|".
            frm.P2_KugiriText.Text = "、"
            frm.P2_DarcyText.Text = "～"
            frm.P2_SPLITText.Text = "|"
            Assert.Equal("(1、2、3)", frm.KugiriLabel.Text)
            Assert.Equal("(1、2、3、4、5　→　1～5)", frm.DarcyLabel.Text)
            Assert.Contains("（上%N-%D|中%N-%D|下%N-%D)", frm.NumLabel1.Text)

            ' Running True then False checks that the seven controls follow the three boxes both
            ' ways. Text boxes also switch between g_BackColor(1) when enabled and g_BackColor(0)
            ' when not.
            For Each isOn As Boolean In {True, False}
                frm.P2_SameCheck.Checked = isOn
                frm.P2_NumAddCheck.Checked = isOn
                frm.P2_DarcyCheck.Checked = isOn
                For Each box As Control In New Control() {frm.P2_SameMarkText, frm.P2_SameRangeStartText, frm.P2_SameRangeEndText,
                                                          frm.P2_NumText, frm.P2_SPLITText, frm.P2_DarcyAddCheck, frm.P2_DarcyText}
                    Assert.True(box.Enabled = isOn, box.Name)
                    If TypeOf box Is TextBox Then Assert.Equal(g_BackColor(If(isOn, 1, 0)), box.BackColor)
                Next
            Next
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Tab2Job_EditInExcel_OpensTheTabTextImportFileEditWrote()
        Dim info As String = ""
        Dim frm As frmMain = StartTab2(info)
        Dim log As String = Path.Combine(WorkDir, "opened.log")
        ' This variable is process-wide, so it is cleared again in Finally.
        Environment.SetEnvironmentVariable("STUB_OPEN_LOG", log)
        Try
            'Excel（Excel.Application の代わり）があるので押せる
            Assert.True(frm.InFileEditBut.Enabled)
            Assert.Equal({"入力ファイルが指定されていないため、編集できません。"}, F_AnswerMessages(Sub() frm.InFileEditBut.PerformClick(), DialogResult.OK))

            frm.P2_inFileNameText.Text = info
            ' With an input set no message appears. The opener is given g_ExcelFile with "\"
            ' changed to "/", and that file is UTF-16 with a header row before the info rows.
            Assert.Empty(F_AnswerMessages(Sub() frm.InFileEditBut.PerformClick(), DialogResult.OK))
            Assert.Equal(g_ExcelFile.Replace("\", "/"), WaitOpened(log))
            Dim lines() As String = File.ReadAllLines(g_ExcelFile, Encoding.Unicode)
            Assert.Equal(Join(g_IndexInfoTitleV322, vbTab), lines(0))
            Assert.Equal(InfoRows.Select(Function(r) r.Replace("|", vbTab)).ToArray(), lines.Skip(1).ToArray())
        Finally
            Environment.SetEnvironmentVariable("STUB_OPEN_LOG", Nothing)
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Tab2Job_Run_ChecksSettings_AsksBeforeReplacingTheOutput_WritesIndexDataAndLog()
        Dim info As String = ""
        Dim frm As frmMain = StartTab2(info)
        Dim tempDir As String = ""
        F_GetTempFolder(g_DefaultTempPath, tempDir)
        Dim logFile As String = tempDir & "ログファイル_2索引データ生成.log"
        Dim progress As New List(Of String)
        ' System.Windows.Forms is imported, so Timer is the Forms timer, whose Tick runs on the UI
        ' thread while message boxes pump messages. Every 20 ms it records the captions of any
        ' open frmProgress.
        Dim tm As New Timer With {.Interval = 20}
        AddHandler tm.Tick, Sub() progress.AddRange(Application.OpenForms.OfType(Of frmProgress)().Select(Function(f) f.Lbl_Caption.Text))
        ' This turns on the info file format check, whose result appears as a ○ line in the log.
        ' It is global, so it is reset in Finally.
        g_MakeIndexErrCheck = True
        Try
            frm.P2_inFileNameText.Text = info
            Dim outFile As String = frm.P2_outFileNameText.Text
            frm.P2_NumAddCheck.Checked = True
            frm.P2_NumText.Text = "上%N／下"
            ' "上%N／下" leaves the second file's template without %N, so the run stops with one
            ' message and writes no output file.
            Dim msgs As List(Of String) = F_AnswerMessages(Sub() frm.RunBut1.PerformClick(), DialogResult.OK)
            Assert.Contains("必ず、ノンブル番号""%N""を設定してください。", Assert.Single(msgs))
            Assert.False(File.Exists(outFile))

            '既にある出力ファイル：「はい」で消して作り直す
            frm.P2_NumText.Text = "上%N／下%N"
            File.WriteAllText(outFile, "前の索引データ")
            tm.Start()
            ' Yes answers the deletion prompt, so two messages appear: the prompt naming outFile,
            ' then the completion text, a blank line and the path.
            msgs = F_AnswerMessages(Sub() frm.RunBut1.PerformClick(), DialogResult.Yes)
            tm.Stop()
            Assert.Equal(2, msgs.Count)
            Assert.Contains(outFile, msgs(0))
            Assert.Equal("処理が終了しました。" & vbCrLf & vbCrLf & outFile, msgs(1))
            Assert.Contains("[２．索引データ生成]　処理中", progress)
            ' The main form is expected to be enabled again once the run ends.
            Assert.True(frm.Enabled)
            Assert.Contains("山" & vbTab & "上3,上4,上5,下9", File.ReadAllLines(outFile))
            Dim logText As String = File.ReadAllText(logFile)
            Assert.Contains("□処理開始", logText)
            Assert.Contains("○索引情報ファイルの書式に問題はありませんでした。", logText)
            Assert.Contains("○索引データ「" & outFile & "」を出力しました。", logText)

            '「いいえ」で何もしない
            File.WriteAllText(outFile, "前の索引データ")
            ' Answering No leaves only the prompt and keeps the old contents.
            Assert.Single(F_AnswerMessages(Sub() frm.RunBut1.PerformClick(), DialogResult.No))
            Assert.Equal("前の索引データ", File.ReadAllText(outFile))
        Finally
            tm.Dispose()
            g_MakeIndexErrCheck = False
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub Tab2Job_Run_WithIndexFileCheck_RowBreakingTheRules_OpensTheReportInsteadOfRunning()
        Dim info As String = ""
        Dim frm As frmMain = StartTab2(info)
        Dim log As String = Path.Combine(WorkDir, "opened.log")
        Dim envPath As String = Environment.GetEnvironmentVariable("PATH")
        'テキストエディタ（notepad.exe の代わり）はテストの出力フォルダにある
        Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & Path.PathSeparator & envPath)
        Environment.SetEnvironmentVariable("STUB_OPEN_LOG", log)
        g_MakeIndexErrCheck = True
        Try
            File.AppendAllText(info, "大|やま||山|x|N|ちめい|2_7|山|14|1|N|N".Replace("|", vbTab) & vbCrLf & "大|やま||山||N|ちめい|1_3|山|15|1|N|N".Replace("|", vbTab) & vbCrLf, Encoding.Default)
            frm.P2_inFileNameText.Text = info

            ' With the check on, the problem is reported in one message. Answering Yes opens the
            ' report in the text editor found first on PATH, and the report's path is read from
            ' the open log.
            Assert.Contains("索引情報ファイルの書式に問題がある可能性があります。", Assert.Single(F_AnswerMessages(Sub() frm.RunBut1.PerformClick(), DialogResult.Yes)))
            Dim report As String = File.ReadAllText(WaitOpened(log))
            Assert.Contains("15行目の「関係」", report)
            '重複した id は、先に使われた行の番号を示す
            Assert.Contains("16行目の「id」=3行目 と重複", report)
            ' No output file is written when the check finds problems.
            Assert.False(File.Exists(frm.P2_outFileNameText.Text))
        Finally
            g_MakeIndexErrCheck = False
            Environment.SetEnvironmentVariable("STUB_OPEN_LOG", Nothing)
            Environment.SetEnvironmentVariable("PATH", envPath)
            F_CloseMain(frm)
        End Try
    End Sub

End Class
