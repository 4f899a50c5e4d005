' Resets, loads and saves the program's parameter set, which is held in the global g_B2iPARAData.
' F_ClearB2i_AllParaDeta rebuilds the current, old and saved-state records. It fills them through
' per-section F_ClearB2i_* routines, each writing built-in or globally configured defaults into
' the record passed ByRef. F_LoadSaveB2iPara is the entry point. In mode 0 it validates the file,
' clears everything, reads the format version and dispatches to either the sectioned F_LoadB2iFile
' or the F_LoadB2iFilev322 path; in mode 1 it checks the target, writes each section through
' F_SaveB2iFile and then the index data table. g_frmProgressBar.PROGRESSset is stepped between
' stages, so the number of steps depends on the path taken.
Option Strict Off
Option Explicit On

Partial Module mdlLoadSave
    ''' <summary>
    ''' Fixed section names, declared with Dim at module level, so they are private to this module.
    ''' </summary>
    Dim g_SectionName() As String = {"IndexPickUp", "Generation", "WriteReturn", "IndexTab"}
    ''' <summary>
    ''' Fixed key names, private to this module like g_SectionName.
    ''' </summary>
    Dim g_KeyName() As String = {"InFile", "OutFile", "ExcelFLG", "Option1_", "Option2_", "Option3_"}

    ''' <summary>
    ''' Must run before a file is loaded, so nothing from a previously loaded parameter set
    ''' survives. F_LoadSaveB2iPara calls it after the file checks and before the version check.
    ''' </summary>
    Public Sub F_ClearB2i_AllParaDeta()
        g_B2iPARAData = New T_B2iPARAValue
        g_B2iPARAData = New T_B2iPARAValue
        g_OldB2iPARAData = New T_B2iPARAValue
        g_OldB2iPARAData = New T_B2iPARAValue
        g_B2iPARADataSaveZumi = New T_B2iPARAValue
        g_B2iPARADataSaveZumi = New T_B2iPARAValue
        ' Builds the version from the running assembly; there is no separator between Minor and
        ' Build, so version 3.25.1 yields "3.251". A successful load or save later overwrites this
        ' value.
        g_Bi4SaveVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & My.Application.Info.Version.Build
        ' KANKYO is reset first because F_ClearB2i_KANKYO also loads the lookup tables from the
        ' table folder into g_B2iPARAData.Para_KANKYO.
        F_ClearB2i_KANKYO(g_B2iPARAData.Para_KANKYO)
        F_ClearB2i_ConvTag(g_B2iPARAData.Para_ConvTag)
        F_ClearB2i_PreInput(g_B2iPARAData.Para_PreInput)
        F_ClearB2i_Main_Screen(g_B2iPARAData.Para_Main_Screen)
        F_ClearB2i_OutFolder(g_B2iPARAData.Para_OutFolder)
        F_ClearB2i_SORTList(g_B2iPARAData.Para_SORTList)
        F_ClearB2i_Op_Whole(g_B2iPARAData.Para_Op_Whole)
        F_ClearB2i_Op_Input(g_B2iPARAData.Para_Op_Input)
        F_ClearB2i_Op_OutCommand(g_B2iPARAData.Para_Op_OutCommand)
        F_ClearB2i_Op_OutExcel(g_B2iPARAData.Para_Op_OutExcel)
        F_ClearB2i_Main_Input(g_B2iPARAData.Para_Main_Input)
        F_ClearB2i_Main_Edit(g_B2iPARAData.Para_Main_Edit)
        F_ClearB2i_Main_Marker(g_B2iPARAData.Para_Main_Marker)
        ' The OutTab section is reset by F_ClearB2i_Main_Kako and the OutCommand section by
        ' F_ClearB2i_Main_Book; the routine names differ from the field names.
        F_ClearB2i_Main_Kako(g_B2iPARAData.Para_Main_OutTab)
        F_ClearB2i_Main_Book(g_B2iPARAData.Para_Main_OutCommand)
        F_ClearB2i_Main_Back(g_B2iPARAData.Para_Main_Back)
        F_ClearB2i_TextFile(g_B2iPARAData.Para_TextFile)
        ' Only six sections of g_OldB2iPARAData are reset here; its other fields keep whatever the
        ' T_B2iPARAValue constructor gives them. g_B2iPARADataSaveZumi gets no section resets at
        ' all.
        F_ClearB2i_Main_Input(g_OldB2iPARAData.Para_Main_Input)
        F_ClearB2i_Main_Edit(g_OldB2iPARAData.Para_Main_Edit)
        F_ClearB2i_Main_Marker(g_OldB2iPARAData.Para_Main_Marker)
        F_ClearB2i_Main_Book(g_OldB2iPARAData.Para_Main_OutCommand)
        F_ClearB2i_Main_Back(g_OldB2iPARAData.Para_Main_Back)
        F_ClearB2i_TextFile(g_OldB2iPARAData.Para_TextFile)
    End Sub

    ''' <summary>
    ''' Gives every file-name list a new, empty list, so later Add calls never meet Nothing and no
    ''' entries are shared with a previous load.
    ''' </summary>
    Public Sub F_ClearB2i_TextFile(ByRef CrearData As T_TEXTFILE)
        CrearData.InFileNo = New List(Of Integer)
        CrearData.InTextFile = New List(Of String)
        CrearData.IDTextFile = New List(Of String)
        CrearData.MarkerTextFile = New List(Of String)
        CrearData.MarkerStyleFile = New List(Of String)
        CrearData.BackTextFile = New List(Of String)
        CrearData.PreInTextFileList = New List(Of String)
        CrearData.PreOutTextFileList = New List(Of String)
        CrearData.ConvInTextFileList = New List(Of String)
        CrearData.ConvOutTextFileList = New List(Of String)
    End Sub

    ''' <summary>
    ''' Besides empty file lists, seeds ConvTagList with ten default rows.
    ''' </summary>
    Public Sub F_ClearB2i_ConvTag(ByRef CrearData As T_ConvTag)
        CrearData.InFileList = New List(Of T_FileList)
        CrearData.OutFileList = New List(Of T_FileList)
        CrearData.Conv_NiniFolder = True
        CrearData.OutFolderName = ""
        CrearData.Conv_SameInFile = False
        CrearData.ConvTagList = New List(Of T_ConvTagListItem)
        Dim TagListItemX As New T_ConvTagListItem
        TagListItemX = New T_ConvTagListItem
        For I As Integer = 0 To 9
            ' A new item each pass keeps the ten rows distinct even if T_ConvTagListItem is a
            ' reference type. Reusing one instance would add the same object ten times.
            TagListItemX = New T_ConvTagListItem
            ' n and Kankei both hold the loop index as text, so the rows run "0"/"0" through
            ' "9"/"9", each with the same SakuinID.
            TagListItemX.n = I.ToString
            TagListItemX.SakuinID = "大"
            TagListItemX.Kankei = I.ToString
            CrearData.ConvTagList.Add(TagListItemX)
        Next
        CrearData.OpenOutFile = False
    End Sub

    ''' <summary>
    ''' Takes its values from g_KankyoDefault when that record names a table folder; otherwise it
    ''' uses built-in defaults.
    ''' </summary>
    Public Sub F_ClearB2i_KANKYO(ByRef CrearData As T_KANKYO)
        CrearData.TableGAIJIData = New List(Of T_TableList)
        CrearData.TableKASHIRAData = New List(Of T_TableList)
        CrearData.TableKATAData = New List(Of T_TableList)
        CrearData.TableNUMBERData = New List(Of T_TableList)
        CrearData.TableSAKUIDData = New List(Of T_TableList)
        CrearData.TableSAKULAYOUTData = New List(Of String)
        ' The version stamp always comes from the program's g_B2indexVersion, not from any loaded
        ' file.
        CrearData.B2index_Version = g_B2indexVersion
        ' An empty TableFolder in g_KankyoDefault is the test for "no configured defaults". When
        ' it is set, all five values below are copied from g_KankyoDefault, even ones that may be
        ' empty there.
        If g_KankyoDefault.TableFolder = "" Then
            CrearData.TableFolder = "Table"
            CrearData.Log_Output = True
            CrearData.MCB2_Version = mdlMCB2.F_GetB2autoNowVersion
            CrearData.Log_SuccessDel = False
            CrearData.KakusuTableSave = True
        Else
            CrearData.TableFolder = g_KankyoDefault.TableFolder
            CrearData.Log_Output = g_KankyoDefault.Log_Output
            CrearData.MCB2_Version = g_KankyoDefault.MCB2_Version
            CrearData.Log_SuccessDel = g_KankyoDefault.Log_SuccessDel
            CrearData.KakusuTableSave = g_KankyoDefault.KakusuTableSave
        End If
        ' Tables are read into g_B2iPARAData.Para_KANKYO, the same record F_ClearB2i_AllParaDeta
        ' passes in. TableFolder must be assigned before this call.
        F_LoadTableFolder(CrearData.TableFolder, g_B2iPARAData.Para_KANKYO)
        ' Set after the If block, so Log_Maximum is 1000 whichever default source was used.
        CrearData.Log_Maximum = 1000
    End Sub

    Public Sub F_ClearB2i_PreInput(ByRef CrearData As T_PreInput)
        CrearData.InFileList = New List(Of T_FileList)
        CrearData.OutFileList = New List(Of T_FileList)
        CrearData.AutoTag_NiniFolder = True
        CrearData.OutFolderName = ""
        CrearData.AutoTag_SameInFile = False
        CrearData.AutoTag_InFileIndex = True
        CrearData.AutoTag_TableUse = False
        CrearData.AutoTag_TableFile = ""
        CrearData.AutoAdd_ClearSetTag = False
        CrearData.AutoAdd_OverWrite = False
        CrearData.OpenOutFile = False
    End Sub

    ''' <summary>
    ''' Starts from built-in suffix strings and replaces them with g_OutFileDefault only when that
    ''' record is fully filled in.
    ''' </summary>
    Public Sub F_ClearB2i_OutFolder(ByRef CrearData As T_OutFolder)
        CrearData.SameInFile = True
        CrearData.NiniFolder = False
        CrearData.NiniFolderName = ""
        CrearData.ID_AddString = "_ID"
        CrearData.Marker_AddString = "_マーカー"
        CrearData.Back_AddString = "_書戻"
        CrearData.SakuinInfoFile = "_索引情報"
        CrearData.KakoSakuin = "_タブ区切り索引"
        CrearData.BookTagAddSakuin = "_コマンド付き索引"
        CrearData.TagConv = "_変換後"
        CrearData.PreInput = "_変換後"
        CrearData.SagyoFolder = ""
        ' All seven of these fields must be non-empty to copy. For example, if only PreInput is ""
        ' in g_OutFileDefault, nothing is copied and every built-in suffix stays. ID_AddString is
        ' not tested, so it is copied even when it is empty.
        If g_OutFileDefault.SakuinInfoFile <> "" And g_OutFileDefault.Marker_AddString <> "" And _
            g_OutFileDefault.Back_AddString <> "" And g_OutFileDefault.KakoSakuin <> "" And g_OutFileDefault.BookTagAddSakuin <> "" And _
            g_OutFileDefault.TagConv <> "" And g_OutFileDefault.PreInput <> "" Then
            CrearData.SakuinInfoFile = g_OutFileDefault.SakuinInfoFile
            CrearData.ID_AddString = g_OutFileDefault.ID_AddString
            CrearData.Marker_AddString = g_OutFileDefault.Marker_AddString
            CrearData.Back_AddString = g_OutFileDefault.Back_AddString
            CrearData.KakoSakuin = g_OutFileDefault.KakoSakuin
            CrearData.BookTagAddSakuin = g_OutFileDefault.BookTagAddSakuin
            CrearData.TagConv = g_OutFileDefault.TagConv
            CrearData.PreInput = g_OutFileDefault.PreInput
        End If
    End Sub

    ''' <summary>
    ''' The new empty list goes to the global g_B2iPARAData.Para_SORTList itself; the only caller
    ''' here passes that same field.
    ''' </summary>
    Public Sub F_ClearB2i_SORTList(ByRef CrearData As List(Of T_SORTList))
        g_B2iPARAData.Para_SORTList = New List(Of T_SORTList)
    End Sub

    Public Sub F_ClearB2i_Op_Whole(ByRef CrearData As T_OPTION_WHOLE)
        CrearData.Hani_Honbun = True
        CrearData.Hani_TextBox = False
        CrearData.Hani_TableObject = False
        CrearData.Supple_Auto = True
        CrearData.Supple_Non = False
    End Sub

    Public Sub F_ClearB2i_Op_Input(ByRef CrearData As T_OPTION_INPUT)
        CrearData.IDAdd_Consecutive = False
    End Sub

    Public Sub F_ClearB2i_Op_OutCommand(ByRef CrearData As T_OPTION_OUTCOMMAND)
        CrearData.Same_SakuinID = True
        CrearData.Same_Bunrui = False
        CrearData.Same_Nini = False
        CrearData.Same_NiniList = New List(Of String)
        CrearData.Nomble_Kugiri = False
        CrearData.Nomble_Used = False
        CrearData.MCB2Import_Save = False
    End Sub

    Public Sub F_ClearB2i_Op_OutExcel(ByRef CrearData As T_OPTION_OUTEXCEL)
        CrearData.CircleMain = True
        CrearData.Main_Start = "【"
        CrearData.Main_End = "】"
        CrearData.Main_AddCol = False
        CrearData.Same_ViewNom = True
        CrearData.Same_OmitNom = False
        CrearData.Same_NArrange = False
        CrearData.UseNom_NotView = False
        CrearData.UseNom_View = True
        CrearData.DelSakuin_Show = True
    End Sub

    Public Sub F_ClearB2i_Main_Screen(ByRef CrearData As T_MAIN_SCREEN)
        CrearData.TreeViewIndex = 2
    End Sub

    ''' <summary>
    ''' Clearing InFileList and SakuOutFileName here also affects saving: F_LoadSaveB2iPara writes
    ''' the index table only when SakuOutFileName is non-empty.
    ''' </summary>
    Public Sub F_ClearB2i_Main_Input(ByRef CrearData As T_MAIN_INPUT)
        CrearData.InFileList = New List(Of T_FileList)
        CrearData.SakuOutFileName = ""
    End Sub

    Public Sub F_ClearB2i_Main_Edit(ByRef CrearData As T_MAIN_EDIT)
        CrearData.IndexList_ColView = New List(Of String)
        ' Takes the first 14 titles (indexes 0 to 13), so g_IndexInfoTitle must hold at least 14
        ' entries or this throws IndexOutOfRangeException.
        For I As Integer = 0 To 13
            CrearData.IndexList_ColView.Add(g_IndexInfoTitle(I))
        Next
        CrearData.IndexList_FixCol = -1
        ' Index 5 of g_DefSortName is the default sort for this section and for the OutTab and
        ' OutCommand sections, so that array needs at least six entries.
        CrearData.SORTName = g_DefSortName(5)
        CrearData.SakuinInfoFile = ""
        CrearData.IndexDataTable = New DataTable
        ' Replaces the table created on the previous line with the named table from
        ' g_IndexDataSet. The record then refers to that shared table rather than a copy.
        ' Tables(name) yields Nothing when no table has that name.
        CrearData.IndexDataTable = g_IndexDataSet.Tables(g_DataTableName)
    End Sub

    ''' <summary>
    ''' Seeds sixteen IDCommand rows, one per SakuID, all with the same default insert command.
    ''' </summary>
    Public Sub F_ClearB2i_Main_Marker(ByRef CrearData As T_MAIN_MARKER)
        CrearData.MarkerStyleUse = True
        CrearData.MarkerSame = True
        CrearData.IDCommand = New List(Of T_IDCom)
        Dim IDCommandX As New T_IDCom
        Dim I As Integer = 0
        ' Chr(34) places double quotes around the color value inside the command text.
        Dim Default_InsertCommand As String = "<J jkr=CUR color=" & Chr(34) & "赤" & Chr(34) & ",100%>"

        ' Each index 0 to 15 has its own Case, so every added row gets a SakuID. A new T_IDCom
        ' each pass keeps the rows separate.
        For I = 0 To 15
            IDCommandX = New T_IDCom
            Select Case I
                Case 0
                    IDCommandX.SakuID = "大"
                    IDCommandX.Command = Default_InsertCommand
                Case 1
                    IDCommandX.SakuID = "図表"
                    IDCommandX.Command = Default_InsertCommand
                Case 2
                    IDCommandX.SakuID = "事項"
                    IDCommandX.Command = Default_InsertCommand
                Case 3
                    IDCommandX.SakuID = "中"
                    IDCommandX.Command = Default_InsertCommand
                Case 4
                    IDCommandX.SakuID = "人物"
                    IDCommandX.Command = Default_InsertCommand
                Case 5
                    IDCommandX.SakuID = "小"
                    IDCommandX.Command = Default_InsertCommand
                Case 6
                    IDCommandX.SakuID = "A"
                    IDCommandX.Command = Default_InsertCommand
                Case 7
                    IDCommandX.SakuID = "B"
                    IDCommandX.Command = Default_InsertCommand
                Case 8
                    IDCommandX.SakuID = "C"
                    IDCommandX.Command = Default_InsertCommand
                Case 9
                    IDCommandX.SakuID = "D"
                    IDCommandX.Command = Default_InsertCommand
                Case 10
                    IDCommandX.SakuID = "E"
                    IDCommandX.Command = Default_InsertCommand
                Case 11
                    IDCommandX.SakuID = "F"
                    IDCommandX.Command = Default_InsertCommand
                Case 12
                    IDCommandX.SakuID = "G"
                    IDCommandX.Command = Default_InsertCommand
                Case 13
                    IDCommandX.SakuID = "H"
                    IDCommandX.Command = Default_InsertCommand
                Case 14
                    IDCommandX.SakuID = "I"
                    IDCommandX.Command = Default_InsertCommand
                Case 15
                    IDCommandX.SakuID = "J"
                    IDCommandX.Command = Default_InsertCommand
            End Select
            CrearData.IDCommand.Add(IDCommandX)
        Next
        ' MarkerCommand gets the same text as every IDCommand row.
        CrearData.MarkerCommand = Default_InsertCommand
        CrearData.MarkerFileList = New List(Of T_FileList)
        CrearData.OpenOutFile = False
    End Sub

    ''' <summary>
    ''' Resets the record stored in Para_Main_OutTab.
    ''' </summary>
    Public Sub F_ClearB2i_Main_Kako(ByRef CrearData As T_MAIN_OUTTAB)
        CrearData.AddTitle = True
        CrearData.UseIndexList = New List(Of String)
        CrearData.SortSame = True
        CrearData.SORTName = g_DefSortName(5)
        CrearData.KakoUse = False
        CrearData.KakoUse_Kugiri = ","
        CrearData.RenbanUse = False
        CrearData.RenbanUse_Dash = "-"
        CrearData.OutFile = ""
        CrearData.OpenOutFile = False
    End Sub

    ''' <summary>
    ''' Resets the record stored in Para_Main_OutCommand. Its numbering lists start empty rather
    ''' than Nothing.
    ''' </summary>
    Public Sub F_ClearB2i_Main_Book(ByRef CrearData As T_MAIN_OUTCOMMAND)
        CrearData.SORTName = g_DefSortName(5)
        CrearData.Dou_Use = False
        CrearData.Dou_Mark = ""
        CrearData.Dou_HaniStart = ""
        CrearData.Dou_HaniEnd = ""
        CrearData.Numble_AddUse = False
        CrearData.Numble_AddString = New List(Of String)
        CrearData.Numble_CharaKIND = New List(Of String)
        CrearData.NumbleUse_Kugiri = ","
        CrearData.RenbanUse = False
        CrearData.RenbanUse_Dash = "-"
        CrearData.MCB2_Import = False
        CrearData.MCB2_Document = ""
        CrearData.MCB2_Section = "(指定なし)"
        CrearData.MCB2_TextSave = False
        CrearData.OutFileTab = ""
        CrearData.OutFileTagAdd = ""
        CrearData.ExcelOutFile = ""
        CrearData.OutFileMCB2 = ""
        CrearData.OpenOutFile = False
    End Sub

    Public Sub F_ClearB2i_Main_Back(ByRef CrearData As T_MAIN_BACK)
        CrearData.CPOSIkeep = False
        CrearData.InFileSave = False
        CrearData.BackFileList = New List(Of T_FileList)
        CrearData.OpenOutFile = False
    End Sub

    ''' <summary>
    ''' LoadSaveMode 0 loads B2iFileName into g_B2iPARAData; 1 saves g_B2iPARAData to it. Any other
    ''' value runs neither branch and returns True. On False, ErrMessage carries the text for the
    ''' user, though it is empty when F_SaveB2iFile fails.
    ''' </summary>
    Public Function F_LoadSaveB2iPara(ByVal LoadSaveMode As Integer _
                                      , ByVal B2iFileName As String _
                                      , ByRef ErrMessage As String) As Boolean
        ErrMessage = ""
        Dim Bi4Version As String = ""
        ' Any exception is caught, and the function returns False with the exception's
        ' message in ErrMessage.
        Try
            ' Load path: clear the cancel flag, check that the file exists and has one of the two
            ' accepted extensions, then reset all data before reading.
            If LoadSaveMode = 0 Then
                g_gblnCancelFlag = False
                g_frmProgressBar.PROGRESSset()
                If F_ExistFile(B2iFileName, True) = False Then
                    ErrMessage = "ファイルが存在しません。" & "「" & B2iFileName & "」"
                    Return False
                End If
                ' Only the file's extension is lowercased; g_ExtensionB2i and g_ExtensionBi4 are
                ' compared as they are, so they must be lowercase to match.
                If LCase(F_GetFileExtension(B2iFileName, False)) <> g_ExtensionB2i And _
                LCase(F_GetFileExtension(B2iFileName, False)) <> g_ExtensionBi4 Then
                    ErrMessage = "設定ファイルでが読み込めません。" & "「" & B2iFileName & "」"
                    Return False
                End If
                ' Clearing happens before the version check. A load that fails from here on leaves
                ' g_B2iPARAData holding defaults, not the earlier parameter set.
                F_ClearB2i_AllParaDeta()
                g_frmProgressBar.PROGRESSset()
                Bi4Version = F_CheckParaVersion(B2iFileName)
                ' Files whose version reads exactly "3.22" go through the three-step v3.22 loader
                ' with PropertyFile.ini under g_MYBasePath. Any other string, including newer
                ' versions, uses the sectioned loader.
                If Bi4Version = "3.22" Then
                    If F_LoadB2iFilev322(B2iFileName, g_MYBasePath & "PropertyFile.ini", ErrMessage) = False Then
                        ' The loader's own ErrMessage is replaced by this generic message.
                        ErrMessage = "パラメータファイル読込で失敗しました。"
                        Return False
                    End If
                    g_Bi4SaveVersion = Bi4Version
                Else
                    If F_LoadB2iFile(B2iFileName) = False Then
                        ErrMessage = "パラメータファイル読込で失敗しました。"
                        Return False
                    End If
                    ' Records the version read from the file, replacing the value
                    ' F_ClearB2i_AllParaDeta computed.
                    g_Bi4SaveVersion = Bi4Version
                End If
                g_frmProgressBar.PROGRESSset()
            ElseIf LoadSaveMode = 1 Then
                g_frmProgressBar.PROGRESSset()
                ' Save path: check that the target can be written, write all sections, then stamp
                ' g_Bi4SaveVersion with the program's own version.
                If F_CheckFileSave(B2iFileName) = False Then
                    ErrMessage = "ファイルが書き込み可能か確認してください。" & "「" & B2iFileName & "」"
                    Return False
                End If
                g_frmProgressBar.PROGRESSset()
                If F_SaveB2iFile(B2iFileName) = False Then
                    ErrMessage = ""
                    Return False
                End If
                g_Bi4SaveVersion = g_B2indexVersion
                ' The index data table is written only when an output name is set and the table
                ' has at least one row; an empty table is silently skipped. Both operands are
                ' always evaluated because And does not short-circuit.
                If g_B2iPARAData.Para_Main_Input.SakuOutFileName <> "" And g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count > 0 Then
                    If F_SaveIndexDataTable(g_B2iPARAData.Para_Main_Input.SakuOutFileName) = False Then
                        ErrMessage = "索引情報ファイルを書出しできませんでした。" & vbCrLf & "ファイルが上書き可能か確認してください。"
                        Return False
                    End If
                End If
                g_frmProgressBar.PROGRESSset()
            End If
            ErrMessage = ""
            Return True
        Catch ex As Exception
            ErrMessage = ex.Message
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads B2index_Version from the KANKYO section, with "3.22" as the fallback. A file lacking
    ''' the key is therefore treated as the v3.22 format. Both extension branches read the same key.
    ''' </summary>
    Public Function F_CheckParaVersion(ByVal B2iFileName As String) As String
        Dim EntryValue As String = ""
        If LCase(F_GetFileExtension(B2iFileName, False)) = LCase(g_ExtensionBi4) Then
            F_GetIniFileValue(B2iFileName, "KANKYO", "B2index_Version", "3.22", EntryValue)
            Return EntryValue
        Else
            F_GetIniFileValue(B2iFileName, "KANKYO", "B2index_Version", "3.22", EntryValue)
            Try
                Return EntryValue
            Catch ex As Exception
                Return "3.22"
            End Try
        End If
    End Function

    ''' <summary>
    ''' Writes the sections one after another in a fixed order and stops at the first one that
    ''' reports failure. Earlier sections are not rolled back here.
    ''' </summary>
    Public Function F_SaveB2iFile(ByVal B2iFileName As String) As Boolean

        ' The result of the information section is not acted on, so the save continues even if
        ' that write fails.
        If F_SaveB2iFile_Information(B2iFileName) = False Then
        End If
        If F_SaveB2iFile_Main_Screen(g_B2iPARAData.Para_Main_Screen, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_Input(g_B2iPARAData.Para_Main_Input, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_Marker(g_B2iPARAData.Para_Main_Marker, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_Edit(g_B2iPARAData.Para_Main_Edit, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_Back(g_B2iPARAData.Para_Main_Back, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_OutTab(g_B2iPARAData.Para_Main_OutTab, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Main_OutCommand(g_B2iPARAData.Para_Main_OutCommand, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Op_Whole(g_B2iPARAData.Para_Op_Whole, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Op_Input(g_B2iPARAData.Para_Op_Input, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Op_OutCommand(g_B2iPARAData.Para_Op_OutCommand, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_Op_OutExcel(g_B2iPARAData.Para_Op_OutExcel, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_ConvTag(g_B2iPARAData.Para_ConvTag, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_PreInput(g_B2iPARAData.Para_PreInput, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_OutFolder(g_B2iPARAData.Para_OutFolder, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_SORTList(g_B2iPARAData.Para_SORTList, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_KANKYO(g_B2iPARAData.Para_KANKYO, B2iFileName) = False Then
            Return False
        End If
        If F_SaveB2iFile_TextFile(g_B2iPARAData.Para_TextFile, B2iFileName) = False Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the same sections in the same order as F_SaveB2iFile, without the information section.
    ''' On the first failure it returns False. Sections read before that point keep their loaded
    ''' values; later ones keep the defaults set by F_ClearB2i_AllParaDeta.
    ''' </summary>
    Public Function F_LoadB2iFile(ByVal B2iFileName As String) As Boolean
        If F_LoadB2iFile_Main_Screen(g_B2iPARAData.Para_Main_Screen, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_Input(g_B2iPARAData.Para_Main_Input, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_Marker(g_B2iPARAData.Para_Main_Marker, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_Edit(g_B2iPARAData.Para_Main_Edit, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_Back(g_B2iPARAData.Para_Main_Back, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_OutTab(g_B2iPARAData.Para_Main_OutTab, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Main_OutCommand(g_B2iPARAData.Para_Main_OutCommand, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Op_Whole(g_B2iPARAData.Para_Op_Whole, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Op_Input(g_B2iPARAData.Para_Op_Input, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Op_OutCommand(g_B2iPARAData.Para_Op_OutCommand, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_Op_OutExcel(g_B2iPARAData.Para_Op_OutExcel, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_ConvTag(g_B2iPARAData.Para_ConvTag, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_PreInput(g_B2iPARAData.Para_PreInput, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_OutFolder(g_B2iPARAData.Para_OutFolder, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_SORTList(g_B2iPARAData.Para_SORTList, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_KANKYO(g_B2iPARAData.Para_KANKYO, B2iFileName) = False Then
            Return False
        End If
        If F_LoadB2iFile_TextFile(g_B2iPARAData.Para_TextFile, B2iFileName) = False Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Loads a v3.22 file in three stages: file names, then parameter values, then settings from
    ''' the separate property file. Each stage may fill ErrMessage, and the first failure stops the
    ''' sequence.
    ''' </summary>
    Public Function F_LoadB2iFilev322(ByVal B2iFileName As String _
                                      , ByVal PropertyFile As String _
                                      , ByRef ErrMessage As String) As Boolean
        ErrMessage = ""
        g_frmProgressBar.PROGRESSset()
        If F_LoadB2iFilev322_FileName(B2iFileName, ErrMessage) = False Then
            Return False
        End If
        g_frmProgressBar.PROGRESSset()
        If F_LoadB2iFilev322_ParaValue(B2iFileName, ErrMessage) = False Then
            Return False
        End If
        g_frmProgressBar.PROGRESSset()
        If F_LoadB2iFilev322_PropertyFile(PropertyFile, ErrMessage) = False Then
            Return False
        End If
        g_frmProgressBar.PROGRESSset()
        Return True
    End Function

    ''' <summary>
    ''' Reads the table folder and the consecutive-ID setting from the property file into
    ''' g_B2iPARAData. Any exception outside the inner Try gives a generic message and False.
    ''' </summary>
    Public Function F_LoadB2iFilev322_PropertyFile(ByRef PropertyFile As String, ByRef ErrMessage As String) As Boolean
        ErrMessage = ""
        Dim TableFolderBase As String = ""
        Try
            ' The folder name is relative to g_MYBasePath; "table" is used when the key is absent.
            F_GetIniFileValue(PropertyFile, "KANKYO", "TableFolder", "table", TableFolderBase)
            ' A configured folder that does not exist falls back to "table". For example, a key
            ' value naming a missing folder ends up as "table".
            If F_ExistDirectory(g_MYBasePath & TableFolderBase) = False Then
                TableFolderBase = "table"
            End If
            g_B2iPARAData.Para_KANKYO.TableFolder = TableFolderBase
            ' Tables are loaded only if the chosen folder exists. If even "table" is missing, the
            ' KANKYO table lists stay as F_ClearB2i_KANKYO left them.
            If F_ExistDirectory(g_MYBasePath & g_B2iPARAData.Para_KANKYO.TableFolder) Then
                F_LoadTableFolder(g_B2iPARAData.Para_KANKYO.TableFolder, g_B2iPARAData.Para_KANKYO)
            End If
            Try
                ' TableFolderBase is reused here to hold the text of this setting.
                F_GetIniFileValue(PropertyFile, "KANKYO", "AddIDConsecutiveCheck", "False", TableFolderBase)
                ' With Option Strict Off, the string converts implicitly to Boolean: "True" gives
                ' True, while text such as "abc" throws InvalidCastException. The inner Catch
                ' turns that into False.
                g_B2iPARAData.Para_Op_Input.IDAdd_Consecutive = TableFolderBase
            Catch ex As Exception
                g_B2iPARAData.Para_Op_Input.IDAdd_Consecutive = False
            End Try
            Return True
        Catch ex As Exception
            ErrMessage = "パラメータファイル読込で失敗しました。"
            Return False
        Finally
        End Try
    End Function
End Module
