Imports System.Text
Imports System.Linq

''' <summary>
''' タブ２「索引データ生成」（Run2_Compile + Run3_Compile）、索引情報ファイルのチェック、Excel編集用ファイル。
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

    Private Shared Function NewDirWithInfo() As String
        g_MYBasePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        g_gblnCancelFlag = False
        Call F_LoadTable()
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_tab2_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, "info.txt"), Join(InfoRows, vbCrLf).Replace("|", vbTab) & vbCrLf, Encoding.Default)
        Return d
    End Function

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
        Return Join(Lines.Where(Function(l) Not l.StartsWith("■") AndAlso Not l.StartsWith("□")).Select(Function(l) l.Split(CChar(vbTab))(0)).ToArray(), " ")
    End Function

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
        Dim p As IndexDialogPara = NewPara(d, Mode, g_SortName(SortNo))

        Assert.Equal(Expected, Headwords(RunTab2(p)))
    End Sub

    <Fact>
    Public Sub Tab2_JoinsNombres_MakesRanges_AddsTextPerFile_AndMarksDitto()
        Dim d As String = NewDirWithInfo()
        Dim p As IndexDialogPara = NewPara(d, "索引ID", g_SortName(0))
        Dim lines() As String

        '索引ID命令・頭文字命令・項目命令（索引ID書式テーブル）、ノンブルは区切り文字でつなぐ
        Assert.Equal(New String() {"■大", "□あ", "一" & vbTab & "4", "□か", "川" & vbTab & "7", "河" & vbTab & "13",
                                   "□た", "東京" & vbTab & "6", "〔東京〕都" & vbTab & "9",
                                   "□や", "山" & vbTab & "3,4,5,9", "山地" & vbTab & "11", "山脈" & vbTab & "12",
                                   "■中", "□か", "木" & vbTab & "3,10"}, RunTab2(p))

        '連続するノンブルは範囲
        p.P2_DarcyCheck = True
        Assert.Contains("山" & vbTab & "3-5,9", RunTab2(p))

        'ファイルごとの付加文字列（%N ノンブル、%D 段番号）
        p.P2_DarcyCheck = False
        p.P2_NumAddCheck = True
        p.P2_NumText = "上%N-%D／下%N-%D"
        lines = RunTab2(p)
        Assert.Contains("山" & vbTab & "上3-1,上4-1,上5-1,下9-2", lines)
        Assert.Contains("木" & vbTab & "上3-2,下10-1", lines)

        '同上：範囲の文字で囲んだ部分が直前の見出しと同じなら同上マーク、違えば見出しの行を足す
        p.P2_NumAddCheck = False
        p.P2_SameCheck = True
        lines = RunTab2(p)
        Assert.Contains("東京" & vbTab & "6", lines)
        Assert.Contains("―都" & vbTab & "9", lines)
        p.P2_SortKeyComb = g_SortName(3)
        lines = RunTab2(p)
        Assert.Equal("―都" & vbTab & "9", lines(Array.IndexOf(lines, "東京") + 1))

        '中止ボタン
        g_gblnCancelFlag = True
        Dim msg As String = ""
        Dim prog As New frmProgress
        Assert.False(Run2_Compile(p, msg, prog, "", Path.GetTempPath(), 0))
        prog.Dispose()
        g_gblnCancelFlag = False
    End Sub

    <Fact>
    Public Sub CheckSakuinFile_RowBreakingTheRules_GivesReport()
        Dim d As String = NewDirWithInfo()
        Dim info As String = Path.Combine(d, "info.txt")
        Dim report As String = Path.Combine(d, "check.txt")
        Dim prog As New frmProgress
        Try
            Assert.True(F_CheckSakuinFile(info, report, prog))

            File.AppendAllText(info, "大|やま||山|x|N|ちめい|2_7|山|14|1|N|N".Replace("|", vbTab) & vbCrLf, Encoding.Default)
            Assert.False(F_CheckSakuinFile(info, report, prog))
            Assert.Contains("15行目の「関係」", File.ReadAllText(report))
        Finally
            prog.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ImportFileEdit_WritesTabTextWithTitleForExcel()
        Dim d As String = NewDirWithInfo()
        g_IMFileName = Path.Combine(d, "B2indexTemp", "B2indexIM.txt")
        g_ExcelFile = Path.Combine(d, "B2indexTemp", "B2indexExcel.xls")

        Assert.True(F_ImportFileEdit(Path.Combine(d, "info.txt")))
        Dim lines() As String = File.ReadAllLines(g_ExcelFile, Encoding.Unicode)
        Assert.Equal(Join(g_IndexInfoTitleV322, vbTab), lines(0))
        Assert.Equal(InfoRows.Select(Function(r) r.Replace("|", vbTab)).ToArray(), lines.Skip(1).ToArray())
    End Sub

End Class
