Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' ３．本文書き戻し（Run4_Compile）と、１→２→３の一括実行。
''' </summary>
<Collection("serial")>
Public Class Tab3Tests

    ''' <summary>索引抽出の結果（_ID ファイルと索引情報ファイル）を tab 3 の設定にする。</summary>
    Private Shared Function Extracted(ByVal d As String) As IndexDialogPara
        ' Clears the shared cancel flag so a cancel left by another test cannot stop extraction,
        ' then runs tab 1 and turns its _ID files and info file into the tab 3 inputs.
        Dim p As IndexDialogPara = Tab1Tests.NewPara(d, True, False)
        Dim msg As String = ""
        g_gblnCancelFlag = False
        Assert.True(Tab1Tests.Run1(p, d, msg, 1), msg)
        ' The ArrayList constructor copies the items, so later changes to the tab 3 list do not
        ' touch the tab 1 list.
        p.P3_IDFileList = New ArrayList(p.P1_IDFileList)
        p.P3_BackFileList = New ArrayList
        For Each f As String In p.P1_IDFileList
            ' Each write-back target is the _ID file name with "_書戻" added by F_SetFileNameAdd,
            ' giving one target per _ID file in the same order.
            p.P3_BackFileList.Add(F_SetFileNameAdd(f, "_書戻"))
        Next
        p.P3_infoFileNameText = p.P1_outFileNameText
        Return p
    End Function

    Private Shared Function Run4(ByRef p As IndexDialogPara, ByVal d As String, ByRef msg As String) As Boolean
        Using prog As New frmProgress
            ' The progress form is disposed when the Using block ends, the log goes to run4.log in
            ' the work folder, and the folder is passed with a trailing separator.
            Return Run4_Compile(p, msg, prog, Path.Combine(d, "run4.log"), d & Path.DirectorySeparatorChar, 1)
        End Using
    End Function

    <Fact>
    Public Sub Run4_WritesTheEditedValuesBack_DropsDeletedTags_KeepsPageTagsOnlyWhenAsked()
        Dim d As String = Tab1Tests.NewDir()
        Dim p As IndexDialogPara = Extracted(d)
        ' 索引情報ファイルを編集：1_1 のよみ・印刷、2_1 の関係、1_2 は索引削除 Y
        Dim rows() As String = File.ReadAllLines(p.P3_infoFileNameText, Encoding.Default)
        ' The key is column 7 of each row, and the value holds pairs of column index and new text.
        ' For example, "1_1" sets column 1 to おうとう and column 3 to 桜桃. Every row's key must be
        ' present, or the dictionary lookup throws.
        Dim edits As New Dictionary(Of String, String()) From {
            {"1_1", {"1", "おうとう", "3", "桜桃"}}, {"1_2", {"11", "Y"}}, {"2_1", {"4", "3"}}}
        For r As Integer = 0 To rows.Length - 1
            Dim cols() As String = rows(r).Split(ChrW(9))
            Dim e As String() = edits(cols(7))
            For k As Integer = 0 To e.Length - 1 Step 2
                cols(CInt(e(k))) = e(k + 1)
            Next
            rows(r) = String.Join(ChrW(9), cols)
        Next
        ' Written with the same Encoding.Default used to read, so unedited text keeps its bytes.
        File.WriteAllLines(p.P3_infoFileNameText, rows, Encoding.Default)
        Dim msg As String = ""
        ' 属性の無いページ情報タグ（索引抽出はそのまま _ID に残す）も外れ、書き戻しは止まらずに終わる
        File.AppendAllText(p.P3_IDFileList(1), "<C POSI>おわり" & vbCrLf, Encoding.Unicode)

        ' With page tags not kept, the bare "<C POSI>" line appended above must be stripped from
        ' the second file as well.
        p.P3_PageTagLeaveCheck = False
        ' Running on a task and waiting 60 seconds turns a hang into a failed assertion instead of
        ' a stuck test run; the lambda shares p and msg with this method.
        Dim run As Task(Of Boolean) = Task.Run(Function() Run4(p, d, msg))
        Assert.True(run.Wait(TimeSpan.FromSeconds(60)), "書き戻しが終わらない")
        Assert.True(run.Result, msg)

        Dim backA As String = File.ReadAllText(p.P3_BackFileList(0))
        Assert.Contains("<C 索引=""大"" よみ=""おうとう"" 印刷=""桜桃"">桜<C /索引>は春に咲く。", backA)
        Assert.Contains("梅は早春に咲く。", backA)
        Assert.DoesNotContain("<C POSI", backA)
        Assert.DoesNotContain(" id=", backA)
        ' Splitting on the closing tag gives one more part than there are tags. One closing tag
        ' gives two parts, so 2 - 1 = 1 shows the tag marked Y for deletion (1_2) was dropped.
        Assert.Equal(1, backA.Split({"<C /索引>"}, StringSplitOptions.None).Length - 1)
        Dim backB As String = File.ReadAllText(p.P3_BackFileList(1))
        ' The relation column edited to 3 for 2_1 shows up as the unquoted attribute 関係=3.
        Assert.Contains("<C 索引=""大"" よみ=""はな"" キー=""花"" 関係=3 分類=""植物"" m=Y>花<C /索引>", backB)
        Assert.DoesNotContain("<C POSI", backB)

        ' ページ情報を残す
        p.P3_BackFileList = New ArrayList From {Path.Combine(d, "a_keep.txt"), Path.Combine(d, "b_keep.txt")}
        ' Writes to new target files so the first results stay untouched; with the flag set, the
        ' attributed page tag survives next to the edited reading.
        p.P3_PageTagLeaveCheck = True
        Assert.True(Run4(p, d, msg), msg)
        Dim keepA As String = File.ReadAllText(p.P3_BackFileList(0))
        Assert.Contains("<C POSI s=本文 p=13,13 b=2>梅は早春に咲く。", keepA)
        Assert.Contains("よみ=""おうとう""", keepA)
    End Sub

    <Fact>
    Public Sub Run4_MissingIDFile_FailsWithItsMessage()
        Dim d As String = Tab1Tests.NewDir()
        Dim p As IndexDialogPara = Extracted(d)
        ' Removing only the second _ID file must fail the whole run. The message names that file,
        ' and no target is written even for the first, intact file.
        File.Delete(p.P3_IDFileList(1))
        Dim msg As String = ""

        Assert.False(Run4(p, d, msg))
        Assert.Contains(p.P3_IDFileList(1), msg)
        Assert.False(File.Exists(p.P3_BackFileList(0)))
        Assert.Contains("▲", File.ReadAllText(Path.Combine(d, "run4.log")))
    End Sub

    ''' <summary>
    ''' 実行ボタン（RunBut2）：書戻しファイルができ、終わりのメッセージに並び、
    ''' ログ「ログファイル_3本文書き戻し.log」が実行を残す。
    ''' </summary>
    <Fact>
    Public Sub RunBut2_WritesBack_ReportsTheFiles_AndLogs()
        Dim frm As frmMain = F_StartMain()
        Try
            Dim p As IndexDialogPara = Extracted(WorkDir)
            ' Index 2 selects the third tab before its controls are filled.
            frm.SSTab.SelectedIndex = 2
            frm.P3_infoFileNameText.Text = p.P3_infoFileNameText
            For i As Integer = 0 To 1
                frm.P3_IDFileList.Items.Add(p.P3_IDFileList(i))
                frm.P3_BackFileList.Items.Add(p.P3_BackFileList(i))
            Next

            ' The last message returned is the end-of-run message, which must list every target
            ' file.
            Dim messages As List(Of String) = F_AnswerMessages(Sub() frm.RunBut2.PerformClick(), System.Windows.Forms.DialogResult.OK)

            Assert.Contains("処理が終了しました。", messages(messages.Count - 1))
            For i As Integer = 0 To 1
                Assert.True(F_ExistFile(p.P3_BackFileList(i), True))
                Assert.Contains(p.P3_BackFileList(i), messages(messages.Count - 1))
            Next
            Dim temp As String = ""
            F_GetTempFolder(g_DefaultTempPath, temp)
            Assert.Contains("本文書き戻し処理" & vbTab & "□処理終了", File.ReadAllText(temp & "ログファイル_3本文書き戻し.log"))
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    ''' <summary>
    ''' 一括実行（mbatrun）：３タブとも印を付けると、tab 1 の入力だけから３タブの出力が全てでき、
    ''' 作られたファイルが終わりのメッセージに並ぶ。
    ''' </summary>
    <Fact>
    Public Sub Batch_AllThreeTabs_MakeEveryOutputFromTheTab1InputsAlone()
        Dim frm As frmMain = F_StartMain()
        Try
            ' The flags differ from Extracted's, and marker files are also filled here because the
            ' batch run needs them.
            Dim p As IndexDialogPara = Tab1Tests.NewPara(WorkDir, True, True)
            For i As Integer = 0 To 1
                frm.P1_InFileList.Items.Add(p.P1_InFileList(i))
                frm.P1_IDFileList.Items.Add(p.P1_IDFileList(i))
                frm.P1_MarkerFileList.Items.Add(p.P1_MarkerFileList(i))
            Next
            frm.P1_IDUSECheck.Checked = True
            frm.P1_MarkerUSECheck.Checked = True
            frm.P1_outFileNameText.Text = p.P1_outFileNameText
            ' タブを開くと tab 1 の名前が引き継がれる
            frm.SSTab.SelectedIndex = 1
            ' Tab 2 is opened before tab 3 so each picks up names in turn.
            frm.SSTab.SelectedIndex = 2
            frm.mtab1.Checked = True
            frm.mtab2.Checked = True
            frm.mtab3.Checked = True

            Dim messages As List(Of String) = F_AnswerMessages(Sub() frm.mbatrun_Click(frm, EventArgs.Empty), System.Windows.Forms.DialogResult.OK)

            ' Eight files in total: the tab 1 and tab 2 outputs, plus two each of _ID, marker and
            ' write-back files.
            Dim made As New List(Of String) From {p.P1_outFileNameText, frm.P2_outFileNameText.Text}
            For Each list As System.Windows.Forms.ListBox In {frm.P1_IDFileList, frm.P1_MarkerFileList, frm.P3_BackFileList}
                For Each f As String In list.Items
                    made.Add(f)
                Next
            Next
            Assert.Equal(8, made.Count)
            Assert.Contains("以下のファイルが作成されました。", messages(messages.Count - 1))
            For Each f As String In made
                Assert.True(F_ExistFile(f, True), f)
                Assert.Contains(f, messages(messages.Count - 1))
            Next
            ' 編集なしの書戻しは元の索引タグ（id なし）
            Assert.Contains("<C 索引=""中"" よみ=""うめ"" 関係=1 ノンブル=Y>早春<C /索引>", File.ReadAllText(frm.P3_BackFileList.Items(0)))
        Finally
            ' Closing in Finally releases the form even when an assertion fails, so later tests in
            ' the serial collection start clean.
            F_CloseMain(frm)
        End Try
    End Sub

End Class
