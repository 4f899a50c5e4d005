Option Strict Off
Option Explicit On

Partial Module mdlLoadSave
    '
    '-------------------------------------
    '   B2iファイルから読込(タグの読換)
    '-------------------------------------
    Public Function F_LoadB2iFile_ConvTag(ByRef LoadData As T_ConvTag, ByRef B2iFileName As String) As Boolean

        ' Reads the tag-conversion settings from the B2i file into LoadData in a fixed order: the
        ' paired input/output file lists, three main-section options, the numbered conversion
        ' list, and then OpenOutFile. Each value comes from F_GetIniFileValue with its default.
        ' The first read that reports False makes the whole function return False at once, so
        ' LoadData can be left partly filled and its lists already cleared. lngTemp is used as a
        ' count twice: first for file pairs, later for conversion entries.
        Dim lngTemp As Integer = 0
        ' A single T_FileList variable is filled by F_LoadB2iFile_FileListItem for each input
        ' section and then each output section, just before it is added to the matching list.
        Dim FileList As New T_FileList
        Dim ListItem As New T_ConvTagListItem
        Dim i As Integer

        '入力・出力ファイルリスト（同じ番号で対になる）
        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_FileListMax, T_PARAIni_ConvTag.Def_FileListMax, lngTemp) = False Then
            Return False
        End If
        ' The lists are cleared only after the pair count has been read successfully, so a failed
        ' count read leaves the earlier contents in place. Clearing makes a reload replace entries
        ' instead of appending to them. Index i pairs InFileList(i) with OutFileList(i), so the
        ' two lists grow together.
        LoadData.InFileList.Clear()
        LoadData.OutFileList.Clear()
        ' With a count of 0 the loop body never runs and both lists stay empty. Section names
        ' carry the index: for i = 2 the input comes from "<Sec_InFileList>_2" and the output from
        ' "<Sec_OutFileList>_2".
        For i = 0 To lngTemp - 1
            If F_LoadB2iFile_FileListItem(B2iFileName, T_PARAIni_ConvTag.Sec_InFileList & "_" & i.ToString, FileList) = False Then
                Return False
            End If
            LoadData.InFileList.Add(FileList)
            ' The output section for index i is read only after the input for that index succeeded
            ' and was added. A failure here therefore leaves InFileList one entry longer than
            ' OutFileList.
            If F_LoadB2iFile_FileListItem(B2iFileName, T_PARAIni_ConvTag.Sec_OutFileList & "_" & i.ToString, FileList) = False Then
                Return False
            End If
            LoadData.OutFileList.Add(FileList)
        Next

        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_Conv_NiniFolder, T_PARAIni_ConvTag.Def_Conv_NiniFolder, LoadData.Conv_NiniFolder) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_Conv_SameInFile, T_PARAIni_ConvTag.Def_Conv_SameInFile, LoadData.Conv_SameInFile) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_OutFolderName, T_PARAIni_ConvTag.Def_OutFolderName, LoadData.OutFolderName) = False Then
            Return False
        End If

        '変換リスト
        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_ListMax, T_PARAIni_ConvTag.Def_ListMax, lngTemp) = False Then
            Return False
        End If
        ' As with the file lists, the conversion list is cleared only after its count was read,
        ' and entries are appended from index 0 upward.
        LoadData.ConvTagList.Clear()
        For i = 0 To lngTemp - 1
            ' A new T_ConvTagListItem is made on each pass, so every list entry is its own object.
            ' Its n, SakuinID and Kankei are all read from section "<Sec_ListName>_i", for example
            ' "<Sec_ListName>_0" for the first entry.
            ListItem = New T_ConvTagListItem
            If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_n, T_PARAIni_ConvTag.Def_List_n, ListItem.n) = False Then
                Return False
            End If
            If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_SakuinID, T_PARAIni_ConvTag.Def_List_SakuinID, ListItem.SakuinID) = False Then
                Return False
            End If
            If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_Kankei, T_PARAIni_ConvTag.Def_List_Kankei, ListItem.Kankei) = False Then
                Return False
            End If
            LoadData.ConvTagList.Add(ListItem)
        Next

        ' OpenOutFile is read last. A failure anywhere earlier means it keeps whatever value
        ' LoadData already had.
        If F_GetIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_OpenOutFile, T_PARAIni_ConvTag.Def_OpenOutFile, LoadData.OpenOutFile) = False Then
            Return False
        End If

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(タグの読換)
    '-------------------------------------
    Public Function F_SaveB2iFile_ConvTag(ByRef SaveData As T_ConvTag, ByRef B2iFileName As String) As Boolean

        ' Writes the layout that F_LoadB2iFile_ConvTag reads, in the same order, so section and
        ' key names in the two functions must stay in step. Each count is written before its
        ' items. Any write that reports False stops the save with False, which can leave the file
        ' partly updated.
        Dim i As Integer

        ' The pair count comes from InFileList alone. OutFileList(i) is then indexed with the same
        ' i, so OutFileList must hold at least as many entries or the indexing throws.
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_FileListMax, CStr(SaveData.InFileList.Count), True) = False Then
            Return False
        End If
        ' Sections for indices at or above the newly written count are not touched. The loader
        ' reads only indices below that count, so such leftover sections are never read back.
        For i = 0 To SaveData.InFileList.Count - 1
            If F_SaveB2iFile_FileListItem(B2iFileName, T_PARAIni_ConvTag.Sec_InFileList & "_" & i.ToString, SaveData.InFileList(i)) = False Then
                Return False
            End If
            If F_SaveB2iFile_FileListItem(B2iFileName, T_PARAIni_ConvTag.Sec_OutFileList & "_" & i.ToString, SaveData.OutFileList(i)) = False Then
                Return False
            End If
        Next

        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_Conv_NiniFolder, CStr(SaveData.Conv_NiniFolder), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_Conv_SameInFile, CStr(SaveData.Conv_SameInFile), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_OutFolderName, SaveData.OutFolderName, True) = False Then
            Return False
        End If

        ' The conversion-list count is written before its entries. For an empty list only "0" is
        ' written and the loop below does nothing.
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_ListMax, CStr(SaveData.ConvTagList.Count), True) = False Then
            Return False
        End If
        For i = 0 To SaveData.ConvTagList.Count - 1
            ' Each entry goes to section "<Sec_ListName>_i" under the same three keys the loader
            ' reads: n, SakuinID and Kankei.
            If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_n, SaveData.ConvTagList(i).n, True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_SakuinID, SaveData.ConvTagList(i).SakuinID, True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_ListName & "_" & i.ToString, T_PARAIni_ConvTag.Key_List_Kankei, SaveData.ConvTagList(i).Kankei, True) = False Then
                Return False
            End If
        Next

        If F_WriteIniFileValue(B2iFileName, T_PARAIni_ConvTag.Sec_MainName, T_PARAIni_ConvTag.Key_OpenOutFile, CStr(SaveData.OpenOutFile), True) = False Then
            Return False
        End If

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(文の読み込み変換)
    '-------------------------------------
    Public Function F_LoadB2iFile_PreInput(ByRef LoadData As T_PreInput, ByRef B2iFileName As String) As Boolean

        ' Loads the pre-input settings with the same pattern as the tag-conversion load. It reads
        ' the paired file lists first and then nine scalar settings from the main section. Any
        ' failed read returns False immediately and leaves LoadData partly updated.
        Dim lngTemp As Integer = 0
        Dim FileList As New T_FileList
        Dim i As Integer

        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_FileListMax, T_PARAIni_PreInput.Def_FileListMax, lngTemp) = False Then
            Return False
        End If
        ' Both lists are cleared only after the pair count was read, and they are then filled in
        ' step so that index i pairs an input with an output.
        LoadData.InFileList.Clear()
        LoadData.OutFileList.Clear()
        ' For i = 0 the sections read are "<Sec_InFileList>_0" and "<Sec_OutFileList>_0". A count
        ' of 0 leaves both lists empty.
        For i = 0 To lngTemp - 1
            If F_LoadB2iFile_FileListItem(B2iFileName, T_PARAIni_PreInput.Sec_InFileList & "_" & i.ToString, FileList) = False Then
                Return False
            End If
            LoadData.InFileList.Add(FileList)
            If F_LoadB2iFile_FileListItem(B2iFileName, T_PARAIni_PreInput.Sec_OutFileList & "_" & i.ToString, FileList) = False Then
                Return False
            End If
            LoadData.OutFileList.Add(FileList)
        Next

        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_NiniFolder, T_PARAIni_PreInput.Def_AutoTag_NiniFolder, LoadData.AutoTag_NiniFolder) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_SameInFile, T_PARAIni_PreInput.Def_AutoTag_SameInFile, LoadData.AutoTag_SameInFile) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_OutFolderName, T_PARAIni_PreInput.Def_OutFolderName, LoadData.OutFolderName) = False Then
            Return False
        End If
        ' AutoTag_InFileIndex is read as a plain value. Nothing here compares it with the number
        ' of file pairs just loaded.
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_InFileIndex, T_PARAIni_PreInput.Def_AutoTag_InFileIndex, LoadData.AutoTag_InFileIndex) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_TableUse, T_PARAIni_PreInput.Def_AutoTag_TableUse, LoadData.AutoTag_TableUse) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_TableFile, T_PARAIni_PreInput.Def_AutoTag_TableFile, LoadData.AutoTag_TableFile) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoAdd_ClearSetTag, T_PARAIni_PreInput.Def_AutoAdd_ClearSetTag, LoadData.AutoAdd_ClearSetTag) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoAdd_OverWrite, T_PARAIni_PreInput.Def_AutoAdd_OverWrite, LoadData.AutoAdd_OverWrite) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_OpenOutFile, T_PARAIni_PreInput.Def_OpenOutFile, LoadData.OpenOutFile) = False Then
            Return False
        End If

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(文の読み込み変換)
    '-------------------------------------
    Public Function F_SaveB2iFile_PreInput(ByRef SaveData As T_PreInput, ByRef B2iFileName As String) As Boolean

        ' Inverse of F_LoadB2iFile_PreInput: it writes the pair count, each pair, then the nine
        ' settings under the same keys. A failed write returns False at once, possibly leaving the
        ' file partly written.
        Dim i As Integer

        ' The count comes from InFileList, while OutFileList(i) uses the same index. OutFileList
        ' must therefore be at least as long as InFileList.
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_FileListMax, CStr(SaveData.InFileList.Count), True) = False Then
            Return False
        End If
        For i = 0 To SaveData.InFileList.Count - 1
            If F_SaveB2iFile_FileListItem(B2iFileName, T_PARAIni_PreInput.Sec_InFileList & "_" & i.ToString, SaveData.InFileList(i)) = False Then
                Return False
            End If
            If F_SaveB2iFile_FileListItem(B2iFileName, T_PARAIni_PreInput.Sec_OutFileList & "_" & i.ToString, SaveData.OutFileList(i)) = False Then
                Return False
            End If
        Next

        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_NiniFolder, CStr(SaveData.AutoTag_NiniFolder), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_SameInFile, CStr(SaveData.AutoTag_SameInFile), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_OutFolderName, SaveData.OutFolderName, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_InFileIndex, CStr(SaveData.AutoTag_InFileIndex), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_TableUse, CStr(SaveData.AutoTag_TableUse), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoTag_TableFile, SaveData.AutoTag_TableFile, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoAdd_ClearSetTag, CStr(SaveData.AutoAdd_ClearSetTag), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_AutoAdd_OverWrite, CStr(SaveData.AutoAdd_OverWrite), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, T_PARAIni_PreInput.Sec_MainName, T_PARAIni_PreInput.Key_OpenOutFile, CStr(SaveData.OpenOutFile), True) = False Then
            Return False
        End If

        Return True

    End Function

    'ファイルリスト１件（FileName, SectionName）の読込・保存
    Private Function F_LoadB2iFile_FileListItem(ByVal B2iFileName As String, ByVal SectionName As String, ByRef Item As T_FileList) As Boolean
        ' Reads the "FileName" and "SectionName" keys of one section, each with an empty-string
        ' default. AndAlso skips the second read when the first fails, so the result is True only
        ' when both reads succeed. Item is ByRef, so the caller's variable receives the values.
        Return F_GetIniFileValue(B2iFileName, SectionName, "FileName", "", Item.FileName) _
            AndAlso F_GetIniFileValue(B2iFileName, SectionName, "SectionName", "", Item.SectionName)
    End Function
    Private Function F_SaveB2iFile_FileListItem(ByVal B2iFileName As String, ByVal SectionName As String, ByVal Item As T_FileList) As Boolean
        ' Writes the same two keys that F_LoadB2iFile_FileListItem reads. AndAlso stops after the
        ' first failed write.
        Return F_WriteIniFileValue(B2iFileName, SectionName, "FileName", Item.FileName, True) _
            AndAlso F_WriteIniFileValue(B2iFileName, SectionName, "SectionName", Item.SectionName, True)
    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(出力フォルダ)
    '-------------------------------------
    Public Function F_LoadB2iFile_OutFolder(ByRef LoadData As T_OutFolder, ByRef B2iFileName As String) As Boolean

        ' Loads the twelve output-folder settings, all from one section whose name is kept in a
        ' constant. That constant requires Sec_MainName to be a compile-time constant. Reads run
        ' in a fixed order and the first failure returns False.
        Const Sec As String = T_PARAini_OutFolder.Sec_MainName

        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SameInFile, T_PARAini_OutFolder.Def_SameInFile, LoadData.SameInFile) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_NiniFolder, T_PARAini_OutFolder.Def_NiniFolder, LoadData.NiniFolder) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_NiniFolderName, T_PARAini_OutFolder.Def_NiniFolderName, LoadData.NiniFolderName) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_Marker_AddString, T_PARAini_OutFolder.Def_Marker_AddString, LoadData.Marker_AddString) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_ID_AddString, T_PARAini_OutFolder.Def_ID_AddString, LoadData.ID_AddString) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_Back_AddString, T_PARAini_OutFolder.Def_Back_AddString, LoadData.Back_AddString) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SakuinInfoFile, T_PARAini_OutFolder.Def_SakuinInfoFile, LoadData.SakuinInfoFile) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_KakoSakuin, T_PARAini_OutFolder.Def_KakoSakuin, LoadData.KakoSakuin) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_BookTagAddSakuin, T_PARAini_OutFolder.Def_BookTagAddSakuin, LoadData.BookTagAddSakuin) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_TagConv, T_PARAini_OutFolder.Def_TagConv, LoadData.TagConv) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_PreInput, T_PARAini_OutFolder.Def_PreInput, LoadData.PreInput) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SagyoFolder, T_PARAini_OutFolder.Def_SagyoFolder, LoadData.SagyoFolder) = False Then
            Return False
        End If

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(出力フォルダ)
    '-------------------------------------
    Public Function F_SaveB2iFile_OutFolder(ByRef SaveData As T_OutFolder, ByRef B2iFileName As String) As Boolean

        ' Inverse of F_LoadB2iFile_OutFolder, with the same section, keys and order. Only
        ' SameInFile and NiniFolder are wrapped in CStr; the other values are passed as they are.
        Const Sec As String = T_PARAini_OutFolder.Sec_MainName

        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SameInFile, CStr(SaveData.SameInFile), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_NiniFolder, CStr(SaveData.NiniFolder), True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_NiniFolderName, SaveData.NiniFolderName, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_Marker_AddString, SaveData.Marker_AddString, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_ID_AddString, SaveData.ID_AddString, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_Back_AddString, SaveData.Back_AddString, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SakuinInfoFile, SaveData.SakuinInfoFile, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_KakoSakuin, SaveData.KakoSakuin, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_BookTagAddSakuin, SaveData.BookTagAddSakuin, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_TagConv, SaveData.TagConv, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_PreInput, SaveData.PreInput, True) = False Then
            Return False
        End If
        If F_WriteIniFileValue(B2iFileName, Sec, T_PARAini_OutFolder.Key_SagyoFolder, SaveData.SagyoFolder, True) = False Then
            Return False
        End If

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(ソート設定リスト)
    '   [SORTLIST] SORTLISTMax、[SORTLIST_i] SORTName, SORTKeyMax、
    '   [SORTLIST_i_KEYLIST_j] No, Keyname, AscDsc, TableListMax, TableName_k
    '-------------------------------------
    Public Function F_LoadB2iFile_SORTList(ByRef LoadData As List(Of T_SORTList), ByRef B2iFileName As String) As Boolean

        ' Builds a three-level structure from the layout described above. A count read at each
        ' level (sort lists, keys per list, table names per key) drives the loop for the next
        ' level down. The first failed read returns False.
        Dim ListMax As Integer = 0
        Dim KeyMax As Integer = 0
        Dim TableMax As Integer = 0
        Dim wStr As String = ""
        Dim SortList As T_SORTList
        Dim KeyItem As T_SORTKeyItem
        Dim SecList As String
        Dim SecKey As String
        Dim i, j, k As Integer

        If F_GetIniFileValue(B2iFileName, T_PARAIni_SORTList.Sec_MainName, T_PARAIni_SORTList.Key_SORTLISTMax, T_PARAIni_SORTList.Def_SORTLISTMax, ListMax) = False Then
            Return False
        End If
        ' LoadData is cleared only once the top-level count has been read. If that read fails, the
        ' earlier contents stay in place.
        LoadData.Clear()
        For i = 0 To ListMax - 1
            ' Section names are built from the index, for example i = 1 gives "<Sec_SORTLIST>_1".
            SecList = T_PARAIni_SORTList.Sec_SORTLIST & "_" & i.ToString
            ' Each sort entry gets a new T_SORTList and its own new key list before any key items
            ' are added to it.
            SortList = New T_SORTList
            SortList.SORTKeyList = New List(Of T_SORTKeyItem)
            If F_GetIniFileValue(B2iFileName, SecList, T_PARAIni_SORTList.Key_SORTName, T_PARAIni_SORTList.Def_SORTName, SortList.SORTName) = False Then
                Return False
            End If
            ' KeyMax is read again for every sort list, so each list can have its own number of
            ' keys.
            If F_GetIniFileValue(B2iFileName, SecList, T_PARAIni_SORTList.Key_SORTKeyMax, T_PARAIni_SORTList.def_SORTKeyMax, KeyMax) = False Then
                Return False
            End If
            For j = 0 To KeyMax - 1
                ' The key section nests under the list section, for example list 1, key 0 gives
                ' "<Sec_SORTLIST>_1_<Sec_KEYLIST>_0".
                SecKey = SecList & "_" & T_PARAIni_SORTList.Sec_KEYLIST & "_" & j.ToString
                KeyItem = New T_SORTKeyItem
                KeyItem.TableList = New List(Of String)
                If F_GetIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_No, T_PARAIni_SORTList.Def_No, KeyItem.No) = False Then
                    Return False
                End If
                If F_GetIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_Keyname, T_PARAIni_SORTList.Def_Keyname, KeyItem.Keyname) = False Then
                    Return False
                End If
                If F_GetIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_AscDsc, T_PARAIni_SORTList.Def_AscDsc, KeyItem.AscDsc) = False Then
                    Return False
                End If
                ' TableMax is read per key item and controls how many "<Key_TableName>_k" entries
                ' are read from that key's section.
                If F_GetIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_TableListMax, T_PARAIni_SORTList.def_TableListMax, TableMax) = False Then
                    Return False
                End If
                For k = 0 To TableMax - 1
                    ' wStr is reused for every table name. Strings are immutable, so reassigning
                    ' it on the next read does not change names already added.
                    If F_GetIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_TableName & "_" & k.ToString, T_PARAIni_SORTList.Def_TableName, wStr) = False Then
                        Return False
                    End If
                    KeyItem.TableList.Add(wStr)
                Next
                SortList.SORTKeyList.Add(KeyItem)
            Next
            ' A sort list is appended only after all its keys have been read. A failure part-way
            ' through therefore leaves LoadData holding only the earlier, complete sort lists.
            LoadData.Add(SortList)
        Next

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(ソート設定リスト)
    '-------------------------------------
    Public Function F_SaveB2iFile_SORTList(ByRef SaveData As List(Of T_SORTList), ByRef B2iFileName As String) As Boolean

        ' Writes the structure F_LoadB2iFile_SORTList reads, with each count before the items it
        ' counts at every level. Sections beyond the new counts are not removed, but the loader
        ' never reads them.
        Dim SecList As String
        Dim SecKey As String
        Dim i, j, k As Integer

        If F_WriteIniFileValue(B2iFileName, T_PARAIni_SORTList.Sec_MainName, T_PARAIni_SORTList.Key_SORTLISTMax, CStr(SaveData.Count), True) = False Then
            Return False
        End If
        For i = 0 To SaveData.Count - 1
            SecList = T_PARAIni_SORTList.Sec_SORTLIST & "_" & i.ToString
            If F_WriteIniFileValue(B2iFileName, SecList, T_PARAIni_SORTList.Key_SORTName, SaveData(i).SORTName, True) = False Then
                Return False
            End If
            ' The key count comes from SORTKeyList.Count, so every sort entry must have a
            ' non-Nothing key list.
            If F_WriteIniFileValue(B2iFileName, SecList, T_PARAIni_SORTList.Key_SORTKeyMax, CStr(SaveData(i).SORTKeyList.Count), True) = False Then
                Return False
            End If
            For j = 0 To SaveData(i).SORTKeyList.Count - 1
                SecKey = SecList & "_" & T_PARAIni_SORTList.Sec_KEYLIST & "_" & j.ToString
                ' The With block only reads key item j; no member of SaveData is changed.
                With SaveData(i).SORTKeyList(j)
                    If F_WriteIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_No, CStr(.No), True) = False Then
                        Return False
                    End If
                    If F_WriteIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_Keyname, .Keyname, True) = False Then
                        Return False
                    End If
                    If F_WriteIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_AscDsc, .AscDsc, True) = False Then
                        Return False
                    End If
                    ' The table count is written before the names, and names use the same
                    ' "<Key_TableName>_k" keys the loader reads.
                    If F_WriteIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_TableListMax, CStr(.TableList.Count), True) = False Then
                        Return False
                    End If
                    For k = 0 To .TableList.Count - 1
                        If F_WriteIniFileValue(B2iFileName, SecKey, T_PARAIni_SORTList.Key_TableName & "_" & k.ToString, .TableList(k), True) = False Then
                            Return False
                        End If
                    Next
                End With
            Next
        Next

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込（環境設定）　F_SaveB2iFile_KANKYO の逆
    '   「拡」の異体字テーブル（番号テーブル）を別保存する場合は、ファイルに無いので
    '   テーブルフォルダから読んだもの（F_ClearB2i_KANKYO）のまま
    '-------------------------------------
    Public Function F_LoadB2iFile_KANKYO(ByRef LoadData As T_KANKYO, ByRef B2iFileName As String) As Boolean

        ' Loads the environment settings from the main section. Then it loads the gaiji, katakana
        ' and index tables, the number table only under a condition, the heading layout table, and
        ' the index layout strings. The first failure returns False.
        Const Sec As String = T_PARAini_KANKYO.Sec_MainName
        Dim i As Integer
        Dim lngTemp As Integer = 0
        Dim wStr As String = ""

        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_B2index_Version, T_PARAini_KANKYO.Def_B2index_Version, LoadData.B2index_Version) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_Log_Output, T_PARAini_KANKYO.Def_Log_Output, LoadData.Log_Output) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_Log_SuccessDel, T_PARAini_KANKYO.Def_Log_SuccessDel, LoadData.Log_SuccessDel) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_Log_Maximum, T_PARAini_KANKYO.Def_Log_Maximum, LoadData.Log_Maximum) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_MCB2_Version, T_PARAini_KANKYO.Def_MCB2_Version, LoadData.MCB2_Version) = False Then
            Return False
        End If
        ' KakusuTableSave has to be read before the number-table branch below, because that branch
        ' tests it.
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_KakusuTableSave, T_PARAini_KANKYO.Def_KakusuTableSave, LoadData.KakusuTableSave) = False Then
            Return False
        End If
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_TableFolder, T_PARAini_KANKYO.Def_TableFolder, LoadData.TableFolder) = False Then
            Return False
        End If

        '外字・片仮名・索引テーブル（索引テーブルはプログレスバーを進めない）
        If F_LoadB2iFile_TableList(B2iFileName, T_PARAini_KANKYO.Key_TableGAIJIDataMax, T_PARAini_KANKYO.Key_TableGAIJIData, LoadData.TableGAIJIData, True) = False Then
            Return False
        End If
        If F_LoadB2iFile_TableList(B2iFileName, T_PARAini_KANKYO.Key_TableKATADataMax, T_PARAini_KANKYO.Key_TableKATAData, LoadData.TableKATAData, True) = False Then
            Return False
        End If
        If F_LoadB2iFile_TableList(B2iFileName, T_PARAini_KANKYO.Key_TableSAKUIDDataMax, T_PARAini_KANKYO.Key_TableSAKUIDData, LoadData.TableSAKUIDData, False) = False Then
            Return False
        End If
        '番号テーブル
        If LoadData.KakusuTableSave = False Then
            If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_TableNUMBERKUGIRI, T_PARAini_KANKYO.Def_TableNUMBERKUGIRI, LoadData.TableNUMBERKUGIRI) = False Then
                Return False
            End If
            If F_LoadB2iFile_TableList(B2iFileName, T_PARAini_KANKYO.Key_TableNUMBERDataMAX, T_PARAini_KANKYO.Key_TableNUMBERData, LoadData.TableNUMBERData, True) = False Then
                Return False
            End If
        End If
        '見出しレイアウトテーブル
        If F_LoadB2iFile_TableList(B2iFileName, T_PARAini_KANKYO.Key_TableKASHIRADataMAX, T_PARAini_KANKYO.Key_TableKASHIRAData, LoadData.TableKASHIRAData, True) = False Then
            Return False
        End If
        '索引レイアウトテーブル（前後に分けない文字列）
        If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_TableSAKULAYOUTDataMax, T_PARAini_KANKYO.Def_TableSAKULAYOUTDataMax, lngTemp) = False Then
            Return False
        End If
        ' The list is cleared only after its count was read successfully. Entries are read from
        ' keys "<Key_TableSAKULAYOUTData>_i" in the main section.
        LoadData.TableSAKULAYOUTData.Clear()
        For i = 0 To lngTemp - 1
            If F_GetIniFileValue(B2iFileName, Sec, T_PARAini_KANKYO.Key_TableSAKULAYOUTData & "_" & i.ToString, T_PARAini_KANKYO.Def_TableSAKULAYOUTData, wStr) = False Then
                Return False
            End If
            LoadData.TableSAKULAYOUTData.Add(wStr)
        Next

        Return True

    End Function

    'テーブルリスト読込（値は 前の文字列 & vbTab & 後の文字列。10件ごとにプログレスバーを進める）
    Private Function F_LoadB2iFile_TableList(ByVal B2iFileName As String, ByVal KeyMax As String, ByVal KeyData As String, ByRef TableList As List(Of T_TableList), ByVal ProgressFlg As Boolean) As Boolean
        ' Fills TableList from keys "<KeyData>_0" through "<KeyData>_(count-1)" in the environment
        ' main section. Each value is split at its first tab, and BeforeStrLength is stored
        ' alongside the split parts.
        Dim i As Integer
        Dim lngTemp As Integer = 0
        Dim wStr As String = ""
        Dim TableItem As T_TableList
        Dim TabPos As Integer

        ' The count key defaults to "0", so a missing count yields an empty list.
        If F_GetIniFileValue(B2iFileName, T_PARAini_KANKYO.Sec_MainName, KeyMax, "0", lngTemp) = False Then
            Return False
        End If
        ' The list is cleared after the count was read, so a failed count read keeps the old
        ' entries.
        TableList.Clear()
        For i = 0 To lngTemp - 1
            ' The progress bar advances at i = 10, 20, 30 and so on, never at i = 0. For example,
            ' 25 entries give two calls. And evaluates all three operands but gives the same
            ' result as a short-circuit test.
            If ProgressFlg And i > 0 And i Mod 10 = 0 Then
                g_frmProgressBar.PROGRESSset()
            End If
            ' An entry with no stored value gets the empty default and becomes an entry with empty
            ' before and after strings.
            If F_GetIniFileValue(B2iFileName, T_PARAini_KANKYO.Sec_MainName, KeyData & "_" & i.ToString, "", wStr) = False Then
                Return False
            End If
            TableItem = New T_TableList
            ' InStr is 1-based and finds only the first tab. For "ab\tcd" it returns 3, Left gives
            ' "ab", and Mid from position 4 gives "cd". Any later tabs stay inside AfterString.
            TabPos = InStr(wStr, vbTab)
            If TabPos > 0 Then
                TableItem.BeforeString = Left(wStr, TabPos - 1)
                TableItem.AfterString = Mid(wStr, TabPos + 1)
            Else
                TableItem.BeforeString = wStr
                TableItem.AfterString = ""
            End If
            ' The length of BeforeString is stored with the entry. F_CheckSaveValue_TableList does
            ' not compare it.
            TableItem.BeforeStrLength = Len(TableItem.BeforeString)
            TableList.Add(TableItem)
        Next
        Return True
    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存（テキストファイル）　F_LoadB2iFile_TextFile の逆
    '-------------------------------------
    Public Function F_SaveB2iFile_TextFile(ByRef SaveData As T_TEXTFILE, ByRef B2iFileName As String) As Boolean

        ' Writes one entry per InFileNo element into six sections, one per column, with the count
        ' in the main section. The other five lists are indexed with the same i, so each must be
        ' at least as long as InFileNo.
        Dim i As Integer

        If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_MainName, T_PARAini_TEXTFILE.Key_FileMax, CStr(SaveData.InFileNo.Count), True) = False Then
            Return False
        End If
        For i = 0 To SaveData.InFileNo.Count - 1
            ' The index itself is the key: entry 3 is stored under key "3" in each of the six
            ' sections.
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_InFileNo, i.ToString, CStr(SaveData.InFileNo(i)), True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_InTextFile, i.ToString, SaveData.InTextFile(i), True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_IDTextFile, i.ToString, SaveData.IDTextFile(i), True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_MarkerTextFile, i.ToString, SaveData.MarkerTextFile(i), True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_MarkerStyleFile, i.ToString, SaveData.MarkerStyleFile(i), True) = False Then
                Return False
            End If
            If F_WriteIniFileValue(B2iFileName, T_PARAini_TEXTFILE.Sec_BackTextFile, i.ToString, SaveData.BackTextFile(i), True) = False Then
                Return False
            End If
        Next

        Return True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存（保存時の情報：OS、B2-index、MC-B2、Excel のバージョン）
    '-------------------------------------
    Public Function F_SaveB2iFile_Information(ByVal B2iFileName As String) As Boolean

        ' Records the environment at save time as four keys in the information section.
        Dim OSVersion As String = ""

        ' Only OSVersion is used from this call. If the call leaves it unchanged, the empty string
        ' is written.
        F_GetOSVersion(OSVersion)
        ' AndAlso stops at the first failed write, so later keys are skipped and the function
        ' returns False.
        Return F_WriteIniFileValue(B2iFileName, T_Information.Sec_MainName, T_Information.Key_OS_Version, OSVersion, True) _
            AndAlso F_WriteIniFileValue(B2iFileName, T_Information.Sec_MainName, T_Information.Key_B2index_Version, g_B2indexVersion, True) _
            AndAlso F_WriteIniFileValue(B2iFileName, T_Information.Sec_MainName, T_Information.Key_MCB2_Version, g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow, True) _
            AndAlso F_WriteIniFileValue(B2iFileName, T_Information.Sec_MainName, T_Information.Key_EXCEL_Version, g_ExcleVersion, True)

    End Function
    '
    '-------------------------------------
    '   索引情報ファイル書出し（タイトル行＋g_IndexInfoTitle の順の 14 項目、UTF-16）
    '-------------------------------------
    Public Function F_SaveIndexDataTable(ByVal FileName As String) As Boolean

        ' Writes the index data table as tab-separated text: the title line first, then one line
        ' per row. The columns appear in the order of g_IndexInfoTitle. Any exception makes the
        ' function return False, and the writer is closed in every case.
        Dim sw As System.IO.StreamWriter = Nothing
        Dim Dw As DataRow
        Dim WriteData As String
        Dim I As Integer

        Try
            ' Passing False for append replaces any existing file. Encoding.Unicode writes UTF-16
            ' little-endian, and StreamWriter puts its byte-order mark at the start of the file.
            sw = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Unicode)
            ' The title line is written as it is, so its columns are expected to match
            ' g_IndexInfoTitle.
            sw.Write(g_TitleLine & vbCrLf)
            For Each Dw In g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows
                WriteData = ""
                ' Tabs go only between values. For titles A, B, C and a row with 1, "", 3 the line
                ' is "1" tab "" tab "3" followed by CR LF.
                For I = 0 To g_IndexInfoTitle.Length - 1
                    If I > 0 Then
                        WriteData = WriteData & vbTab
                    End If
                    ' Each column is looked up by name. A name missing from the table throws,
                    ' which is caught, so the function returns False and leaves a partly written
                    ' file. DBNull values become the empty string through ToString.
                    WriteData = WriteData & Dw.Item(g_IndexInfoTitle(I)).ToString
                Next
                sw.Write(WriteData & vbCrLf)
            Next
            ' Returning from the Try block still runs the Finally block, so the file is closed
            ' before the caller sees True.
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Closing the writer flushes any buffered text to disk.
            If Not sw Is Nothing Then sw.Close()
        End Try

    End Function

    '==================================================================
    '   機能  : 「環境設定」のテーブルが変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_KANKYO_TableFolder() As Boolean

        ' Compares the current environment tables (g_B2iPARAData) with the snapshot held in
        ' g_B2iPARADataSaveZumi. The result is set by assigning to the function name: True unless
        ' a check finds a difference, in which case it becomes False and the function exits at
        ' once.
        Dim i As Long

        ' The default result is True, so it is returned when every comparison below finds the two
        ' sides equal.
        F_CheckSaveValue_KANKYO_TableFolder = True

        '外字・片仮名・索引・番号・見出しレイアウトテーブル
        If F_CheckSaveValue_TableList(g_B2iPARAData.Para_KANKYO.TableGAIJIData, g_B2iPARADataSaveZumi.Para_KANKYO.TableGAIJIData) = False _
            OrElse F_CheckSaveValue_TableList(g_B2iPARAData.Para_KANKYO.TableKATAData, g_B2iPARADataSaveZumi.Para_KANKYO.TableKATAData) = False _
            OrElse F_CheckSaveValue_TableList(g_B2iPARAData.Para_KANKYO.TableSAKUIDData, g_B2iPARADataSaveZumi.Para_KANKYO.TableSAKUIDData) = False _
            OrElse F_CheckSaveValue_TableList(g_B2iPARAData.Para_KANKYO.TableNUMBERData, g_B2iPARADataSaveZumi.Para_KANKYO.TableNUMBERData) = False _
            OrElse F_CheckSaveValue_TableList(g_B2iPARAData.Para_KANKYO.TableKASHIRAData, g_B2iPARADataSaveZumi.Para_KANKYO.TableKASHIRAData) = False Then
            ' OrElse stops at the first table that differs, so the remaining tables are not
            ' compared.
            F_CheckSaveValue_KANKYO_TableFolder = False
            Exit Function
        End If

        '番号テーブル区切り文字
        If g_B2iPARAData.Para_KANKYO.TableNUMBERKUGIRI <> g_B2iPARADataSaveZumi.Para_KANKYO.TableNUMBERKUGIRI Then
            ' The separator of the number table is compared as a string. VB's <> treats Nothing
            ' and "" as equal.
            F_CheckSaveValue_KANKYO_TableFolder = False
            Exit Function
        End If

        '索引レイアウトテーブル（要素数、各要素）
        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count <> g_B2iPARADataSaveZumi.Para_KANKYO.TableSAKULAYOUTData.Count Then
            ' Comparing counts first guarantees that the index loop below stays within both lists.
            F_CheckSaveValue_KANKYO_TableFolder = False
            Exit Function
        End If
        ' i is declared Long, and Option Strict Off lets it be used as a List index through
        ' implicit conversion.
        For i = 0 To g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count - 1
            ' Order matters: the same strings in a different order count as a change.
            If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData(i) <> g_B2iPARADataSaveZumi.Para_KANKYO.TableSAKULAYOUTData(i) Then
                F_CheckSaveValue_KANKYO_TableFolder = False
                Exit Function
            End If
        Next i

    End Function

    'テーブルリスト比較（要素数、次に各要素の前後の文字列。True:同じ）
    Private Function F_CheckSaveValue_TableList(ByVal List1 As List(Of T_TableList), ByVal List2 As List(Of T_TableList)) As Boolean
        ' Returns True only when both lists have the same length and every pair at the same index
        ' matches in both BeforeString and AfterString.
        Dim i As Integer
        ' A length mismatch returns False before any element is read, which also keeps the loop
        ' below within both lists.
        If List1.Count <> List2.Count Then Return False
        For i = 0 To List1.Count - 1
            ' Or evaluates both comparisons even when the first already differs; the result is the
            ' same. BeforeStrLength is not compared. For example, ("a","b") against ("a","c")
            ' returns False.
            If List1(i).BeforeString <> List2(i).BeforeString Or List1(i).AfterString <> List2(i).AfterString Then
                Return False
            End If
        Next
        Return True
    End Function

End Module
