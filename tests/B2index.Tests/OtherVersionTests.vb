Imports System.Collections

''' <summary>
''' 別バージョンの設定ファイル読込・保存（mdlLoadSave）：v3.22 の .b2i の取込みと、各セクションの保存・読込の対応。
''' </summary>
<Collection("serial")>
Public Class OtherVersionTests

    <Fact>
    Public Sub Settings322_OpenedByTheOtherVersion_MapIntoB2iPARAData()
        Dim d As String = SettingsFileTests.NewDir()
        Dim f As String = Path.Combine(d, "設定.b2i")
        Dim p As IndexDialogPara = SettingsFileTests.FilledPara(d)
        Dim msg As String = ""
        Assert.True(F_INIFileSave(f, msg, p), msg)

        ' As both tests use it, a first argument of 0 loads the file at f, and 1 saves to it.
        Assert.True(F_LoadSaveB2iPara(0, f, msg), msg)
        Assert.Equal("3.22", g_Bi4SaveVersion)
        Assert.Equal(2, g_B2iPARAData.Para_Main_Input.InFileList.Count)
        ' Index 1 is checked so that the second entry, whose name contains spaces, is shown to
        ' keep both its text and its position.
        Assert.Equal(p.P1_InFileList(1), g_B2iPARAData.Para_Main_Input.InFileList(1).FileName)
        Assert.Equal(p.P1_outFileNameText, g_B2iPARAData.Para_Main_Input.SakuOutFileName)
        Assert.Equal(p.P1_MarkerFileList(1), g_B2iPARAData.Para_Main_Marker.MarkerFileList(1).FileName)
        Assert.Equal(p.P2_inFileNameText, g_B2iPARAData.Para_Main_Edit.SakuinInfoFile)
        Assert.Equal(p.P3_BackFileList(0), g_B2iPARAData.Para_Main_Back.BackFileList(0).FileName)
        ' With this FilledPara, which picks 分類 and checks P2_SameCheck, the two Same flags come
        ' out opposite.
        Assert.True(g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui)
        Assert.False(g_B2iPARAData.Para_Op_OutCommand.Same_SakuinID)
        Assert.Equal(g_SortName(1), g_B2iPARAData.Para_Main_OutCommand.SORTName)
        ' P2_NumText "%N頁／%N-%D" is split at the P2_SPLITText mark "／" into two strings, and
        ' Numble_CharaKIND gets one entry for each part.
        Assert.Equal(New String() {"%N頁", "%N-%D"}, g_B2iPARAData.Para_Main_OutCommand.Numble_AddString.ToArray())
        Assert.Equal(2, g_B2iPARAData.Para_Main_OutCommand.Numble_CharaKIND.Count)
        ' Both the separator and the dash are copied unchanged, including the space after the
        ' comma.
        Assert.Equal(", ", g_B2iPARAData.Para_Main_OutCommand.NumbleUse_Kugiri)
        Assert.Equal("～", g_B2iPARAData.Para_Main_OutCommand.RenbanUse_Dash)
        Assert.True(g_B2iPARAData.Para_Main_Back.CPOSIkeep)
    End Sub

    <Fact>
    Public Sub Bi4Sections_SavedThenOpened_ComeBack()
        Dim d As String = SettingsFileTests.NewDir()
        Dim f As String = Path.Combine(d, "設定.bi4")
        Dim info As String = Path.Combine(d, "索引情報.txt")
        Dim msg As String = ""
        ' The table has one column for each g_IndexInfoTitle entry. The expected line has 14
        ' fields, so the test needs exactly 14 titles.
        Dim tbl As New DataTable(g_DataTableName)
        For Each c As String In g_IndexInfoTitle
            tbl.Columns.Add(c)
        Next
        tbl.Rows.Add("大", "あ", "", "亜", "0", "N", "", "1_1", "亜", "3", "", "", "N", "Y")
        ' The table is added to the shared g_IndexDataSet and removed in Finally, because a
        ' DataSet refuses a second table with the same name.
        g_IndexDataSet.Tables.Add(tbl)
        Try
            ' g_B2iPARAData is cleared first, so only the values set below are saved.
            F_ClearB2i_AllParaDeta()
            With g_B2iPARAData
                .Para_Main_Input.SakuOutFileName = info
                .Para_PreInput.InFileList.Add(New T_FileList With {.FileName = Path.Combine(d, "a.txt"), .SectionName = ""})
                .Para_PreInput.AutoTag_NiniFolder = False
                ' The output list is derived from the input list. After the reload, d\a.txt has
                ' become d\a_変換後.txt, with the suffix added and the extension .txt, while
                ' AutoTag_NiniFolder is False.
                Call New frmPreInput().F_UpdataOutFileList(0)
                .Para_ConvTag.InFileList.Add(New T_FileList With {.FileName = "b.mcd", .SectionName = "第1節"})
                .Para_ConvTag.OutFileList.Add(New T_FileList With {.FileName = "b_変換後.mcd", .SectionName = "第1節"})
                ' Slot 3 of ConvTagList is replaced in place; the reload finds 10 entries, so the
                ' list keeps its size.
                .Para_ConvTag.ConvTagList(3) = New T_ConvTagListItem With {.n = "3", .SakuinID = "事項", .Kankei = "3"}
                .Para_OutFolder.Back_AddString = "_戻し"
                .Para_SORTList.Add(New T_SORTList With {.SORTName = "任意", .SORTKeyList = New List(Of T_SORTKeyItem) From {
                    New T_SORTKeyItem With {.No = 1, .Keyname = "よみ", .AscDsc = "降順", .TableList = New List(Of String) From {"t1.txt", "t2.txt"}}}})
                .Para_KANKYO.KakusuTableSave = False
                ' BeforeStrLength is not set here, yet it reads back as 1, the length of "髙", so
                ' loading derives it from BeforeString.
                .Para_KANKYO.TableGAIJIData.Add(New T_TableList With {.BeforeString = "髙", .AfterString = "高"})
                .Para_KANKYO.TableNUMBERKUGIRI = "◆"
                .Para_TextFile.InFileNo.Add(1)
                .Para_TextFile.InTextFile.Add("in.tmp")
                .Para_TextFile.IDTextFile.Add("a_ID.txt")
                .Para_TextFile.MarkerTextFile.Add("a_マーカー.txt")
                .Para_TextFile.MarkerStyleFile.Add("a_マーカー.sty")
                .Para_TextFile.BackTextFile.Add("a_書戻.txt")
            End With
            ' Saving also writes the index table to SakuOutFileName as UTF-16 text: the
            ' g_TitleLine header, then each row joined by tabs.
            Assert.True(F_LoadSaveB2iPara(1, f, msg), msg)
            Dim lines() As String = File.ReadAllLines(info, System.Text.Encoding.Unicode)
            Assert.Equal(g_TitleLine, lines(0))
            ' Empty cells come out as consecutive tabs, so field positions are kept.
            Assert.Equal("大" & vbTab & "あ" & vbTab & vbTab & "亜" & vbTab & "0" & vbTab & "N" & vbTab & vbTab & "1_1" & vbTab & "亜" & vbTab & "3" & vbTab & vbTab & vbTab & "N" & vbTab & "Y", lines(1))

            Assert.True(F_LoadSaveB2iPara(0, f, msg), msg)
            With g_B2iPARAData
                Assert.Equal(d & "\a_変換後.txt", .Para_PreInput.OutFileList(0).FileName)
                Assert.False(.Para_PreInput.AutoTag_NiniFolder)
                Assert.Equal("第1節", .Para_ConvTag.OutFileList(0).SectionName)
                Assert.Equal("事項", .Para_ConvTag.ConvTagList(3).SakuinID)
                Assert.Equal(10, .Para_ConvTag.ConvTagList.Count)
                Assert.Equal("_戻し", .Para_OutFolder.Back_AddString)
                Assert.Equal("降順", .Para_SORTList(0).SORTKeyList(0).AscDsc)
                Assert.Equal(New String() {"t1.txt", "t2.txt"}, .Para_SORTList(0).SORTKeyList(0).TableList.ToArray())
                Assert.Equal("高", .Para_KANKYO.TableGAIJIData(0).AfterString)
                Assert.Equal(1, .Para_KANKYO.TableGAIJIData(0).BeforeStrLength)
                Assert.Equal("◆", .Para_KANKYO.TableNUMBERKUGIRI)
                Assert.Equal("a_マーカー.sty", .Para_TextFile.MarkerStyleFile(0))
            End With
        Finally
            g_IndexDataSet.Tables.Remove(tbl)
        End Try
    End Sub

End Class
