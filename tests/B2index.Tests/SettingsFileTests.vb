Imports System.Collections
Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' frmMain の設定ファイル（.b2i）：新規、開く、保存、名前を付けて保存、最近使ったファイル、コマンドライン、終了。
''' 規則：保存と読込、設定の比較、リストの設定。
''' </summary>
<Collection("serial")>
Public Class SettingsFileTests

    Friend Shared Function NewDir() As String
        ' Each call gives a fresh folder named with a GUID; OtherVersionTests uses the same
        ' folders, and they are not deleted.
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_test_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    '３タブの全項目（複数の入力ファイル、ID・校正用・書戻しのファイル名、タブ２の全チェックと文字、一括処理）
    Friend Shared Function FilledPara(ByVal d As String) As IndexDialogPara
        Dim p As New IndexDialogPara
        p.TabPosi = 2
        p.BatchTab1 = True
        p.BatchTab3 = True
        ' The second name contains spaces, so saving and loading must keep such names whole.
        p.P1_InFileList = New ArrayList From {Path.Combine(d, "第1章.txt"), Path.Combine(d, "第 2 章.txt")}
        p.P1_IDUSECheck = False
        p.P1_IDFileList = New ArrayList From {Path.Combine(d, "第1章_ID.txt"), Path.Combine(d, "第 2 章_ID.txt")}
        p.P1_MarkerUSECheck = True
        p.P1_MarkerFileList = New ArrayList From {Path.Combine(d, "第1章_マーカー.txt"), Path.Combine(d, "第 2 章_マーカー.txt")}
        p.P1_outFileNameText = Path.Combine(d, "索引情報.txt")
        p.P1_outFileOpenCheck = True
        p.P2_BunruiComb = "分類"
        p.P2_inFileNameText = Path.Combine(d, "索引情報.txt")
        p.P2_SortKeyComb = g_SortName(1)
        p.P2_SameCheck = True
        p.P2_SameMarkText = "〃"
        p.P2_SameRangeStartText = "1"
        p.P2_SameRangeEndText = "3"
        p.P2_NumAddCheck = True
        p.P2_SPLITText = "／"
        p.P2_NumText = "%N頁／%N-%D"
        p.P2_DarcyAddCheck = True
        p.P2_KugiriText = ", "
        p.P2_DarcyCheck = True
        p.P2_DarcyText = "～"
        p.P2_NumbleUseCheck = True
        p.P2_outFileNameText = Path.Combine(d, "索引情報_分類.txt")
        p.P2_outFileOpenCheck = True
        p.P3_IDFileList = New ArrayList From {Path.Combine(d, "第1章_ID.txt"), Path.Combine(d, "第 2 章_ID.txt")}
        p.P3_infoFileNameText = Path.Combine(d, "索引情報_編集.txt")
        p.P3_PageTagLeaveCheck = True
        p.P3_BackFileList = New ArrayList From {Path.Combine(d, "第1章_ID_書戻.txt"), Path.Combine(d, "第 2 章_ID_書戻.txt")}
        Return p
    End Function

    <Fact>
    Public Sub ComparePara_SeesListChanges_EvenInACopyThatSharedTheLists()
        Dim saved As IndexDialogPara = FilledPara(NewDir())
        ' This test relies on assignment copying the fields while both copies point to the same
        ' ArrayLists. Calling F_SetArrayList with True gives now its own list, which is why saved
        ' still has 2 entries after the addition.
        Dim now As IndexDialogPara = saved
        Dim msg As String = ""
        'F_DialogToVariable と同じ手順で、コピーの側のリストを作り直す
        F_SetArrayList(now.P3_BackFileList, "", True)
        For Each s As String In saved.P3_BackFileList
            F_SetArrayList(now.P3_BackFileList, s, False)
        Next
        ' A list rebuilt with the same entries in the same order compares as equal.
        Assert.True(F_ComparePara(saved, now, msg), msg)

        F_SetArrayList(now.P3_BackFileList, "追加_書戻.txt", False)
        Assert.False(F_ComparePara(saved, now, msg))
        ' The message names the tab and the list that differ.
        Assert.Contains("3.本文書き戻し(出力ファイル)", msg)
        Assert.Equal(2, saved.P3_BackFileList.Count)

        '同じファイルでも順番が違えば変更
        now = saved
        F_SetArrayList(now.P1_InFileList, "", True)
        F_SetArrayList(now.P1_InFileList, saved.P1_InFileList(1), False)
        F_SetArrayList(now.P1_InFileList, saved.P1_InFileList(0), False)
        Assert.False(F_ComparePara(saved, now, msg))
        Assert.Contains("1.索引抽出(入力ファイル)", msg)
    End Sub

    <Fact>
    Public Sub FailedLoad_LeavesTheDialogSettingsAsTheyWere()
        Dim d As String = NewDir()
        Dim before As IndexDialogPara = FilledPara(d)
        before.B2iName = g_NewNameB2i
        Dim para As IndexDialogPara = before
        Dim msg As String = ""

        ' A file that does not exist fails the load with a message containing 存在しません.
        Assert.False(F_INIFileLoad(Path.Combine(d, "無い.b2i"), msg, para))
        Assert.Contains("存在しません", msg)

        '壊れた値（タブ位置が数字でない）
        Dim bad As String = Path.Combine(d, "壊れ.b2i")
        ' TabPosi is not a number, so the load must fail.
        File.WriteAllText(bad, "[IndexTab]" & vbCrLf & "TabPosi=abc" & vbCrLf)
        Assert.False(F_INIFileLoad(bad, msg, para))
        ' After the failed load, para is unchanged: it keeps the B2iName and the very same
        ' ArrayList object (Assert.Same compares references), so no field was taken from the
        ' partly read file.
        Assert.Equal(g_NewNameB2i, para.B2iName)
        Assert.Same(before.P1_InFileList, para.P1_InFileList)
    End Sub

    ''' <summary>
    ''' Act の間に開いたファイル選択ダイアログ（Mono では CommonDialog+DialogForm）のファイル名欄に FileName を入れて
    ''' 開く／保存ボタンを押す。メッセージボックスには Answer で答え、その本文を返す。
    ''' </summary>
    Private Shared Function F_AnswerFileDialog(ByVal Act As Action, ByVal FileName As String, ByVal Answer As DialogResult) As List(Of String)
        ' texts collects the body of each message box in the order the boxes appear.
        Dim texts As New List(Of String)
        F_RunWithDialogs(Act,
            Sub(f)
                If F_IsMessageBox(f) Then
                    texts.Add(F_MessageText(f))
                    f.DialogResult = Answer
                    f.Close()
                Else
                    ' Any form that is not a message box is treated as the file dialog, and its
                    ' first ComboBox with style DropDown is taken as the file-name field; First
                    ' throws if there is no such box.
                    f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                    '押した後のメッセージ（上書き確認など）にも答えられるよう、Tick を抜けてから押す
                    f.BeginInvoke(New Action(AddressOf CType(f.AcceptButton, Button).PerformClick))
                End If
            End Sub)
        Return texts
    End Function

    '画面の今の設定と保存済みの設定が Expected（設定ファイル名は FileName）と同じ
    Private Shared Sub F_AssertDialog(ByVal frm As frmMain, ByVal Expected As IndexDialogPara, ByVal FileName As String)
        Dim now As New IndexDialogPara
        Dim msg As String = ""
        Expected.B2iName = FileName
        ' Both the values on screen, read through F_DialogToVariable, and the saved state in
        ' g_DialogPara must match, and the title must show only the file name.
        Assert.True(frm.F_DialogToVariable(FileName, now, msg), msg)
        Assert.True(F_ComparePara(Expected, now, msg), msg)
        Assert.True(F_ComparePara(Expected, g_DialogPara, msg), "保存済みの設定: " & msg)
        Assert.Equal("B2-index - [" & Path.GetFileName(FileName) & "]", frm.Text)
    End Sub

    <Fact>
    Public Sub SaveAsThenOpen_ReopensAllThreeTabs_TitleAndRecentListFollow()
        Dim frm As frmMain = F_StartMain()
        Try
            Dim p As IndexDialogPara = FilledPara(WorkDir)
            p.B2iName = g_NewNameB2i
            ' The filled settings are put on all three tabs before Save As, so the file holds
            ' values that differ from the defaults.
            frm.F_VariableToDialog(p, "")
            Dim f As String = Path.Combine(WorkDir, "設定 1.b2i")
            ' An empty result means that saving to a new file showed no message box.
            Assert.Empty(F_AnswerFileDialog(Sub() frm.msaveas.PerformClick(), f, DialogResult.Cancel))
            Assert.Equal("B2-index - [設定 1.b2i]", frm.Text)
            ' The recent list holds exactly f. Its menu entry shows "&1 " before the file name,
            ' where & marks 1 as the access key, and its tooltip holds the full path.
            Assert.Equal(New String() {f}, g_MenuUsedFileList.ToArray())
            Assert.Equal(f, frm.MenuUsedFile1.ToolTipText)
            Assert.Equal("&1 設定 1.b2i", frm.MenuUsedFile1.Text)

            '保存済みなので新規は何も聞かない
            Assert.Empty(F_AnswerMessages(Sub() frm.Button_New.PerformClick(), DialogResult.Cancel))
            Assert.Equal("B2-index - [新規.bi4]", frm.Text)
            Assert.Equal(0, frm.P1_InFileList.Items.Count)

            Assert.Empty(F_AnswerFileDialog(Sub() frm.Button_Open.PerformClick(), f, DialogResult.Cancel))
            F_AssertDialog(frm, p, f)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    '再起動：前回の終了処理が My.Settings に残した最近使ったファイル（新しい順）と、コマンドラインの設定ファイルを読む
    <Fact>
    Public Sub Restart_OpensTheCommandLineFileAndTheRecentFiles_AMissingOneLeavesTheList()
        Dim d As String = NewDir()
        Dim f As String = Path.Combine(d, "設定.b2i")
        Dim missing As String = Path.Combine(d, "消えた.b2i")
        Dim p As IndexDialogPara = FilledPara(d)
        ' The file is saved before the start. Recent slot 1 names a file that does not exist, and
        ' slot 2 names f.
        Assert.True(F_INIFileSave(f, "", p))
        Global.B2index.My.MySettings.Default.MenuUsedFile1 = missing
        Global.B2index.My.MySettings.Default.MenuUsedFile2 = f
        ' f is passed as the command-line file, so the form starts with its settings loaded.
        Dim frm As frmMain = F_StartMain(f)
        Try
            F_AssertDialog(frm, p, f)
            ' At start-up the missing file stays in the list; its existence is not checked until
            ' the entry is clicked.
            Assert.Equal(missing, frm.MenuUsedFile1.ToolTipText)
            Assert.Equal(f, frm.MenuUsedFile2.ToolTipText)

            '上書き保存（リストを短くした）で一覧の先頭へ
            frm.P1_InFileList.Items.RemoveAt(1)
            frm.P3_BackFileList.Items.Clear()
            p.P1_InFileList.RemoveAt(1)
            p.P3_BackFileList.Clear()
            Assert.Empty(F_AnswerMessages(Sub() frm.Button_Save.PerformClick(), DialogResult.Cancel))
            ' Saving moves f to the front, and the missing file moves to second place, so the
            ' newest file comes first without a duplicate.
            Assert.Equal(New String() {f, missing}, g_MenuUsedFileList.ToArray())
            Assert.Empty(F_AnswerMessages(Sub() frm.Button_New.PerformClick(), DialogResult.Cancel))
            Assert.Empty(F_AnswerMessages(Sub() frm.MenuUsedFile1.PerformClick(), DialogResult.Cancel))
            F_AssertDialog(frm, p, f)

            ' Clicking the missing entry shows one message, removes the entry from the list, hides
            ' slot 2 and leaves the settings from f on screen.
            Dim msgs As List(Of String) = F_AnswerMessages(Sub() frm.MenuUsedFile2.PerformClick(), DialogResult.OK)
            Assert.Contains("消えた.b2i が見つかりません。", Assert.Single(msgs))
            Assert.Equal(New String() {f}, g_MenuUsedFileList.ToArray())
            Assert.False(frm.MenuUsedFile2.Available)
            F_AssertDialog(frm, p, f)
        Finally
            Global.B2index.My.MySettings.Default.MenuUsedFile1 = ""
            Global.B2index.My.MySettings.Default.MenuUsedFile2 = ""
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub NewAndExit_AfterAChange_AskToSave_CancelKeepsAll_YesSaves()
        Dim frm As frmMain = F_StartMain()
        Try
            frm.P1_InFileList.Items.Add(Path.Combine(WorkDir, "a.txt"))
            frm.P2_SameCheck.Checked = True
            Dim changed As New IndexDialogPara
            ' changed is a snapshot of the edited screen, taken before any prompt appears.
            frm.F_DialogToVariable(g_NewNameB2i, changed, "")

            Dim msgs As List(Of String) = F_AnswerMessages(Sub() frm.mnew.PerformClick(), DialogResult.Cancel)
            Assert.Contains("保存されていない設定内容があります。", Assert.Single(msgs))
            Dim now As New IndexDialogPara
            frm.F_DialogToVariable(g_NewNameB2i, now, "")
            ' Cancel on the save prompt shows one message and leaves the screen as it was.
            Assert.True(F_ComparePara(changed, now, ""))

            '終了（フォームの Closing）：キャンセルなら End の前に戻る
            Dim e As New CancelEventArgs
            ' frmMain_Closing is not public, so it is called through reflection with a
            ' CancelEventArgs, which runs the closing check without closing the form; GetMethod
            ' returns Nothing if no method has that name.
            Dim closing As MethodInfo = GetType(frmMain).GetMethod("frmMain_Closing", BindingFlags.Instance Or BindingFlags.NonPublic)
            msgs = F_AnswerMessages(Sub() closing.Invoke(frm, New Object() {frm, e}), DialogResult.Cancel)
            Assert.Contains("保存されていない設定内容があります。", Assert.Single(msgs))
            Assert.True(e.Cancel)
            frm.F_DialogToVariable(g_NewNameB2i, now, "")
            Assert.True(F_ComparePara(changed, now, ""))

            'はい：新しいファイルなので名前を付けて保存してから新規
            Dim f As String = Path.Combine(WorkDir, "変更.b2i")
            ' Yes saves first. Because the file is new, the Save As dialog opens and is filled
            ' with f, and the save prompt is the only message shown.
            Assert.Single(F_AnswerFileDialog(Sub() frm.mnew.PerformClick(), f, DialogResult.Yes))
            Assert.Equal(0, frm.P1_InFileList.Items.Count)
            Assert.Equal(New String() {f}, g_MenuUsedFileList.ToArray())
            Dim saved As New IndexDialogPara
            ' Reading f back gives the edited settings, with B2iName set to f.
            Assert.True(F_INIFileLoad(f, "", saved))
            changed.B2iName = f
            Assert.True(F_ComparePara(changed, saved, ""))
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

End Class
