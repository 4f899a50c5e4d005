Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' 主画面のファイル一覧の操作（１．索引抽出、３．本文書き戻し）、ファイル名の変更、出力ファイルの指定、
''' 一括実行の印、ヘルプ。画面のボタンを押し、出たダイアログに答える。
''' </summary>
<Collection("serial")>
Public Class ListJobTests

    ''' <summary>
    ''' Cast(Of String) requires every item to be a String. These lists hold only path strings.
    ''' </summary>
    Private Shared Function Items(ByVal List As ListBox) As String()
        Return List.Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>入力の一覧から作った名前（画面で追加したときと同じ）。</summary>
    Private Shared Function Added(ByVal List As ListBox, ByVal AddName As String) As String()
        ' The expected names come from the same F_SetFileNameAdd the form uses. The asserts
        ' therefore check that the rows stay aligned, not the naming rule itself.
        Return Items(List).Select(Function(f) F_SetFileNameAdd(f, AddName)).ToArray()
    End Function

    Private Shared Sub DoubleClickOn(ByVal List As ListBox, ByVal Row As Integer)
        List.SelectedIndex = Row
        ' OnDoubleClick is protected, so it is called through reflection to raise the event as a
        ' real double-click would. The row is selected first because the handlers act on the
        ' selected row.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(List, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' WorkDir is set by F_StartMain, so this must be called after the form is started.
    ''' </summary>
    Private Shared Function NewFiles(ByVal ParamArray Names() As String) As String()
        Return Names.Select(Function(n)
                                Dim f As String = Path.Combine(WorkDir, n)
                                File.WriteAllText(f, "")
                                Return f
                            End Function).ToArray()
    End Function

    ''' <summary>
    ''' タブ１：追加（複数選択）で３つの一覧に入力・_ID・_マーカーの名前が並び、指定済みのファイルは断る。
    ''' 上へ / 下へ は３つの一覧の行を揃えて動かす。チェックボックスが一覧と変更ボタンを使える / 使えなくする。
    ''' 出力ファイルは保存ダイアログで指定する。
    ''' </summary>
    <Fact>
    Public Sub Tab1_AddRefusesListedFiles_MovesRowsInAllThreeLists_ChecksEnable_OutputChosen()
        ' Each test starts its own form in a fresh WorkDir. The Finally disposes the form even
        ' when an assert fails.
        Dim frm As frmMain = F_StartMain()
        Try
            Dim f() As String = NewFiles("a.txt", "b.txt", "c.txt")

            ' Several file names, each in double quotes and separated by a space, answer the
            ' multi-select dialog. The shown list collects dialog titles and message texts in the
            ' order they appear.
            Dim shown As List(Of String) = F_AnswerDialogs(Sub() frm.B2FileAdd0.PerformClick(), """" & f(0) & """ """ & f(1) & """")
            Assert.Equal({"ページ情報付加済みのMC-B2テキストファイルを指定してください"}, shown)
            Assert.Equal({f(0), f(1)}, Items(frm.P1_InFileList))
            ' 同じ選択の中で前にあるファイルは加わり、指定済みのファイルで止まる
            shown = F_AnswerDialogs(Sub() frm.B2FileAdd0.PerformClick(), """" & f(2) & """ """ & f(0) & """")
            Assert.Contains("既に同じファイルが指定されています。", shown(1))
            Assert.Equal(f, Items(frm.P1_InFileList))
            Assert.Equal(Added(frm.P1_InFileList, "_ID"), Items(frm.P1_IDFileList))
            Assert.Equal(Added(frm.P1_InFileList, "_マーカー"), Items(frm.P1_MarkerFileList))

            ' Trace: a, b, c. Moving row 0 down gives b, a, c; moving row 2 up gives b, c, a. The
            ' selection follows the moved row to index 1.
            frm.P1_InFileList.SelectedIndex = 0
            frm.Button_ListDown.PerformClick()
            frm.P1_InFileList.SelectedIndex = 2
            frm.Button_ListUp.PerformClick()
            Assert.Equal({f(1), f(2), f(0)}, Items(frm.P1_InFileList))
            Assert.Equal(1, frm.P1_InFileList.SelectedIndex)
            Assert.Equal(Added(frm.P1_InFileList, "_ID"), Items(frm.P1_IDFileList))
            Assert.Equal(Added(frm.P1_InFileList, "_マーカー"), Items(frm.P1_MarkerFileList))

            ' Or and And evaluate both sides, so both controls in each assert are checked.
            frm.P1_IDUSECheck.Checked = False
            frm.P1_MarkerUSECheck.Checked = True
            Assert.False(frm.P1_IDFileList.Enabled Or frm.B2FileEdit0.Enabled)
            Assert.True(frm.P1_MarkerFileList.Enabled And frm.ProofEdit.Enabled)

            Dim outFile As String = Path.Combine(WorkDir, "出力.txt")
            ' The answer is typed into the save dialog's file name box.
            shown = F_AnswerDialogs(Sub() frm.SaveBut0.PerformClick(), outFile)
            Assert.Equal({"索引抽出の出力ファイルを指定"}, shown)
            Assert.Equal(outFile, frm.P1_outFileNameText.Text)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>
    ''' タブ３：開くと tab 1 の出力と _ID ファイル（と _書戻 の名前）を引き継ぐ。追加・上へ / 下へ・削除は
    ''' ２つの一覧を揃えて変え、ID ファイルのダブルクリックはフルパスを見せる。索引情報ファイルは開くダイアログで指定する。
    ''' </summary>
    <Fact>
    Public Sub Tab3_TakesOverTab1Names_AddMoveDeleteKeepBothListsAligned_InfoFileChosen()
        Dim frm As frmMain = F_StartMain()
        Try
            Dim f() As String = NewFiles("a_ID.txt", "b_ID.txt", "c_ID.txt")
            ' The tab-1 lists are filled directly, before switching tabs, so that opening tab 3
            ' has something to take over.
            frm.P1_IDFileList.Items.AddRange({f(0), f(1)})
            frm.P1_outFileNameText.Text = Path.Combine(WorkDir, "索引情報.txt")

            ' Selecting tab index 2 is what copies the tab-1 names into tab 3.
            frm.SSTab.SelectedIndex = 2
            Assert.Equal(frm.P1_outFileNameText.Text, frm.P3_infoFileNameText.Text)
            Assert.Equal({f(0), f(1)}, Items(frm.P3_IDFileList))
            Assert.Equal(Added(frm.P3_IDFileList, "_書戻"), Items(frm.P3_BackFileList))

            ' a, b plus the selection c, b gives a, b, c. b is refused, with its message in
            ' shown(1).
            Dim shown As List(Of String) = F_AnswerDialogs(Sub() frm.B2FileAdd2.PerformClick(), """" & f(2) & """ """ & f(1) & """")
            Assert.Contains("既に同じファイルが指定されています。", shown(1))
            Assert.Equal(f, Items(frm.P3_IDFileList))

            ' Trace: a, b, c; down gives b, a, c; up gives b, c, a with c selected. Deleting
            ' removes c, leaving b, a.
            frm.P3_IDFileList.SelectedIndex = 0
            frm.Button_P3ListDown.PerformClick()
            frm.P3_IDFileList.SelectedIndex = 2
            frm.Button_P3ListUp.PerformClick()
            Assert.Equal({f(1), f(2), f(0)}, Items(frm.P3_IDFileList))
            frm.B2FileDel2.PerformClick()
            Assert.Equal({f(1), f(0)}, Items(frm.P3_IDFileList))
            Assert.Equal(Added(frm.P3_IDFileList, "_書戻"), Items(frm.P3_BackFileList))

            ' Row 1 is a. The message shows its full path and needs no answer.
            shown = F_AnswerDialogs(Sub() DoubleClickOn(frm.P3_IDFileList, 1))
            Assert.Equal({f(0)}, shown)

            ' The file is created first so that it exists when chosen in the open dialog.
            Dim info As String = NewFiles("索引情報2.txt")(0)
            shown = F_AnswerDialogs(Sub() frm.ReplaceBut.PerformClick(), info)
            Assert.Equal({"書き戻す索引データファイルを指定"}, shown)
            Assert.Equal(info, frm.P3_infoFileNameText.Text)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>
    ''' ID属性付加ファイル・校正用ファイル・書戻しファイルの名前の変更：ボタンでもダブルクリックでも InputBox に
    ''' 今の名前が出て、答えた名前に変わる。同じ一覧の他の行と同じ名前は断る。
    ''' </summary>
    <Fact>
    Public Sub Renames_ByButtonOrDoubleClick_RefuseANameAlreadyListed()
        Dim frm As frmMain = F_StartMain()
        Try
            ' Checking this enables the marker list and ProofEdit, so their rename can be tried.
            frm.P1_MarkerUSECheck.Checked = True
            ' タブ３から（タブ１の一覧があると、タブ３を開いたときに引き継がれる）
            For Each job As Tuple(Of ListBox, Button, Integer) In {Tuple.Create(frm.P3_BackFileList, frm.B2FileEdit2, 2),
                    Tuple.Create(frm.P1_IDFileList, frm.B2FileEdit0, 0), Tuple.Create(frm.P1_MarkerFileList, frm.ProofEdit, 0)}
                Dim list As ListBox = job.Item1
                frm.SSTab.SelectedIndex = job.Item3
                list.Items.AddRange({Path.Combine(WorkDir, "a.txt"), Path.Combine(WorkDir, "b.txt")})
                Dim newName As String = Path.Combine(WorkDir, "新しい名前.txt")

                list.SelectedIndex = 0
                ' The InputBox shows the current name of the selected row, which becomes shown(0).
                Dim shown As List(Of String) = F_AnswerDialogs(Sub() job.Item2.PerformClick(), newName)
                Assert.Equal({Path.Combine(WorkDir, "a.txt")}, shown)
                Assert.Equal({newName, Path.Combine(WorkDir, "b.txt")}, Items(list))

                ' Row 0 already has newName, so renaming row 1 to it is refused and the row is
                ' unchanged. The next double-click then renames it to c.txt.
                shown = F_AnswerDialogs(Sub() DoubleClickOn(list, 1), newName)
                Assert.Contains("同じファイル名が存在するため", shown(1))
                shown = F_AnswerDialogs(Sub() DoubleClickOn(list, 1), Path.Combine(WorkDir, "c.txt"))
                Assert.Equal({newName, Path.Combine(WorkDir, "c.txt")}, Items(list))
            Next
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>一括実行の印はメニューで付け外しする。印が一つも無い一括実行はメッセージを出してログに残す。</summary>
    <Fact>
    Public Sub Batch_MarksToggle_NoneMarkedGivesItsMessage()
        Dim frm As frmMain = F_StartMain()
        Try
            ' Two clicks toggle the mark on and off again, leaving no marks for the batch run
            ' below.
            frm.mtab2.PerformClick()
            Assert.True(frm.mtab2.Checked)
            frm.mtab2.PerformClick()
            Assert.False(frm.mtab1.Checked Or frm.mtab2.Checked Or frm.mtab3.Checked)

            Dim shown As List(Of String) = F_AnswerDialogs(Sub() frm.mbatrun.PerformClick())
            Assert.Equal({"処理を行う項目にチェックを入れてください。"}, shown)
            Dim temp As String = ""
            ' The log file name is appended directly to the temp folder path that F_GetTempFolder
            ' returns.
            F_GetTempFolder(g_DefaultTempPath, temp)
            Assert.Contains("▲処理を行う項目にチェックがありません。", File.ReadAllText(temp & "ログファイル_一括実行.log"))
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>ヘルプはプログラムの横の利用の手引き（PDF）を、関連付けられたプログラム（代わりの opener.sh）で開く。</summary>
    <Fact>
    Public Sub Help_OpensTheShippedUsersGuide()
        Dim frm As frmMain = F_StartMain()
        ' STUB_OPEN_LOG names the file that receives the path of the opened document.
        Dim log As String = Path.Combine(WorkDir, "opened.log")
        ' g_HelpFile is restored in the Finally so that later tests see the original value.
        Dim saveHelp As String = g_HelpFile
        ' テストの起動フォルダ（StartupPath）はテストホストのものなので、B2index.exe のフォルダにする
        Dim exeDir As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
        g_HelpFile = exeDir & "\B2-IndexUsersGuide.pdf"
        Environment.SetEnvironmentVariable("STUB_OPEN_LOG", log)
        Try
            frm.mhelps.PerformClick()
            ' The document is opened asynchronously. The loop polls up to 100 times at 100 ms
            ' (about 10 s); if the log never appears, ReadAllLines throws and the test fails.
            For i As Integer = 1 To 100
                If File.Exists(log) Then Exit For
                System.Threading.Thread.Sleep(100)
            Next
            ' Exactly one line is expected, the full path of the PDF.
            Assert.Equal({Path.Combine(exeDir, "B2-IndexUsersGuide.pdf")}, File.ReadAllLines(log))
        Finally
            Environment.SetEnvironmentVariable("STUB_OPEN_LOG", Nothing)
            g_HelpFile = saveHelp
            F_CloseMain(frm)
        End Try
    End Sub

End Class
