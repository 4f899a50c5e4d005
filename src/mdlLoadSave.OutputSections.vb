' Reads and writes the marker, tab-output, command-output, back and text-file settings of a B2i
' settings file as INI-style sections and keys, through mdlOptionCommon.F_GetIniFileValue and
' F_WriteIniFileValue. Each load and save pair uses the same section and key names, so a key
' renamed in one must be renamed in its partner. A list is stored as a count key followed by one
' numbered section or numbered key per entry. A loader clears the target list, reads the count,
' then reads that many entries. Every function stops at the first call that returns False and
' passes False on, so the structure may be left partly loaded or the file partly written.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Partial Module mdlLoadSave

    ''' <summary>
    ''' Fills LoadData from the MAIN_MARKER section, the numbered MAIN_MARKER_InFileList_n sections
    ''' and the MAIN_MARKER_CommandList sections. The fourth argument of each read is the fallback
    ''' text for that key. Returns True only after every key has been read.
    ''' </summary>
    Public Function F_LoadB2iFile_Main_Marker(ByRef LoadData As T_MAIN_MARKER, ByRef B2iFileName As String) As Boolean

        Dim strTemp As String = ""
        Dim lngTemp As Integer = 0
        ' One T_FileList instance is created before the loop and reused for every entry added to
        ' MarkerFileList.
        Dim InFileData As T_FileList
        Dim i As Integer

        InFileData = New T_FileList

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerStyleUse", "False", LoadData.MarkerStyleUse) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER", "SameCommand", "True", LoadData.MarkerSame) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerCommand", "<J jkr=CUR color=""赤"",100%>", LoadData.MarkerCommand) = False Then
            Return False
        End If
        ' The count fallback is 0. A count of 0 or less makes the loop below run zero times,
        ' leaving MarkerFileList empty.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerFileListMax", "0", lngTemp) = False Then
            Return False
        End If
        ' The list is cleared first so that loading into an already used structure replaces the
        ' old entries rather than appending to them. If a read fails partway, the list keeps only
        ' the entries read so far.
        LoadData.MarkerFileList.Clear()
        For i = 0 To lngTemp - 1
            ' Entry i lives in its own section named MAIN_MARKER_InFileList_ followed by i, for
            ' example MAIN_MARKER_InFileList_0. F_SaveB2iFile_Main_Marker writes the same names.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER_InFileList_" & i.ToString, "FileName", "", strTemp) = False Then
                Return False
            End If
            InFileData.FileName = strTemp
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER_InFileList_" & i.ToString, "SectionName", "", strTemp) = False Then
                Return False
            End If
            InFileData.SectionName = strTemp
            ' FileName and SectionName are assigned from strTemp before the Add, so each pair of
            ' reads must succeed before an entry is added.
            LoadData.MarkerFileList.Add(InFileData)
        Next

        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER", "OpenOutFile", "False", LoadData.OpenOutFile) = False Then
            Return False
        End If

        '-----------------------------

        Dim strTemp2 As String = ""
        Dim lngTemp2 As Integer = 0
        Dim CommandData As T_IDCom
        Dim i2 As Integer

        ' CommandData is replaced with a new T_IDCom after each Add (see below), so later
        ' assignments go to a fresh instance rather than the one already in the list.
        CommandData = New T_IDCom

        ' Cleared before the count is read, so a failed ListMax read still leaves IDCommand empty
        ' instead of holding stale commands.
        LoadData.IDCommand.Clear()

        ' The fallback of 16 fills all sixteen positions of the label table below when the count
        ' does not come from the file.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER_CommandList", "ListMax", "16", lngTemp2) = False Then
            Return False
        End If
        ' The count is capped at 16 because the Select Case below has labels only for positions 0
        ' to 15. For example, a saved ListMax of 20 loads entries 0 to 15 and ignores sections 16
        ' to 19.
        If lngTemp2 > 16 Then lngTemp2 = 16

        For i2 = 0 To lngTemp2 - 1
            ' The SakuinID key must be readable for the load to continue, but the label stored in
            ' the entry is set from the table below.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER_CommandList_" & i2.ToString, "SakuinID", "", strTemp2) = False Then
                Return False
            End If
            ' SakuID comes from the loop position, not from the file. Entry 0 always gets 大, entry
            ' 3 gets 中, and entries 6 to 15 get the letters A to J in order. The order of the
            ' command sections in the file therefore decides which label each command is paired
            ' with.
            Select Case i2
                Case 0
                    CommandData.SakuID = "大"
                Case 1
                    CommandData.SakuID = "図表"
                Case 2
                    CommandData.SakuID = "事項"
                Case 3
                    CommandData.SakuID = "中"
                Case 4
                    CommandData.SakuID = "人物"
                Case 5
                    CommandData.SakuID = "小"
                Case 6
                    CommandData.SakuID = "A"
                Case 7
                    CommandData.SakuID = "B"
                Case 8
                    CommandData.SakuID = "C"
                Case 9
                    CommandData.SakuID = "D"
                Case 10
                    CommandData.SakuID = "E"
                Case 11
                    CommandData.SakuID = "F"
                Case 12
                    CommandData.SakuID = "G"
                Case 13
                    CommandData.SakuID = "H"
                Case 14
                    CommandData.SakuID = "I"
                Case 15
                    CommandData.SakuID = "J"
            End Select
            ' The Command key of the same numbered section supplies the only per-entry value taken
            ' from the file.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_MARKER_CommandList_" & i2.ToString, "Command", "", strTemp2) = False Then
                Return False
            End If
            CommandData.Command = strTemp2
            LoadData.IDCommand.Add(CommandData)
            ' A new instance for the next pass keeps the entry just added from being changed by
            ' the next iteration's assignments.
            CommandData = New T_IDCom
        Next

        ' Reached only after the whole command list has loaded; IDCommand then holds min(ListMax,
        ' 16) entries.
        Return True

    End Function

    '-----------------------------

    Public Function F_SaveB2iFile_Main_Marker(ByRef SaveData As T_MAIN_MARKER, ByRef B2iFileName As String) As Boolean

        ' Writes the same keys, in the same sections, that F_LoadB2iFile_Main_Marker reads. It
        ' stops and returns False at the first write that fails.
        Dim i As Integer

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerStyleUse", SaveData.MarkerStyleUse, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER", "SameCommand", SaveData.MarkerSame, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerCommand", SaveData.MarkerCommand, True) = False Then
            Return False
        End If

        ' The count is written before the entries because the loader trusts it to decide how many
        ' MAIN_MARKER_InFileList_n sections to read. Sections numbered at or above this count are
        ' never read back.
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER", "MarkerFileListMax", SaveData.MarkerFileList.Count, True) = False Then
            Return False
        End If
        ' An empty MarkerFileList writes a count of 0 and no entry sections.
        For i = 0 To SaveData.MarkerFileList.Count - 1
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER_InFileList_" & i.ToString, "FileName", SaveData.MarkerFileList(i).FileName, True) = False Then
                Return False
            End If
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER_InFileList_" & i.ToString, "SectionName", SaveData.MarkerFileList(i).SectionName, True) = False Then
                Return False
            End If
        Next

        '-----------------------------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER", "OpenOutFile", SaveData.OpenOutFile, True) = False Then
            Return False
        End If

        '-----------------------------------------------

        Dim i2 As Integer

        ' ListMax is written as the real count even if it is above 16. The loader caps it at 16,
        ' so only the first sixteen commands survive a save and reload.
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER_CommandList", "ListMax", SaveData.IDCommand.Count, True) = False Then
            Return False
        End If
        For i2 = 0 To SaveData.IDCommand.Count - 1
            ' SakuinID is written for each entry, but on load the label is rebuilt from the
            ' entry's position. Reordering IDCommand before saving therefore changes which label
            ' each command gets on reload.
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER_CommandList_" & i2.ToString, "SakuinID", SaveData.IDCommand(i2).SakuID, True) = False Then
                Return False
            End If
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_MARKER_CommandList_" & i2.ToString, "Command", SaveData.IDCommand(i2).Command, True) = False Then
                Return False
            End If
        Next

        ' True means every key and every list entry was written.
        Return True

    End Function

    '-----------------------------

    Public Function F_LoadB2iFile_Main_OutTab(ByRef LoadData As T_MAIN_OUTTAB, ByRef B2iFileName As String) As Boolean

        ' Loads MAIN_OUTTAB. The flags and separators fall back to the texts passed here, such as
        ' "," for KakoUse_Kugiri and "-" for RenbanUse_Dash.
        Dim strTemp As String = ""
        Dim lngTemp As Integer = 0
        Dim i As Integer

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "AddTitle", "True", LoadData.AddTitle) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "UseIndexListMAX", "0", lngTemp) = False Then
            Return False
        End If
        ' Cleared before the loop so that a reload replaces the list. A count of 0 or less leaves
        ' it empty.
        LoadData.UseIndexList.Clear()
        For i = 0 To lngTemp - 1
            ' Unlike the marker file list, the entries share the single section
            ' MAIN_OUTTAB_UseIndexList and use the index itself as the key name ("0", "1", ...).
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB_UseIndexList", i.ToString, "", strTemp) = False Then
                Return False
            End If
            ' An entry whose key yields empty text is still added, so the list length always
            ' equals UseIndexListMAX once the loop completes.
            LoadData.UseIndexList.Add(strTemp)
        Next

        '-----------------------------
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "SameSort", "True", LoadData.SortSame) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "SORTName", "", LoadData.SORTName) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "KakoUse", "False", LoadData.KakoUse) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "KakoUse_Kugiri", ",", LoadData.KakoUse_Kugiri) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "RenbanUse", "False", LoadData.RenbanUse) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "RenbanUse_Dash", "-", LoadData.RenbanUse_Dash) = False Then
            Return False
        End If

        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "OutFile", "", LoadData.OutFile) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTTAB", "OpenOutFile", "False", LoadData.OpenOutFile) = False Then
            Return False
        End If

        ' True only after every MAIN_OUTTAB key has been read.
        Return True

    End Function


    '-----------------------------

    Public Function F_SaveB2iFile_Main_OutTab(ByRef SaveData As T_MAIN_OUTTAB, ByRef B2iFileName As String) As Boolean

        ' Writes MAIN_OUTTAB in the key layout that F_LoadB2iFile_Main_OutTab expects.
        Dim i As Integer

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "AddTitle", SaveData.AddTitle, True) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "UseIndexListMAX", SaveData.UseIndexList.Count, True) = False Then
            Return False
        End If
        For i = 0 To SaveData.UseIndexList.Count - 1
            ' Key names are the plain indices written by i.ToString, matching the loader's lookup.
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB_UseIndexList", i.ToString, SaveData.UseIndexList(i), True) = False Then
                Return False
            End If
        Next
        '-----------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "SameSort", SaveData.SortSame, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "SORTName", SaveData.SORTName, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "KakoUse", SaveData.KakoUse, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "KakoUse_Kugiri", SaveData.KakoUse_Kugiri, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "RenbanUse", SaveData.RenbanUse, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "RenbanUse_Dash", SaveData.RenbanUse_Dash, True) = False Then
            Return False
        End If

        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "OutFile", SaveData.OutFile, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTTAB", "OpenOutFile", SaveData.OpenOutFile, True) = False Then
            Return False
        End If

        ' True means every MAIN_OUTTAB key was written.
        Return True

    End Function


    '-----------------------------

    Public Function F_LoadB2iFile_Main_OutCommand(ByRef LoadData As T_MAIN_OUTCOMMAND, ByRef B2iFileName As String) As Boolean

        ' Loads MAIN_OUTCOMMAND, which includes two parallel lists (Numble_AddString and
        ' Numble_CharaKIND) held in two separate sections but controlled by one count.
        Dim strTemp As String = ""
        Dim lngTemp As Integer = 0
        Dim i As Integer

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "SORTName", "", LoadData.SORTName) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_Use", "False", LoadData.Dou_Use) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_Mark", "", LoadData.Dou_Mark) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_HaniStart", "", LoadData.Dou_HaniStart) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_HaniEnd", "", LoadData.Dou_HaniEnd) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Numble_AddUse", "False", LoadData.Numble_AddUse) = False Then
            Return False
        End If
        ' One count, Numble_AddStringMax, sizes both parallel lists.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Numble_AddStringMax", "0", lngTemp) = False Then
            Return False
        End If
        ' Both lists are cleared together and then filled in the same iteration, so index i of
        ' each refers to the same entry once the loop completes.
        LoadData.Numble_AddString.Clear()
        LoadData.Numble_CharaKIND.Clear()
        For i = 0 To lngTemp - 1
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND_Numble_AddStringList", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.Numble_AddString.Add(strTemp)
            ' The CharaKIND entry for index i sits in its own section,
            ' MAIN_OUTCOMMAND_Numble_CharaKIND, under the same numeric key as its AddString
            ' partner.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND_Numble_CharaKIND", i.ToString, "指定なし", strTemp) = False Then
                Return False
            End If
            ' Even if the read returns empty text, the entry becomes 指定なし, so this loop never puts
            ' an empty string into Numble_CharaKIND.
            If strTemp = "" Then strTemp = "指定なし"
            LoadData.Numble_CharaKIND.Add(strTemp)
        Next

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "NumbleUse_Kugiri", ",", LoadData.NumbleUse_Kugiri) = False Then
            Return False
        End If

        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "RenbanUse", "False", LoadData.RenbanUse) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "RenbanUse_Dash", "-", LoadData.RenbanUse_Dash) = False Then
            Return False
        End If

        '-----------------------------
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Import", "False", LoadData.MCB2_Import) = False Then
            Return False
        End If
        '-----------------------------
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Document", "", LoadData.MCB2_Document) = False Then
            Return False
        End If
        ' This fallback is the parenthesised "(指定なし)", which is a different text from the bare
        ' 指定なし used for the CharaKIND entries above.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Section", "(指定なし)", LoadData.MCB2_Section) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_TextSave", "False", LoadData.MCB2_TextSave) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileTab", "", LoadData.OutFileTab) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileTagAdd", "", LoadData.OutFileTagAdd) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "ExcelOutFile", "", LoadData.ExcelOutFile) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileMCB2", "", LoadData.OutFileMCB2) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OpenOutFile", "False", LoadData.OpenOutFile) = False Then
            Return False
        End If

        ' True only after every MAIN_OUTCOMMAND key has been read.
        Return True

    End Function


    '-----------------------------

    Public Function F_SaveB2iFile_Main_OutCommand(ByRef SaveData As T_MAIN_OUTCOMMAND, ByRef B2iFileName As String) As Boolean

        ' Writes MAIN_OUTCOMMAND with the same sections and keys that
        ' F_LoadB2iFile_Main_OutCommand reads.
        Dim i As Integer

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "SORTName", SaveData.SORTName, True) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_Use", SaveData.Dou_Use, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_Mark", SaveData.Dou_Mark, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_HaniStart", SaveData.Dou_HaniStart, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Dou_HaniEnd", SaveData.Dou_HaniEnd, True) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Numble_AddUse", SaveData.Numble_AddUse, True) = False Then
            Return False
        End If


        ' The count is taken from Numble_AddString alone and is used for both parallel lists.
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "Numble_AddStringMax", SaveData.Numble_AddString.Count, True) = False Then
            Return False
        End If
        ' Precondition: Numble_CharaKIND must have at least as many entries as Numble_AddString,
        ' or indexing it below fails with an exception. Lists produced by the loader always
        ' satisfy this because they have equal lengths.
        For i = 0 To SaveData.Numble_AddString.Count - 1
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND_Numble_AddStringList", i.ToString, SaveData.Numble_AddString(i), True) = False Then
                Return False
            End If
            ' Written under the same index key as the AddString entry, so the pair reloads at the
            ' same position.
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND_Numble_CharaKIND", i.ToString, SaveData.Numble_CharaKIND(i), True) = False Then
                Return False
            End If
        Next

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "NumbleUse_Kugiri", SaveData.NumbleUse_Kugiri, True) = False Then
            Return False
        End If
        '-----------------------------

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "RenbanUse", SaveData.RenbanUse, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "RenbanUse_Dash", SaveData.RenbanUse_Dash, True) = False Then
            Return False
        End If
        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Import", SaveData.MCB2_Import, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Document", SaveData.MCB2_Document, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_Section", SaveData.MCB2_Section, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "MCB2_TextSave", SaveData.MCB2_TextSave, True) = False Then
            Return False
        End If

        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileTab", SaveData.OutFileTab, True) = False Then
            Return False
        End If
        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileTagAdd", SaveData.OutFileTagAdd, True) = False Then
            Return False
        End If
        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "ExcelOutFile", SaveData.ExcelOutFile, True) = False Then
            Return False
        End If
        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OutFileMCB2", SaveData.OutFileMCB2, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_OUTCOMMAND", "OpenOutFile", SaveData.OpenOutFile, True) = False Then
            Return False
        End If

        ' True means every MAIN_OUTCOMMAND key and list entry was written.
        Return True

    End Function

    '-----------------------------

    Public Function F_LoadB2iFile_Main_Back(ByRef LoadData As T_MAIN_BACK, ByRef B2iFileName As String) As Boolean

        ' Loads MAIN_BACK and the numbered MAIN_BACK_BackFileList_n sections, using the same
        ' one-section-per-entry layout as the marker file list.
        Dim lngTemp As Integer = 0
        Dim InFileData As T_FileList
        Dim i As Integer

        ' A single T_FileList instance is created here and reused for every entry added to
        ' BackFileList.
        InFileData = New T_FileList

        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK", "CPOSIkeep", "False", LoadData.CPOSIkeep) = False Then
            Return False
        End If
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK", "InFileSave", "False", LoadData.InFileSave) = False Then
            Return False
        End If
        ' Count fallback is 0. A count of 0 or less leaves BackFileList empty after the clear
        ' below.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK", "BackFileListMax", "0", lngTemp) = False Then
            Return False
        End If
        LoadData.BackFileList.Clear()
        For i = 0 To lngTemp - 1
            ' The reads go directly into the fields of InFileData instead of into a temporary
            ' string as in the marker loader.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK_BackFileList_" & i.ToString, "FileName", "", InFileData.FileName) = False Then
                Return False
            End If
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK_BackFileList_" & i.ToString, "SectionName", "", InFileData.SectionName) = False Then
                Return False
            End If
            ' Added only after both FileName and SectionName of section i have been read
            ' successfully.
            LoadData.BackFileList.Add(InFileData)
        Next

        '-----------------------------
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "MAIN_BACK", "OpenOutFile", "False", LoadData.OpenOutFile) = False Then
            Return False
        End If

        ' True only after every MAIN_BACK key has been read.
        Return True

    End Function


    '-----------------------------

    Public Function F_SaveB2iFile_Main_Back(ByRef SaveData As T_MAIN_BACK, ByRef B2iFileName As String) As Boolean

        ' Writes MAIN_BACK in the layout F_LoadB2iFile_Main_Back reads: the count first, then one
        ' section per entry.
        Dim i As Integer

        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK", "CPOSIkeep", SaveData.CPOSIkeep, True) = False Then
            Return False
        End If
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK", "InFileSave", SaveData.InFileSave, True) = False Then
            Return False
        End If
        ' The loader reads exactly this many MAIN_BACK_BackFileList_n sections, so higher-numbered
        ' sections are not read back.
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK", "BackFileListMax", SaveData.BackFileList.Count, True) = False Then
            Return False
        End If
        For i = 0 To SaveData.BackFileList.Count - 1
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK_BackFileList_" & i.ToString, "FileName", SaveData.BackFileList(i).FileName, True) = False Then
                Return False
            End If
            If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK_BackFileList_" & i.ToString, "SectionName", SaveData.BackFileList(i).SectionName, True) = False Then
                Return False
            End If
        Next

        '-----------------------------
        If mdlOptionCommon.F_WriteIniFileValue(B2iFileName, "MAIN_BACK", "OpenOutFile", SaveData.OpenOutFile, True) = False Then
            Return False
        End If


        ' True means every MAIN_BACK key was written.
        Return True

    End Function

    ''' <summary>
    ''' Loads the TEXTFILE lists: six parallel lists, one section per list, each keyed by the entry
    ''' index. Entry i of every list belongs to the same file set.
    ''' </summary>
    Public Function F_LoadB2iFile_TextFile(ByRef LoadData As T_TEXTFILE, ByRef B2iFileName As String) As Boolean

        Dim strTemp As String = ""
        Dim lngTemp As Integer = 0
        Dim i As Integer


        ' FileMax is the single count shared by all six lists.
        If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE", "FileMax", "0", lngTemp) = False Then
            Return False
        End If
        ' All six lists are cleared before the loop and grow by one entry each per iteration, so
        ' they stay equal in length unless a read fails partway.
        LoadData.InFileNo.Clear()
        LoadData.InTextFile.Clear()
        LoadData.IDTextFile.Clear()
        LoadData.MarkerTextFile.Clear()
        LoadData.MarkerStyleFile.Clear()
        LoadData.BackTextFile.Clear()
        For i = 0 To lngTemp - 1
            ' The InFileNo fallback is the text "1", so the value converted below starts out
            ' numeric.
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_InFileNo", i.ToString, "1", strTemp) = False Then
                Return False
            End If
            ' CInt converts the text to an integer. Text that cannot be converted raises an
            ' exception rather than making the function return False.
            LoadData.InFileNo.Add(CInt(strTemp))
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_InTextFile", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.InTextFile.Add(strTemp)
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_IDTextFile", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.IDTextFile.Add(strTemp)
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_MarkerTextFile", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.MarkerTextFile.Add(strTemp)
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_MarkerStyleFile", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.MarkerStyleFile.Add(strTemp)
            If mdlOptionCommon.F_GetIniFileValue(B2iFileName, "TEXTFILE_BackTextFile", i.ToString, "", strTemp) = False Then
                Return False
            End If
            LoadData.BackTextFile.Add(strTemp)
        Next

        ' True only after all FileMax entries of all six lists have been read.
        Return True

    End Function

End Module
