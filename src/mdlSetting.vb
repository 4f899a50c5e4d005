' Derives and maintains the working folder and every file path the tool reads or writes, storing
' them in the shared global settings object g_B2iPARAData; it also supplies logging, message-box
' and input-conversion helpers. F_GetBaseFolder fixes SagyoFolder first. F_UpdateFileName then
' builds all per-file and output paths from it with F_ChangeFileNameAddString. F_MakeOutFolderAll,
' F_CopyGatherFile and F_MakeInputTextFile use those names; F_CopyGatherFile copies files over
' from the previous settings held in g_OldB2iPARAData. F_GetLogFileName sets g_LogFile, which
' F_WriteLog uses when no file is passed, and the per-file lists in Para_TextFile are parallel,
' with entry i of each belonging to input file i.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Module mdlSetting
    'キーのダウン・アップを行うAPI関数
    Public Declare Function GetAsyncKeyState Lib "user32.dll" _
        (ByVal vKey As Integer) As Integer

    ''' <summary>
    ''' keybd_event sends one synthetic key event; a dwFlags of 0 is a press and 2 (KEYEVENTF_KEYUP)
    ''' a release, which F_KeyDownUp relies on.
    ''' </summary>
    Public Declare Sub keybd_event Lib "user32.dll" ( _
    ByVal bVk As Integer, _
    ByVal bScan As Byte, _
    ByVal dwFlags As Integer, _
    ByVal dwExtraInfo As Integer _
    )

    ''' <summary>
    ''' Presses every key in the list in order, and only then releases them all in the same order,
    ''' so earlier keys such as a modifier stay held while later ones go down, producing a key
    ''' combination. An empty list sends nothing and still returns True; False comes only from an
    ''' exception.
    ''' </summary>
    Public Function F_KeyDownUp(ByVal keyArray As List(Of Integer)) As Boolean
        Try
            Dim nowCnt As Integer
            For nowCnt = 0 To keyArray.Count - 1
                keybd_event(keyArray.Item(nowCnt), 0, 0, 0)
            Next
            For nowCnt = 0 To keyArray.Count - 1
                keybd_event(keyArray.Item(nowCnt), 0, 2, 0)
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns an absolute path under the working folder into a path relative to it by comparing the
    ''' leading characters of FileName with SagyoFolder. Example: SagyoFolder "C:\w\" and
    ''' "C:\w\LOG\a.log" give "LOG\a.log"; a path outside the folder is returned unchanged, and an
    ''' empty name gives "".
    ''' </summary>
    Public Function F_GetOutFolderRelativePath(ByVal FileName As String) As String
        If FileName = "" Then
            Return ""
        End If
        ' Left returns at most Len(FileName) characters, so a name shorter than the folder just
        ' fails the comparison. If SagyoFolder is empty the prefix is "" and matches, so the whole
        ' name comes back with only a leading backslash removed.
        Dim Lefts As String = Left(FileName, Len(g_B2iPARAData.Para_OutFolder.SagyoFolder))
        If Lefts = g_B2iPARAData.Para_OutFolder.SagyoFolder Then
            'Midを行う
            Lefts = Mid(FileName, Len(g_B2iPARAData.Para_OutFolder.SagyoFolder) + 1)
            ' Removes the separator left over when SagyoFolder was stored without a trailing
            ' backslash, e.g. "C:\w" and "C:\w\LOG" give "LOG", not "\LOG".
            If Left(Lefts, 1) = "\" Then
                Lefts = Mid(Lefts, 2)
            End If
            Return Lefts
        Else
            Return FileName
        End If
    End Function

    ''' <summary>
    ''' Inverse of F_GetOutFolderRelativePath: joins a relative name onto SagyoFolder, e.g.
    ''' "LOG\a.log" or "\LOG\a.log" with "C:\w" gives "C:\w\LOG\a.log". Any input, including an
    ''' absolute path, is appended after the folder.
    ''' </summary>
    Public Function F_GetOutFolderFullPath(ByVal FileName As String) As String
        If FileName = "" Then
            Return ""
        End If
        Dim Lefts As String = FileName
        ' Ensures exactly one backslash between the work folder and the relative part.
        If Left(Lefts, 1) = "\" Then
            Lefts = Mid(Lefts, 2)
        End If
        Dim BaseFolder As String = g_B2iPARAData.Para_OutFolder.SagyoFolder
        ' F_AddFileKugiri adds the trailing backslash to this local copy only; when SagyoFolder is
        ' empty it stays empty, so the result is just the relative part.
        F_AddFileKugiri(BaseFolder, False)
        Lefts = BaseFolder & Lefts
        Return Lefts
    End Function
    'ベースフォルダを取得
    Public Function F_GetBaseFolder(ByVal Infile As String) As Boolean
        ' Chooses the working folder and stores it in SagyoFolder. With SameInFile it is a folder
        ' beside the input file, named after it plus "_index" (an input "D:\doc\book.mcd" yields
        ' "D:\doc\book_index\"); otherwise it is the user's chosen folder with a trailing
        ' backslash. With SameInFile and no input file the working folder becomes "". False means
        ' a helper threw before the assignment, so SagyoFolder keeps its old value.
        Dim Base As String = ""
        Try
            If g_B2iPARAData.Para_OutFolder.SameInFile Then
                If Infile = "" Then
                    Base = ""
                Else
                    Base = F_GetFolderPath(Infile)
                    F_AddFileKugiri(Base, False)
                    Base = Base & F_GetFileNameWithOutE(Infile) & "_index\"
                End If
            Else
                Base = g_B2iPARAData.Para_OutFolder.NiniFolderName
                F_AddFileKugiri(Base, False)
            End If
            g_B2iPARAData.Para_OutFolder.SagyoFolder = Base
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'ベースフォルダのフォルダを作成
    Public Function F_MakeOutFolderAll(ByVal BaseFolder As String) As Boolean
        ' Creates the working folder and then its six fixed subfolders. These names must match the
        ' ones F_UpdateFileName, F_GetLogFileName ("LOG\") and F_CopyGatherFile build paths into.
        ' BaseFolder is ByVal, so the backslash added here does not change the caller's string.
        Try
            F_AddFileKugiri(BaseFolder, False)
            F_MakeFolder(BaseFolder)
            F_MakeFolder(BaseFolder & "入力_ID")
            F_MakeFolder(BaseFolder & "編集_書戻し")
            F_MakeFolder(BaseFolder & "入力_校正用")
            F_MakeFolder(BaseFolder & "出力_タブ区切り")
            F_MakeFolder(BaseFolder & "出力_コマンド付き")
            F_MakeFolder(BaseFolder & "LOG")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a path as folder &amp; BeforeAddName &amp; bare name &amp; AddString &amp; "." &amp;
    ''' extension. The folder and extension of FileName are kept unless the matching mode flag is
    ''' True and the replacement is non-empty. Example: FileName "D:\doc\ch1.mcd", ChangePath
    ''' "C:\w\入力_ID", AddString "_id", ChangeExtension "txt", both flags True and BeforeAddName
    ''' "01_" give "C:\w\入力_ID\01_ch1_id.txt". With both flags False the input's own folder and
    ''' ".mcd" are used instead.
    ''' </summary>
    Public Function F_ChangeFileNameAddString(ByVal ChangePath As String, ByVal FileName As String, _
                                            ByVal AddString As String, ByVal ChangeExtension As String, _
                                            Optional ByVal PathMode As Boolean = False, _
                                            Optional ByVal ExtensionMode As Boolean = False, _
                                            Optional ByVal BeforeAddName As String = "") As String
        Dim BeforePath As String = F_GetFolderPath(FileName)
        Dim BeforeFile As String = F_GetFileNameWithOutE(FileName)
        Dim BeforeExtension As String = F_GetFileExtension(FileName, False)

        Dim NextPath As String = ""
        If PathMode And Not ChangePath = "" Then
            NextPath = ChangePath
        Else
            NextPath = BeforePath
        End If
        ' When the chosen folder is empty, F_AddFileKugiri leaves it empty and the result starts
        ' directly with BeforeAddName.
        F_AddFileKugiri(NextPath, False)
        NextPath = NextPath & BeforeAddName
        NextPath = NextPath & BeforeFile
        NextPath = NextPath & AddString
        ' The dot is always added, so an empty extension leaves a name ending in ".".
        NextPath = NextPath & "."
        If ExtensionMode And Not ChangeExtension = "" Then
            NextPath = NextPath & ChangeExtension
        Else
            NextPath = NextPath & BeforeExtension
        End If

        Return NextPath

    End Function
    ''' <summary>
    ''' Normalises a path in place through ByRef. AddMode False ensures a trailing backslash ("C:\w"
    ''' becomes "C:\w\"), and AddMode True ensures a leading one ("LOG" becomes "\LOG"). An empty
    ''' string is left untouched and False is returned, which F_UpdateFileNameNonInFile uses to
    ''' detect a missing folder.
    ''' </summary>
    Public Function F_AddFileKugiri(ByRef FileName As String, Optional ByVal AddMode As Boolean = False) As Boolean
        If FileName = "" Then
            Return False
        End If
        If AddMode = False And Not Right(FileName, 1) = "\" Then
            FileName = FileName & "\"
        End If
        If AddMode = True And Not Left(FileName, 1) = "\" Then
            FileName = "\" & FileName
        End If

        Return True
    End Function
    ''' <summary>
    ''' Recomputes the output name of each tag-conversion input: the input's name with the TagConv
    ''' suffix and its own extension. It goes in OutFolderName when Conv_NiniFolder is set and that
    ''' folder is non-empty, and beside the input otherwise.
    ''' </summary>
    Public Function F_UpdateOnlyFolder(Optional ByVal Foldername As String = "") As Boolean
        Dim counter As Integer = 0
        Dim OutList As T_FileList = New T_FileList
        ' OutFileList is written by index in step with InFileList below, so when it is empty it is
        ' first filled with one placeholder per input. The indexed assignment needs at least as
        ' many entries as InFileList has.
        If g_B2iPARAData.Para_ConvTag.OutFileList.Count = 0 Then
            For counter = 0 To g_B2iPARAData.Para_ConvTag.InFileList.Count - 1
                g_B2iPARAData.Para_ConvTag.OutFileList.Add(OutList)
            Next
        End If

        For counter = 0 To g_B2iPARAData.Para_ConvTag.InFileList.Count - 1
            OutList.SectionName = g_B2iPARAData.Para_ConvTag.InFileList.Item(counter).SectionName
            If g_B2iPARAData.Para_ConvTag.Conv_NiniFolder Then
                OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_ConvTag.OutFolderName, g_B2iPARAData.Para_ConvTag.InFileList.Item(counter).FileName, _
                                g_B2iPARAData.Para_OutFolder.TagConv, "", True, False, "")
            Else
                OutList.FileName = F_ChangeFileNameAddString("", g_B2iPARAData.Para_ConvTag.InFileList.Item(counter).FileName, _
                                g_B2iPARAData.Para_OutFolder.TagConv, "", False, False, "")
            End If
            g_B2iPARAData.Para_ConvTag.OutFileList(counter) = OutList
        Next
        Return True


    End Function
    ''' <summary>
    ''' Rebuilds every derived path of the main workflow from the first input file and the working
    ''' folder. This covers the index information file, the tab-separated, command-added and
    ''' spreadsheet outputs, and for each input its marker, write-back, ID and text file names.
    ''' F_CopyGatherFile and F_MakeInputTextFile read the lists filled here.
    ''' </summary>
    Public Function F_UpdateFileName(Optional ByVal Foldername As String = "") As Boolean
        Dim Count As Integer
        Dim PadCount As Integer
        Dim MarkSize As Integer
        Dim MarkIndex As String
        Dim OutList As T_FileList
        Dim MarkerHash As Hashtable
        ' Each form's F_UpdataOutFileList(0) runs on a short-lived instance that is disposed right
        ' afterwards.
        Dim FrmTagConv As frmConvTag = New frmConvTag
        Dim PreInputForm As frmPreInput = New frmPreInput
        FrmTagConv.F_UpdataOutFileList(0)
        PreInputForm.F_UpdataOutFileList(0)
        FrmTagConv.Dispose()
        PreInputForm.Dispose()

        ' With no input files every derived name and list is reset. When the working folder
        ' follows the input file there is then no folder to build on, so the method stops. With a
        ' chosen folder it goes on and builds the output names from an empty input name.
        If g_B2iPARAData.Para_Main_Input.InFileList.Count = 0 Then
            F_GetBaseFolder("")
            g_B2iPARAData.Para_Main_Input.SakuOutFileName = ""                                                   'タグ元情報ファイル名
            g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = ""
            g_B2iPARAData.Para_Main_OutTab.OutFile = ""
            g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd = ""
            g_B2iPARAData.Para_Main_OutCommand.OutFileTab = ""
            g_B2iPARAData.Para_Main_OutCommand.ExcelOutFile = ""
            g_B2iPARAData.Para_Main_Marker.MarkerFileList.Clear()
            g_B2iPARAData.Para_Main_Back.BackFileList.Clear()
            F_ClearB2i_TextFile(g_B2iPARAData.Para_TextFile)
            If g_B2iPARAData.Para_OutFolder.SameInFile Then
                Return True
            End If
        End If

        Dim Infile As String = ""
        If g_B2iPARAData.Para_Main_Input.InFileList.Count > 0 Then
            Infile = g_B2iPARAData.Para_Main_Input.InFileList.Item(0).FileName
        End If
        ' A non-empty Foldername only skips the folder refresh when there are no inputs, keeping
        ' the current SagyoFolder; otherwise both branches pass the first input.
        If Foldername = "" Then
            F_GetBaseFolder(Infile)
        Else
            If g_B2iPARAData.Para_Main_Input.InFileList.Count > 0 Then
                F_GetBaseFolder(g_B2iPARAData.Para_Main_Input.InFileList.Item(0).FileName)
            End If

        End If
        ' The index information file sits directly in the working folder, named after the first
        ' input with the SakuinInfoFile suffix and ".txt"; the edit step is pointed at the same
        ' file.
        g_B2iPARAData.Para_Main_Input.SakuOutFileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder, Infile, _
                                   g_B2iPARAData.Para_OutFolder.SakuinInfoFile, "txt", _
                                   True, True, "")
        g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = g_B2iPARAData.Para_Main_Input.SakuOutFileName
        g_B2iPARAData.Para_Main_OutTab.OutFile = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_タブ区切り", Infile, _
                                   g_B2iPARAData.Para_OutFolder.KakoSakuin, "tsv", _
                                   True, True, "")
        g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", Infile, _
                                   g_B2iPARAData.Para_OutFolder.BookTagAddSakuin, "txt", _
                                   True, True, "")
        g_B2iPARAData.Para_Main_OutCommand.OutFileTab = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", Infile, _
                                   g_B2iPARAData.Para_OutFolder.BookTagAddSakuin, "tsv", _
                                   True, True, "")
        Dim strMCB2Extend As String = "xls"
        ' The spreadsheet check file has a fixed base name, so its path depends only on the
        ' working folder.
        g_B2iPARAData.Para_Main_OutCommand.ExcelOutFile = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", _
                                    "B2-index確認用", "", strMCB2Extend, _
                                    True, True, "")
        OutList = New T_FileList
        MarkIndex = ""
        ' Len applied to an Integer returns its storage size, 4, rather than its digit count, so
        ' MarkSize is 4 and the branch that sets 2 is not taken.
        MarkSize = Len(g_B2iPARAData.Para_Main_Input.InFileList.Count)
        MarkerHash = New Hashtable

        If MarkSize <> 1 Then
        Else
            MarkSize = 2
        End If

        g_B2iPARAData.Para_Main_Marker.MarkerFileList.Clear()
        g_B2iPARAData.Para_Main_Back.BackFileList.Clear()
        F_ClearB2i_TextFile(g_B2iPARAData.Para_TextFile)

        For Count = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1       'ファイルカウント
            MarkIndex = (Count + 1).ToString()
            ' Len(Count + 1) is likewise 4, so this loop runs once and prefixes a single "0": file
            ' 1 becomes "01", and file 12 becomes "012".
            For PadCount = Len(Count + 1) To MarkSize
                MarkIndex = "0" & MarkIndex
            Next
            ' MarkerHash keeps the index of the first occurrence of each file name; a missing key
            ' yields Nothing, which compares equal to "" here. If one file is listed at positions
            ' 1 and 3, both get "01_" in their marker, write-back and style names, while their ID,
            ' marker text and write-back text names use the positional "01_" and "03_".
            If MarkerHash(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName) = "" Then
                MarkerHash(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName) = MarkIndex
            End If

            OutList.SectionName = g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).SectionName
            ' Marker copy of the input: marker folder, Marker_AddString suffix and original
            ' extension, prefixed with the first-occurrence index.
            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "入力_校正用", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                        g_B2iPARAData.Para_OutFolder.Marker_AddString, "", _
                                        True, False, _
            MarkerHash.Item(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName) & "_")
            g_B2iPARAData.Para_Main_Marker.MarkerFileList.Add(OutList)

            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "編集_書戻し", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                            g_B2iPARAData.Para_OutFolder.Back_AddString, "", _
                                            True, False, _
                MarkerHash.Item(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName) & "_")
            g_B2iPARAData.Para_Main_Back.BackFileList.Add(OutList)

            ' Entry i of InFileNo, InTextFile, IDTextFile, MarkerTextFile, MarkerStyleFile and
            ' BackTextFile all describe input file i, because each list gets exactly one entry per
            ' loop pass.
            g_B2iPARAData.Para_TextFile.InFileNo.Add(Count + 1)                         'ファイルカウント入力
            ' The temporary name encodes the 1-based position and the total count, e.g.
            ' "inFile_2_5.tmp". F_GetTempFile is handed OutList.FileName, and whatever it holds
            ' afterwards is recorded as the input text file.
            F_GetTempFile(g_DefaultTempPath & "inFile_" & CStr(Count + 1) & "_" & CStr(g_B2iPARAData.Para_Main_Input.InFileList.Count) & ".tmp", OutList.FileName)
            g_B2iPARAData.Para_TextFile.InTextFile.Add(OutList.FileName)

            'ID用ファイルのリスト
            Dim CheckExe As String = F_GetFileExtension(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, False)
            If LCase(CheckExe) = LCase("mcd") Then
                CheckExe = "txt"
            End If
            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "入力_ID", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                           g_B2iPARAData.Para_OutFolder.ID_AddString, CheckExe, _
                                           True, True, _
                MarkIndex & "_")
            g_B2iPARAData.Para_TextFile.IDTextFile.Add(OutList.FileName)

            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "入力_校正用", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                            g_B2iPARAData.Para_OutFolder.Marker_AddString, "txt", _
                                            True, True, _
                MarkIndex & "_")
            g_B2iPARAData.Para_TextFile.MarkerTextFile.Add(OutList.FileName)

            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "入力_校正用", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                           g_B2iPARAData.Para_OutFolder.Marker_AddString, "sty", _
                                           True, True, _
               MarkerHash.Item(g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName) & "_")

            g_B2iPARAData.Para_TextFile.MarkerStyleFile.Add(OutList.FileName)

            OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "編集_書戻し", g_B2iPARAData.Para_Main_Input.InFileList.Item(Count).FileName, _
                                            g_B2iPARAData.Para_OutFolder.Back_AddString, "txt", _
                                            True, True, _
            MarkIndex & "_")
            g_B2iPARAData.Para_TextFile.BackTextFile.Add(OutList.FileName)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Sets up paths when an index information file is opened without input files. With inputs
    ''' present it defers entirely to F_UpdateFileName. Otherwise the working folder becomes the
    ''' folder of InfoFileName, and the output names are built from an empty source name.
    ''' </summary>
    Public Function F_UpdateFileNameNonInFile(ByVal InfoFileName As String) As Boolean
        Dim ReadFile As String
        If g_B2iPARAData.Para_Main_Input.InFileList.Count > 0 Then
            If F_UpdateFileName("") Then
                Return True
            Else
                Return False
            End If
        Else
            ReadFile = ""
            ' State is reset before the folder check below, so a False return still leaves the
            ' derived names cleared.
            F_GetBaseFolder("")
            g_B2iPARAData.Para_Main_Input.SakuOutFileName = ""                                                   'タグ元情報ファイル名
            g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = ""
            g_B2iPARAData.Para_Main_OutTab.OutFile = ""
            g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd = ""
            g_B2iPARAData.Para_Main_OutCommand.OutFileTab = ""
            g_B2iPARAData.Para_Main_OutCommand.ExcelOutFile = ""
            g_B2iPARAData.Para_Main_Marker.MarkerFileList.Clear()
            g_B2iPARAData.Para_Main_Back.BackFileList.Clear()

            g_B2iPARAData.Para_OutFolder.SagyoFolder = F_GetFolderPath(InfoFileName)
            ' An InfoFileName with no folder part gives an empty folder, which F_AddFileKugiri
            ' reports as False.
            If Not F_AddFileKugiri(g_B2iPARAData.Para_OutFolder.SagyoFolder, False) Then
                Return False
            End If

            ' The chosen file itself becomes the index information file for both the input and
            ' edit steps, instead of a name derived from an input.
            g_B2iPARAData.Para_Main_Input.SakuOutFileName = InfoFileName                                                   'タグ元情報ファイル名
            g_B2iPARAData.Para_Main_Edit.SakuinInfoFile = g_B2iPARAData.Para_Main_Input.SakuOutFileName
            g_B2iPARAData.Para_Main_OutTab.OutFile = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_タブ区切り", ReadFile, _
                                       g_B2iPARAData.Para_OutFolder.KakoSakuin, "tsv", _
                                       True, True, "")
            g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", ReadFile, _
                                       g_B2iPARAData.Para_OutFolder.BookTagAddSakuin, "txt", _
                                       True, True, "")
            g_B2iPARAData.Para_Main_OutCommand.OutFileTab = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", ReadFile, _
                                       g_B2iPARAData.Para_OutFolder.BookTagAddSakuin, "tsv", _
                                       True, True, "")
            Dim strMCB2Extend As String = "xls"
            g_B2iPARAData.Para_Main_OutCommand.ExcelOutFile = F_ChangeFileNameAddString(g_B2iPARAData.Para_OutFolder.SagyoFolder & "出力_コマンド付き", _
                                        "B2-index確認用", "", strMCB2Extend, _
                                        True, True, "")
            Return True
        End If
    End Function

    ''' <summary>
    ''' Carries files produced under the previous settings (g_OldB2iPARAData) over to the paths in
    ''' the current settings, after creating the folder tree. For each input position it copies the
    ''' marker, write-back and ID files, then the index information file and the command-added
    ''' output, overwriting targets. A source that is blank or does not exist is skipped without
    ''' error, and the first failed copy stops the method with a message in ErrMessage.
    ''' </summary>
    Public Function F_CopyGatherFile(ByRef ErrMessage As String) As Boolean
        Dim Count As Integer = 0
        Dim TempOldPath As String
        ErrMessage = ""
        TempOldPath = g_B2iPARAData.Para_OutFolder.SagyoFolder
        Try
            If F_MakeOutFolderAll(g_B2iPARAData.Para_OutFolder.SagyoFolder) = False Then
                ErrMessage = "出力フォルダの作成時のエラー"
                Return False
            End If

            If g_B2iPARAData.Para_Main_Input.InFileList.Count = 0 Then
            Else

                ' Old and new lists are read at the same position, so the old marker, write-back
                ' and ID lists must hold at least as many entries as the current input list. A
                ' shorter list throws, and the exception text is returned in ErrMessage.
                For Count = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1
                    'マーカーフォルダへのコピー
                    If Not g_OldB2iPARAData.Para_Main_Marker.MarkerFileList.Item(Count).FileName = "" Then
                        ' AndAlso means F_CopyFile is only attempted once the source is known to
                        ' exist.
                        If F_ExistFile(g_OldB2iPARAData.Para_Main_Marker.MarkerFileList.Item(Count).FileName) AndAlso Not F_CopyFile(g_OldB2iPARAData.Para_Main_Marker.MarkerFileList.Item(Count).FileName, g_B2iPARAData.Para_Main_Marker.MarkerFileList.Item(Count).FileName, True) Then
                            ErrMessage = "ファイルのコピー時のエラー"
                            Return False
                        End If
                    End If
                    '書戻しフォルダへのコピー
                    If Not g_OldB2iPARAData.Para_Main_Back.BackFileList.Item(Count).FileName = "" Then
                        If F_ExistFile(g_OldB2iPARAData.Para_Main_Back.BackFileList.Item(Count).FileName) AndAlso Not F_CopyFile(g_OldB2iPARAData.Para_Main_Back.BackFileList.Item(Count).FileName, g_B2iPARAData.Para_Main_Back.BackFileList.Item(Count).FileName, True) Then
                            ErrMessage = "ファイルのコピー時のエラー"
                            Return False
                        End If
                    End If
                    'ID情報ファイルへコピー
                    If Not g_OldB2iPARAData.Para_TextFile.IDTextFile.Item(Count) = "" Then
                        If F_ExistFile(g_OldB2iPARAData.Para_TextFile.IDTextFile.Item(Count)) AndAlso Not F_CopyFile(g_OldB2iPARAData.Para_TextFile.IDTextFile.Item(Count), g_B2iPARAData.Para_TextFile.IDTextFile.Item(Count), True) Then
                            ErrMessage = "ファイルのコピー時のエラー"
                            Return False
                        End If
                    End If
                Next
            End If
            '索引情報ファイルのコピー
            If Not g_OldB2iPARAData.Para_Main_Edit.SakuinInfoFile = "" Then
                If F_ExistFile(g_OldB2iPARAData.Para_Main_Edit.SakuinInfoFile) AndAlso Not F_CopyFile(g_OldB2iPARAData.Para_Main_Edit.SakuinInfoFile, g_B2iPARAData.Para_Main_Edit.SakuinInfoFile, True) Then
                    ErrMessage = "ファイルのコピー時のエラー"
                    Return False
                End If
            End If
            If Not g_OldB2iPARAData.Para_Main_OutCommand.OutFileTagAdd = "" Then
                If F_ExistFile(g_OldB2iPARAData.Para_Main_OutCommand.OutFileTagAdd) AndAlso Not F_CopyFile(g_OldB2iPARAData.Para_Main_OutCommand.OutFileTagAdd, g_B2iPARAData.Para_Main_OutCommand.OutFileTagAdd, True) Then
                    ErrMessage = "ファイルのコピー時のエラー"
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            ErrMessage = ex.Message
            Return False
        End Try
    End Function
    '===============================================================================
    '           <GetLogFileName>
    '       機能:ログを作成するファイルを生成する
    '       引数:LogMode As Integer -> ログモード(0->索引情報ファイル作成〜7->索引タグ自動付与ツール)
    '       備考:moudule,cls
    '===============================================================================
    Public Sub F_GetLogFileName(ByVal LogMode As Integer, _
        Optional ByVal SetText As String = "")
        ' Chooses g_LogFile for one processing step. Modes 0 to 7 select a fixed suffix, a
        ' non-empty SetText overrides any mode, and an out-of-range mode with empty SetText gives
        ' no suffix. With a working folder the file is SagyoFolder & "LOG\" & the current time to
        ' the minute & suffix & ".log", e.g. mode 3 gives "C:\w\LOG\" + yyyyMMddHHmm digits +
        ' "_タブ区切り索引.log". Without a working folder, a fixed file in the temp folder is used.
        Dim strLogFileBase As String = ""       'ログファイルの作成名(モードによって異なる)

        ' Mode 8 is the slot for caller-supplied text, so forcing it here routes both the
        ' custom-text and the unknown-mode cases to the last Case.
        If LogMode < 0 Or 7 < LogMode Or Not SetText = "" Then    'モードに予定されていないものはログファイルモードとして使用しない 2010.5.12
            LogMode = 8
        End If

        Select Case LogMode
            Case 0           '入力〜索引情報作成 2010.5.11
                strLogFileBase = "_索引情報ファイル"
            Case 1           '校正用ファイル作成 2010.5.11
                strLogFileBase = "_校正用ファイル"
            Case 2           '編集〜索引情報書戻し処理 2010.5.11
                strLogFileBase = "_索引情報書戻し"
            Case 3           '書戻し〜タブ区切り 2010.5.11
                strLogFileBase = "_タブ区切り索引"
            Case 4              'コマンド付き自動変換〜コマンド付き索引 2010.5.11
                strLogFileBase = "_コマンド付き索引"
            Case 5              'Excel出力 2010.5.31
                strLogFileBase = "_Excel出力"
            Case 6              '索引タグ置換ツール
                strLogFileBase = "_索引タグ置換ツール"
            Case 7              '索引タグ自動付加ツール
                strLogFileBase = "_索引タグ自動付加ツール"
            Case 8
                '入力がある場合
                strLogFileBase = SetText
        End Select
        ' SagyoFolder comes from F_GetBaseFolder; while it is empty there is no LOG subfolder to
        ' point at, hence the temp fallback.
        If Not (g_B2iPARAData.Para_OutFolder.SagyoFolder = "") Then
            Dim strLogFileDay As String = ""
            F_GetDayTime(strLogFileDay, 0)
            g_LogFile = g_B2iPARAData.Para_OutFolder.SagyoFolder & "LOG\" & strLogFileDay & strLogFileBase & ".log"
        Else
            F_GetTempFile(g_DefaultTempPath & "TempDoLogFile.text", g_LogFile)     'Temp内に作業を行うためのファイル名を指定
        End If
    End Sub


    ''' <summary>
    ''' Appends one line to LogFile, or to g_LogFile when none is given, creating the file first if
    ''' it is missing. Lines are written as UTF-16 and prefixed with a millisecond timestamp.
    ''' Passing exactly vbNewLine writes an empty separator line without a timestamp. Returns False
    ''' when no file name is known or writing throws.
    ''' </summary>
    Public Function F_WriteLog(ByVal WriteText As String, Optional ByVal LogFile As String = "") As Boolean

        '   処理内容   ログファイルに情報を書き込む
        '   備考       文字列      
        '========================================================        
        Dim R_Boolean As Boolean            '戻り値

        If LogFile = "" Then
            LogFile = g_LogFile
        End If

        If LogFile = "" Then
            R_Boolean = False
        Else

            '-------------存在チェック----------------
            If Not F_ExistFile(LogFile, True) Then
                F_MakeFile(LogFile)
            End If
            '-----------------------------------------
            Try      'エラートラップ

                Dim strLogFileDay As String = ""
                F_GetDayTime(strLogFileDay, 2)
                Dim strMessage As IO.StreamWriter
                ' The writer is opened in append mode and closed after each line, so every call
                ' reopens the file and earlier lines are kept.
                strMessage = New IO.StreamWriter(LogFile, True, System.Text.Encoding.Unicode)
                If WriteText = vbNewLine Then
                    strMessage.WriteLine("")
                Else
                    strMessage.WriteLine(strLogFileDay & " " & WriteText)
                End If
                strMessage.Close()
                R_Boolean = True

            Catch ex As Exception
                R_Boolean = False
            End Try
        End If

        F_WriteLog = R_Boolean

    End Function

    ''' <summary>
    ''' Takes the same arguments as F_WriteLog2 but writes nothing. Its only lasting effect is
    ''' advancing prevTick to the current time, so a later timed call measures from this point.
    ''' </summary>
    Public Function F_DebugLog2(ByVal WriteText As String, ByRef prevTick As Long, Optional ByVal TimeMode As Boolean = False) As Boolean
        Try
            Dim strLogFileDay As String = ""
            Dim nowTick As Long = 0
            nowTick = DateTime.Now.Ticks
            Dim nowStarTime As DateTime = New DateTime(nowTick - prevTick)
            F_GetDayTime(strLogFileDay, 2)
            If WriteText = vbNewLine Then
            Else
                If TimeMode Then
                End If
            End If
            prevTick = nowTick

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like F_WriteLog, but the file is required and the elapsed time can be added. prevTick
    ''' is the caller's tick count from the previous call and is advanced only after a successful
    ''' write. With TimeMode the line ends with the time since prevTick in parentheses.
    ''' </summary>
    Public Function F_WriteLog2(ByVal WriteText As String, ByVal LogFile As String, ByRef prevTick As Long, Optional ByVal TimeMode As Boolean = False) As Boolean

        '   処理内容   ログファイルに情報を書き込む
        '   備考       文字列      
        '========================================================        

        If LogFile = "" Then
            Return False
        Else

            '-------------存在チェック----------------
            If Not F_ExistFile(LogFile, True) Then
                F_MakeFile(LogFile)
            End If
            '-----------------------------------------
            Try      'エラートラップ
                Dim strLogFileDay As String = ""
                Dim nowTick As Long = 0
                nowTick = DateTime.Now.Ticks
                ' The tick difference is wrapped in a DateTime so it is printed as a time value
                ' rather than a raw count. A prevTick of 0 therefore prints the full current date
                ' and time.
                Dim nowStarTime As DateTime = New DateTime(nowTick - prevTick)
                F_GetDayTime(strLogFileDay, 2)
                Dim strMessage As IO.StreamWriter
                strMessage = New IO.StreamWriter(LogFile, True, System.Text.Encoding.Unicode)
                If WriteText = vbNewLine Then
                    strMessage.WriteLine("")
                Else
                    If TimeMode Then
                        strMessage.WriteLine(strLogFileDay & " " & WriteText & "(" & nowStarTime & ")")
                    Else
                        strMessage.WriteLine(strLogFileDay & " " & WriteText)
                    End If
                End If
                strMessage.Close()
                prevTick = nowTick
                Return True

            Catch ex As Exception
                Return False
            End Try
        End If

    End Function

    '===============================================================================
    '           <GetDayTime>
    '       機能:現在の日付と時間を取得する
    '       引数:
    '       DayTime As String       ->  DayTimeに取得した日付時間を格納する
    '       Flg As Integer          ->  書式(0,1,2)
    '       戻値: true->取得成功   false->取得失敗
    '       備考:moudule,cls
    '===============================================================================
    Public Function F_GetDayTime(ByRef DayTime As String, _
    ByVal Flg As Integer) As Boolean
        ' Formats the current time into DayTime. Flg 0 gives "yyyyMMddHHmm", which is used for log
        ' file names; 1 adds seconds; 2 gives "yyyy-MM-dd HH:mm:ss.fff", which is used inside log
        ' lines. Any other Flg yields "" yet still returns True.
        Try      'エラートラップ
            Dim WrkDateTime As Date
            WrkDateTime = New Date(DateTime.Now.Ticks)
            If Flg = 0 Then
                DayTime = WrkDateTime.ToString("yyyyMMddHHmm")
            ElseIf Flg = 1 Then
                DayTime = WrkDateTime.ToString("yyyyMMddHHmmss")
            ElseIf Flg = 2 Then
                DayTime = WrkDateTime.ToString("yyyy-MM-dd HH:mm:ss.fff")
            Else
                DayTime = ""
            End If
            Return True
        Catch ex As Exception
            DayTime = ""
            Return False
        End Try

    End Function

    Public Sub F_SetB2iFileName(ByVal B2iName As String)
        ' Stores the name in g_B2iFilename, which F_CheckB2iNameSetting treats as set once it is
        ' non-empty.
        g_B2iFilename = B2iName
    End Sub
    Public Function F_CheckB2iNameSetting() As Boolean
        If g_B2iFilename = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Central message box with the program's fixed caption. When g_MessageMode is False or MsgText
    ''' is empty, nothing is shown and DialogResult.None is returned, so callers waiting for Yes or
    ''' OK get neither. Out-of-range button or icon values are replaced by OK and None.
    ''' </summary>
    Public Function F_MessageShow(ByVal MsgText As String, ByVal MsgButton As MessageBoxButtons, ByVal MsgIcon As MessageBoxIcon, Optional ByVal DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        If g_MessageMode = False Then
            Return DialogResult.None
        End If

        If MsgText = "" Then
            Return DialogResult.None
        Else
            If MsgButton <> MessageBoxButtons.AbortRetryIgnore And _
                MsgButton <> MessageBoxButtons.OK And _
                MsgButton <> MessageBoxButtons.OKCancel And _
                MsgButton <> MessageBoxButtons.RetryCancel And _
                MsgButton <> MessageBoxButtons.YesNo And _
                MsgButton <> MessageBoxButtons.YesNoCancel Then
                MsgButton = MessageBoxButtons.OK
            End If
            If MsgIcon <> MessageBoxIcon.Asterisk And _
                MsgIcon <> MessageBoxIcon.Error And _
                MsgIcon <> MessageBoxIcon.Exclamation And _
                MsgIcon <> MessageBoxIcon.Hand And _
                MsgIcon <> MessageBoxIcon.Information And _
                MsgIcon <> MessageBoxIcon.None And _
                MsgIcon <> MessageBoxIcon.Question And _
                MsgIcon <> MessageBoxIcon.Stop And _
                MsgIcon <> MessageBoxIcon.Warning Then
                MsgIcon = MessageBoxIcon.None
            End If
            ' Before the dialog appears, the progress window is closed and the main and step forms
            ' get the default cursor, so the dialog does not sit behind a progress bar or under a
            ' wait cursor.
            g_frmProgressBar.F_PROGRESSClose()
            My.Forms.frmMain.Cursor = Cursors.Default
            frmC_Input.Cursor = Cursors.Default
            frmC_CheckIndex.Cursor = Cursors.Default
            frmC_Edit.Cursor = Cursors.Default
            frmC_BackIndex.Cursor = Cursors.Default
            frmC_SplitTab.Cursor = Cursors.Default
            frmC_AddCom.Cursor = Cursors.Default
            Return MessageBox.Show(MsgText, "B2-index", MsgButton, MsgIcon, DefaultButton)

        End If
    End Function
    'テーブルフォルダ内に同じ名前のフォルダがないか検索し、ない場合に名前を返す
    Public Function F_GetTableFolderNewName(ByVal TableName As String) As String
        ' Finds a table folder name not yet used in either the base location or the user table
        ' folder: TableName itself, then TableName_1, TableName_2 and so on. Example: if "abc"
        ' exists under g_MYBasePath and "abc_1" under the user folder, the result is "abc_2". The
        ' loop has no upper bound.
        Dim NewCount As Integer
        Dim NewName As String
        Dim LoopEndFlg As Boolean
        NewName = TableName
        NewCount = 0
        LoopEndFlg = True
        Do While LoopEndFlg
            If Not (F_ExistDirectory(g_MYBasePath & NewName) Or F_ExistDirectory(g_MYBasePath & g_TABLEUserFolder & NewName)) Then
                LoopEndFlg = False
                Exit Do
            End If
            NewCount = NewCount + 1
            NewName = TableName & "_" & NewCount.ToString()
        Loop
        Return NewName
    End Function
    'Txt,mcd→テキストファイルへ変換 2013.01.17
    Public Function F_MakeInputTextFile(ByVal MCDFileUsed As Boolean, ByRef ErrMessage As String) As Boolean   'MCD使用チェック、エラーメッセージ
        ' Produces the plain input text for each input file at the InTextFile path
        ' F_UpdateFileName assigned to the same position. ".mcd" inputs are exported through the
        ' external application held in g_AppMCB2, which must be installed. Other inputs are
        ' code-converted with mode 1 and, if that fails, copied unchanged. MCDFileUsed controls
        ' starting that application beforehand and closing it in Finally, so it is closed even
        ' after an early return or an exception. A failure to close only sets ErrMessage and
        ' leaves the return value unchanged.
        Dim Count As Integer
        Dim BaseInfo As T_FileList = New T_FileList
        ErrMessage = ""
        Try
            If MCDFileUsed Then 'MCDファイルがある場合のみMC-B2を起動
                If Not F_LoadMCB2(g_AppMCB2, False, g_ChangeMCB2Version, True) Then
                    ErrMessage = "MC-B2起動時のエラー"
                    Return False
                End If
            End If
            For Count = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1
                BaseInfo = g_B2iPARAData.Para_Main_Input.InFileList.Item(Count)
                If LCase(F_GetFileExtension(BaseInfo.FileName, False)) = LCase("mcd") Then        'ファイルの拡張子がmcdの場合→ヘッダーコメント等とタグ付きファイルの同時出力を行う
                    If g_MCB2Install Then
                        If Not F_ExportMCB2ExText(g_AppMCB2, BaseInfo.FileName, BaseInfo.SectionName, g_B2iPARAData.Para_TextFile.InTextFile.Item(Count)) Then
                            ErrMessage = "MC-B2文書のexエクスポート時のエラー"
                            Return False
                        End If
                    Else
                        ErrMessage = "MC-B2が使用できないためのエラー"
                        Return False
                    End If
                Else        'テキストの場合はコード変換を行うのみ→コピー作成
                    If F_CodeConvert(BaseInfo.FileName, g_B2iPARAData.Para_TextFile.InTextFile.Item(Count), 1, True, ErrMessage) = False Then          '成功ならばOK、失敗の場合はコピー
                        If Not F_CopyFile(BaseInfo.FileName, g_B2iPARAData.Para_TextFile.InTextFile.Item(Count), True) Then
                            ErrMessage = "入力ファイルのコード変換時のエラー"
                            Return False
                        End If
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            ErrMessage = ex.Message
            Return False
        Finally
            If MCDFileUsed Then 'MCDファイルがある場合のみMC-B2を終了
                If Not F_EndMCB2(g_AppMCB2, g_ChangeMCB2Version, False) Then
                    ErrMessage = "MC-B2終了エラー"
                End If
            End If
        End Try
    End Function

End Module
