Option Strict Off
Option Explicit On

Partial Module mdlLoadSave
    '-------------------------------------------------------------------------------------
    '   frmMain の設定ファイル（.b2i）。v3.22 の形式で、F_LoadB2iFilev322_* もこの形式を読む。
    '   セクション g_SectionName : IndexPickUp（1.索引抽出）, Generation（2.索引データ生成）,
    '                              WriteReturn（3.本文書き戻し）, IndexTab（タブ位置・一括処理）
    '   キー g_KeyName : InFile（入力）, OutFile（出力）, ExcelFLG（出力ファイルを開く）,
    '                    OptionN_n（タブN の n 番目のオプション）
    '   [IndexPickUp] InFile＝P1_InFileList, OutFile＝P1_outFileNameText, ExcelFLG＝P1_outFileOpenCheck,
    '                 Option1_1＝P1_IDUSECheck（リスト Option1_1＝P1_IDFileList）,
    '                 Option1_2＝P1_MarkerUSECheck（リスト Option1_2＝P1_MarkerFileList）
    '   [Generation]  InFile＝P2_inFileNameText, OutFile＝P2_outFileNameText, ExcelFLG＝P2_outFileOpenCheck,
    '                 Option2_1～14＝P2_BunruiComb, P2_SortKeyComb, P2_SameCheck, P2_SameMarkText,
    '                 P2_SameRangeStartText, P2_SameRangeEndText, P2_NumAddCheck, P2_SPLITText, P2_NumText,
    '                 P2_DarcyAddCheck, P2_KugiriText, P2_DarcyCheck, P2_DarcyText, P2_NumbleUseCheck
    '   [WriteReturn] InFile＝P3_IDFileList, OutFile＝P3_BackFileList,
    '                 Option3_1＝P3_infoFileNameText, Option3_2＝P3_PageTagLeaveCheck
    '   [IndexTab]    TabPosi, BatchTab1, BatchTab2, BatchTab3
    '   リストは件数を「キー名Max」に、各要素をセクション「セクション名_キー名」のキー 0,1,2… に書く。
    '-------------------------------------------------------------------------------------

    '-------------------------------------
    '   設定ファイル保存
    '-------------------------------------
    Public Function F_INIFileSave(ByVal FileName As String, ByRef Msg As String, ByRef Para As IndexDialogPara) As Boolean
        Msg = ""
        ' The four section names come from g_SectionName(0) to (3), one for each section described
        ' at the top. Option keys are built by appending a number to a base key, for example
        ' g_KeyName(4) & "10" for the tenth Generation option.
        Dim S1 As String = g_SectionName(0)
        Dim S2 As String = g_SectionName(1)
        Dim S3 As String = g_SectionName(2)
        Dim S4 As String = g_SectionName(3)

        '書込みは最初の失敗で止まる
        If F_WriteB2iList(FileName, S1, g_KeyName(0), Para.P1_InFileList) _
            AndAlso F_WriteIniFileValue(FileName, S1, g_KeyName(1), Para.P1_outFileNameText, True) _
            AndAlso F_WriteIniFileValue(FileName, S1, g_KeyName(2), CStr(Para.P1_outFileOpenCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S1, g_KeyName(3) & "1", CStr(Para.P1_IDUSECheck), True) _
            AndAlso F_WriteB2iList(FileName, S1, g_KeyName(3) & "1", Para.P1_IDFileList) _
            AndAlso F_WriteIniFileValue(FileName, S1, g_KeyName(3) & "2", CStr(Para.P1_MarkerUSECheck), True) _
            AndAlso F_WriteB2iList(FileName, S1, g_KeyName(3) & "2", Para.P1_MarkerFileList) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(0), Para.P2_inFileNameText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(1), Para.P2_outFileNameText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(2), CStr(Para.P2_outFileOpenCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "1", Para.P2_BunruiComb, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "2", Para.P2_SortKeyComb, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "3", CStr(Para.P2_SameCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "4", Para.P2_SameMarkText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "5", Para.P2_SameRangeStartText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "6", Para.P2_SameRangeEndText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "7", CStr(Para.P2_NumAddCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "8", Para.P2_SPLITText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "9", Para.P2_NumText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "10", CStr(Para.P2_DarcyAddCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "11", Para.P2_KugiriText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "12", CStr(Para.P2_DarcyCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "13", Para.P2_DarcyText, True) _
            AndAlso F_WriteIniFileValue(FileName, S2, g_KeyName(4) & "14", CStr(Para.P2_NumbleUseCheck), True) _
            AndAlso F_WriteB2iList(FileName, S3, g_KeyName(0), Para.P3_IDFileList) _
            AndAlso F_WriteB2iList(FileName, S3, g_KeyName(1), Para.P3_BackFileList) _
            AndAlso F_WriteIniFileValue(FileName, S3, g_KeyName(5) & "1", Para.P3_infoFileNameText, True) _
            AndAlso F_WriteIniFileValue(FileName, S3, g_KeyName(5) & "2", CStr(Para.P3_PageTagLeaveCheck), True) _
            AndAlso F_WriteIniFileValue(FileName, S4, "TabPosi", CStr(Para.TabPosi), True) _
            AndAlso F_WriteIniFileValue(FileName, S4, "BatchTab1", CStr(Para.BatchTab1), True) _
            AndAlso F_WriteIniFileValue(FileName, S4, "BatchTab2", CStr(Para.BatchTab2), True) _
            AndAlso F_WriteIniFileValue(FileName, S4, "BatchTab3", CStr(Para.BatchTab3), True) Then
            ' This is reached only when every write returned True. Because AndAlso short-circuits,
            ' a failed write stops the chain, but the keys written before it stay in the file, so
            ' a failed save can leave a partly updated file.
            Return True
        End If
        ' Every write failure gives the same message, with no indication of which key failed.
        Msg = T_ErrMSG.ParaFile_ErrSave
        Return False
    End Function

    '-------------------------------------
    '   設定ファイル読込（失敗時は Para を変えない。成功時は B2iName に読んだファイル名）
    '   キーが無い項目は画面の初期値（F_DefaultSet）になる
    '-------------------------------------
    Public Function F_INIFileLoad(ByVal FileName As String, ByRef Msg As String, ByRef Para As IndexDialogPara) As Boolean
        Msg = ""
        ' A missing file returns at once with the file-not-found message plus the file name, and
        ' Para is never touched.
        If F_ExistFile(FileName, True) = False Then
            Msg = T_ErrMSG.File_Nothing & "「" & FileName & "」"
            Return False
        End If

        ' Values are read into a separate LoadPara, so a failure anywhere in the chain below
        ' leaves the caller's Para as it was.
        Dim LoadPara As New IndexDialogPara
        Dim S1 As String = g_SectionName(0)
        Dim S2 As String = g_SectionName(1)
        Dim S3 As String = g_SectionName(2)
        Dim S4 As String = g_SectionName(3)

        ' Each read passes the value used when the key is absent: "False" for check boxes, "0" for
        ' TabPosi, "索引ID" for the generation basis, g_SortName(4) for the sort order, and the
        ' literal defaults shown for the separator, numbering, comma and dash texts. Lists read as
        ' empty when their Max key is missing.
        If F_GetB2iList(FileName, S1, g_KeyName(0), LoadPara.P1_InFileList) _
            AndAlso F_GetIniFileValue(FileName, S1, g_KeyName(1), "", LoadPara.P1_outFileNameText) _
            AndAlso F_GetIniFileValue(FileName, S1, g_KeyName(2), "False", LoadPara.P1_outFileOpenCheck) _
            AndAlso F_GetIniFileValue(FileName, S1, g_KeyName(3) & "1", "True", LoadPara.P1_IDUSECheck) _
            AndAlso F_GetB2iList(FileName, S1, g_KeyName(3) & "1", LoadPara.P1_IDFileList) _
            AndAlso F_GetIniFileValue(FileName, S1, g_KeyName(3) & "2", "False", LoadPara.P1_MarkerUSECheck) _
            AndAlso F_GetB2iList(FileName, S1, g_KeyName(3) & "2", LoadPara.P1_MarkerFileList) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(0), "", LoadPara.P2_inFileNameText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(1), "", LoadPara.P2_outFileNameText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(2), "False", LoadPara.P2_outFileOpenCheck) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "1", "索引ID", LoadPara.P2_BunruiComb) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "2", g_SortName(4), LoadPara.P2_SortKeyComb) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "3", "False", LoadPara.P2_SameCheck) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "4", "", LoadPara.P2_SameMarkText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "5", "", LoadPara.P2_SameRangeStartText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "6", "", LoadPara.P2_SameRangeEndText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "7", "False", LoadPara.P2_NumAddCheck) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "8", "／", LoadPara.P2_SPLITText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "9", "%N-%D", LoadPara.P2_NumText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "10", "False", LoadPara.P2_DarcyAddCheck) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "11", ",", LoadPara.P2_KugiriText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "12", "False", LoadPara.P2_DarcyCheck) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "13", "-", LoadPara.P2_DarcyText) _
            AndAlso F_GetIniFileValue(FileName, S2, g_KeyName(4) & "14", "False", LoadPara.P2_NumbleUseCheck) _
            AndAlso F_GetB2iList(FileName, S3, g_KeyName(0), LoadPara.P3_IDFileList) _
            AndAlso F_GetB2iList(FileName, S3, g_KeyName(1), LoadPara.P3_BackFileList) _
            AndAlso F_GetIniFileValue(FileName, S3, g_KeyName(5) & "1", "", LoadPara.P3_infoFileNameText) _
            AndAlso F_GetIniFileValue(FileName, S3, g_KeyName(5) & "2", "False", LoadPara.P3_PageTagLeaveCheck) _
            AndAlso F_GetIniFileValue(FileName, S4, "TabPosi", "0", LoadPara.TabPosi) _
            AndAlso F_GetIniFileValue(FileName, S4, "BatchTab1", "False", LoadPara.BatchTab1) _
            AndAlso F_GetIniFileValue(FileName, S4, "BatchTab2", "False", LoadPara.BatchTab2) _
            AndAlso F_GetIniFileValue(FileName, S4, "BatchTab3", "False", LoadPara.BatchTab3) Then
            ' B2iName is set only on a successful load, so F_ComparePara can tell which file the
            ' settings came from.
            LoadPara.B2iName = FileName
            ' Every list in LoadPara was created afresh by F_GetB2iList, so the new Para shares no
            ' list objects with the value it replaces.
            Para = LoadPara
            Return True
        End If
        ' The message is the same whichever read failed; only the file name is added.
        Msg = T_ErrMSG.ParaFile_ErrLoad & "「" & FileName & "」"
        Return False
    End Function

    'リスト書込み（件数＝キー名Max、要素＝セクション「セクション名_キー名」のキー 0,1,2…）
    Private Function F_WriteB2iList(ByVal FileName As String, ByVal SectionName As String, ByVal KeyName As String, ByVal List As ArrayList) As Boolean
        Dim i As Integer
        Dim Max As Integer = 0
        ' A list that is Nothing is saved like an empty list, with Max written as 0 and no element
        ' keys.
        If Not List Is Nothing Then Max = List.Count
        ' The count key sits in the main section. For a two-item input list, the main section gets
        ' "InFileMax=2", and the section "IndexPickUp_InFile" gets keys 0 and 1.
        If Not F_WriteIniFileValue(FileName, SectionName, KeyName & "Max", CStr(Max), True) Then Return False
        For i = 0 To Max - 1
            ' Element keys are only ever added or overwritten. When a list shrinks, the
            ' higher-numbered keys from an earlier save stay in the file, but F_GetB2iList ignores
            ' them because it reads only up to Max - 1.
            If Not F_WriteIniFileValue(FileName, SectionName & "_" & KeyName, i.ToString, CStr(List(i)), True) Then Return False
        Next
        Return True
    End Function

    'リスト読込み（新しい ArrayList に読む）
    Private Function F_GetB2iList(ByVal FileName As String, ByVal SectionName As String, ByVal KeyName As String, ByRef List As ArrayList) As Boolean
        Dim i As Integer
        Dim Max As Integer = 0
        Dim wStr As String = ""
        ' The count is read first. A missing count key gives 0, which produces an empty list and
        ' reads no element keys.
        If Not F_GetIniFileValue(FileName, SectionName, KeyName & "Max", "0", Max) Then Return False
        ' List is replaced by a new ArrayList before any element is read. If a later read fails,
        ' List is left partly filled, but F_INIFileLoad then discards LoadPara.
        F_SetArrayList(List, "", True)
        For i = 0 To Max - 1
            ' A missing element key inside the counted range is read as "", so the list keeps
            ' exactly Max entries.
            If Not F_GetIniFileValue(FileName, SectionName & "_" & KeyName, i.ToString, "", wStr) Then Return False
            F_SetArrayList(List, wStr, False)
        Next
        Return True
    End Function

    '-------------------------------------
    '   リスト設定（Init=True：新しいリストにする、False：Item を追加）
    '   IndexDialogPara のコピーはリストを共有するので、Clear ではなく New にする
    '-------------------------------------
    Public Sub F_SetArrayList(ByRef List As ArrayList, ByVal Item As String, ByVal Init As Boolean)
        ' When Init is True, Item is ignored; the caller's reference is pointed at a new, empty
        ' list.
        If Init Then
            List = New ArrayList
        Else
            ' When Init is False, List must already exist, so callers start with an Init=True
            ' call.
            List.Add(Item)
        End If
    End Sub

    '-------------------------------------
    '   設定比較（True：同じ、False：異なる。Msg に最初に異なった項目）
    '-------------------------------------
    Public Function F_ComparePara(ByRef Para1 As IndexDialogPara, ByRef Para2 As IndexDialogPara, ByRef Msg As String) As Boolean
        Dim Item As String = ""
        Msg = ""
        ' Checks run in this fixed order and stop at the first difference, so only one item is
        ' ever reported, and the file name outranks everything else. The P2_SPLITText separator
        ' and the Generation options are compared, but the order of checks does not follow the key
        ' order of the file.
        If Para1.B2iName <> Para2.B2iName Then
            Item = "設定ファイル名"
        ElseIf Para1.TabPosi <> Para2.TabPosi Then
            Item = "タブ位置"
        ElseIf Para1.BatchTab1 <> Para2.BatchTab1 Then
            Item = "一括処理(1.索引抽出)"
        ElseIf Para1.BatchTab2 <> Para2.BatchTab2 Then
            Item = "一括処理(2.索引データ生成)"
        ElseIf Para1.BatchTab3 <> Para2.BatchTab3 Then
            Item = "一括処理(3.本文書き戻し)"
        ElseIf Not F_CompareArrayList(Para1.P1_InFileList, Para2.P1_InFileList) Then
            Item = "1.索引抽出(入力ファイル)"
        ElseIf Para1.P1_IDUSECheck <> Para2.P1_IDUSECheck Then
            Item = "1.索引抽出(ID属性フラグ)"
        ElseIf Not F_CompareArrayList(Para1.P1_IDFileList, Para2.P1_IDFileList) Then
            Item = "1.索引抽出(ID属性ファイル)"
        ElseIf Para1.P1_MarkerUSECheck <> Para2.P1_MarkerUSECheck Then
            Item = "1.索引抽出(校正用フラグ)"
        ElseIf Not F_CompareArrayList(Para1.P1_MarkerFileList, Para2.P1_MarkerFileList) Then
            Item = "1.索引抽出(校正用ファイル)"
        ElseIf Para1.P1_outFileNameText <> Para2.P1_outFileNameText Then
            Item = "1.索引抽出(出力ファイル)"
        ElseIf Para1.P1_outFileOpenCheck <> Para2.P1_outFileOpenCheck Then
            Item = "1.索引抽出(出力ファイル開くチェック)"
        ElseIf Para1.P2_BunruiComb <> Para2.P2_BunruiComb Then
            Item = "2.索引データ生成(生成基準)"
        ElseIf Para1.P2_inFileNameText <> Para2.P2_inFileNameText Then
            Item = "2.索引データ生成(入力ファイル)"
        ElseIf Para1.P2_SortKeyComb <> Para2.P2_SortKeyComb Then
            Item = "2.索引データ生成(ソート順)"
        ElseIf Para1.P2_SameCheck <> Para2.P2_SameCheck Then
            Item = "2.索引データ生成(同上処理チェック)"
        ElseIf Para1.P2_SameMarkText <> Para2.P2_SameMarkText Then
            Item = "2.索引データ生成(同上マーク)"
        ElseIf Para1.P2_SameRangeStartText <> Para2.P2_SameRangeStartText Then
            Item = "2.索引データ生成(同上開始位置)"
        ElseIf Para1.P2_SameRangeEndText <> Para2.P2_SameRangeEndText Then
            Item = "2.索引データ生成(同上終了位置)"
        ElseIf Para1.P2_NumAddCheck <> Para2.P2_NumAddCheck Then
            Item = "2.索引データ生成(ノンブルに任意文字付加)"
        ElseIf Para1.P2_SPLITText <> Para2.P2_SPLITText Then
            Item = "2.索引データ生成(付加文字指定の区切り文字)"
        ElseIf Para1.P2_NumText <> Para2.P2_NumText Then
            Item = "2.索引データ生成(ノンブルに任意の文字)"
        ElseIf Para1.P2_DarcyAddCheck <> Para2.P2_DarcyAddCheck Then
            Item = "2.索引データ生成(連続時の先頭番号付加フラグ)"
        ElseIf Para1.P2_KugiriText <> Para2.P2_KugiriText Then
            Item = "2.索引データ生成(ノンブルとノンブルの区切)"
        ElseIf Para1.P2_DarcyCheck <> Para2.P2_DarcyCheck Then
            Item = "2.索引データ生成(連続するノンブル処理フラグ)"
        ElseIf Para1.P2_DarcyText <> Para2.P2_DarcyText Then
            Item = "2.索引データ生成(ダーシ文字)"
        ElseIf Para1.P2_NumbleUseCheck <> Para2.P2_NumbleUseCheck Then
            Item = "2.索引データ生成(ノンブルを出力しないフラグ)"
        ElseIf Para1.P2_outFileNameText <> Para2.P2_outFileNameText Then
            Item = "2.索引データ生成(出力ファイル)"
        ElseIf Para1.P2_outFileOpenCheck <> Para2.P2_outFileOpenCheck Then
            Item = "2.索引データ生成(出力ファイルを開くフラグ)"
        ElseIf Not F_CompareArrayList(Para1.P3_IDFileList, Para2.P3_IDFileList) Then
            Item = "3.本文書き戻し(入力ファイル)"
        ElseIf Para1.P3_infoFileNameText <> Para2.P3_infoFileNameText Then
            Item = "3.本文書き戻し(索引情報ファイル)"
        ElseIf Para1.P3_PageTagLeaveCheck <> Para2.P3_PageTagLeaveCheck Then
            Item = "3.本文書き戻し(ページ情報を残す)"
        ElseIf Not F_CompareArrayList(Para1.P3_BackFileList, Para2.P3_BackFileList) Then
            Item = "3.本文書き戻し(出力ファイル)"
        End If
        ' Item is still "" only when every check above found the values equal.
        If Item = "" Then Return True
        ' The message names the first differing item in 「」. For example, a different
        ' P2_SortKeyComb gives 「2.索引データ生成(ソート順)」が変更されています。
        Msg = "「" & Item & "」が変更されています。"
        Return False
    End Function

    'リスト比較（件数、次に各要素を順に。Nothing は空のリストと同じ）
    Private Function F_CompareArrayList(ByVal List1 As ArrayList, ByVal List2 As ArrayList) As Boolean
        Dim i As Integer
        Dim Max1 As Integer = 0
        Dim Max2 As Integer = 0
        ' A Nothing list is treated as having 0 items, so comparing Nothing with an empty
        ' ArrayList returns True.
        If Not List1 Is Nothing Then Max1 = List1.Count
        If Not List2 Is Nothing Then Max2 = List2.Count
        ' Lists of different lengths are unequal without looking at any element.
        If Max1 <> Max2 Then Return False
        For i = 0 To Max1 - 1
            ' Elements are compared as strings in order, so the same names in a different order
            ' count as a change.
            If CStr(List1(i)) <> CStr(List2(i)) Then Return False
        Next
        Return True
    End Function

    '-------------------------------------
    '   v3.22 設定ファイル（frmMain の .b2i）から読込（ファイル名）
    '-------------------------------------
    Public Function F_LoadB2iFilev322_FileName(ByVal B2iFileName As String, ByRef ErrMessage As String) As Boolean
        ' A single FileList variable is filled and added for every entry in all three loops below.
        Dim Para As New IndexDialogPara
        Dim FileList As New T_FileList
        Dim i As Integer

        ' The whole file is read through F_INIFileLoad. On failure, ErrMessage holds its message
        ' and none of the g_B2iPARAData fields below are changed.
        If F_INIFileLoad(B2iFileName, ErrMessage, Para) = False Then Return False

        '1.索引抽出：入力ファイル、索引情報ファイル、校正用ファイル
        g_B2iPARAData.Para_Main_Input.InFileList.Clear()
        ' Each input file becomes an entry with a blank SectionName. Existing entries were cleared
        ' first, so the global list mirrors the file exactly.
        For i = 0 To Para.P1_InFileList.Count - 1
            FileList.FileName = CStr(Para.P1_InFileList(i))
            FileList.SectionName = ""
            g_B2iPARAData.Para_Main_Input.InFileList.Add(FileList)
        Next
        ' The step 1 output file name is copied as a plain string, with no check.
        g_B2iPARAData.Para_Main_Input.SakuOutFileName = Para.P1_outFileNameText
        ' The marker list is also cleared before refilling. Only the input, marker and write-back
        ' file lists are copied into g_B2iPARAData here.
        g_B2iPARAData.Para_Main_Marker.MarkerFileList.Clear()
        For i = 0 To Para.P1_MarkerFileList.Count - 1
            FileList.FileName = CStr(Para.P1_MarkerFileList(i))
            FileList.SectionName = ""
            g_B2iPARAData.Para_Main_Marker.MarkerFileList.Add(FileList)
        Next
        '2.索引データ生成：入力（無ければ 3.本文書き戻しの索引情報ファイル）と出力
        g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = Para.P2_inFileNameText
        ' This is the fallback when the Generation input is blank. For example, an empty
        ' P2_inFileNameText and a P3_infoFileNameText of "a.txt" give SakuinInfoFile "a.txt". If
        ' both are blank, the field stays "".
        If g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = "" Then
            g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = Para.P3_infoFileNameText
        End If
        ' The step 2 output file name goes into OutFileTagAdd.
        g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd = Para.P2_outFileNameText
        '3.本文書き戻し：書き戻し後ファイル
        g_B2iPARAData.Para_Main_Back.BackFileList.Clear()
        ' The step 3 output list is copied in the same way, with a blank SectionName for each
        ' entry.
        For i = 0 To Para.P3_BackFileList.Count - 1
            FileList.FileName = CStr(Para.P3_BackFileList(i))
            FileList.SectionName = ""
            g_B2iPARAData.Para_Main_Back.BackFileList.Add(FileList)
        Next
        Return True
    End Function

    '-------------------------------------
    '   v3.22 設定ファイル（frmMain の .b2i）から読込（設定値）
    '-------------------------------------
    Public Function F_LoadB2iFilev322_ParaValue(ByVal B2iFileName As String, ByRef ErrMessage As String) As Boolean
        ' This reads the same file again, independently of F_LoadB2iFilev322_FileName. It copies
        ' the option values instead of the file names.
        Dim Para As New IndexDialogPara
        Dim AddString As String

        ' As in the file-name loader, a load failure returns before any global field is changed.
        If F_INIFileLoad(B2iFileName, ErrMessage, Para) = False Then Return False

        '生成基準（索引ID／分類）
        g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui = (Para.P2_BunruiComb = "分類")
        ' Same_SakuinID is always the opposite of Same_Bunrui. Any basis text other than exactly
        ' "分類", including the default "索引ID" or an empty string, selects the index-ID mode.
        g_B2iPARAData.Para_Op_OutCommand.Same_SakuinID = Not g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui
        ' The do-not-output-numbers check box is copied straight into Nomble_Used.
        g_B2iPARAData.Para_Op_OutCommand.Nomble_Used = Para.P2_NumbleUseCheck
        'ソート順・同上・ノンブル
        g_B2iPARAData.Para_Main_OutCommand.SORTName = Para.P2_SortKeyComb
        g_B2iPARAData.Para_Main_OutCommand.Dou_Use = Para.P2_SameCheck
        g_B2iPARAData.Para_Main_OutCommand.Dou_Mark = Para.P2_SameMarkText
        g_B2iPARAData.Para_Main_OutCommand.Dou_HaniStart = Para.P2_SameRangeStartText
        g_B2iPARAData.Para_Main_OutCommand.Dou_HaniEnd = Para.P2_SameRangeEndText
        g_B2iPARAData.Para_Main_OutCommand.Numble_AddUse = Para.P2_NumAddCheck
        '付加文字は区切り文字で分けて、文字種は指定なし
        g_B2iPARAData.Para_Main_OutCommand.Numble_AddString.Clear()
        ' Both lists are cleared together and filled together below, so they always have the same
        ' length.
        g_B2iPARAData.Para_Main_OutCommand.Numble_CharaKIND.Clear()
        ' An empty P2_NumText leaves both lists empty.
        If Para.P2_NumText <> "" Then
            ' Split cuts the text at every separator. For example, "a／b" with "／" gives "a" and
            ' "b", two entries, each paired with Def_Numble_CharaKIND. The default "%N-%D" has no
            ' "／", so it gives one entry. An empty separator returns the whole text as one entry.
            For Each AddString In Split(Para.P2_NumText, Para.P2_SPLITText)
                g_B2iPARAData.Para_Main_OutCommand.Numble_AddString.Add(AddString)
                g_B2iPARAData.Para_Main_OutCommand.Numble_CharaKIND.Add(T_PARAIni_MAIN_OUTCOMMAND.Def_Numble_CharaKIND)
            Next
        End If
        ' The separator between page numbers is copied unchanged.
        g_B2iPARAData.Para_Main_OutCommand.NumbleUse_Kugiri = Para.P2_KugiriText
        ' The handling of consecutive numbers and its dash text are taken as they are.
        ' P2_DarcyAddCheck is not copied anywhere in this method.
        g_B2iPARAData.Para_Main_OutCommand.RenbanUse = Para.P2_DarcyCheck
        g_B2iPARAData.Para_Main_OutCommand.RenbanUse_Dash = Para.P2_DarcyText
        ' The open-output check for step 2 becomes OpenOutFile. The step 1 open check is not used
        ' here.
        g_B2iPARAData.Para_Main_OutCommand.OpenOutFile = Para.P2_outFileOpenCheck
        'ページ情報を残す
        g_B2iPARAData.Para_Main_Back.CPOSIkeep = Para.P3_PageTagLeaveCheck
        ' The keep-page-information setting is the last value copied, and success is returned once
        ' every assignment has been made.
        Return True
    End Function

End Module
