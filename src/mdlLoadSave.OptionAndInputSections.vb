' Reads and writes several groups of settings as keys in an INI-style text file, one section per
' group, through F_GetIniFileValue and F_WriteIniFileValue. The groups are the environment tables,
' the whole/input/output option flags, the main screen, the input file list and the edit columns.
' Each function returns True only after every one of its reads or writes succeeds; the first
' failure returns False at once. A failed save can therefore leave the file partly updated, and a
' failed load can leave the target structure partly filled. Lists are stored as a count key
' followed by keys numbered 0 to count-1. Each loader reads that count first, and the loaders that
' fill lists clear them before refilling. Option Strict Off allows the implicit conversions used
' here, such as Boolean fields handed straight to the write helper.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Partial Module mdlLoadSave
    '
    '-------------------------------------
    '   B2iファイルへ保存（環境設定）
    '-------------------------------------
    Public Function F_SaveB2iFile_KANKYO(ByRef SaveData As mdlGlobal.T_KANKYO, ByRef B2iFileName As String) As Boolean

        '--- B2index_Version
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "B2index_Version", SaveData.B2index_Version, True) Then
            ' The function stops at the first failed write with no rollback, so any keys already
            ' written in this call stay in the file.
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- Log_Output
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "Log_Output", CStr(SaveData.Log_Output), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- Log_SuccessDel
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "Log_SuccessDel", CStr(SaveData.Log_SuccessDel), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- Log_Maximum
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "Log_Maximum", CStr(SaveData.Log_Maximum), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- MCB2_Version
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "MCB2_Version", SaveData.MCB2_Version, True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- KakusuTableSave
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "KakusuTableSave", CStr(SaveData.KakusuTableSave), False) Then
            ' Reached when the KakusuTableSave write fails; this call alone passes False as the
            ' helper's last argument, so whatever that flag controls in F_WriteIniFileValue
            ' differs for this key from every other key in the section.
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- TableFolder
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableFolder", SaveData.TableFolder, True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '----------------------------------------------------------
        '--- 外字テーブルリスト(Max数)
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableGAIJIDataMax", CStr(SaveData.TableGAIJIData.Count), True) Then
            ' The count key is written before its entries so that a reader can learn how many
            ' TableGAIJIData_n keys to read; an empty table stores 0 here and no entries follow.
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- 外字テーブルリスト
        Dim i As Long
        ' Entries are numbered from 0, so a table of 3 pairs writes TableGAIJIData_0,
        ' TableGAIJIData_1 and TableGAIJIData_2; with Count 0 the range is 0 To -1 and the body
        ' never runs.
        For i = 0 To SaveData.TableGAIJIData.Count - 1

            ' Advances the shared progress form once per ten entries after the first: with 25
            ' entries it fires at i = 10 and i = 20, two calls in all, while i = 0 is excluded by
            ' the i > 0 test.
            If i > 0 And i Mod 10 = 0 Then
                mdlGlobal.g_frmProgressBar.PROGRESSset()
            End If

            ' Each pair is stored as one value, BeforeString, a tab, then AfterString; a tab
            ' inside BeforeString would look the same as the separator in the stored text.
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableGAIJIData_" & i.ToString, _
                                       SaveData.TableGAIJIData(CInt(i)).BeforeString & vbTab & SaveData.TableGAIJIData(CInt(i)).AfterString, True) Then
                ' i is a Long, so CInt above narrows it for the list index; the table counts keep
                ' it well within Integer range.
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        '--- 片仮名テーブルリスト(Max数)
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableKATADataMax", CStr(SaveData.TableKATAData.Count), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- 片仮名テーブルリスト
        For i = 0 To SaveData.TableKATAData.Count - 1

            ' Same progress rule as the external-character table: one PROGRESSset call at each
            ' multiple of ten beyond index 0.
            If i > 0 And i Mod 10 = 0 Then
                mdlGlobal.g_frmProgressBar.PROGRESSset()
            End If

            ' Katakana pairs follow the same layout: TableKATADataMax, then TableKATAData_0
            ' upward, each holding before and after text split by a tab.
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableKATAData_" & i.ToString, _
                                       SaveData.TableKATAData(CInt(i)).BeforeString & vbTab & SaveData.TableKATAData(CInt(i)).AfterString, True) Then
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        '--- 索引テーブルリスト(Max数)
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableSAKUIDDataMax", CStr(SaveData.TableSAKUIDData.Count), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- 索引テーブルリスト
        For i = 0 To SaveData.TableSAKUIDData.Count - 1
            ' The index-ID table writes its pairs without any progress calls, unlike the tables
            ' before and after it.
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableSAKUIDData_" & i.ToString, _
                                       SaveData.TableSAKUIDData(CInt(i)).BeforeString & vbTab & SaveData.TableSAKUIDData(CInt(i)).AfterString, True) Then
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        If mdlGlobal.g_B2iPARAData.Para_KANKYO.KakusuTableSave = False Then
            '--- 番号テーブル区切り文字
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableNUMBERKUGIRI", SaveData.TableNUMBERKUGIRI, True) Then
                ' The whole number-table block runs only when the global
                ' g_B2iPARAData.Para_KANKYO.KakusuTableSave is False. It tests that global rather
                ' than SaveData.KakusuTableSave. When the block is skipped, this function leaves
                ' TableNUMBERKUGIRI, the count and the entries untouched in the file.
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
            '--- 番号テーブルリスト(Max数)
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableNUMBERDataMAX", CStr(SaveData.TableNUMBERData.Count), True) Then
                ' This count key and the heading-layout one below are spelled with MAX, while the
                ' other tables use Max; any reader has to ask for these exact names.
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
            '--- 番号テーブルリスト
            For i = 0 To SaveData.TableNUMBERData.Count - 1
                ' Number-table entries use the same every-tenth-entry progress call as the other
                ' long tables.
                If i > 0 And i Mod 10 = 0 Then
                    mdlGlobal.g_frmProgressBar.PROGRESSset()
                End If
                If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableNUMBERData_" & i.ToString, _
                                           SaveData.TableNUMBERData(CInt(i)).BeforeString & vbTab & SaveData.TableNUMBERData(CInt(i)).AfterString, True) Then
                    F_SaveB2iFile_KANKYO = False : Exit Function
                End If
            Next
        End If
        '------------------------------------------------------------------
        '--- 見出しレイアウトテーブルリスト(Max数)
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableKASHIRADataMAX", CStr(SaveData.TableKASHIRAData.Count), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- 見出しレイアウトテーブルリスト
        For i = 0 To SaveData.TableKASHIRAData.Count - 1
            ' Heading-layout entries use the same progress rule; at exactly 10 entries the call
            ' fires never, since the loop ends at i = 9.
            If i > 0 And i Mod 10 = 0 Then
                mdlGlobal.g_frmProgressBar.PROGRESSset()
            End If
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableKASHIRAData_" & i.ToString, _
                                       SaveData.TableKASHIRAData(CInt(i)).BeforeString & vbTab & SaveData.TableKASHIRAData(CInt(i)).AfterString, True) Then
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        '--- 索引レイアウトテーブルリスト(Max数)
        If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableSAKULAYOUTDataMax", CStr(SaveData.TableSAKULAYOUTData.Count), True) Then
            F_SaveB2iFile_KANKYO = False : Exit Function
        End If
        '--- 索引レイアウトテーブルリスト
        For i = 0 To SaveData.TableSAKULAYOUTData.Count - 1
            ' Layout entries are single strings, not before/after pairs, so no tab is inserted
            ' into these values.
            If Not F_WriteIniFileValue(B2iFileName, "KANKYO", "TableSAKULAYOUTData_" & i.ToString, _
                                       SaveData.TableSAKULAYOUTData(CInt(i)), True) Then
                F_SaveB2iFile_KANKYO = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        F_SaveB2iFile_KANKYO = True

    End Function

    '
    '-------------------------------------
    '   B2iファイルから読込(オプション全体制御関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Op_Whole(ByRef LoadData As mdlGlobal.T_OPTION_WHOLE, ByRef B2iFileName As String) As Boolean

        ' The fourth argument is the default text for a key; Hani_Honbun and Supple_Auto default
        ' to True and the other flags here to False. Each value lands straight in a LoadData field
        ' passed by reference.
        If Not F_GetIniFileValue(B2iFileName, "OP_WHOLE", "Hani_Honbun", "True", LoadData.Hani_Honbun) Then
            ' On failure the fields not yet read keep whatever values LoadData held before the
            ' call.
            F_LoadB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_WHOLE", "Hani_TextBox", "False", LoadData.Hani_TextBox) Then
            F_LoadB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_WHOLE", "Hani_TableObject", "False", LoadData.Hani_TableObject) Then
            F_LoadB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_WHOLE", "Supple_Auto", "True", LoadData.Supple_Auto) Then
            F_LoadB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_WHOLE", "Supple_Non", "False", LoadData.Supple_Non) Then
            F_LoadB2iFile_Op_Whole = False : Exit Function
        End If

        ' True is returned only after all five flags have been read.
        F_LoadB2iFile_Op_Whole = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(オプション全体制御関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Op_Whole(ByRef SaveData As mdlGlobal.T_OPTION_WHOLE, ByRef B2iFileName As String) As Boolean

        ' Boolean fields are passed without CStr and converted implicitly, which yields the text
        ' True or False, the same form the loader's defaults use.
        If Not F_WriteIniFileValue(B2iFileName, "OP_WHOLE", "Hani_Honbun", SaveData.Hani_Honbun, True) Then
            F_SaveB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_WHOLE", "Hani_TextBox", SaveData.Hani_TextBox, True) Then
            F_SaveB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_WHOLE", "Hani_TableObject", SaveData.Hani_TableObject, True) Then
            F_SaveB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_WHOLE", "Supple_Auto", SaveData.Supple_Auto, True) Then
            F_SaveB2iFile_Op_Whole = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_WHOLE", "Supple_Non", SaveData.Supple_Non, True) Then
            F_SaveB2iFile_Op_Whole = False : Exit Function
        End If

        F_SaveB2iFile_Op_Whole = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(オプション入力関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Op_Input(ByRef LoadData As mdlGlobal.T_OPTION_INPUT, ByRef B2iFileName As String) As Boolean

        Dim wStr As String = ""
        Dim wInt As Integer = 0

        '### Ver 2.0.0 Add Start
        If Not F_GetIniFileValue(B2iFileName, "OP_INPUT", "IDAdd_Consecutive", "False", LoadData.IDAdd_Consecutive) Then
            ' The input options hold one flag, IDAdd_Consecutive, defaulting to False when the
            ' file gives no value.
            F_LoadB2iFile_Op_Input = False : Exit Function
        End If
        '### Ver 2.0.0 Add End

        F_LoadB2iFile_Op_Input = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(オプション入力関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Op_Input(ByRef SaveData As mdlGlobal.T_OPTION_INPUT, ByRef B2iFileName As String) As Boolean

        '### Ver 2.0.0 Add Start
        If Not F_WriteIniFileValue(B2iFileName, "OP_INPUT", "IDAdd_Consecutive", CStr(SaveData.IDAdd_Consecutive), True) Then
            ' CStr of a Boolean gives the same True or False text the implicit conversions
            ' elsewhere produce, so both styles round-trip through the loader.
            F_SaveB2iFile_Op_Input = False : Exit Function
        End If
        '### Ver 2.0.0 Add End

        F_SaveB2iFile_Op_Input = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(オプション出力(Command)関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Op_OutCommand(ByRef LoadData As mdlGlobal.T_OPTION_OUTCOMMAND, ByRef B2iFileName As String) As Boolean

        Dim wStr As String = ""
        Dim wInt As Integer = 0

        ' Same_SakuinID defaults to True; Same_Bunrui and Same_Nini default to False.
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_SakuinID", "True", LoadData.Same_SakuinID) Then
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_Bunrui", "False", LoadData.Same_Bunrui) Then
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_Nini", "False", LoadData.Same_Nini) Then
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        '--- Same_NiniListMax
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_NiniListMax", "0", wInt) Then
            ' Same_NiniListMax defaults to 0, so a file without it yields an empty list.
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        ' Clearing first makes the list hold only entries from this file; if a read fails midway,
        ' the list keeps the entries read so far.
        LoadData.Same_NiniList.Clear()
        Dim i As Integer
        ' The entries live in their own section, OP_OUTCOMMAND_NiniList, keyed by bare index: a
        ' count of 3 reads keys 0, 1 and 2. A count of 0 or below skips the loop.
        For i = 0 To wInt - 1
            If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND_NiniList", i.ToString, "", wStr) Then
                F_LoadB2iFile_Op_OutCommand = False : Exit Function
            End If
            ' wStr is reused on each pass, but strings are immutable, so each Add keeps the text
            ' read on that pass.
            LoadData.Same_NiniList.Add(wStr)
        Next
        '----------------------------------------------------------
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Nomble_Kugiri", "True", LoadData.Nomble_Kugiri) Then
            ' Nomble_Kugiri defaults to True, while Nomble_Used and MCB2Import_Save below default
            ' to False.
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Nomble_Used", "False", LoadData.Nomble_Used) Then
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTCOMMAND", "MCB2Import_Save", "False", LoadData.MCB2Import_Save) Then
            F_LoadB2iFile_Op_OutCommand = False : Exit Function
        End If

        F_LoadB2iFile_Op_OutCommand = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(オプション出力(Command)関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Op_OutCommand(ByRef SaveData As mdlGlobal.T_OPTION_OUTCOMMAND, ByRef B2iFileName As String) As Boolean

        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_SakuinID", SaveData.Same_SakuinID, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_Bunrui", SaveData.Same_Bunrui, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_Nini", SaveData.Same_Nini, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        '--- Same_NiniListMax
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Same_NiniListMax", CStr(SaveData.Same_NiniList.Count), True) Then
            ' The count is written before the entries, mirroring the loader, which needs it to
            ' know how far to read.
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        Dim i As Integer
        ' Only indexes 0 to Count-1 are written. If an earlier save stored more entries, the extra
        ' keys stay in the section, but the loader never reads past the stored count. For example,
        ' after saving 3 entries over 5, keys 3 and 4 remain unused.
        For i = 0 To SaveData.Same_NiniList.Count - 1
            If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND_NiniList", i.ToString, SaveData.Same_NiniList(i), True) Then
                F_SaveB2iFile_Op_OutCommand = False : Exit Function
            End If
        Next
        '----------------------------------------------------------
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Nomble_Kugiri", SaveData.Nomble_Kugiri, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "Nomble_Used", SaveData.Nomble_Used, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If
        ' The keys are written in the same names and sections the loader reads, so a save followed
        ' by a load returns the same flags and list.
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTCOMMAND", "MCB2Import_Save", SaveData.MCB2Import_Save, True) Then
            F_SaveB2iFile_Op_OutCommand = False : Exit Function
        End If

        F_SaveB2iFile_Op_OutCommand = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(オプション出力(Excel)関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Op_OutExcel(ByRef LoadData As mdlGlobal.T_OPTION_OUTEXCEL, ByRef B2iFileName As String) As Boolean

        Dim wStr As String = ""

        ' CircleMain defaults to True when the file gives no value.
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "CircleMain", "True", LoadData.CircleMain) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        ' Main_Start and Main_End default to the bracket characters 【 and 】 respectively.
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_Start", "【", LoadData.Main_Start) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_End", "】", LoadData.Main_End) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_AddCol", "False", LoadData.Main_AddCol) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        ' Same_ViewNom and UseNom_NotView default to True; their neighbours Same_OmitNom,
        ' Same_NArrange and UseNom_View default to False.
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_ViewNom", "True", LoadData.Same_ViewNom) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_OmitNom", "False", LoadData.Same_OmitNom) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_NArrange", "False", LoadData.Same_NArrange) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "UseNom_NotView", "True", LoadData.UseNom_NotView) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "UseNom_View", "False", LoadData.UseNom_View) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If

        ' DelSakuin_Show defaults to False.
        If Not F_GetIniFileValue(B2iFileName, "OP_OUTEXCEL", "DelSakuin_Show", "False", LoadData.DelSakuin_Show) Then
            F_LoadB2iFile_Op_OutExcel = False : Exit Function
        End If

        ' True is returned only after all ten Excel-output values have been read.
        F_LoadB2iFile_Op_OutExcel = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(オプション出力(Excel)関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Op_OutExcel(ByRef SaveData As mdlGlobal.T_OPTION_OUTEXCEL, ByRef B2iFileName As String) As Boolean

        ' Writes the ten Excel-output values under the same keys and in the same order as the
        ' loader, with Boolean fields converted implicitly.
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "CircleMain", SaveData.CircleMain, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_Start", SaveData.Main_Start, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_End", SaveData.Main_End, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Main_AddCol", SaveData.Main_AddCol, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_ViewNom", SaveData.Same_ViewNom, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_OmitNom", SaveData.Same_OmitNom, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "Same_NArrange", SaveData.Same_NArrange, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "UseNom_NotView", SaveData.UseNom_NotView, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If
        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "UseNom_View", SaveData.UseNom_View, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If

        If Not F_WriteIniFileValue(B2iFileName, "OP_OUTEXCEL", "DelSakuin_Show", SaveData.DelSakuin_Show, True) Then
            F_SaveB2iFile_Op_OutExcel = False : Exit Function
        End If

        F_SaveB2iFile_Op_OutExcel = True

    End Function
    '
    '-------------------------------------
    '  B2iファイルから読込(メイン画面関連)
    '   ※旧バージョンB2iファイルの読込に対応
    '-------------------------------------
    Public Function F_LoadB2iFile_Main_Screen(ByRef LoadData As mdlGlobal.T_MAIN_SCREEN, ByRef B2iFileName As String) As Boolean

        Dim s As String = ""

        ' The value is read into a string, not the Integer field, so malformed text reaches the
        ' conversion below instead of the read helper; its default is 2.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_SCREEN", "TreeViewIndex", "2", s) Then
            F_LoadB2iFile_Main_Screen = False : Exit Function
        End If
        '   数値への変換をセーフに（プログラム終了を避ける）
        Try
            ' CInt turns text such as 7 into 7. Empty text, non-numeric text or a number too large
            ' for Integer throws, and the Catch below then supplies 2.
            LoadData.TreeViewIndex = CInt(s)
        Catch ex As Exception
            ' The fallback still lets the function return True, so a bad stored index is treated
            ' as a default, not as a load failure.
            LoadData.TreeViewIndex = 2
        End Try

        F_LoadB2iFile_Main_Screen = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(メイン画面関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Main_Screen(ByRef SaveData As mdlGlobal.T_MAIN_SCREEN, ByRef B2iFileName As String) As Boolean

        ' The index is saved as plain digit text, which the loader's CInt reads back unchanged.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_SCREEN", "TreeViewIndex", CStr(SaveData.TreeViewIndex), True) Then
            F_SaveB2iFile_Main_Screen = False : Exit Function
        End If

        F_SaveB2iFile_Main_Screen = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(入力関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Main_Input(ByRef LoadData As mdlGlobal.T_MAIN_INPUT, ByRef B2iFileName As String) As Boolean

        Dim wStr As String = ""
        Dim FileList As mdlGlobal.T_FileList
        Dim InFileListMax As Integer = 0
        Dim i As Integer

        ' A single FileList instance is created before the loop, and its FileName and SectionName
        ' are overwritten on every pass before being added.
        FileList = New mdlGlobal.T_FileList

        ' The file count defaults to 0, so a file without MAIN_INPUT yields an empty input list.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_INPUT", "InFileListMax", "0", InFileListMax) Then
            F_LoadB2iFile_Main_Input = False : Exit Function
        End If
        ' Clearing first keeps earlier entries out of the list; if a later read fails, the list
        ' holds only the files read before the failure.
        LoadData.InFileList.Clear()
        For i = 0 To InFileListMax - 1
            ' Each file has its own section named by its index, so a count of 2 reads
            ' MAIN_INPUT_InFileList_0 and MAIN_INPUT_InFileList_1, each with FileName and
            ' SectionName keys defaulting to empty text.
            If Not F_GetIniFileValue(B2iFileName, "MAIN_INPUT_InFileList_" & i.ToString, "FileName", "", wStr) Then
                F_LoadB2iFile_Main_Input = False : Exit Function
            End If
            FileList.FileName = wStr
            If Not F_GetIniFileValue(B2iFileName, "MAIN_INPUT_InFileList_" & i.ToString, "SectionName", "", wStr) Then
                F_LoadB2iFile_Main_Input = False : Exit Function
            End If
            FileList.SectionName = wStr
            LoadData.InFileList.Add(FileList)
        Next

        ' The SakuinInfoFile key in MAIN_INPUT fills SakuOutFileName. MAIN_EDIT has a key of the
        ' same name, but the sections differ, so the two values are stored apart.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_INPUT", "SakuinInfoFile", "", LoadData.SakuOutFileName) Then
            F_LoadB2iFile_Main_Input = False : Exit Function
        End If

        F_LoadB2iFile_Main_Input = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(入力関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Main_Input(ByRef SaveData As mdlGlobal.T_MAIN_INPUT, ByRef B2iFileName As String) As Boolean

        Dim i As Integer

        ' The count is written first so that the loader knows how many numbered file sections
        ' follow.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_INPUT", "InFileListMax", CStr(SaveData.InFileList.Count), True) Then
            F_SaveB2iFile_Main_Input = False : Exit Function
        End If
        ' One section per file, numbered from 0; sections for higher indexes from an earlier,
        ' longer list are not removed, but the loader stops at this count.
        For i = 0 To SaveData.InFileList.Count - 1
            If Not F_WriteIniFileValue(B2iFileName, "MAIN_INPUT_InFileList_" & i.ToString, "FileName", SaveData.InFileList(i).FileName, True) Then
                F_SaveB2iFile_Main_Input = False : Exit Function
            End If
            If Not F_WriteIniFileValue(B2iFileName, "MAIN_INPUT_InFileList_" & i.ToString, "SectionName", SaveData.InFileList(i).SectionName, True) Then
                F_SaveB2iFile_Main_Input = False : Exit Function
            End If
        Next

        ' Written after the file list, as the loader reads it, under the MAIN_INPUT section.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_INPUT", "SakuinInfoFile", SaveData.SakuOutFileName, True) Then
            F_SaveB2iFile_Main_Input = False : Exit Function
        End If

        F_SaveB2iFile_Main_Input = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルから読込(編集関連)
    '-------------------------------------
    Public Function F_LoadB2iFile_Main_Edit(ByRef LoadData As mdlGlobal.T_MAIN_EDIT, ByRef B2iFileName As String) As Boolean

        Dim wStr As String = ""
        Dim i As Integer
        Dim wInt As Integer = 0

        ' Unlike the other counts, IndexListMax defaults to 13. A file without this key therefore
        ' yields 13 column entries, each read with an empty default, rather than an empty list.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_EDIT", "IndexListMax", "13", wInt) Then
            F_LoadB2iFile_Main_Edit = False : Exit Function
        End If
        ' The column list is cleared before refilling, so on a failed read it holds only the
        ' entries read so far.
        LoadData.IndexList_ColView.Clear()
        For i = 0 To wInt - 1
            ' Column entries sit in MAIN_EDIT_ColView under keys 0 upward, each defaulting to
            ' empty text.
            If Not F_GetIniFileValue(B2iFileName, "MAIN_EDIT_ColView", i.ToString, "", wStr) Then
                F_LoadB2iFile_Main_Edit = False : Exit Function
            End If
            LoadData.IndexList_ColView.Add(wStr)
        Next
        ' FixCol defaults to -1 when the file gives no value.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_EDIT", "FixCol", "-1", LoadData.IndexList_FixCol) Then
            F_LoadB2iFile_Main_Edit = False : Exit Function
        End If

        ' SORTName defaults to the sort label shown here, and SakuinInfoFile below defaults to
        ' empty text.
        If Not F_GetIniFileValue(B2iFileName, "MAIN_EDIT", "SORTName", "取込順　(8：id)", LoadData.SORTName) Then
            F_LoadB2iFile_Main_Edit = False : Exit Function
        End If
        If Not F_GetIniFileValue(B2iFileName, "MAIN_EDIT", "SakuinInfoFile", "", LoadData.SakuinInfoFile) Then
            F_LoadB2iFile_Main_Edit = False : Exit Function
        End If

        F_LoadB2iFile_Main_Edit = True

    End Function
    '
    '-------------------------------------
    '   B2iファイルへ保存(編集関連)
    '-------------------------------------
    Public Function F_SaveB2iFile_Main_Edit(ByRef SaveData As mdlGlobal.T_MAIN_EDIT, ByRef B2iFileName As String) As Boolean

        Dim i As Integer

        ' A save always stores the real count, even 0, so the loader's default of 13 applies only
        ' to files that lack the key.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_EDIT", "IndexListMax", CStr(SaveData.IndexList_ColView.Count), True) Then
            F_SaveB2iFile_Main_Edit = False : Exit Function
        End If
        For i = 0 To SaveData.IndexList_ColView.Count - 1
            ' Columns are written under MAIN_EDIT_ColView with keys 0 to Count-1, matching what
            ' the loader reads.
            If Not F_WriteIniFileValue(B2iFileName, "MAIN_EDIT_ColView", i.ToString, SaveData.IndexList_ColView(i), True) Then
                F_SaveB2iFile_Main_Edit = False : Exit Function
            End If
        Next
        ' FixCol is written as digit text via CStr, so -1 and other column numbers round-trip
        ' through the loader unchanged.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_EDIT", "FixCol", CStr(SaveData.IndexList_FixCol), True) Then
            F_SaveB2iFile_Main_Edit = False : Exit Function
        End If

        If Not F_WriteIniFileValue(B2iFileName, "MAIN_EDIT", "SORTName", SaveData.SORTName, True) Then
            F_SaveB2iFile_Main_Edit = False : Exit Function
        End If
        ' The SakuinInfoFile value goes into MAIN_EDIT, apart from the same-named key that the
        ' input save writes under MAIN_INPUT.
        If Not F_WriteIniFileValue(B2iFileName, "MAIN_EDIT", "SakuinInfoFile", SaveData.SakuinInfoFile, True) Then
            F_SaveB2iFile_Main_Edit = False : Exit Function
        End If

        F_SaveB2iFile_Main_Edit = True

    End Function
End Module
