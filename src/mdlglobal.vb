''' <summary>
''' Holds the application-wide shared state: fixed strings and paths, the typed setting structures,
''' and the column and sort-name tables the rest of the program reads by index. Settings come in
''' pairs of structures. One holds a section name (Sec_), key names (Key_) and default values
''' (Def_). The other, the T_* structure matched by field name, holds the typed values.
''' T_B2iPARAValue gathers one typed structure per area, and g_B2iPARAData, g_OldB2iPARAData and
''' g_B2iPARADataSaveZumi each hold a whole set. Module fields initialize in declaration order, so
''' arrays built from earlier arrays, and the forms created with New, exist before any other code
''' reads them.
''' </summary>
Module mdlglobal
    ''' <summary>
    ''' Gathers the Japanese message texts shown to the user. Each is a Const, so it is read through
    ''' the type name, as in T_ErrMSG.File_Nothing, without creating an instance.
    ''' </summary>
    Public Structure T_ErrMSG
        Dim Dummy As String

        Public Const File_Nothing As String = "ファイルが存在しません。"
        Public Const File_NoSave As String = "ファイルが上書きできません。"
        Public Const File_CheckSave As String = "ファイルが書き込み可能か確認してください。"

        Public Const ParaFile_ErrSave As String = "設定ファイルを保存できませんでした。"
        Public Const ParaFile_ErrLoad As String = "パラメータファイル読込で失敗しました。"
        Public Const SORT_NoDelete As String = "削除できません。"

    End Structure

    Public Const g_AppliTitle As String = "B2-index"
    ''' <summary>
    ''' Default name for a document that has not been saved yet. It ends in the same extension as
    ''' g_ExtensionBi4, not g_ExtensionB2i.
    ''' </summary>
    Public Const g_NewNameB2i As String = "新規.bi4"
    Public g_LogFile As String
    ''' <summary>
    ''' Declared As Object, so every member call through it is resolved at run time and type
    ''' mistakes show up only when the call runs.
    ''' </summary>
    Public g_AppMCB2 As Object

    Public ReturnVal As Integer = 0

    ''' <summary>
    ''' Minor and Build are joined with no separator between them. For example, Major 4, Minor 0 and
    ''' Build 1 give "4.01", so this is not a dotted three-part version string.
    ''' </summary>
    Public g_B2indexVersion As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & My.Application.Info.Version.Build
    ''' <summary>
    ''' Built from the same expression as g_B2indexVersion, so the two strings start equal until
    ''' code assigns one of them.
    ''' </summary>
    Public g_Bi4SaveVersion As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & My.Application.Info.Version.Build
    ''' <summary>
    ''' Both extension strings lack a leading dot, so building a file name needs one added. For
    ''' example, "x" &amp; "." &amp; g_ExtensionBi4 gives "x.bi4".
    ''' </summary>
    Public g_ExtensionBi4 As String = "bi4"
    Public g_ExtensionB2i As String = "b2i"
    Public g_ChangeMCB2Version As Boolean = True
    ''' <summary>
    ''' Only the outer list is created here. Each inner List(Of T_TableList) must be created before
    ''' it is added to the outer list.
    ''' </summary>
    Public g_RepCommentTable As New List(Of List(Of T_TableList))

    Public g_PerlPath As String
    Public g_ActivePerlPath As String
    ''' <summary>
    ''' A bare folder name with no path or trailing backslash.
    ''' </summary>
    Public g_tmpNativeFolder As String = "B2index"

    ''' <summary>
    ''' Ends in a backslash, so file names are appended directly. With a startup folder D:\Tool,
    ''' g_MYBasePath &amp; "a.txt" gives "D:\Tool\a.txt".
    ''' </summary>
    Public g_MYBasePath As String = Application.StartupPath & "\"

    ''' <summary>
    ''' Built from Application.StartupPath with its own backslash, so it points into the same folder
    ''' as g_MYBasePath.
    ''' </summary>
    Public g_HelpFile As String = Application.StartupPath & "\B2-IndexUsersGuide.pdf"
    Public g_MenuUsedFileList As New List(Of String)

    ''' <summary>
    ''' Starts as an empty string. The g_INISetName property reads and writes this same field, so
    ''' setting either one changes both.
    ''' </summary>
    Public g_B2iFilename As String = ""

    ''' <summary>
    ''' g_TABLEfolderName has no trailing backslash but g_TABLEUserFolder has one, so code joining
    ''' them must add the separator only for the first.
    ''' </summary>
    Public g_TABLEfolderName As String = "Table"
    Public g_TABLEUserFolder As String = "B2indexUserTable\"

    Structure T_IDXSplitParts       'タグ分割するためのパーツ
        Dim StartTag As String      '開始タグ
        Dim MidTag As String        '途中で余分なスペースやCR,LF,Tabがある場合
        Dim EndTag As String        '終了タグ
        Dim TagNum As String        'IDや関係の番号
    End Structure

    ''' <summary>
    ''' All twelve fields are String, including the rectangle edges and coordinates, so any
    ''' arithmetic on them needs an explicit conversion first.
    ''' </summary>
    Structure T_CPOSI
        Dim Sec_Name As String
        Dim Nom1 As String
        Dim Nom2 As String
        Dim Dan_Number As String
        Dim Row_RecLeft As String
        Dim Row_RecTop As String
        Dim Row_RecRight As String
        Dim Row_RecBottom As String
        Dim Row_TCX As String
        Dim Row_TCY As String
        Dim Row_Deep As String
        Dim Row_Dir As String
    End Structure

    ''' <summary>
    ''' A single Integer. Its default comes from T_PARAIni_MAIN_SCREEN.Def_TreeViewIndex, the text
    ''' "2".
    ''' </summary>
    Structure T_MAIN_SCREEN
        Dim TreeViewIndex As Integer
    End Structure

    ''' <summary>
    ''' Gathers one typed structure per setting area. Declaring a T_B2iPARAValue creates none of the
    ''' Lists or the DataTable nested in its members, so they are Nothing until code assigns them.
    ''' </summary>
    Structure T_B2iPARAValue
        Dim Para_ConvTag As T_ConvTag
        Dim Para_PreInput As T_PreInput
        Dim Para_OutFolder As T_OutFolder
        ''' <summary>
        ''' A plain list field, unlike the other members, which are structures. Its items are
        ''' T_SORTList values, each with its own key list.
        ''' </summary>
        Dim Para_SORTList As List(Of T_SORTList)
        Dim Para_KANKYO As T_KANKYO
        Dim Para_Op_Whole As T_OPTION_WHOLE
        Dim Para_Op_Input As T_OPTION_INPUT
        Dim Para_Op_OutCommand As T_OPTION_OUTCOMMAND
        Dim Para_Op_OutExcel As T_OPTION_OUTEXCEL
        '--------------------------------------------------------------------------------------------------
        Dim Para_Main_Screen As T_MAIN_SCREEN
        Dim Para_Main_Input As T_MAIN_INPUT
        Dim Para_Main_Marker As T_MAIN_MARKER
        Dim Para_Main_Edit As T_MAIN_EDIT
        Dim Para_Main_Back As T_MAIN_BACK
        Dim Para_Main_OutTab As T_MAIN_OUTTAB
        Dim Para_Main_OutCommand As T_MAIN_OUTCOMMAND
        Dim Para_TextFile As T_TEXTFILE
    End Structure

    ''' <summary>
    ''' Follows the module's settings pattern. Sec_MainName is the section, each Key_ is a key name,
    ''' and the matching Def_ is its default written as text even for Boolean fields. For example,
    ''' Def_AutoTag_NiniFolder "True" must become True in T_PreInput.AutoTag_NiniFolder.
    ''' </summary>
    Structure T_PARAIni_PreInput
        Dim Dummy As String

        Public Const Sec_MainName As String = "PREINPUT"

        ''' <summary>
        ''' A count key whose default "0" means no entries. Each entry in Sec_InFileList and
        ''' Sec_OutFileList uses the FileName and SectionName keys, which match the two fields of
        ''' T_FileList.
        ''' </summary>
        Public Const Key_FileListMax As String = "FileListMax"
        Public Const Def_FileListMax As String = "0"

        Public Const Sec_InFileList As String = "PREINPUT_InFileList"
        Public Const Sec_OutFileList As String = "PREINPUT_OutFileList"
        Public Const Key_FileName As String = "FileName"
        Public Const Def_FileName As String = ""
        Public Const Key_SectionName As String = "SectionName"
        Public Const Def_SectionName As String = ""

        ''' <summary>
        ''' By default AutoTag_NiniFolder is on and AutoTag_SameInFile is off, the reverse of the
        ''' OUTFOLDER section's SameInFile and NiniFolder defaults.
        ''' </summary>
        Public Const Key_AutoTag_NiniFolder As String = "AutoTag_NiniFolder"
        Public Const Def_AutoTag_NiniFolder As String = "True"
        Public Const Key_AutoTag_SameInFile As String = "AutoTag_SameInFile"
        Public Const Def_AutoTag_SameInFile As String = "False"
        Public Const Key_OutFolderName As String = "OutFolderName"
        Public Const Def_OutFolderName As String = ""
        Public Const Key_AutoTag_InFileIndex As String = "AutoTag_InFileIndex"
        Public Const Def_AutoTag_InFileIndex As String = "True"
        Public Const Key_AutoTag_TableUse As String = "AutoTag_TableUse"
        Public Const Def_AutoTag_TableUse As String = "False"
        Public Const Key_AutoTag_TableFile As String = "AutoTag_TableFile"
        Public Const Def_AutoTag_TableFile As String = ""

        Public Const Key_AutoAdd_ClearSetTag As String = "AutoAdd_ClearSetTag"
        Public Const Def_AutoAdd_ClearSetTag As String = "False"
        Public Const Key_AutoAdd_OverWrite As String = "AutoAdd_OverWrite"
        Public Const Def_AutoAdd_OverWrite As String = "False"

        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    ''' <summary>
    ''' The typed values for the PREINPUT keys, matched by field name. Both file lists are Nothing
    ''' until created, and g_PreInputLocalData is declared from this type as well.
    ''' </summary>
    Structure T_PreInput
        Dim InFileList As List(Of T_FileList)
        Dim OutFileList As List(Of T_FileList)

        Dim AutoTag_NiniFolder As Boolean
        Dim AutoTag_SameInFile As Boolean
        Dim OutFolderName As String
        Dim AutoTag_InFileIndex As Boolean
        Dim AutoTag_TableUse As Boolean
        Dim AutoTag_TableFile As String

        Dim AutoAdd_ClearSetTag As Boolean
        Dim AutoAdd_OverWrite As Boolean
        ''' <summary>
        ''' Each typed structure that has an OpenOutFile field has a Key_OpenOutFile in its key
        ''' structure defaulting to "False".
        ''' </summary>
        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    ''' <summary>
    ''' The same section, key and default pattern as PREINPUT, with its own section names. It adds a
    ''' list section whose entries use the n, SakuinID and Kankei keys.
    ''' </summary>
    Structure T_PARAIni_ConvTag
        Dim Dummy As String

        Public Const Sec_MainName As String = "CONVTAG"

        Public Const Key_FileListMax As String = "FileListMax"
        Public Const Def_FileListMax As String = "0"

        Public Const Sec_InFileList As String = "CONVTAG_InFileList"
        Public Const Sec_OutFileList As String = "CONVTAG_OutFileList"
        Public Const Key_FileName As String = "FileName"
        Public Const Def_FileName As String = ""
        Public Const Key_SectionName As String = "SectionName"
        Public Const Def_SectionName As String = ""

        Public Const Key_Conv_NiniFolder As String = "Conv_NiniFolder"
        Public Const Def_Conv_NiniFolder As String = "True"
        Public Const Key_Conv_SameInFile As String = "Conv_SameInFile"
        Public Const Def_Conv_SameInFile As String = "False"
        Public Const Key_OutFolderName As String = "OutFolderName"
        Public Const Def_OutFolderName As String = ""

        Public Const Key_ListMax As String = "ListMax"
        ''' <summary>
        ''' The default list length is "10", unlike the file-list counts that default to "0".
        ''' </summary>
        Public Const Def_ListMax As String = "10"
        Public Const Sec_ListName As String = "CONVTAG_LIST"
        Public Const Key_List_n As String = "n"
        Public Const Def_List_n As String = "0"
        Public Const Key_List_SakuinID As String = "SakuinID"
        ''' <summary>
        ''' Default for each CONVTAG_LIST entry's SakuinID, the single character "大". Def_List_n and
        ''' Def_List_Kankei both default to "0".
        ''' </summary>
        Public Const Def_List_SakuinID As String = "大"
        Public Const Key_List_Kankei As String = "Kankei"
        Public Const Def_List_Kankei As String = "0"

        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    ''' <summary>
    ''' All three fields are String, n included, so ordering entries by n as numbers needs a
    ''' conversion.
    ''' </summary>
    Structure T_ConvTagListItem
        Dim n As String
        Dim SakuinID As String
        Dim Kankei As String
    End Structure

    ''' <summary>
    ''' The typed values for the CONVTAG keys. Conv_NiniFolder and Conv_SameInFile match
    ''' Key_Conv_NiniFolder and Key_Conv_SameInFile, and ConvTagList holds the CONVTAG_LIST entries.
    ''' </summary>
    Structure T_ConvTag
        Dim InFileList As List(Of T_FileList)
        Dim Conv_NiniFolder As Boolean
        Dim Conv_SameInFile As Boolean
        Dim OutFolderName As String
        Dim OutFileList As List(Of T_FileList)
        Dim ConvTagList As List(Of T_ConvTagListItem)

        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    Structure T_PARAIni_MAIN_INPUT
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_INPUT"

        ''' <summary>
        ''' This count key is named "InFileListMax", not "FileListMax" as in the PREINPUT and
        ''' CONVTAG sections.
        ''' </summary>
        Public Const Key_InFileListMax As String = "InFileListMax"
        Public Const Def_InFileListMax As String = "0"

        Public Const Sec_InFileList As String = "MAIN_INPUT_InFileList"
        Public Const Key_FileName As String = "FileName"
        Public Const Def_FileName As String = ""
        Public Const Key_SectionName As String = "SectionName"
        Public Const Def_SectionName As String = ""
        Public Const Key_IDFileNo As String = "IDFileNo"
        Public Const Def_IDFileNo As String = ""
        Public Const Key_Overwrite As String = "Overwrite"
        Public Const Def_Overwrite As String = "False"
        Public Const Key_SakuinInfoFile As String = "SakuinInfoFile"
        Public Const Def_SakuinInfoFile As String = ""
    End Structure

    ''' <summary>
    ''' Keeps only the input file list and one output name. The IDFileNo, Overwrite and
    ''' SakuinInfoFile keys of MAIN_INPUT have no fields of the same name here.
    ''' </summary>
    Structure T_MAIN_INPUT
        Dim InFileList As List(Of T_FileList)
        Dim SakuOutFileName As String
    End Structure

    Structure T_PARAIni_MAIN_MARKER
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_MARKER"

        Public Const Key_MarkerStyleUse As String = "MarkerStyleUse"
        Public Const Def_MarkerStyleUse As String = "False"

        ''' <summary>
        ''' Matches T_MAIN_MARKER.MarkerSame, not a field named SameCommand. Its default is "True".
        ''' </summary>
        Public Const Key_SameCommand As String = "SameCommand"
        Public Const Def_SameCommand As String = "True"
        Public Const Sec_CommandName As String = "MAIN_MARKER_CommandList"
        Public Const Key_ListMax As String = "ListMax"
        ''' <summary>
        ''' Default count "16" for the command list section. Each entry's SakuinID and Command keys
        ''' match T_IDCom.SakuID and T_IDCom.Command.
        ''' </summary>
        Public Const Def_ListMax As String = "16"
        Public Const Key_SakuinID As String = "SakuinID"
        Public Const Def_SakuinID As String = ""
        Public Const Key_Command As String = "Command"
        Public Const Def_Command As String = ""

        Public Const Key_MarkerCommand As String = "MarkerCommand"
        ''' <summary>
        ''' The doubled quotes inside the literal each stand for one quote character, so the stored
        ''' default reads &lt;J jkr=CUR color="赤",100%&gt;.
        ''' </summary>
        Public Const Def_MarkerCommand As String = "<J jkr=CUR color=""赤"",100%>"

        Public Const Key_MarkerFileListMax As String = "MarkerFileListMax"
        ''' <summary>
        ''' Count of entries in MAIN_MARKER_InFileList, each read with FileName and SectionName like
        ''' the other file lists.
        ''' </summary>
        Public Const Def_MarkerFileListMax As String = "0"
        Public Const Sec_InFileList As String = "MAIN_MARKER_InFileList"
        Public Const Key_FileName As String = "FileName"
        Public Const Def_FileName As String = ""
        Public Const Key_SectionName As String = "SectionName"
        Public Const Def_SectionName As String = ""
        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    ''' <summary>
    ''' IndexDataTable is a reference, so copying a T_MAIN_EDIT copies the reference and both copies
    ''' then share one table.
    ''' </summary>
    Structure T_MAIN_EDIT
        Dim IndexList_ColView As List(Of String)
        Dim IndexList_FixCol As Integer
        Dim SORTName As String
        Dim SakuinInfoFile As String
        Dim IndexDataTable As DataTable
    End Structure

    ''' <summary>
    ''' Pairs a SakuID with a command string. The same type fills T_MAIN_MARKER.IDCommand and
    ''' g_IDComList.
    ''' </summary>
    Structure T_IDCom
        Dim SakuID As String
        Dim Command As String
    End Structure

    Structure T_MAIN_MARKER
        Dim MarkerStyleUse As Boolean
        Dim MarkerCommand As String
        Dim MarkerSame As Boolean
        Dim IDCommand As List(Of T_IDCom)
        Dim MarkerFileList As List(Of T_FileList)
        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    Structure T_PARAIni_MAIN_EDIT
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_EDIT"

        Public Const Key_IndexListMax As String = "IndexListMax"
        ''' <summary>
        ''' Default count "13" for the MAIN_EDIT_ColView section, which fills
        ''' T_MAIN_EDIT.IndexList_ColView.
        ''' </summary>
        Public Const Def_IndexListMax As String = "13"

        Public Const Sec_IndexList_ColView As String = "MAIN_EDIT_ColView"
        Public Const Def_IndexList_ColView As String = ""
        Public Const Key_IndexList_FixCol As String = "FixCol"
        ''' <summary>
        ''' The text "-1" becomes IndexList_FixCol, a value below any zero-based column position.
        ''' </summary>
        Public Const Def_IndexList_FixCol As String = "-1"

        Public Const Key_SORTName As String = "SORTName"
        ''' <summary>
        ''' The same text as g_DefSortName(5), so looking it up by exact text in that array finds
        ''' the last entry.
        ''' </summary>
        Public Const Def_SORTName As String = "取込順　(8：id)"
        Public Const Key_SakuinInfoFile As String = "SakuinInfoFile"
        Public Const Def_SakuinInfoFile As String = ""
    End Structure


    Structure T_PARAIni_MAIN_BACK
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_BACK"

        Public Const Key_CPOSIkeep As String = "CPOSIkeep"
        ''' <summary>
        ''' Both CPOSIkeep and InFileSave default to "False".
        ''' </summary>
        Public Const Def_CPOSIkeep As String = "False"
        Public Const Key_InFileSave As String = "InFileSave"
        Public Const Def_InFileSave As String = "False"
        Public Const Key_BackFileListMax As String = "BackFileListMax"
        Public Const Def_BackFileListMax As String = "0"

        Public Const Sec_BackFileList As String = "MAIN_BACK_BackFileList"
        Public Const Key_FileName As String = "FileName"
        Public Const Def_FileName As String = ""
        Public Const Key_SectionName As String = "SectionName"
        Public Const Def_SectionName As String = ""

        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    Structure T_MAIN_BACK
        Dim CPOSIkeep As Boolean
        Dim InFileSave As Boolean
        Dim BackFileList As List(Of T_FileList)
        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    Structure T_PARAIni_MAIN_OUTTAB
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_OUTTAB"

        Public Const Key_AddTitle As String = "AddTitle"
        Public Const Def_AddTitle As String = "True"

        ''' <summary>
        ''' Count of entries in MAIN_OUTTAB_UseIndexList, whose items fill
        ''' T_MAIN_OUTTAB.UseIndexList as plain strings.
        ''' </summary>
        Public Const Key_UseIndexListMAX As String = "UseIndexListMAX"
        Public Const Def_UseIndexListMAX As String = "0"

        Public Const Sec_UseIndexList As String = "MAIN_OUTTAB_UseIndexList"
        Public Const Def_UseIndexList As String = ""
        ''' <summary>
        ''' Matches T_MAIN_OUTTAB.SortSame, whose name reverses the word order of this key.
        ''' </summary>
        Public Const Key_SameSort As String = "SameSort"
        Public Const Def_SameSort As String = "True"
        Public Const Key_SORTName As String = "SORTName"
        Public Const Def_SORTName As String = ""
        Public Const Key_KakoUse As String = "KakoUse"
        Public Const Def_KakoUse As String = "False"
        Public Const Key_KakoUse_Kugiri As String = "KakoUse_Kugiri"
        ''' <summary>
        ''' The separator defaults to "," and the dash to "-". The MAIN_OUTCOMMAND section repeats
        ''' both defaults under its own keys.
        ''' </summary>
        Public Const Def_KakoUse_Kugiri As String = ","
        Public Const Key_RenbanUse As String = "RenbanUse"
        Public Const Def_RenbanUse As String = "False"
        Public Const Key_RenbanUse_Dash As String = "RenbanUse_Dash"
        Public Const Def_RenbanUse_Dash As String = "-"

        Public Const Key_OutFile As String = "OutFile"
        Public Const Def_OutFile As String = ""
        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    ''' <summary>
    ''' The typed values for MAIN_OUTTAB. UseIndexList is Nothing until created, and the Kugiri and
    ''' Dash strings come straight from the section as text.
    ''' </summary>
    Structure T_MAIN_OUTTAB
        Dim AddTitle As Boolean
        Dim UseIndexList As List(Of String)
        Dim SortSame As Boolean
        Dim SORTName As String
        Dim KakoUse As Boolean
        Dim KakoUse_Kugiri As String
        Dim RenbanUse As Boolean
        Dim RenbanUse_Dash As String
        Dim OutFile As String
        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    Structure T_PARAIni_MAIN_OUTCOMMAND
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_OUTCOMMAND"

        Public Const Key_SORTName As String = "SORTName"
        Public Const Def_SORTName As String = ""

        ''' <summary>
        ''' Four Dou_ keys. Only Dou_Use is Boolean; the mark and both range ends are text that
        ''' defaults to empty.
        ''' </summary>
        Public Const Key_Dou_Use As String = "Dou_Use"
        Public Const Def_Dou_Use As String = "False"
        Public Const Key_Dou_Mark As String = "Dou_Mark"
        Public Const Def_Dou_Mark As String = ""
        Public Const Key_Dou_HaniStart As String = "Dou_HaniStart"
        Public Const Def_Dou_HaniStart As String = ""
        Public Const Key_Dou_HaniEnd As String = "Dou_HaniEnd"
        Public Const Def_Dou_HaniEnd As String = ""

        Public Const Key_Numble_AddUse As String = "Numble_AddUse"
        Public Const Def_Numble_AddUse As String = "False"
        ''' <summary>
        ''' Only one count key exists here, yet two list sections follow, Sec_Numble_AddStringList
        ''' and Sec_Numble_CharaKIND.
        ''' </summary>
        Public Const Key_Numble_AddStringMax As String = "Numble_AddStringMax"
        Public Const Def_Numble_AddStringMax As String = "0"
        Public Const Sec_Numble_AddStringList As String = "MAIN_OUTCOMMAND_Numble_AddStringList"
        Public Const Def_Numble_AddStringList As String = ""
        Public Const Sec_Numble_CharaKIND As String = "MAIN_OUTCOMMAND_Numble_CharaKIND"
        ''' <summary>
        ''' This default "指定なし" has no parentheses, unlike Def_MCB2_Section "(指定なし)", so an exact
        ''' text comparison between the two never matches.
        ''' </summary>
        Public Const Def_Numble_CharaKIND As String = "指定なし"
        Public Const Key_NumbleUse_Kugiri As String = "NumbleUse_Kugiri"
        Public Const Def_NumbleUse_Kugiri As String = ","

        Public Const Key_RenbanUse As String = "RenbanUse"
        Public Const Def_RenbanUse As String = "False"
        Public Const Key_RenbanUse_Dash As String = "RenbanUse_Dash"
        Public Const Def_RenbanUse_Dash As String = "-"

        ''' <summary>
        ''' Four MCB2 keys. The Boolean pair defaults to "False", the document to empty, and the
        ''' section to "(指定なし)".
        ''' </summary>
        Public Const Key_MCB2_Import As String = "MCB2_Import"
        Public Const Def_MCB2_Import As String = "False"
        Public Const Key_MCB2_Document As String = "MCB2_Document"
        Public Const Def_MCB2_Document As String = ""
        Public Const Key_MCB2_Section As String = "MCB2_Section"
        Public Const Def_MCB2_Section As String = "(指定なし)"
        Public Const Key_MCB2_TextSave As String = "MCB2_TextSave"
        Public Const Def_MCB2_TextSave As String = "False"

        ''' <summary>
        ''' The four output file name keys all default to an empty string.
        ''' </summary>
        Public Const Key_OutFileTab As String = "OutFileTab"
        Public Const Def_OutFileTab As String = ""
        Public Const Key_OutFileTagAdd As String = "OutFileTagAdd"
        Public Const Def_OutFileTagAdd As String = ""
        Public Const Key_ExcelOutFile As String = "ExcelOutFile"
        Public Const Def_ExcelOutFile As String = ""
        Public Const Key_OutFileMCB2 As String = "OutFileMCB2"
        Public Const Def_OutFileMCB2 As String = ""

        Public Const Key_OpenOutFile As String = "OpenOutFile"
        Public Const Def_OpenOutFile As String = "False"
    End Structure

    ''' <summary>
    ''' The typed values for MAIN_OUTCOMMAND. Dou_HaniStart and Dou_HaniEnd are strings, so a
    ''' numeric range check needs a conversion, and the two Numble lists are Nothing until created.
    ''' </summary>
    Structure T_MAIN_OUTCOMMAND
        Dim SORTName As String

        Dim Dou_Use As Boolean
        Dim Dou_Mark As String
        Dim Dou_HaniStart As String
        Dim Dou_HaniEnd As String

        Dim Numble_AddUse As Boolean
        Dim Numble_AddString As List(Of String)
        Dim Numble_CharaKIND As List(Of String)
        Dim NumbleUse_Kugiri As String

        Dim RenbanUse As Boolean
        Dim RenbanUse_Dash As String

        Dim MCB2_Import As Boolean
        Dim MCB2_Document As String
        Dim MCB2_Section As String
        Dim MCB2_TextSave As Boolean

        Dim OutFileTab As String
        Dim OutFileTagAdd As String
        Dim ExcelOutFile As String
        Dim OutFileMCB2 As String

        Dim OpenOutFile As Boolean          '出力ファイルを読込む
    End Structure

    Structure T_PARAini_KANKYO
        Dim Dummy As String

        Public Const Sec_MainName As String = "KANKYO"

        ''' <summary>
        ''' "B2index_Version" is also a key in T_Information, but in another section and with the
        ''' default "4.00" instead of "3.22".
        ''' </summary>
        Public Const Key_B2index_Version As String = "B2index_Version"
        Public Const Def_B2index_Version As String = "3.22"
        Public Const Key_TableFolder As String = "TableFolder"
        Public Const Def_TableFolder As String = "Table"
        ''' <summary>
        ''' Each table has a count key defaulting to "0" and a data key defaulting to empty,
        ''' repeated for the GAIJI, KATA, SAKUID, NUMBER, KASHIRA and SAKULAYOUT tables.
        ''' </summary>
        Public Const Key_TableGAIJIDataMax As String = "TableGAIJIDataMax"
        Public Const Def_TableGAIJIDataMax As String = "0"
        Public Const Key_TableGAIJIData As String = "TableGAIJIData"
        Public Const Def_TableGAIJIData As String = ""
        Public Const Key_TableKATADataMax As String = "TableKATADataMax"
        Public Const Def_TableKATADataMax As String = "0"
        Public Const Key_TableKATAData As String = "TableKATAData"
        Public Const Def_TableKATAData As String = ""
        Public Const Key_TableSAKUIDDataMax As String = "TableSAKUIDDataMax"
        Public Const Def_TableSAKUIDDataMax As String = "0"
        Public Const Key_TableSAKUIDData As String = "TableSAKUIDData"
        Public Const Def_TableSAKUIDData As String = ""
        Public Const Key_TableNUMBERDataMAX As String = "TableNUMBERDataMAX"
        Public Const Def_TableNUMBERDataMAX As String = "0"
        Public Const Key_TableNUMBERData As String = "TableNUMBERData"
        Public Const Def_TableNUMBERData As String = ""
        Public Const Key_TableNUMBERKUGIRI As String = "TableNUMBERKUGIRI"
        ''' <summary>
        ''' The default here is the single character "★".
        ''' </summary>
        Public Const Def_TableNUMBERKUGIRI As String = "★"
        Public Const Key_TableKASHIRADataMAX As String = "TableKASHIRADataMAX"
        Public Const Def_TableKASHIRADataMAX As String = "0"
        Public Const Key_TableKASHIRAData As String = "TableKASHIRAData"
        Public Const Def_TableKASHIRAData As String = ""

        Public Const Key_TableSAKULAYOUTDataMax As String = "TableSAKULAYOUTDataMax"
        Public Const Def_TableSAKULAYOUTDataMax As String = "0"
        Public Const Key_TableSAKULAYOUTData As String = "TableSAKULAYOUTData"
        Public Const Def_TableSAKULAYOUTData As String = ""
        Public Const Key_Log_Output As String = "Log_Output"
        Public Const Def_Log_Output As String = "True"
        Public Const Key_Log_SuccessDel As String = "Log_SuccessDel"
        Public Const Def_Log_SuccessDel As String = "False"
        Public Const Key_Log_Maximum As String = "Log_Maximum"
        ''' <summary>
        ''' The text "1000" is the default for T_KANKYO.Log_Maximum, an Integer, so it needs a
        ''' numeric conversion when read.
        ''' </summary>
        Public Const Def_Log_Maximum As String = "1000"

        Public Const Key_MCB2_Version As String = "MCB2_Version"
        Public Const Def_MCB2_Version As String = ""

        Public Const Key_KakusuTableSave As String = "KakusuTableSave"
        Public Const Def_KakusuTableSave As String = "True"
    End Structure

    Structure T_NumbleKako_NumUseFlg
        Dim Numble1Use As Boolean
        Dim Numble2Use As Boolean
        Dim DanUse As Boolean
        ''' <summary>
        ''' MainNumble is a Short while its three companion flags are Booleans.
        ''' </summary>
        Dim MainNumble As Short
    End Structure

    Structure T_OPTION_WHOLE
        Dim Hani_Honbun As Boolean
        Dim Hani_TextBox As Boolean
        Dim Hani_TableObject As Boolean

        Dim Supple_Auto As Boolean
        Dim Supple_Non As Boolean
    End Structure

    Structure T_PARAIni_OP_WHOLE
        Dim Dummy As String

        Public Const Sec_MainName As String = "OP_WHOLE"

        Public Const Key_Hani_Honbun As String = "Hani_Honbun"
        ''' <summary>
        ''' Hani_Honbun defaults on and the other two Hani_ keys off.
        ''' </summary>
        Public Const Def_Hani_Honbun As String = "True"
        Public Const Key_Hani_TextBox As String = "Hani_TextBox"
        Public Const Def_Hani_TextBox As String = "False"
        Public Const Key_Hani_TableObject As String = "Hani_TableObject"
        Public Const Def_Hani_TableObject As String = "False"

        Public Const Key_Supple_Auto As String = "Supple_Auto"
        ''' <summary>
        ''' Of the two Supple_ defaults, exactly one is "True", matching the two Supple_ Booleans of
        ''' T_OPTION_WHOLE.
        ''' </summary>
        Public Const Def_Supple_Auto As String = "True"
        Public Const Key_Supple_Non As String = "Supple_Non"
        Public Const Def_Supple_Non As String = "False"
    End Structure

    Structure T_OPTION_INPUT
        Dim IDAdd_Consecutive As Boolean
    End Structure

    Structure T_PARAIni_OP_INPUT
        Dim Dummy As String

        Public Const Sec_MainName As String = "OP_INPUT"

        Public Const Key_IDAdd_Consecutive As String = "IDAdd_Consecutive"
        Public Const Def_IDAdd_Consecutive As String = "False"
    End Structure

    ''' <summary>
    ''' Same_NiniList is a list inside a structure of Booleans, so it is Nothing until created.
    ''' </summary>
    Structure T_OPTION_OUTCOMMAND
        Dim Same_SakuinID As Boolean
        Dim Same_Bunrui As Boolean
        Dim Same_Nini As Boolean
        Dim Same_NiniList As List(Of String)
        Dim Nomble_Kugiri As Boolean
        Dim Nomble_Used As Boolean
        Dim MCB2Import_Save As Boolean
    End Structure

    Structure T_PARAIni_OP_OUTCOMMAND
        Dim Dummy As String

        Public Const Sec_MainName As String = "OP_OUTCOMMAND"

        Public Const Key_Same_SakuinID As String = "Same_SakuinID"
        Public Const Def_Same_SakuinID As String = "True"
        Public Const Key_Same_Bunrui As String = "Same_Bunrui"
        Public Const Def_Same_Bunrui As String = "False"
        Public Const Key_Same_Nini As String = "Same_Nini"
        Public Const Def_Same_Nini As String = "False"
        ''' <summary>
        ''' Count of entries in the OP_OUTCOMMAND_NiniList section, which fills
        ''' T_OPTION_OUTCOMMAND.Same_NiniList.
        ''' </summary>
        Public Const Key_Same_NiniListMax As String = "Same_NiniListMax"
        Public Const Def_Same_NiniListMax As String = "0"
        Public Const Sec_Same_NiniList As String = "OP_OUTCOMMAND_NiniList"
        Public Const Def_Same_NiniList As String = ""
        Public Const Key_Nomble_Kugiri As String = "Nomble_Kugiri"
        Public Const Def_Nomble_Kugiri As String = "True"
        Public Const Key_Nomble_Used As String = "Nomble_Used"
        Public Const Def_Nomble_Used As String = "False"
        Public Const Key_MCB2Import_Save As String = "MCB2Import_Save"
        Public Const Def_MCB2Import_Save As String = "False"
    End Structure

    Structure T_OPTION_OUTEXCEL
        Dim CircleMain As Boolean
        Dim Main_Start As String
        Dim Main_End As String
        Dim Main_AddCol As Boolean
        Dim Same_ViewNom As Boolean
        Dim Same_OmitNom As Boolean
        Dim Same_NArrange As Boolean
        Dim UseNom_NotView As Boolean
        Dim UseNom_View As Boolean
        Dim DelSakuin_Show As Boolean
    End Structure

    Structure T_PARAIni_OP_OUTEXCEL
        Dim Dummy As String

        Public Const Sec_MainName As String = "OP_OUTEXCEL"

        Public Const Key_CircleMain As String = "CircleMain"
        Public Const Def_CircleMain As String = "True"
        Public Const Key_Main_Start As String = "Main_Start"
        ''' <summary>
        ''' The default start and end marks are the full-width brackets "【" and "】".
        ''' </summary>
        Public Const Def_Main_Start As String = "【"
        Public Const Key_Main_End As String = "Main_End"
        Public Const Def_Main_End As String = "】"
        Public Const Key_Main_AddCol As String = "Main_AddCol"
        Public Const Def_Main_AddCol As String = "False"
        Public Const Key_Same_ViewNom As String = "Same_ViewNom"
        Public Const Def_Same_ViewNom As String = "True"
        Public Const Key_Same_OmitNom As String = "Same_OmitNom"
        Public Const Def_Same_OmitNom As String = "False"
        Public Const Key_Same_NArrange As String = "Same_NArrange"
        Public Const Def_Same_NArrange As String = "False"
        Public Const Key_UseNom_NotView As String = "UseNom_NotView"
        Public Const Def_UseNom_NotView As String = "True"
        Public Const Key_UseNom_View As String = "UseNom_View"
        Public Const Def_UseNom_View As String = "False"
        Public Const Key_DelSakuin_Show As String = "DelSakuin_Show"
        Public Const Def_DelSakuin_Show As String = "False"
    End Structure

    ''' <summary>
    ''' Six sort names. The numbers in parentheses match one-based positions in g_IndexInfoTitle:
    ''' "8：id" is index 7 and "9：索引対象" is index 8. g_SortName later in this module reorders these
    ''' six entries by index, which works because module fields initialize in declaration order.
    ''' </summary>
    Public g_DefSortName() As String = {"索引ID順　(1：索引ID／2：よみ／5：関係／3：キー)",
                                        "索引ID順2　(1：索引ID／2：よみ／3：キー／5：関係)",
                                        "分類順　(7：分類／2：よみ)",
                                        "画数順　(2：よみ／9：索引対象)",
                                        "画数順2　(2：よみ／4：印刷)",
                                        "取込順　(8：id)"}

    Structure T_PARAIni_SORTList
        Dim Dummy As String

        ''' <summary>
        ''' Sec_MainName and Sec_SORTLIST hold the same text "SORTLIST".
        ''' </summary>
        Public Const Sec_MainName As String = "SORTLIST"

        Public Const Key_SORTLISTMax As String = "SORTLISTMax"
        Public Const Def_SORTLISTMax As String = "0"
        Public Const Sec_SORTLIST As String = "SORTLIST"
        Public Const Key_SORTName As String = "SORTName"
        Public Const Def_SORTName As String = ""
        Public Const Key_SORTKeyMax As String = "SORTKeyMax"
        Public Const def_SORTKeyMax As String = "0"
        ''' <summary>
        ''' Each key entry in a KEYLIST section uses the No, Keyname and AscDsc keys, which match
        ''' T_SORTKeyItem.No, Keyname and AscDsc.
        ''' </summary>
        Public Const Sec_KEYLIST As String = "KEYLIST"
        Public Const Key_No As String = "No"
        Public Const Def_No As String = "0"
        Public Const Key_Keyname As String = "Keyname"
        Public Const Def_Keyname As String = ""
        Public Const Key_AscDsc As String = "AscDsc"       'Asc / Dsc
        Public Const Def_AscDsc As String = "Asc"          'Asc / Dsc
        '//2021.01.06 追加
        Public Const Key_TableListMax As String = "TableListMax"
        ''' <summary>
        ''' Count key for the TableName entries, which fill T_SORTKeyItem.TableList.
        ''' </summary>
        Public Const def_TableListMax As String = "0"
        Public Const Key_TableName As String = "TableName"
        Public Const Def_TableName As String = ""

    End Structure

    ''' <summary>
    ''' No is an Integer, while Def_No is the text "0". TableList is Nothing until created, and
    ''' SortKey has no Key_ constant in T_PARAIni_SORTList.
    ''' </summary>
    Structure T_SORTKeyItem
        Dim No As Integer
        Dim Keyname As String
        Dim AscDsc As String
        '//2021.02.01更新
        Dim TableList As List(Of String)

        Dim SortKey As String
    End Structure

    Structure T_SORTList
        Dim SORTName As String
        Dim SORTKeyList As List(Of T_SORTKeyItem)
    End Structure

    ''' <summary>
    ''' The list object is created here but starts empty.
    ''' </summary>
    Public g_SORTListData As New List(Of T_SORTList)
    ''' <summary>
    ''' A T_SORTList value. Copying one from g_SORTListData copies its fields, but SORTKeyList is a
    ''' reference, so both copies then share one key list until one is given a new list.
    ''' </summary>
    Public g_EditSORTList As T_SORTList
    Public g_OPSameConditionItem As New List(Of String)

    Structure T_PARAini_TEXTFILE
        Dim Dummy As String

        Public Const Sec_MainName As String = "TEXTFILE"

        Public Const Key_FileMax As String = "FileMax"
        Public Const Def_FileMax As String = "0"
        Public Const Sec_InFileNo As String = "TEXTFILE_InFileNo"
        ''' <summary>
        ''' Default "1" for entries of InFileNo, a List(Of Integer), so it must be converted when
        ''' read.
        ''' </summary>
        Public Const Def_InFileNo As String = "1"
        Public Const Sec_InTextFile As String = "TEXTFILE_InTextFile"
        Public Const Def_InTextFile As String = ""
        Public Const Sec_IDTextFile As String = "TEXTFILE_IDTextFile"
        Public Const Def_IDTextFile As String = ""
        Public Const Sec_MarkerTextFile As String = "TEXTFILE_MarkerTextFile"
        Public Const Def_MarkerTextFile As String = ""

        Public Const Sec_MarkerStyleFile As String = "TEXTFILE_MarkerStyleFile"
        Public Const Def_MarkerStyleFile As String = ""

        Public Const Sec_BackTextFile As String = "TEXTFILE_BackTextFile"
        Public Const Def_BackTextFile As String = ""
    End Structure

    ''' <summary>
    ''' Every field is a separate List(Of String), except InFileNo, a List(Of Integer). Declaring
    ''' the structure creates none of them.
    ''' </summary>
    Structure T_TEXTFILE
        Dim InFileNo As List(Of Integer)            '　ファイルNo
        Dim InTextFile As List(Of String)           '　入力_後
        Dim IDTextFile As List(Of String)           '　入力_ID
        Dim MarkerTextFile As List(Of String)       '　入力_校正
        Dim MarkerStyleFile As List(Of String)      '　スタイルファイル
        Dim BackTextFile As List(Of String)         '　編集_書き戻し_戻後

        '2022/08/19追加
        '置換する文字を退避する。
        Dim PreInTextFileList As List(Of String)        '　ポストインプット
        Dim PreOutTextFileList As List(Of String)       '　ポストインプット後
        Dim ConvInTextFileList As List(Of String)       '　タグコンバート
        Dim ConvOutTextFileList As List(Of String)      '　タグコンバート後
    End Structure

    ''' <summary>
    ''' All four fields are String, LoopCount included.
    ''' </summary>
    Structure T_StyleList
        Dim Name As String
        Dim Type As String
        Dim NextStyleName As String
        Dim LoopCount As String
    End Structure

    Structure T_Information
        Dim Dummy As String

        Public Const Sec_MainName As String = "INFORMATION"

        Public Const Key_OS_Version As String = "OS_Version"
        Public Const Def_OS_Version As String = ""
        Public Const Key_B2index_Version As String = "B2index_Version"
        Public Const Def_B2index_Version As String = "4.00"
        Public Const Key_MCB2_Version As String = "MCB2_Version"
        Public Const Def_MCB2_Version As String = ""
        Public Const Key_EXCEL_Version As String = "EXCEL_Version"
        Public Const Def_EXCEL_Version As String = ""
    End Structure

    ''' <summary>
    ''' Mixes instance fields with Const folder names. The consts are read through the type name, so
    ''' they are the same for every instance.
    ''' </summary>
    Structure T_OutFolder
        Dim SameInFile As Boolean
        Dim NiniFolder As Boolean

        Dim NiniFolderName As String

        Public Const IDFolderName As String = "入力_ID"
        Public Const MarkerFolderName As String = "入力_校正用"
        Public Const BackFolderName As String = "編集_書戻し"
        Public Const TabFolderName As String = "出力_タブ区切り"
        Public Const ComFolderName As String = "出力_コマンド付き"
        ''' <summary>
        ''' Like the other folder consts above, a fixed name with no path and no trailing backslash.
        ''' </summary>
        Public Const LogFolderName As String = "LOG"

        Dim Marker_AddString As String
        Dim ID_AddString As String
        Dim Back_AddString As String
        Dim SakuinInfoFile As String
        Dim KakoSakuin As String

        Dim BookTagAddSakuin As String
        Dim TagConv As String
        Dim PreInput As String

        Dim SagyoFolder As String
    End Structure

    Structure T_PARAini_OutFolder
        Dim Dummy As String

        Public Const Sec_MainName As String = "OUTFOLDER"

        Public Const Key_SameInFile As String = "SameInFile"
        ''' <summary>
        ''' SameInFile defaults to "True" and NiniFolder to "False".
        ''' </summary>
        Public Const Def_SameInFile As String = "True"
        Public Const Key_NiniFolder As String = "NiniFolder"
        Public Const Def_NiniFolder As String = "False"
        Public Const Key_NiniFolderName As String = "NiniFolderName"
        Public Const Def_NiniFolderName As String = ""

        Public Const Key_Marker_AddString As String = "Marker_AddString"
        ''' <summary>
        ''' Each add-string default begins with "_".
        ''' </summary>
        Public Const Def_Marker_AddString As String = "_マーカー"
        Public Const Key_ID_AddString As String = "ID_AddString"
        Public Const Def_ID_AddString As String = "_ID"
        Public Const Key_Back_AddString As String = "Back_AddString"
        Public Const Def_Back_AddString As String = "_書戻"
        Public Const Key_SakuinInfoFile As String = "SakuinInfoFile"
        Public Const Def_SakuinInfoFile As String = "_索引情報"
        Public Const Key_KakoSakuin As String = "KakoSakuin"
        Public Const Def_KakoSakuin As String = "_タブ区切り索引"

        Public Const Key_BookTagAddSakuin As String = "BookTagAddSakuin"
        Public Const Def_BookTagAddSakuin As String = "_コマンド付き索引"
        Public Const Key_TagConv As String = "TagConv"
        Public Const Def_TagConv As String = "_変換後"
        Public Const Key_PreInput As String = "PreInput"
        ''' <summary>
        ''' Def_PreInput and Def_TagConv hold the same text "_変換後".
        ''' </summary>
        Public Const Def_PreInput As String = "_変換後"
        Public Const Key_SagyoFolder As String = "SagyoFolder"
        Public Const Def_SagyoFolder As String = ""
    End Structure

    ''' <summary>
    ''' Each of the three structures below holds a full setting set. Assigning one to another copies
    ''' the structure fields, but the nested Lists and the DataTable are references, so both sides
    ''' share them until one side gets new objects.
    ''' </summary>
    Public g_B2iPARAData As T_B2iPARAValue
    Public g_OldB2iPARAData As T_B2iPARAValue

    Public g_B2iPARADataSaveZumi As T_B2iPARAValue

    Public g_Komeflg As Boolean = False
    ''' <summary>
    ''' A created, empty list of T_IDCom, the same item type as T_MAIN_MARKER.IDCommand.
    ''' </summary>
    Public g_IDComList As New List(Of T_IDCom)

    ''' <summary>
    ''' AllIDNo is Nothing until created. FNo and MaxTagNo start at 0.
    ''' </summary>
    Structure T_OneFileIDNo
        Dim AllIDNo As List(Of String)
        Dim FNo As Integer
        Dim MaxTagNo As Integer
    End Structure

    ''' <summary>
    ''' Each frmC_ form below is created with New when this module's fields are initialized, not
    ''' when it is first shown. The same holds for g_frmProgressBar.
    ''' </summary>
    Public frmC_B2indexInfo As New frmB2indexInfo
    Public frmC_InputInfo As New frmInputInfo

    Public frmC_Input As New frmInput
    Public frmC_CheckIndex As New frmMarker
    Public frmC_EditInfo As New frmEditInfo
    Public frmC_Edit As New frmEdit
    Public frmC_BackIndex As New frmBackIndex
    Public frmC_OutInfo As New frmRunInfo

    Public frmC_SplitTab As New frmSplitTab
    Public frmC_AddCom As New frmAddCom

    Public g_MessageMode As Boolean = False
    Public g_MainFormChanged As Boolean = False
    ''' <summary>
    ''' Starts True, unlike the other flags beside it, which start False.
    ''' </summary>
    Public g_LoadSetFlg As Boolean = True

    Public g_MCB2Install As Boolean = False

    ''' <summary>
    ''' Declared without assignment, so its lists are Nothing until code sets them.
    ''' </summary>
    Public g_ConvTagLocalData As T_ConvTag

    Public g_PreInputLocalData As T_PreInput
    Public g_ExcleInstall As Boolean = False
    ''' <summary>
    ''' Starts as an empty string, alongside g_ExcleInstall starting False.
    ''' </summary>
    Public g_ExcleVersion As String = ""
    Public g_gblnCancelFlag As Boolean = False
    Public g_ProgressVisible As Boolean = False
    Public g_frmProgressBar As New frmProgress

    ''' <summary>
    ''' Nine names in the order given by the index comments. Entries 0 to 6 match g_IndexInfoTitle,
    ''' but index 7 here is "索引対象" and index 8 is "メイン".
    ''' </summary>
    Public g_DefOptionSameList() As String = {"索引ID",     '0
                                            "よみ",     '1
                                            "キー",     '2
                                            "印刷",     '3
                                            "関係",     '4
                                            "ノンブル不使用",     '5
                                            "分類",       '6
                                            "索引対象",    '7
                                            "メイン"     '8
                                                }

    ''' <summary>
    ''' Fourteen column titles, indexes 0 to 13. g_TitleLine holds the same titles in the same
    ''' order, joined by tabs.
    ''' </summary>
    Public g_IndexInfoTitle() As String = {"索引ID",     '0
                                            "よみ",     '1
                                            "キー",     '2
                                            "印刷",     '3
                                            "関係",     '4
                                            "ノンブル不使用",     '5
                                            "分類",       '6
                                            "id",     '7
                                            "索引対象",    '8
                                            "ノンブル1",    '9
                                            "ノンブル2",    '10
                                            "段番号",    '11
                                            "索引削除",    '12
                                            "メイン"     '13
                                                }

    ''' <summary>
    ''' Thirteen titles. The two "ノンブル" columns are merged into one at index 9, so later titles sit
    ''' one lower than in g_IndexInfoTitle. For example, "段番号" is index 10 here and 11 there.
    ''' </summary>
    Public g_IndexInfoTitleV322() As String = {"索引ID[変更不可]",     '0
                                            "よみ",     '1
                                            "キー",     '2
                                            "印刷",     '3
                                            "関係",     '4
                                            "ノンブル使用(N)/不使用(Y)",     '5
                                            "分類",       '6
                                            "id[変更不可]",     '7
                                            "索引対象[変更不可]",    '8
                                            "ノンブル番号[変更不可]",    '9
                                            "段番号[変更不可]",    '10
                                            "索引削除(Y)",    '11
                                            "メイン(Y/N)"     '12
                                                }

    ''' <summary>
    ''' Chr(9) is the tab character, so this string is the fourteen titles with thirteen tabs
    ''' between them.
    ''' </summary>
    Public g_TitleLine As String = "索引ID" & Chr(9) &
                                    "よみ" & Chr(9) &
                                    "キー" & Chr(9) &
                                    "印刷" & Chr(9) &
                                    "関係" & Chr(9) &
                                    "ノンブル不使用" & Chr(9) &
                                    "分類" & Chr(9) &
                                    "id" & Chr(9) &
                                    "索引対象" & Chr(9) &
                                    "ノンブル1" & Chr(9) &
                                    "ノンブル2" & Chr(9) &
                                    "段番号" & Chr(9) &
                                    "索引削除" & Chr(9) &
                                    "メイン"

    Public g_DataTableName As String = "INDEX_TBL"
    ''' <summary>
    ''' The DataSet is created with the name "IndexDataSet" and holds no tables yet.
    ''' </summary>
    Public g_IndexDataSet As DataSet = New DataSet("IndexDataSet")

    ''' <summary>
    ''' A created, empty list of T_SectionNameData.
    ''' </summary>
    Public g_MCB2SectionList As New List(Of T_SectionNameData)
    ''' <summary>
    ''' Pairs a file's name, size and update text with a list of section names. SectionNameList is
    ''' Nothing until created.
    ''' </summary>
    Structure T_SectionNameData
        Dim FileName As String
        Dim FileSize As Long
        Dim UpdatedDay As String
        Dim SectionNameList As List(Of String)
    End Structure

    ''' <summary>
    ''' Eleven String fields plus a T_CPOSI, so every value, ID and Main included, is held as text.
    ''' </summary>
    Structure T_SakuinElement
        Dim SakuinID As String
        Dim Yomi As String
        Dim Key As String
        Dim Print As String
        Dim Relation As String
        Dim Nomble As String
        Dim Bunrui As String
        Dim ID As String
        Dim Sakuin As String
        Dim SakuDel As String
        Dim Main As String
        Dim CPOSI As T_CPOSI
    End Structure

    Public g_SORTTableList As New List(Of T_SORTTableData)
    ''' <summary>
    ''' TableData, TableList and h1TableList are all Nothing until created. Searchfield and
    ''' Replacefield are Integers starting at 0.
    ''' </summary>
    Structure T_SORTTableData
        Dim FileName As String
        Dim FileSize As Long
        Dim UpdatedDay As String
        Dim TableData As List(Of String)
        Dim TableList As List(Of T_TableList)
        Dim TableFlg As String
        Dim Searchfield As Integer
        Dim Replacefield As Integer
        Dim ScriptFile As String
        Dim h1TableList As List(Of List(Of T_TableList))        'ヘッダー管理
    End Structure

    ''' <summary>
    ''' The typed values for KANKYO. The two Kankyo_ Booleans have no keys in T_PARAini_KANKYO, and
    ''' TableSAKULAYOUTData is a list of strings, unlike the other table lists.
    ''' </summary>
    Structure T_KANKYO
        Dim B2index_Version As String
        Dim TableFolder As String
        Dim TableGAIJIData As List(Of T_TableList)
        Dim TableKATAData As List(Of T_TableList)
        Dim TableSAKUIDData As List(Of T_TableList)
        Dim TableNUMBERData As List(Of T_TableList)
        Dim TableNUMBERKUGIRI As String
        Dim TableKASHIRAData As List(Of T_TableList)
        Dim TableSAKULAYOUTData As List(Of String)

        Dim Log_Output As Boolean
        Dim Log_SuccessDel As Boolean
        Dim Log_Maximum As Integer

        Dim MCB2_Version As String      'PC内のMyCoBai2のVersion
        Dim MCB2_VersionPCNow As String      'PC内のMyCoBai2のVersion

        Dim KakusuTableSave As Boolean

        Dim Kankyo_OpenFileVerCheckView As Boolean      'ファイルを開く際にBi4ファイルのversionを表示 true:表示     false:非表示
        Dim Kankyo_SaveFileVerCheckView As Boolean
    End Structure
    ''' <summary>
    ''' New on a Structure runs no initializer here. All List fields start as Nothing, Booleans as
    ''' False and Log_Maximum as 0.
    ''' </summary>
    Public g_KankyoDefault As New T_KANKYO
    ''' <summary>
    ''' The same as g_KankyoDefault: strings start as Nothing and both Booleans as False.
    ''' </summary>
    Public g_OutFileDefault As New T_OutFolder

    ''' <summary>
    ''' FileName and SectionName match the Key_FileName and Key_SectionName used by every file-list
    ''' section.
    ''' </summary>
    Structure T_FileList
        Dim FileName As String
        Dim SectionName As String
    End Structure

    ''' <summary>
    ''' BeforeStrLength is an Integer of its own, separate from BeforeString, and starts at 0.
    ''' </summary>
    Structure T_TableList
        Dim BeforeString As String
        Dim AfterString As String

        '2022/04/24
        Dim BeforeStrLength As Integer
    End Structure

    Structure T_PARAIni_MAIN_SCREEN
        Dim Dummy As String

        Public Const Sec_MainName As String = "MAIN_SCREEN"

        Public Const Key_TreeViewIndex As String = "TreeViewIndex"
        ''' <summary>
        ''' The text "2" becomes T_MAIN_SCREEN.TreeViewIndex.
        ''' </summary>
        Public Const Def_TreeViewIndex As String = "2"
    End Structure

#Region "frmMain（3タブ）用"
    ''' <summary>
    ''' frmMain の並び順コンボの項目。g_DefSortName と同じ 6 つを、frmMain が使う番号で並べ直したもの：
    ''' 0 索引ID順, 1 分類順, 2 画数順, 3 取込順, 4 索引ID順2, 5 画数順2。
    ''' </summary>
    Public g_SortName() As String = {g_DefSortName(0), g_DefSortName(2), g_DefSortName(3), g_DefSortName(5), g_DefSortName(1), g_DefSortName(4)}
    ''' <summary>
    ''' 入力欄の背景色。(0) 使用不可、(1) 使用可。
    ''' </summary>
    Public g_BackColor() As System.Drawing.Color = {System.Drawing.SystemColors.Control, System.Drawing.Color.White}

    ''' <summary>
    ''' 最後に読み込んだ、または保存した画面の設定。F_SaveKakunin が今の画面と比べる。
    ''' </summary>
    Public g_DialogPara As IndexDialogPara
    ''' <summary>
    ''' frmMain の設定ファイル名。g_B2iFilename と同じ値で、新規のときは g_NewNameB2i。
    ''' </summary>
    Public Property g_INISetName As String
        Get
            ' The property has no field of its own, so reading it returns whatever g_B2iFilename
            ' holds now.
            Return g_B2iFilename
        End Get
        Set(ByVal value As String)
            ' Writing here writes g_B2iFilename directly.
            g_B2iFilename = value
        End Set
    End Property

    '外部参照ファイル名（F_FNAMESet で設定）
    Public g_KankyoSetFile As String = ""
    ''' <summary>
    ''' Like g_KankyoSetFile, this starts as an empty string.
    ''' </summary>
    Public g_IMFileName As String = ""
    Public g_ExcelFile As String = ""
    Public g_SAKUIDTable As String = ""
    Public g_KASHIRATable As String = ""
    Public g_SAKULAYOUTTable As String = ""
    Public g_NUMBERTable As String = ""
    Public g_GAIJITable As String = ""

    '環境設定（F_INISet で設定）
    Public g_MakeIndexErrCheck As Boolean = False

    'テーブルデータ（F_LoadTable で設定）
    Public g_GAIJITableData As List(Of TableOneData)
    ''' <summary>
    ''' Declared without New, like the other table lists here, so it is Nothing until assigned.
    ''' </summary>
    Public g_KATATableData As List(Of TableOneData)
    Public g_SAKUIDTableData As List(Of TableOneData)
    Public g_NUMBERTableData As List(Of TableOneData)
    ''' <summary>
    ''' A plain string that starts as Nothing, not an empty string.
    ''' </summary>
    Public g_NUMBERTableKUGIRI As String
    Public g_KASHIRATableData As List(Of TableOneData)
    Public g_SAKULAYOUTTableData As List(Of String)
    ''' <summary>
    ''' A List(Of IndexPara) declared without New, so it is Nothing until assigned.
    ''' </summary>
    Public g_indexAllData As List(Of IndexPara)
#End Region

End Module
