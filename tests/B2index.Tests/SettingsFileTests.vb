Imports System.Collections

''' <summary>
''' frmMain の設定ファイル（.b2i）の規則：保存と読込、設定の比較、リストの設定。
''' </summary>
<Collection("serial")>
Public Class SettingsFileTests

    Friend Shared Function NewDir() As String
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
    Public Sub SavedSettings_ReopenIdentical_AlsoAfterSavingShorterListsOverTheFile()
        Dim d As String = NewDir()
        Dim f As String = Path.Combine(d, "設定.b2i")
        Dim p As IndexDialogPara = FilledPara(d)
        p.B2iName = f
        Dim msg As String = ""
        Assert.True(F_INIFileSave(f, msg, p), msg)
        Dim loaded As New IndexDialogPara
        Assert.True(F_INIFileLoad(f, msg, loaded), msg)
        Assert.True(F_ComparePara(p, loaded, msg), msg)

        '上書き保存（ファイルは残ったまま）で、リストが短くなった
        p.P1_InFileList.RemoveAt(1)
        p.P1_IDFileList.RemoveAt(1)
        p.P3_BackFileList.Clear()
        Assert.True(F_INIFileSave(f, msg, p), msg)
        loaded = New IndexDialogPara
        Assert.True(F_INIFileLoad(f, msg, loaded), msg)
        Assert.True(F_ComparePara(p, loaded, msg), msg)
    End Sub

    <Fact>
    Public Sub ComparePara_SeesListChanges_EvenInACopyThatSharedTheLists()
        Dim saved As IndexDialogPara = FilledPara(NewDir())
        Dim now As IndexDialogPara = saved
        Dim msg As String = ""
        'F_DialogToVariable と同じ手順で、コピーの側のリストを作り直す
        F_SetArrayList(now.P3_BackFileList, "", True)
        For Each s As String In saved.P3_BackFileList
            F_SetArrayList(now.P3_BackFileList, s, False)
        Next
        Assert.True(F_ComparePara(saved, now, msg), msg)

        F_SetArrayList(now.P3_BackFileList, "追加_書戻.txt", False)
        Assert.False(F_ComparePara(saved, now, msg))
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

        Assert.False(F_INIFileLoad(Path.Combine(d, "無い.b2i"), msg, para))
        Assert.Contains("存在しません", msg)

        '壊れた値（タブ位置が数字でない）
        Dim bad As String = Path.Combine(d, "壊れ.b2i")
        File.WriteAllText(bad, "[IndexTab]" & vbCrLf & "TabPosi=abc" & vbCrLf)
        Assert.False(F_INIFileLoad(bad, msg, para))
        Assert.Equal(g_NewNameB2i, para.B2iName)
        Assert.Same(before.P1_InFileList, para.P1_InFileList)
    End Sub

End Class
