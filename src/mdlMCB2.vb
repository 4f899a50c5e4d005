''' <summary>
''' Drives the COM application created as "MCB2.Application" to export section text from documents,
''' import edited text back, read section lists and style definitions, and switch which installed
''' application version is active. Most document work runs in this order: load an instance, check
''' versions, open the document or reuse it if already open, act on it, then close it only if this
''' code opened it. FileOpenFlg or OpenFlg records whether this code opened the document. Version
''' switching runs an external executable through WScript.Shell, and its exit code carries the
''' version as an integer (530 means 5.30). The version in effect before a switch is kept in
''' g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow so it can be restored. The last functions prepare
''' text for a round trip: F_RepMCB2CommentDelete hides comment lines, POSI tails and table CSV
''' quoting behind unique &lt;C B2index_...&gt; tokens recorded in a list, and
''' F_RepMCB2CommentReturn puts the originals back from that list.
''' </summary>
Module mdlMCB2

    ''' <summary>
    ''' Path of the version-switching executable under g_MYBasePath. It is evaluated once when the
    ''' module initializes, so g_MYBasePath must already hold its value by then. F_SetB2autoVersion,
    ''' F_GetB2autoNowVersion and F_GetB2autoTopVersion each return early when this file does not
    ''' exist.
    ''' </summary>
    Private l_B2autoExecVerEXE As String = g_MYBasePath & "B2autoExecVersion.exe"

    ''' <summary>
    ''' MC-B2文書からセクション範囲内のテキストを書き出す
    ''' </summary>
    ''' <param name="MCB2File">変換対象のMC-B2文書名</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <param name="B2TextFile">書き出すテキストファイル</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_ExportMCB2ExText(ByRef AppMCB2 As Object, _
                                       ByVal MCB2File As String, _
                                       ByVal SectionName As String, _
                                       ByVal B2TextFile As String) As Boolean

        ' Reuses the document if the given instance already has it open and otherwise opens it. It
        ' then chooses structured XML export for versions 5.30 and above, or plain text export
        ' below that. The choice uses the running instance's ProductVersion, not the configured
        ' version. The result is set True only at the end of the success path; early failures jump
        ' to the end label and leave the function's default of False.
        Dim B2Doc As Object

        ' Alerts are switched off so no dialog blocks the automated open and export; this function
        ' does not switch them back on.
        AppMCB2.DisplayAlerts = False

        Dim FileOpenFlg As Boolean = False

        Try
            ' The open check compares FullName case-insensitively with MCB2File, so MCB2File must
            ' be the same full path the application reports, or the document is opened a second
            ' time.
            If Not F_CheckOpenMCB2File(MCB2File, AppMCB2) Then
                B2Doc = AppMCB2.Documents.Open(MCB2File)
                ' Ownership flag: only a document opened by this call is closed by it, so a
                ' document the user already had open stays open.
                FileOpenFlg = True
            Else
                B2Doc = AppMCB2.Documents.Item(MCB2File)
            End If
            'MC-B2文書バージョン
            Dim MCB2Ver As Integer = AppMCB2.ProductVersion / 10

            ' ProductVersion is divided by ten, so a ProductVersion of 5300 gives 530, meaning
            ' 5.30, and takes the XML path. Assigning the Double quotient to Integer rounds rather
            ' than truncates. The same scaled value is handed to F_ExportB2ex, whose threshold of
            ' 313 uses this scale too.
            If MCB2Ver >= 530 Then
                ' The three part flags come from the global whole-document options and choose
                ' whether body text, text boxes and tables/frames/images go into the XML.
                If Not F_ExportB2exXML(MCB2File, SectionName, B2TextFile, AppMCB2, B2Doc, _
                                       g_B2iPARAData.Para_Op_Whole.Hani_Honbun, _
                                       g_B2iPARAData.Para_Op_Whole.Hani_TextBox, _
                                       g_B2iPARAData.Para_Op_Whole.Hani_TableObject) Then
                    F_ExportMCB2ExText = False
                    GoTo F_ExportMCB2ExTextEnd
                End If
            Else
                ' Versions below 530 use the plain text exporter, which splits again at 313 on the
                ' same scale.
                If Not F_ExportB2ex(MCB2File, SectionName, B2TextFile, AppMCB2, B2Doc, MCB2Ver) Then
                    F_ExportMCB2ExText = False
                    GoTo F_ExportMCB2ExTextEnd
                End If
            End If

            ' Closing here and clearing the flag on the success path keeps the Finally block from
            ' closing the same document a second time.
            If FileOpenFlg Then
                AppMCB2.Documents.Close(MCB2File)
                FileOpenFlg = False
            End If

            F_ExportMCB2ExText = True

        Catch ex As Exception
            ' Any COM error leaves the result False. The GoTo still passes through Finally, so a
            ' document opened here is closed.
            F_ExportMCB2ExText = False
            GoTo F_ExportMCB2ExTextEnd
        Finally
            ' Finally closes the document only when this call opened it and it was not already
            ' closed on the success path. This covers both the early failure jumps and exceptions.
            If FileOpenFlg Then
                F_CloseMCB2File(AppMCB2, B2Doc, MCB2File)
            End If
            B2Doc = Nothing
        End Try

' Target of the early-failure jumps; reaching it without the success assignment leaves the Boolean
' result at False.
F_ExportMCB2ExTextEnd:

    End Function

    ''' <summary>
    ''' MC-B2文書からセクション範囲内のテキストを書き出す
    ''' </summary>
    ''' <param name="MCB2FileName">変換対象のMC-B2文書名</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <param name="SaveFileName">書き出すテキストファイル</param>
    ''' <param name="B2Version">MC-B2バージョン</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_ExportB2ex(ByVal MCB2FileName As String, _
                                 ByVal SectionName As String, _
                                 ByVal SaveFileName As String, _
                                 ByRef AppMCB2 As Object, ByRef B2Doc As Object, _
                                 ByVal B2Version As Integer) As Boolean
        ' RealTimeComp is switched on for the document before any export. When SectionName is
        ' empty, AllFlag stays True and the whole document is exported. Otherwise the named
        ' section is activated and AllFlag False is passed, so the export is tied to that section.
        Try
            B2Doc.RealTimeComp = True

            Dim AllFlag As Boolean = True

            If SectionName <> "" Then
                ' Activation happens before the export call so that the section-limited export
                ' (AllFlag False) has the requested section active.
                B2Doc.PageStructure.Activate(SectionName)
                AllFlag = False
            End If

            ' B2Version uses the ProductVersion / 10 scale (3130 gives 313). From 313 upward,
            ' ExportTextEx2 with mode 2 writes straight into SaveFileName. Older versions export
            ' into a temp file that is then converted.
            If B2Version >= 313 Then
                If B2Doc.ExportTextEx2(2, SaveFileName, AllFlag) = False Then
                    Return False
                End If
            Else
                Dim Errmessage As String = ""

                Dim MCB2TextFile As String = ""
                ' F_GetTempFile fills MCB2TextFile with a temp file name based on TempFile.txt in
                ' g_DefaultTempPath; the raw export goes there, not to SaveFileName.
                F_GetTempFile(g_DefaultTempPath & "TempFile.txt", MCB2TextFile)

                If B2Doc.ExportTextEx(MCB2TextFile, AllFlag) = False Then
                    Return False
                Else
                    ' F_CodeConvert converts the raw export into SaveFileName using mode 1. If
                    ' conversion fails, the raw file is copied over unchanged so SaveFileName
                    ' still exists. Only a failed copy makes the export fail.
                    If F_CodeConvert(MCB2TextFile, SaveFileName, 1, True, Errmessage) = False Then
                        If F_CopyFile(MCB2TextFile, SaveFileName, True) = False Then
                            Return False
                        End If
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ' Any COM or file error becomes False, so the caller cannot tell which step failed.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' MC-B2文書からセクション範囲内のテキストをXMLで書き出す
    ''' </summary>
    ''' <param name="MCB2FileName">変換対象のMC-B2文書名</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <param name="SaveFileName">書き出すテキストファイル</param>
    ''' <param name="Honbun">本文を書き出す[True/False]</param>
    ''' <param name="TextBox">テキストボックスを書き出す[True/False]</param>
    ''' <param name="TableObject">表・囲み・画像を書き出す[True/False]</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_ExportB2exXML(ByVal MCB2FileName As String, _
                                     ByVal SectionName As String, _
                                     ByVal SaveFileName As String, _
                                     ByRef AppMCB2 As Object, ByRef B2Doc As Object, _
                                     ByVal Honbun As Boolean, _
                                     ByVal TextBox As Boolean, _
                                     ByVal TableObject As Boolean) As Boolean

        ' Uses the same section handling as F_ExportB2ex: no section means AllFlag True and the
        ' whole document. A single ExportStructureText call writes the chosen parts to
        ' SaveFileName, with the part flags passed through unchanged.
        Try
            B2Doc.RealTimeComp = True

            Dim AllFlag As Boolean = True

            If SectionName <> "" Then
                B2Doc.PageStructure.Activate(SectionName)
                AllFlag = False
            End If

            If B2Doc.ExportStructureText(SaveFileName, False, AllFlag, Honbun, TextBox, TableObject, True) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' セクション名取得
    ''' </summary>
    ''' <returns>セクション名コレクション名</returns>
    Public Function F_GetMCB2SectionList(ByVal MCB2FileName As String, _
                                         ByRef SectionList As List(Of String), _
                                         ByRef ErrMessage As String, _
                                         Optional ByVal ChangeMCB2Version As Boolean = False _
                                         ) As Boolean

        'エラーメッセージ初期化
        ErrMessage = ""
        ' The output list is replaced with a new empty list before any check, so on every False
        ' return the caller receives an empty list rather than stale entries.
        SectionList = New List(Of String)

        ' When the application is not installed, the function returns False with ErrMessage still
        ' empty.
        If g_MCB2Install = False Then
            Return False
        End If

        ' B2Doc starts as a plain placeholder object; F_OpenMCB2File replaces it with the real
        ' document.
        Dim B2Doc As New Object

        'MC-B2処理中であるか
        Dim AppProcessMCB2 As Boolean = True

        'MC-B2終了フラグ
        Dim FileOpenFlg As Boolean = False

        'MC-B2プロセスが無い状態でCOM呼び出しすると自動起動するため、事前チェックを入れる
        'B2autoがインストールされていない場合、事前チェックを行う
        AppProcessMCB2 = F_CheckProcesseMCB2()

        ' AppProcessMCB2, taken before anything could start the application, decides two things:
        ' whether the install pre-check runs, and whether Finally ends the instance. The
        ' configured version is compared on the ×100 scale, so 4.5 gives 450 and needs the
        ' automation component installed. Its error text is replaced by a message naming the
        ' version.
        If Not AppProcessMCB2 Then
            If CInt(g_B2iPARAData.Para_KANKYO.MCB2_Version * 100) < 500 Then
                If Not F_CheckInstallB2auto(ErrMessage) Then
                    ErrMessage = "MC-B2バージョン「v" & g_B2iPARAData.Para_KANKYO.MCB2_Version & "」を使用するには、B2-autoが必要です。"
                    Return False
                End If
            End If
        End If

        ' B2EndFlg False keeps an instance the user is already running. ChangeMCB2Version True
        ' switches the installed version first, but F_LoadOnlyMCB2 does that only when no B2
        ' process exists.
        If Not F_LoadOnlyMCB2(g_AppMCB2, ChangeMCB2Version, False) Then
            ErrMessage = "MC-B2オートメーション(B2-auto)が使用可能か確認してください。"
            Return False
        End If

        Try
            ' A one-entry list lets this lookup reuse F_CheckMCB2VerAndFile. SectionName is left
            ' empty because only the file's version matters here.
            Dim FileList As New List(Of T_FileList)

            Dim FileData As T_FileList

            FileData = New T_FileList
            FileData.FileName = MCB2FileName
            FileData.SectionName = ""
            FileList.Add(FileData)


            ' AppProcessMCB2 is passed as MCB2LoadVer. When an instance was already running, the
            ' document is checked against that instance's version; otherwise it is checked against
            ' the configured version.
            If Not F_CheckMCB2VerAndFile(FileList, ErrMessage, AppProcessMCB2) Then
                Return False
            End If
            ' Opens without real-time composition (RealTimeComp False). FileOpenFlg comes back
            ' True only if this call opened the document.
            If Not F_OpenMCB2File(g_AppMCB2, B2Doc, MCB2FileName, FileOpenFlg, ErrMessage, False) Then
                ErrMessage = "MC-B2文書が開けませんでした。"
                Return False
            End If

            ' Sections are read as a chain: HeadSection first, then NextSection of the previous
            ' name, Count - 1 more times. A Count of 3 yields the head and two successors. A
            ' document with no sections returns True with an empty list.
            If B2Doc.PageStructure.Count > 0 Then
                Dim SectionName As String
                Dim i As Integer

                SectionList.Clear()

                SectionName = B2Doc.PageStructure.HeadSection

                SectionList.Add(SectionName)

                For i = 2 To B2Doc.PageStructure.Count
                    SectionName = B2Doc.PageStructure.NextSection(SectionName)
                    SectionList.Add(SectionName)
                Next
            End If

            Try
                ' FileOpenFlg is True only when F_OpenMCB2File opened the document here, so a document
                ' the user had open is left open.
                If FileOpenFlg Then
                    If Not F_CloseMCB2File(g_AppMCB2, B2Doc, MCB2FileName) Then
                        ErrMessage = "MC-B2文書を閉じる処理でエラーになりました。"
                        ' A close failure returns False even though SectionList is already filled.
                        Return False
                    End If
                End If

                Return True
            Catch ex As Exception
                ErrMessage = ex.Message
                Return False
            End Try
        Catch ex As Exception
            ErrMessage = ex.Message
            Return False
        Finally
            ' Finally ends the instance only when no B2 process existed before this call.
            ' Otherwise it turns alerts back on for the user's running session.
            B2Doc = Nothing

            If Not AppProcessMCB2 Then
                F_EndMCB2(g_AppMCB2)
            Else
                g_AppMCB2.DisplayAlerts = True
            End If
        End Try

    End Function

    ''' <summary>
    ''' MC-B2文書を開く
    ''' </summary>
    ''' <param name="MCB2File">開くMC-B2文書</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_OpenMCB2oneFile(ByRef MCB2File As String, _
                                      ByVal SectionName As String, _
                                      Optional ByVal ChangeB2Version As Boolean = False) As Boolean

        ' Works on the shared g_AppMCB2, which must already be loaded. The document is reused if
        ' open, otherwise opened, and the requested section is activated. The document is left
        ' open for interactive use. MCB2File is passed ByRef but is not changed.
        Dim B2Doc As Object

        ' A missing file returns False before anything touches the application, so the version
        ' reset in Finally does not run on this path.
        If F_ExistFile(MCB2File, True) = False Then
            Return False
        End If
        Try
            If Not F_CheckOpenMCB2File(MCB2File, g_AppMCB2) Then
                B2Doc = g_AppMCB2.Documents.Open(MCB2File)
            Else
                B2Doc = g_AppMCB2.Documents.Item(MCB2File)
            End If

            ' "(指定なし)" is the no-section choice and is treated exactly like an empty name.
            If SectionName = "(指定なし)" Then
                SectionName = ""
            End If

            If SectionName <> "" Then
                B2Doc.PageStructure.Activate(SectionName)
            End If

            ' Alerts are switched back on only on the success path; after an exception they keep
            ' whatever setting they had.
            g_AppMCB2.DisplayAlerts = True

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Finally runs on success and on failure, so whenever ChangeB2Version is set, the
            ' version recorded in MCB2_VersionPCNow is switched back in.
            If ChangeB2Version Then
                'バージョンをリセット
                F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow)
            End If
        End Try

    End Function

    ''' <summary>
    ''' 該当したMC-B2ドキュメントが開かれているか判定
    ''' </summary>
    ''' <param name="MCB2FName">MC-B2ドキュメント名</param>
    ''' <param name="AppMCB2">判定するMC-B2アプリケーション</param>
    ''' <returns>該当するMC-B2ドキュメントが開かれている場合True</returns>
    Public Function F_CheckOpenMCB2File(ByVal MCB2FName As String, ByRef AppMCB2 As Object) As Boolean

        ' Scans the Documents collection by index from 0 to Count - 1 and compares each FullName
        ' with the given name, ignoring case. Any COM error returns False, which makes callers
        ' open the document instead of reusing it.
        Try
            If AppMCB2.Documents.Count > 0 Then

                Dim i As Long

                For i = 0 To AppMCB2.Documents.Count - 1
                    ' The Long index is converted with CInt for the late-bound Documents call.
                    If LCase(AppMCB2.Documents(CInt(i)).FullName) = LCase(MCB2FName) Then
                        Return True
                    End If
                Next
            End If

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' MC-B2文書にテキストとコメントIDを合成する
    ''' </summary>
    ''' <param name="MCB2File">変換対象のMC-B2文書名</param>
    ''' <param name="InFileName">挿入するMC-B2テキスト</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_ImportMCB2TextOneFile(ByRef MCB2File As String, _
                                          ByRef InFileName As String, _
                                          ByRef SectionName As String, _
                                          ByVal MCB2TextClear As Boolean) As Boolean

        ' Loads a fresh instance, imports the text into the document, saves it and closes it. The
        ' document is closed even if it was open before this call, because B2EndFlg True in the
        ' load step ends any running instance first.
        Dim B2Doc As Object

        Dim OpenFlg As Boolean = False

        ' B2EndFlg True ends any running instance: F_EndMCB2 calls CloseAll and then Quit on it.
        ' The global g_ChangeMCB2Version decides whether the configured version is switched in
        ' first.
        If F_LoadOnlyMCB2(g_AppMCB2, g_ChangeMCB2Version, True) = False Then
            Return False
        End If

        Try
            ' The instance stays hidden while importing; it is shown again only if documents
            ' remain open at the end.
            g_AppMCB2.Visible = False

            If Not F_CheckOpenMCB2File(MCB2File, g_AppMCB2) Then
                B2Doc = g_AppMCB2.Documents.Open(MCB2File)
                OpenFlg = True
            Else
                B2Doc = g_AppMCB2.Documents.Item(MCB2File)
            End If

            ' On an import failure, the document is closed without saving, and only if this call
            ' opened it.
            If Not F_ImportMCB2Text(MCB2File, SectionName, InFileName, _
                                    g_AppMCB2, B2Doc, _
                                    g_B2iPARAData.Para_Op_Whole.Hani_Honbun, _
                                    g_B2iPARAData.Para_Op_Whole.Hani_TextBox, _
                                    g_B2iPARAData.Para_Op_Whole.Hani_TableObject, _
                                    MCB2TextClear) Then
                If OpenFlg Then
                    F_CloseMCB2File(g_AppMCB2, B2Doc, MCB2File)
                End If
                Return False
            End If

            ' The document is saved whether or not this call opened it; the close below also runs
            ' in both cases.
            B2Doc.Save()

            If Not F_CloseMCB2File(g_AppMCB2, B2Doc, MCB2File) Then
                Return False
            End If

            ' When no document remains, the instance stays hidden with alerts off. Otherwise it is
            ' made visible with alerts on for the remaining documents.
            If g_AppMCB2.Documents.Count = 0 Then
            Else
                g_AppMCB2.DisplayAlerts = True
                g_AppMCB2.Visible = True
            End If

            Return True

        Catch ex As Exception
            ' After an exception, only a document this call opened is closed; nothing is saved on
            ' this path.
            If OpenFlg Then
                F_CloseMCB2File(g_AppMCB2, B2Doc, MCB2File)
            End If
            Return False
        Finally
            B2Doc = Nothing

        End Try

    End Function

    ''' <summary>
    ''' MC-B2文書にテキストとコメントIDを合成する
    ''' </summary>
    ''' <param name="MCB2FileName">変換対象のMC-B2文書名</param>
    ''' <param name="SectionName">開始Pタグ名</param>
    ''' <param name="TextFile">挿入するMC-B2テキスト</param>
    ''' <param name="Honbun">本文を挿入する[True/False]</param>
    ''' <param name="TextBox">テキストボックスを挿入する[True/False]</param>
    ''' <param name="TableObject">表・囲み・画像を挿入する[True/False]</param>
    ''' <param name="RemoveBodyText">セクション内の本文タグを削除する[True/False]</param>
    ''' <returns>処理した場合True, 失敗した場合False</returns>
    Public Function F_ImportMCB2Text(ByVal MCB2FileName As String, _
                                     ByVal SectionName As String, _
                                     ByVal TextFile As String, _
                                     ByRef AppMCB2 As Object, ByRef B2Doc As Object, _
                                     ByVal Honbun As Boolean, _
                                     ByVal TextBox As Boolean, _
                                     ByVal TableObject As Boolean, _
                                     Optional ByVal RemoveBodyText As Boolean = True) As Boolean
        ' The mode is chosen from the configured version, not the running instance. Structured
        ' import is used only when the version is 530 or higher and the file starts with an
        ' MCB2TEXT header. Every other case uses the older path: optionally clear the section's
        ' body text, then run ImportText2.
        Try
            ' "(指定なし)" becomes an empty name, so both Activate and RemoveBodyText below see an
            ' empty section name.
            If SectionName = "(指定なし)" Then
                SectionName = ""
            End If

            If SectionName <> "" Then
                B2Doc.PageStructure.Activate(SectionName)
            End If

            Dim B2Version As Integer
            Dim MCB2TextFormat As Boolean

            MCB2TextFormat = F_CheckMCB2TextFormat(TextFile)

            ' The configured version is scaled by 100 to match the 530 threshold (5.3 gives 530)
            ' and converted to Integer on assignment.
            B2Version = g_B2iPARAData.Para_KANKYO.MCB2_Version * 100

            If B2Version >= 530 And MCB2TextFormat Then
                If B2Doc.ImportStructureText(TextFile, Honbun, TextBox, TableObject) = False Then
                    Return False
                End If
            Else
                ' RemoveBodyText defaults to True, so the older path clears existing body text in
                ' the section before inserting, unless the caller opts out.
                If RemoveBodyText Then
                    If B2Doc.RemoveBodyText(SectionName) = False Then
                        Return False
                    End If
                End If

                If B2Doc.ImportText2(TextFile, True) = False Then
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the file as UTF-16 and skips blank lines. Only the first non-blank line is examined:
    ''' it must contain "&lt;mcb2text filename" in any letter case, anywhere in the line. An empty
    ''' file, any other first line, or a read error returns False.
    ''' </summary>
    Public Function F_CheckMCB2TextFormat(ByVal TextFile As String) As Boolean
        Try
            Dim inFileRead As System.IO.StreamReader
            Dim OneReadLine As String

            ' This StreamReader constructor still detects byte-order marks, so a file with a
            ' different BOM is read in that encoding rather than as UTF-16.
            inFileRead = New System.IO.StreamReader(TextFile, System.Text.Encoding.Unicode)

            Try
                Do
                    OneReadLine = inFileRead.ReadLine()

                    If OneReadLine Is Nothing Then
                        Exit Do
                    End If

                    ' The first non-blank line decides the result. A header further down is never
                    ' found because the loop exits after the first line that has text.
                    If OneReadLine <> "" Then
                        If InStr(LCase(OneReadLine), LCase("<MCB2TEXT filename")) > 0 Then
                            Return True
                        Else
                            Exit Do
                        End If
                    End If
                Loop
                inFileRead.Close()

FileLoadErr:
                Return False

            Catch ex As Exception
                Return False
            Finally
                ' Finally closes the reader on every path, including the early Return True inside
                ' the loop.
                inFileRead.Close()
            End Try
        Catch ex As Exception
            Return False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' スタイルを取り込む
    ''' </summary>
    ''' <param name="StyleFile">取り込むスタイルファイル</param>
    ''' <returns>実行できた場合True, 失敗した場合False</returns>
    Public Function F_ImportStyle(ByVal StyleFile As String, _
                                  ByRef AppMCB2 As Object, ByRef B2Doc As Object) As Boolean
        ' Returns True only when the style file exists and ImportStyle reports success. A missing
        ' file and a rejected import both give False without distinguishing the two.
        Try
            If F_ExistFile(StyleFile, True) Then
                If B2Doc.ImportStyle(StyleFile) = True Then
                Else
                    Return False
                End If
            Else
                Return False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function F_SetB2autoVersion(ByVal SetVersion As String) As Boolean

        If F_ExistFile(l_B2autoExecVerEXE, True) = False Then
            Return False
        End If

        ' Dots are removed so the version goes on the command line in exit-code scale: "5.30"
        ' becomes "530".
        Dim FileStr As String = Replace(SetVersion, ".", "")
        Dim RetVal As Double

        ' FileStr is appended to the command line without quotes, so any value containing a quote
        ' or a space is refused instead of being run.
        If InStr(FileStr, """") > 0 Or InStr(FileStr, " ") > 0 Then
            Return False
        End If

        Dim MyWshShell As Object
        MyWshShell = CreateObject("WScript.Shell")

        ' Window style 1 and bWaitOnReturn True make Run wait for the executable and return its
        ' exit code; an exit code of 0 is treated as failure.
        RetVal = MyWshShell.Run("""" & l_B2autoExecVerEXE & """ " & FileStr, 1, True)

        If RetVal = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs the executable with -V and reads the current version from its exit code: 530 becomes
    ''' Format(5.3, "0.00") = "5.30". Exit code 0 or a missing executable yields "未指定". Callers
    ''' compare this string as text, so "5.3" does not equal "5.30" and would trigger a switch in
    ''' F_ChangeMCB2Version.
    ''' </summary>
    Public Function F_GetB2autoNowVersion() As String

        Dim RetVersion As String = "未指定"

        If F_ExistFile(l_B2autoExecVerEXE, True) = False Then
            Return RetVersion
        End If

        Dim RetVal As Double

        Dim MyWshShell As Object
        MyWshShell = CreateObject("WScript.Shell")

        RetVal = MyWshShell.Run("""" & l_B2autoExecVerEXE & """ -V", 1, True)

        If RetVal = 0 Then
            RetVersion = "未指定"
        Else
            RetVersion = Format(RetVal / 100, "0.00")
        End If

        MyWshShell = Nothing

        Return RetVersion

    End Function

    ''' <summary>
    ''' Same exit-code scale and formatting as F_GetB2autoNowVersion, but with the -G argument. Exit
    ''' code 0 or a missing executable gives "未指定".
    ''' </summary>
    Public Function F_GetB2autoTopVersion() As String

        Dim RetVersion As String = "未指定"

        If F_ExistFile(l_B2autoExecVerEXE, True) = False Then
            Return RetVersion
        End If

        Dim RetVal As Double

        Dim MyWshShell As Object
        MyWshShell = CreateObject("WScript.Shell")

        RetVal = MyWshShell.Run(l_B2autoExecVerEXE & " -G", 1, True)

        If RetVal = 0 Then
            RetVersion = "未指定"
        Else
            RetVersion = Format(RetVal / 100, "0.00")
        End If

        MyWshShell = Nothing

        Return RetVersion

    End Function

    ''' <summary>
    ''' MC-B2のバージョンを表す文字列を返す
    ''' </summary>
    ''' <param name="AppMCB2">判定するMC-B2アプリケーション</param>
    ''' <returns>該当のMC-B2バージョン 0.00</returns>
    Public Function F_CheckOpenMCB2Vertion(ByRef AppMCB2 As Object) As String

        ' ProductVersion is divided by 1000 here, so 5300 becomes "5.30". This matches the /10
        ' then /100 conversion used elsewhere. Any error returns the string "0".
        Try
            Dim MCB2Ver As Long
            Dim MCB2VerDate As String = ""

            MCB2Ver = AppMCB2.ProductVersion

            MCB2VerDate = Format(MCB2Ver / 1000, "0.00")

            Return MCB2VerDate
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' 何らかのドキュメントが開かれているか判定
    ''' </summary>
    ''' <param name="AppMCB2">判定するMC-B2アプリケーション</param>
    ''' <returns>何かしらのドキュメントが開かれていればTrue</returns>
    Public Function F_CheckOpenMCB2File(ByRef AppMCB2 As Object) As Boolean

        ' Unlike the two-argument overload, this one has no error handler, so a COM failure
        ' reaches the caller. Any open document at all gives True.
        If AppMCB2.Documents.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function F_CheckVisibleMCB2(ByRef AppMCB2 As Object) As Boolean

        ' Any COM error while reading Visible is reported as not visible.
        Try
            If AppMCB2.Visible = True Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' MC-B2の起動
    ''' </summary>
    ''' <returns>起動できた場合でTrue, 失敗した場合Fales</returns>
    Public Function F_LoadMCB2(ByRef AppMCB2 As Object, _
                               ByVal VisibleMode As Boolean, _
                               Optional ByVal ChangeB2Version As Boolean = False, _
                               Optional ByVal B2EndFlg As Boolean = True) As Boolean

        ' B2EndFlg defaults to True, so an existing instance is ended (documents closed, then
        ' Quit) before a new one is created.
        If B2EndFlg Then
            'MC-B2が起動している場合はMC-B2を落とす
            F_EndMCB2(AppMCB2)
        End If

        If ChangeB2Version Then
            ' The version is switched only when no B2 process exists at this point; a failed
            ' switch stops the load with False.
            If F_CheckProcesseMCB2() = False Then
                'バージョンを変更する
                If F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_Version) = False Then

                    Return False
                End If
            End If
        End If

        Try
            ' Clearing the reference first means the variable never holds the old object if
            ' CreateObject fails. If the retry in the Catch block also fails, the exception
            ' reaches the caller instead of returning False.
            AppMCB2 = Nothing
            AppMCB2 = CreateObject("MCB2.Application")
        Catch ex As Exception
            AppMCB2 = CreateObject("MCB2.Application")
        End Try

        Try
            ' Alerts are switched off and visibility is set to VisibleMode; a failure on this new
            ' object returns False.
            AppMCB2.DisplayAlerts = False

            If VisibleMode Then
                AppMCB2.Visible = True
            Else
                AppMCB2.Visible = False
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' MC-B2オートメーション(API)をロードする
    ''' </summary>
    ''' <param name="AppMCB2">MC-B2アプリケーションオブジェクト</param>
    ''' <param name="ChangeB2Version">MC-B2バージョン変更する場合True, しない場合False</param>
    ''' <param name="B2EndFlg">MC-B2起動中の場合落とすフラグ</param>
    ''' <returns>ロードできた場合True, 失敗した場合Fakse</returns>
    Public Function F_LoadOnlyMCB2(ByRef AppMCB2 As Object, _
                                   Optional ByVal ChangeB2Version As Boolean = False, _
                                   Optional ByVal B2EndFlg As Boolean = True) As Boolean
        ' Follows the same end-then-switch-then-create order as F_LoadMCB2 but leaves visibility
        ' untouched. Any failure to create the object after one retry returns False.
        If B2EndFlg Then
            F_EndMCB2(AppMCB2)
        End If
        If ChangeB2Version = True Then
            If F_CheckProcesseMCB2() = False Then
                If F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_Version) = False Then
                    Return False
                End If
            End If
        End If
        ' LoadflgA records whether the first CreateObject failed; the second attempt runs only in
        ' that case.
        Dim LoadflgA As Boolean = True
        Try
            AppMCB2 = Nothing
            AppMCB2 = CreateObject("MCB2.Application")
        Catch ex As Exception
            LoadflgA = False
        End Try
        Try
            If LoadflgA = False Then
                AppMCB2 = Nothing
                AppMCB2 = CreateObject("MCB2.Application")
            End If
        Catch ex As Exception
            Return False
        End Try
        Try
            ' Alerts are switched off on every successfully loaded instance, so later opens and
            ' closes run without prompts.
            AppMCB2.DisplayAlerts = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' MC-B2文書を閉じる
    ''' </summary>
    ''' <param name="AppMCB2">MC-B2アプリケーション</param>
    ''' <param name="B2Doc">MC-B2文書</param>
    ''' <param name="MCB2FileName">MC-B2文書名</param>
    ''' <returns>文書を閉じた場合True, 失敗した場合False</returns>
    Public Function F_CloseMCB2File(ByRef AppMCB2 As Object, ByRef B2Doc As Object, ByRef MCB2FileName As String) As Boolean
        ' Closes by file name through the application's Documents collection and saves nothing.
        ' Callers that need changes kept must save first, as F_ImportMCB2TextOneFile does.
        Try
            AppMCB2.Documents.Close(MCB2FileName)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 使用するMC-B2のバージョンを比較して問題なければTrueを返す
    ''' </summary>
    ''' <param name="MCB2FileList">読み込むMC-B2文書リスト</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns>問題なければTrue, 比較して起動中のMC-B2の方が低い場合False</returns>
    Public Function F_CheckMCB2VerAndFile(ByRef MCB2FileList As List(Of T_FileList), _
                                          ByRef ErrMessage As String, _
                                          Optional ByVal MCB2LoadVer As Boolean = False) As Boolean

        ' Compares each .mcd or .mct document's version with the application version and stops at
        ' the first document that is newer. Below application version 500, it also requires the
        ' automation component to be installed.
        Dim DocVersion As Integer = 0
        Dim DocVersionText As String = ""
        Dim Extension As String = ""
        Dim i As Integer
        Dim MCB2VersionText As String = ""
        Dim MCB2Version As Integer = 0

        ErrMessage = ""

        '起動中のMC-B2バージョン
        If MCB2LoadVer Then
            ' With MCB2LoadVer, the running instance's version is used: ProductVersion 5300 gives
            ' 530 and the display text "5.30". A COM error returns False with an empty message.
            Try
                MCB2Version = g_AppMCB2.ProductVersion / 10
                MCB2VersionText = Format(MCB2Version / 100, "0.00")
            Catch ex As Exception
                Return False
            End Try
        Else
            Try
                ' Otherwise the configured version is used: 5.3 gives 530, and the display text is
                ' the value as stored, for example "5.3".
                MCB2Version = g_B2iPARAData.Para_KANKYO.MCB2_Version * 100
                MCB2VersionText = g_B2iPARAData.Para_KANKYO.MCB2_Version
            Catch ex As Exception
                Return False
            End Try
        End If

        ' Versions below 500, such as 4.5 → 450, need the automation component; its own message is
        ' replaced by one naming the version.
        If MCB2Version < 500 Then
            If Not F_CheckInstallB2auto(ErrMessage) Then
                ErrMessage = "MC-B2バージョン「v" & MCB2VersionText & "」を使用するには、B2-autoが必要です。"
                Return False
            End If
        End If

        ' Only .mcd and .mct entries are checked. Other extensions, and files whose version cannot
        ' be read, pass without comment.
        For i = 0 To MCB2FileList.Count - 1

            Extension = F_GetFileExtension(MCB2FileList(i).FileName, False)
            If LCase(Extension) = LCase("mcd") Or _
               LCase(Extension) = LCase("mct") Then
                '単一ファイル取り込みの場合チェック追加
                If F_GetMCB2DocumentVersion(MCB2FileList(i).FileName, DocVersion) Then

                    DocVersionText = Format(DocVersion / 100, "0.00")

                    ' Equal versions pass; only a document newer than the application fails. For
                    ' example, a document at 540 against an application at 530 fails, and the
                    ' message shows "v5.40".
                    If MCB2Version < DocVersion Then
                        If MCB2LoadVer Then
                            ErrMessage = "MC-B2文書バージョン「v" & DocVersionText & "」より起動中のMC-B2バージョン「v" & MCB2VersionText & "」が低いため、処理できません。"
                        Else
                            ErrMessage = "MC-B2文書バージョン「v" & DocVersionText & "」よりMC-B2バージョン「v" & g_B2iPARAData.Para_KANKYO.MCB2_Version & "」が低いため、処理できません。" & vbCrLf & _
                                         "[ツール]メニューの[環境設定]でMC-B2バージョンを変更してください。"
                        End If
                        Return False
                    End If
                End If
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' MC-B2文書を開く
    ''' </summary>
    ''' <param name="AppMCB2">MC-B2アプリケーション</param>
    ''' <param name="B2Doc">MC-B2文書</param>
    ''' <param name="MCB2FileName">開くMC-B2文書名</param>
    ''' <param name="FileOpenFlg">元々開いていたかどうか判断するフラグ</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns>開いた場合True, 失敗した場合False</returns>
    Public Function F_OpenMCB2File(ByRef AppMCB2 As Object, ByRef B2Doc As Object, ByRef MCB2FileName As String, ByRef FileOpenFlg As Boolean, ByRef ErrMessage As String, Optional ByVal RealTimeComp As Boolean = False) As Boolean

        ' Flags are reset first, so any early failure leaves FileOpenFlg False and callers do not
        ' close a document they never opened.
        Try
            ErrMessage = ""
            FileOpenFlg = False

            AppMCB2.DisplayAlerts = False

            Dim DocVersion As Integer = 0

            ' ProductVersion and the document version use different scales. Multiplying the
            ' document version by ten aligns them: a 530 document needs ProductVersion 5300 or
            ' more. When the document version cannot be read, the check is skipped and the open is
            ' attempted anyway.
            If F_GetMCB2DocumentVersion(MCB2FileName, DocVersion) Then
                If CInt(AppMCB2.ProductVersion) < (DocVersion * 10) Then
                    ErrMessage = "MC-B2ドキュメントよりMC-B2の方がバージョンが低いため、ファイルが開けません"
                    Return False
                End If
            End If

            If Not F_CheckOpenMCB2File(MCB2FileName, AppMCB2) Then
                B2Doc = AppMCB2.Documents.Open(MCB2FileName)
                ' FileOpenFlg becomes True only when this call opened the document. Callers use it
                ' to decide whether to close the document afterwards.
                FileOpenFlg = True
            Else
                B2Doc = g_AppMCB2.Documents.Item(MCB2FileName)
            End If

            ' RealTimeComp is applied to reused documents as well, so an already-open document
            ' also ends up with the caller's setting.
            B2Doc.RealTimeComp = RealTimeComp

            Return True
        Catch ex As Exception
            ' The exception text is returned as the error message, and FileOpenFlg keeps whatever
            ' value it had reached.
            ErrMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' MC-B2の終了
    ''' </summary>
    ''' <param name="AppMCB2">MC-B2アプリケーション</param>
    ''' <param name="ChangeB2Version">MCB2バージョン変更フラグ</param>
    ''' <param name="ProcessKill">プロセスを完全に終了するフラグ</param>
    ''' <returns>終了できた場合True, 失敗した場合False</returns>
    Public Function F_EndMCB2(ByRef AppMCB2 As Object, _
                              Optional ByVal ChangeB2Version As Boolean = False, _
                              Optional ByVal ProcessKill As Boolean = False) As Boolean

        '終了回数
        Dim Num As Integer

        ' Nothing happens unless a process named B2 exists. With ProcessKill, every such process
        ' is killed without closing documents. Otherwise an automation handle is obtained, all
        ' documents are closed, Quit is called, and the function waits for the process to go away.
        Try
            'MC-B2が動作中か確認する
            If F_CheckProcesseMCB2() Then
                If ProcessKill Then
                    F_CloseProcessMCB2()
                    AppMCB2 = Nothing
                Else
                    Try
                        ' CreateObject provides the handle used to close documents and quit, with
                        ' one retry. An error from the retry goes to the outer Catch, which then
                        ' kills the process.
                        AppMCB2 = CreateObject("MCB2.Application")
                    Catch ex As Exception
                        AppMCB2 = CreateObject("MCB2.Application")
                    End Try

                    ' Alerts are switched off before CloseAll so that closing documents does not
                    ' stop on a prompt.
                    AppMCB2.DisplayAlerts = False

                    AppMCB2.Documents.CloseAll()
                    AppMCB2.Quit()

                    AppMCB2 = Nothing

                    'MC-B2が完全に終了するまで待つ
                    For Num = 0 To 60
                        ' Polls up to 61 times at 500 ms, about 30.5 seconds, and stops as soon as
                        ' the process is gone. If the process is still running after the last
                        ' poll, the function carries on anyway.
                        If F_CheckProcesseMCB2() = False Then
                            Exit For
                        Else
                            System.Threading.Thread.Sleep(500)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            ' Any failure during the graceful shutdown falls back to killing every B2 process.
            If F_CheckProcesseMCB2() Then
                F_CloseProcessMCB2()
            End If
        End Try

        Try
            If ChangeB2Version Then
                ' When ChangeB2Version is set, the version recorded in MCB2_VersionPCNow is
                ' switched back in; a DBNull value skips the switch. The function returns True
                ' even if the switch fails or the process is still running.
                If IsDBNull(g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow) = True Then
                    Return True
                End If
                F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A Nothing version returns False. Otherwise the executable is run only when the requested
    ''' text differs from the current version text, so "5.30" against a current "5.30" returns True
    ''' without running anything.
    ''' </summary>
    Public Function F_ChangeMCB2Version(ByVal ChangeVersion As String) As Boolean

        If IsNothing(ChangeVersion) = True Then
            Return False
        End If

        Dim BeforeVersion As String = F_GetB2autoNowVersion()

        If ChangeVersion <> BeforeVersion Then
            If F_SetB2autoVersion(ChangeVersion) = False Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' MC-B2プロセスの存在をチェックする
    ''' </summary>
    ''' <returns>MC-B2プロセスが存在する場合True, 存在しない場合False</returns>
    Public Function F_CheckProcesseMCB2() As Boolean

        ' Looks up processes by the name B2 and returns True on the first one found; an empty
        ' array or any error gives False.
        Try
            Dim f As System.Diagnostics.Process()
            Dim f1 As System.Diagnostics.Process

            'MC-B2プロセスを取得する
            f = System.Diagnostics.Process.GetProcessesByName("B2")

            For Each f1 In f
                Return True
            Next

            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' MC-B2プロセスを落とす
    ''' </summary>
    Public Sub F_CloseProcessMCB2()
        ' Kills every process named B2 without saving. Errors are swallowed, and because the loop
        ' is inside the Try, one failed Kill leaves the remaining processes running.
        Dim ProcessName As String = "B2"

        Try
            Dim f As System.Diagnostics.Process()
            Dim f1 As System.Diagnostics.Process

            'MC-B2プロセスを取得する
            f = System.Diagnostics.Process.GetProcessesByName(ProcessName)

            For Each f1 In f
                ' KILL
                f1.Kill()
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' MC-B2が動作中でさらに同じファイル名のファイルを上書き保存する
    ''' </summary>
    ''' <param name="MCB2FileName">保存するMCB2ファイル名, 未設定の場合上書き保存</param>
    ''' <param name="AppMCB2">MC-B2アプリケーション</param>
    ''' <returns>処理が正常に終了した場合True, 失敗した場合False</returns>
    Public Function F_SaveMCB2File(ByRef AppMCB2 As Object, ByRef B2Doc As Object, Optional ByVal MCB2FileName As String = "") As Boolean

        ' An empty name saves in place through Save; otherwise SaveAs writes to the new name. A
        ' False return from either call, or an exception, makes the function return False.
        Try

            If MCB2FileName = "" Then
                If B2Doc.Save() = False Then
                    Return False
                End If
            Else
                If B2Doc.SaveAs(MCB2FileName) = False Then
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' リストデータにMC-B2セクション情報が登録されているか確認
    ''' </summary>
    ''' <param name="MCB2Info">確認する情報</param>
    ''' <returns>存在すればTrue, 存在しない場合はFalse</returns>
    Public Function F_CheckSectionList(ByRef MCB2Info As T_SectionNameData) As Boolean

        ' Looks up the cached section list for a file. SectionNameList is reset to a new empty
        ' list first, so a cache miss hands back an empty list.
        Dim SecNum As Integer

        MCB2Info.SectionNameList = New List(Of String)

        If g_MCB2SectionList.Count = 0 Then
            Return False
        End If

        For SecNum = 0 To g_MCB2SectionList.Count - 1
            Dim InfoData As T_SectionNameData

            InfoData = g_MCB2SectionList.Item(SecNum)

            ' The cache key is file name, size and last-modified value together; any change to the
            ' file makes its entry stop matching. Old entries are never removed from
            ' g_MCB2SectionList.
            If InfoData.FileName = MCB2Info.FileName And _
               g_MCB2SectionList.Item(SecNum).FileSize = MCB2Info.FileSize And _
               g_MCB2SectionList.Item(SecNum).UpdatedDay = MCB2Info.UpdatedDay Then
                ' The cached List instance itself is handed out, not a copy, so a caller that
                ' changes it also changes the cache.
                MCB2Info.SectionNameList = g_MCB2SectionList.Item(SecNum).SectionNameList
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' MC-B2セクションタグ取得
    ''' </summary>
    ''' <param name="MCB2File">取得するMC-B2ファイル名</param>
    ''' <param name="GetSectionList">取得したセクションリスト</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns>セクションタグが取得できた場合True, 失敗した場合False</returns>
    Public Function F_GetSectionList(ByVal MCB2File As String, ByRef GetSectionList As List(Of String), ByRef ErrMessage As String) As Boolean

        ' Returns sections from the cache when the file is unchanged. Otherwise it reads them
        ' through the application with a progress dialog and caches the result. ErrMessage and the
        ' output list are reset first, so a missing file gives False with an empty message and an
        ' empty list.
        Try
            ErrMessage = ""

            GetSectionList = New List(Of String)

            If Not F_ExistFile(MCB2File, False) Then
                Return False
            End If

            Dim NewSectionData As New T_SectionNameData

            NewSectionData.FileName = MCB2File
            NewSectionData.FileSize = F_GetFileSize(MCB2File)
            NewSectionData.UpdatedDay = F_GetFileDateLastModified(MCB2File)
            NewSectionData.SectionNameList = New List(Of String)

            ' A cache hit returns without starting the application or switching versions.
            If F_CheckSectionList(NewSectionData) Then
                GetSectionList = NewSectionData.SectionNameList
                Return True
            Else
                '取得中のメッセージボックスを表示
                g_frmProgressBar.F_PROGRESSopen("セクション取得中", 3)

                ' Three PROGRESSset calls match the total of 3 passed to F_PROGRESSopen.
                g_frmProgressBar.PROGRESSset()

                '現在のバージョン取得
                g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow = F_GetB2autoNowVersion()

                ' The current version is stored in MCB2_VersionPCNow just before this call, so the
                ' configured version can be switched in (ChangeMCB2Version True) and the stored
                ' one restored in Finally.
                If F_GetMCB2SectionList(MCB2File, NewSectionData.SectionNameList, ErrMessage, True) = False Then
                    Return False
                End If

                g_frmProgressBar.PROGRESSset()

                ' Only successful lookups reach the cache, so a failed read is retried the next
                ' time.
                g_MCB2SectionList.Add(NewSectionData)

                GetSectionList = NewSectionData.SectionNameList

                g_frmProgressBar.PROGRESSset()

                Return True

            End If
        Catch ex As Exception
            Return False
        Finally
            ' Finally runs on every path, including the cache hit and the missing-file return. So
            ' the progress close and the version switch always happen, using whatever
            ' MCB2_VersionPCNow holds at that moment.
            g_frmProgressBar.F_PROGRESSClose()
            F_ChangeMCB2Version(g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow)
        End Try

    End Function

    ''' <summary>
    ''' MCB2Doc.exeが起動するか確認する
    ''' </summary>
    ''' <returns>起動できた場合True, 失敗した場合False</returns>
    Public Function F_CheckMCB2DocVersionEXE(ByRef ExePath As String) As Boolean

        ExePath = ""

        Try
            'MC-B2実行ファイルパスを取得
            If GetRegTableValue("SOFTWARE\MORISAWA\Shared Tools\SharedDLLs", "path", ExePath, "") = True Then
                ' The registry value is used as a directory prefix and the executable name is
                ' appended directly, so the stored path must end with a separator. When the file
                ' is missing, the function returns False but ExePath still holds the built path.
                If ExePath <> "" Then
                    ExePath = ExePath & "OpenSaveMCD.exe"

                    If F_ExistFile(ExePath, True) Then
                        Return True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' MC-B2文書バージョンを取得する
    ''' </summary>
    ''' <param name="MCB2File">調べる文書名</param>
    ''' <param name="DocVersion">返却するバージョン</param>
    ''' <returns>取得できた場合にバージョン違うならFalse, 失敗した場合False</returns>
    Public Function F_GetMCB2DocumentVersion(ByVal MCB2File As String, ByRef DocVersion As Integer) As Boolean
        ' Setting an Integer to Nothing gives 0, so every early False return leaves DocVersion at
        ' 0.
        DocVersion = Nothing

        Dim ExePath As String = ""
        Dim Shell As Object

        If F_ExistFile(MCB2File, True) = False Then
            Return False
        End If

        If F_CheckMCB2DocVersionEXE(ExePath) = False Then
            Return False
        End If

        Try
            Shell = CreateObject("WScript.Shell")
            ' The helper runs with the quoted document path and /V, and the call waits for it; the
            ' exit code is the document version, for example 530 for 5.30. The function returns
            ' True whenever Run itself succeeds, including an exit code of 0. A version of 0 is
            ' never higher than the application's, so the version checks let such a document
            ' through.
            DocVersion = Shell.Run("""" & ExePath & """ """ & MCB2File & """ /V", 1, True)
            Shell = Nothing

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 指定MC-B2バージョンがインストールされているか判定
    ''' </summary>
    Public Function F_CheckMCB2VersionInstall(ByVal B2Version As String) As Boolean

        ' Probes by switching to the requested version and, if that works, switching straight back
        ' to the previous one. When the current version text already equals B2Version, it returns
        ' True without running anything.
        Dim NowVersion As String = F_GetB2autoNowVersion()

        '指定版と等しい場合はそのままTrue
        If NowVersion = B2Version Then
            Return True
        End If

        If F_SetB2autoVersion(B2Version) Then
            ' The result of switching back is not checked; only the first switch decides the
            ' return value.
            F_SetB2autoVersion(NowVersion)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' スタイル情報を取得するファイルを作成
    ''' </summary>
    ''' <param name="MCB2FileName">スタイル情報を取得するMC-B2ファイル名</param>
    ''' <param name="StyleFile">返却するスタイル情報</param>
    Public Function F_GetCharaStyleFile(ByVal MCB2FileName As String, ByVal StyleFile As String) As Boolean

        Dim TotalStyleFile As String

        If F_ExistFile(MCB2FileName, True) = False Then
            Return False
        End If

        ' Extensions other than .mcd and .mct return True without writing anything to StyleFile.
        If LCase(F_GetFileExtension(MCB2FileName, False)) <> LCase("mcd") And _
           LCase(F_GetFileExtension(MCB2FileName, False)) <> LCase("mct") Then
            Return True
        End If

        Try
            TotalStyleFile = ""
            F_GetTempFile(g_DefaultTempPath & "TempStyleFile.txt", TotalStyleFile)

            ' GetStyFromDocument writes the document's full style description into a temp file. If
            ' no file appears, the function returns True with StyleFile untouched.
            If GetStyFromDocument(MCB2FileName, TotalStyleFile) = False Then
                Return False
            End If

            If F_ExistFile(TotalStyleFile, True) = False Then
                Return True
            End If

            Dim CharaStyleFile As String

            CharaStyleFile = ""
            F_GetTempFile(g_DefaultTempPath & "TempStyleFile.txt", CharaStyleFile)

            Dim Errmessage As String
            Errmessage = ""

            ' The description is converted into a second temp file using mode 1, with a plain copy
            ' if conversion fails. Its STYLE blocks are then appended to StyleFile.
            If F_CodeConvert(TotalStyleFile, CharaStyleFile, 1, True, Errmessage) = False Then
                If F_CopyFile(TotalStyleFile, CharaStyleFile, True) = False Then
                    Return False
                End If
            End If

            If F_MakeCharaStyleFile(CharaStyleFile, StyleFile) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' MC-B2文書からスタイル部分のみ別のファイルに切り出し
    ''' </summary>
    ''' <param name="MotoStyle">切り出し元のスタイルファイル</param>
    ''' <param name="CharaStyle">保存するスタイルファイル名</param>
    ''' <returns>処理が正常に終了した場合True, 失敗した場合False</returns>
    ''' <remarks>MC-B2文書からスタイル情報を取得する際に判定フラグを設定する</remarks>
    Public Function F_MakeCharaStyleFile(ByVal MotoStyle As String, ByVal CharaStyle As String) As Boolean

        ' Copies each block that starts with a line beginning "STYLE" through the next line
        ' beginning "}". For example, "STYLE A {", "<J ...>", "}" are all written, while a block
        ' starting "P B {" is skipped. A "}" at the start of any line ends copying, even when it
        ' closes a nested block.
        Dim inFileStyle As System.IO.StreamReader
        Dim outFileCharaStyle As System.IO.StreamWriter
        Dim OneReadLine As String
        Dim flgAppend As Boolean = False

        ' The writer opens CharaStyle in append mode with UTF-16, so existing content is kept and
        ' new blocks are added after it. Both streams are opened before the Try, so an error
        ' opening either one reaches the caller instead of returning False.
        outFileCharaStyle = New System.IO.StreamWriter(CharaStyle, True, System.Text.Encoding.Unicode)
        inFileStyle = New System.IO.StreamReader(MotoStyle, System.Text.Encoding.Unicode)

        OneReadLine = inFileStyle.ReadLine()

        Try
            Do Until OneReadLine Is Nothing
                If Mid(OneReadLine, 1, 5) = "STYLE" Then
                    'キャラスタイル書き込み
                    flgAppend = True
                    outFileCharaStyle.WriteLine(OneReadLine)

                ElseIf Mid(OneReadLine, 1, 1) = "}" Then
                    'キャラスタイル書き込み

                    If flgAppend = True Then
                        outFileCharaStyle.WriteLine(OneReadLine)
                    End If
                    flgAppend = False

                Else
                    'キャラスタイル書き込み
                    If flgAppend = True Then
                        outFileCharaStyle.WriteLine(OneReadLine)
                    End If
                End If
                OneReadLine = inFileStyle.ReadLine()
            Loop

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Finally closes both streams on every path after the loop starts.
            outFileCharaStyle.Close()
            inFileStyle.Close()
        End Try
    End Function

    ''' <summary>
    ''' RPMスタイルのリストを作成する
    ''' </summary>
    Public Function F_MakeStyleList(ByVal MCB2FileName As String, ByRef StyleList As List(Of T_StyleList)) As Boolean

        ' Builds the style list from a document in three steps: GetStyFromDocument into a temp
        ' file, encoding conversion into a second temp file, then F_GetStyleTagText to parse it.
        ' StyleList must already exist, since it is cleared rather than replaced.
        If F_ExistFile(MCB2FileName, True) = False Then
            Return False
        End If

        Try
            StyleList.Clear()

            Dim Errmessage As String
            Dim TotalStyleFile As String
            Dim CharaStyleFile As String

            TotalStyleFile = ""
            CharaStyleFile = ""

            F_GetTempFile(g_DefaultTempPath & "TempStyleFile.txt", TotalStyleFile)
            F_GetTempFile(g_DefaultTempPath & "TempStyleFile.txt", CharaStyleFile)

            'スタイル取得用anzファイル作成
            If GetStyFromDocument(MCB2FileName, TotalStyleFile) = False Then
                Return False
            End If

            ' When no style file was produced, the function returns True with StyleList left
            ' empty.
            If F_ExistFile(TotalStyleFile, True) = False Then
                Return True
            End If


            Errmessage = ""

            'コンバート実行
            If F_CodeConvert(TotalStyleFile, CharaStyleFile, 1, True, Errmessage) = False Then
                If F_CopyFile(TotalStyleFile, CharaStyleFile, True) = False Then
                    Return False
                End If
            End If

            ''キャラクタースタイル作成
            If F_GetStyleTagText(CharaStyleFile, StyleList) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function F_GetStyleTagText(ByVal StyFile As String, ByRef StyleList As List(Of T_StyleList)) As Boolean

        Dim StyleData As T_StyleList = Nothing

        ' flgKakko is the current brace depth. Headers are read only at depth 0, and REP and NEXT
        ' lines only at depth 1, so anything inside nested blocks such as "CATTR = {" is ignored.
        Const kakko As Long = 0

        Dim flgKakko As Long = kakko

        Dim inFileSty As System.IO.StreamReader
        Dim OneReadLine As String
        Dim Errmessage As String
        Dim SpString() As String

        Dim BeforeText As String
        Dim AfterText As String
        Dim ExcText As String
        Dim MacroData As String

        BeforeText = ""
        AfterText = ""
        Errmessage = ""
        ExcText = ""
        MacroData = ""
        StyleData = New T_StyleList

        ' A missing file returns True and adds nothing.
        If F_ExistFile(StyFile, True) = False Then
            Return True
        End If

        inFileSty = New System.IO.StreamReader(StyFile, System.Text.Encoding.Unicode)

        Try
            OneReadLine = inFileSty.ReadLine()

            Do Until OneReadLine Is Nothing

                Select Case flgKakko
                    Case 0
                        '始め
                        If InStr(1, OneReadLine, "=") = 0 And Right(OneReadLine, 2) = " {" Then
                            ' A header is a line with no "=" that ends in " {", such as "P Title
                            ' {". The two trailing characters are removed and the rest is split on
                            ' spaces.
                            ExcText = OneReadLine
                            ExcText = Mid(OneReadLine, 1, Len(OneReadLine) - 2)
                            SpString = Split(ExcText, " ")
                            ' Only a header with exactly two words is accepted: "P Title" sets
                            ' Type "P" and Name "Title", with LoopCount "1" and an empty
                            ' NextStyleName as defaults. Names that contain spaces are skipped.
                            If UBound(SpString) = 1 Then
                                StyleData.Type = SpString(0)
                                StyleData.Name = SpString(1)
                                StyleData.LoopCount = "1"
                                StyleData.NextStyleName = ""
                            End If
                        End If
                    Case 1
                        ' "REP=3" becomes LoopCount "3", since Mid from position 5 skips "REP=".
                        If Mid(OneReadLine, 1, 3) = "REP" Then
                            StyleData.LoopCount = Mid(OneReadLine, 5)
                        End If
                        ' "NEXT=Body" becomes NextStyleName "Body", and this is the only point
                        ' where an entry is added. A style with no NEXT line at depth 1 never
                        ' reaches the list.
                        If Mid(OneReadLine, 1, 4) = "NEXT" Then
                            StyleData.NextStyleName = Mid(OneReadLine, 6)
                            StyleList.Add(StyleData)
                        End If
                End Select

                ' Depth changes after the line has been examined and at most once per direction
                ' per line. A line containing both "{" and "}" leaves the depth unchanged, and a
                ' line with two "{" counts as one.
                If InStr(1, OneReadLine, "{") > 0 Then
                    flgKakko = flgKakko + 1
                End If
                If InStr(1, OneReadLine, "}") > 0 Then
                    flgKakko = flgKakko - 1
                End If

                OneReadLine = inFileSty.ReadLine()
            Loop

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' The reader is closed on every path, including after a parse error.
            inFileSty.Close()
        End Try

    End Function

    ''' <summary>
    ''' 不足しているスタイルを作成する
    ''' </summary>
    ''' <param name="MakeStyleFile">作成するスタイルファイル名</param>
    ''' <param name="BaseStyleList">基本スタイル情報</param>
    ''' <param name="DanStyleList">段落スタイル情報</param>
    ''' <param name="CharaStyleList">キャラクタースタイル情報</param>
    ''' <param name="MacStyleList">マクロ情報</param>
    ''' <param name="MakeMode">作成モード</param>
    ''' <returns>作成できた場合True, 失敗した場合False</returns>
    Public Function F_MakeStyleFile(ByVal MakeStyleFile As String, _
                                    ByRef BaseStyleList As List(Of T_StyleList), _
                                    ByVal DanStyleList As List(Of String), _
                                    ByVal CharaStyleList As List(Of String), _
                                    ByVal MacStyleList As List(Of String), _
                                    ByVal MakeMode As Integer) As Boolean

        ' Only MakeMode 0 does anything; any other mode returns True without writing.
        Try

            Dim i As Integer
            Dim ret As Boolean

            If MakeMode = 0 Then
                '段落スタイル
                For i = 0 To DanStyleList.Count - 1
                    ' For each required name that has no entry of its category in BaseStyleList, a
                    ' template is appended to MakeStyleFile. A name with no template returns False
                    ' at once, and any templates already appended stay in the file.
                    ret = F_CheckStyleName(0, DanStyleList(i), BaseStyleList)
                    If ret = False Then
                        ret = F_MakeCommandStyle(0, DanStyleList(i), MakeStyleFile)
                        If ret = False Then
                            Return False
                        End If
                    End If
                Next

                For i = 0 To CharaStyleList.Count - 1
                    ret = F_CheckStyleName(1, CharaStyleList(i), BaseStyleList)
                    If ret = False Then
                        ret = F_MakeCommandStyle(1, CharaStyleList(i), MakeStyleFile)
                        If ret = False Then
                            Return False
                        End If
                    End If
                Next

                For i = 0 To MacStyleList.Count - 1
                    ret = F_CheckStyleName(2, MacStyleList(i), BaseStyleList)
                    If ret = False Then
                        ret = F_MakeCommandStyle(2, MacStyleList(i), MakeStyleFile)
                        If ret = False Then
                            Return False
                        End If
                    End If
                Next
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function F_CheckStyleName(ByVal StyleMode As Integer, ByVal StyleTag As String, ByVal StyleList As List(Of T_StyleList)) As Boolean

        ' Categories map from the style type: mode 0 matches any type other than STYLE and MACRO
        ' (for example P or H3), mode 1 matches STYLE, and mode 2 matches MACRO.
        Dim res As Boolean = False
        Dim i As Integer

        For i = 0 To StyleList.Count - 1

            res = False

            Select Case StyleMode
                Case 0
                    If StyleList(i).Type <> "STYLE" And StyleList(i).Type <> "MACRO" Then
                        res = True
                    End If
                Case 1
                    If StyleList(i).Type = "STYLE" Then
                        res = True
                    End If
                Case 2
                    If StyleList(i).Type = "MACRO" Then
                        res = True
                    End If
            End Select

            ' A match requires the category and the name to agree in the same entry; a same-named
            ' entry of another type does not count.
            If res And StyleList(i).Name = StyleTag Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Function F_MakeCommandStyle(ByVal StyleMode As Integer, ByVal StyleName As String, ByRef StyleFile As String) As Boolean

        ' Builds a fixed definition for a small set of known names in each category and appends it
        ' through F_WriteFile. Any other name produces empty text and returns False without
        ' writing.
        Dim ret As Boolean
        Dim WriteText As String

        WriteText = ""

        Select Case StyleMode
            Case 0
                ' The paragraph templates are brace-nested blocks: a header line "type name {",
                ' then REF and NEXT lines, then attribute sub-blocks. This is the same layout
                ' F_GetStyleTagText parses.
                If StyleName = "項目タイトル" Then
                    WriteText = WriteText & "H3 項目タイトル {" & vbCrLf
                    WriteText = WriteText & "REF=標準" & vbCrLf
                    WriteText = WriteText & "NEXT=標準" & vbCrLf
                    WriteText = WriteText & "CATTR = {" & vbCrLf
                    WriteText = WriteText & " f=""A-OTF リュウミン Pro M-KL"" size=10pt jkr=BETA" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "LATTR = {" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "PARA = {" & vbCrLf
                    WriteText = WriteText & "gyo=3" & vbCrLf
                    WriteText = WriteText & "adv=1.5gyo" & vbCrLf
                    WriteText = WriteText & "turn=Y" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "LP = {" & vbCrLf
                    WriteText = WriteText & "oidashi=0,Y,Y" & vbCrLf
                    WriteText = WriteText & "start=-1gyo" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "RP = {" & vbCrLf
                    WriteText = WriteText & "oidashi=0,Y,Y" & vbCrLf
                    WriteText = WriteText & "start=-1gyo" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                ElseIf StyleName = "頭文字" Then
                    WriteText = WriteText & "H0 頭文字 {" & vbCrLf
                    WriteText = WriteText & "REF=標準" & vbCrLf
                    WriteText = WriteText & "NEXT=標準" & vbCrLf
                    WriteText = WriteText & "CATTR = {" & vbCrLf
                    WriteText = WriteText & " f=""A-OTF 新ゴ Pro U"" size=1bai jkr=BETA" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "LATTR = {" & vbCrLf
                    WriteText = WriteText & " l=1bai jst=QL" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "PARA = {" & vbCrLf
                    WriteText = WriteText & "gnum=N" & vbCrLf
                    WriteText = WriteText & "gyo=1" & vbCrLf
                    WriteText = WriteText & "adv=DAN" & vbCrLf
                    WriteText = WriteText & "DRAW = {" & vbCrLf
                    WriteText = WriteText & "type=NONE" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "LP = {" & vbCrLf
                    WriteText = WriteText & "oidashi=2gyo,Y,Y" & vbCrLf
                    WriteText = WriteText & "start=0" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "RP = {" & vbCrLf
                    WriteText = WriteText & "oidashi=2gyo,Y,Y" & vbCrLf
                    WriteText = WriteText & "start=0" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                ElseIf Left(StyleName, Len(StyleName) - 1) = "インデント階層" Then
                    ' Names ending in one digit after the fixed prefix get an indent style. An
                    ' empty StyleName makes Left receive a length of -1, which raises an
                    ' exception, and a non-digit last character makes CInt raise. Neither case is
                    ' caught here.
                    WriteText = WriteText & "P " & StyleName & " {" & vbCrLf
                    WriteText = WriteText & "REF=標準" & vbCrLf
                    WriteText = WriteText & "NEXT=標準" & vbCrLf
                    WriteText = WriteText & "CATTR = {" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "LATTR = {" & vbCrLf
                    ' A suffix of 0 gives only ind_l=1ji. Any other digit d gives ind_l=(d+1)ji
                    ' and ind_h=dji, so suffix 2 gives ind_l=3ji ind_h=2ji.
                    If Right(StyleName, 1) = "0" Then
                        WriteText = WriteText & " ind_l=1ji" & vbCrLf
                    Else
                        WriteText = WriteText & " ind_l=" & CStr(CInt(Right(StyleName, 1)) + 1) & "ji" & " ind_h=" & Right(StyleName, 1) & "ji" & vbCrLf
                    End If
                    WriteText = WriteText & "}" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                End If
            Case 1
                ' Only this one character style name has a template; every other mode-1 name
                ' returns False.
                If StyleName = "太字" Then
                    WriteText = WriteText & "STYLE 太字 {" & vbCrLf
                    WriteText = WriteText & "<J f=""A-OTF 新ゴ Pro U"" size=1bai jkr=BETA>" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                End If
            Case 2
                ' One macro name takes a parameter with a default value. The fixed list of names
                ' below all share the same rule-line body.
                If StyleName = "頭文字" Then

                    WriteText = WriteText & "MACRO 頭文字(引数=""初期値"") {" & vbCrLf
                    WriteText = WriteText & "【@引数;　行】" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf

                ElseIf StyleName = "大" Or StyleName = "図表" Or StyleName = "事項" Or StyleName = "中" Or StyleName = "人物" _
                    Or StyleName = "小" Or StyleName = "A" Or StyleName = "B" Or StyleName = "C" Or StyleName = "D" Or StyleName = "E" Or StyleName = "F" Or StyleName = "G" Or StyleName = "H" Or StyleName = "I" Or StyleName = "J" Then
                    WriteText = WriteText & "MACRO " & StyleName & "() {" & vbCrLf
                    WriteText = WriteText & "<FIL line=""実線"",1mm,""ブラック"",100%>　総索引　<FIL line=""実線"",1mm,""ブラック"",100%>" & vbCrLf
                    WriteText = WriteText & "}" & vbCrLf
                End If
        End Select

        ' Non-empty text is appended to StyleFile with both F_WriteFile flags True; a write
        ' failure returns False.
        If WriteText <> "" Then
            ret = F_WriteFile(StyleFile, WriteText, True, True)
            If ret = False Then
                Return False
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' タグを置き換え
    ''' </summary>
    ''' <param name="TableFormat">表の場合True</param>
    ''' <remarks>　タグ前処理化　一回目</remarks>
    Public Function F_RepMCB2CommentDelete(ByVal MotoFileText As String, _
                                           ByVal RepFileText As String, _
                                           ByRef RepTableList As List(Of T_TableList), _
                                           ByVal StyleList As List(Of T_StyleList), _
                                           ByVal RepMode As Integer, _
                                           Optional ByVal TableFormat As Boolean = False) As Boolean
        'タグ削除　一回目
        Dim ErrMessage As String
        ' Reads a converted temp copy of MotoFileText and rewrites RepFileText from scratch. Parts
        ' of lines are replaced with tokens of the form <C B2index_n_stamp>, where n is the
        ' running counter i_counter and stamp comes from F_GetDayTime. Each replacement is added
        ' to RepTableList with BeforeString set to the token and AfterString set to the hidden
        ' text; F_RepMCB2CommentReturn uses these to undo it. Because n grows with every token,
        ' tokens stay distinct even when the stamp repeats.
        Dim TempFileText As String
        Dim FileList As List(Of String)
        Dim SearchName As String
        Dim SpString() As String

        Dim i As Integer = 0
        Dim j As Integer
        Dim k As Integer = 0
        Dim cnt As Long

        Dim WriteText As String = ""

        Dim Reader As System.IO.StreamReader
        Dim SWriter As System.IO.StreamWriter '作成用
        Dim BeforeText As String = ""
        Dim AfterText As String = ""

        Dim TChar As String

        Dim RepTable As T_TableList = Nothing

        Dim i_counter As Long = 0
        Dim j_counter As Integer = 0

        Dim TChar2 As String = ""

        Dim KKFlg As Boolean = False

        Dim TableFlg As Boolean = False

        Dim SpChar() As String
        Dim SpChars() As String

        Dim CCounter As Integer = 0

        '前処理化処理開始

        If F_ExistFile(MotoFileText, True) = False Then
            Return False
        End If

        '一度テンポラリに抜き出し後にReplaceする

        TempFileText = ""
        F_GetTempFile(g_DefaultTempPath & "TempFile.txt", TempFileText)

        ' If the temp name matches the source, a second one is requested so the conversion never
        ' writes over the file it reads.
        If MotoFileText = TempFileText Then
            '同じ場合はもう一度
            F_GetTempFile(g_DefaultTempPath & "TempFile.txt", TempFileText)
        End If

        ErrMessage = ""

        ' Converts the source using mode 1, falling back to a plain copy; only a failed copy stops
        ' the processing.
        If F_CodeConvert(MotoFileText, TempFileText, 1, True, ErrMessage) = False Then
            If F_CopyFile(MotoFileText, TempFileText, True) = False Then
                Return False
            End If
        End If

        ' Entries from any earlier run are discarded; the list holds only this pass's
        ' replacements, in the order they were made.
        RepTableList = New List(Of T_TableList)

        FileList = New List(Of String)

        Dim d_cnt As Integer

        ' Names of styles whose Type is "CM" become the comment tag names looked for at the start
        ' of each line.
        For d_cnt = 0 To StyleList.Count - 1
            If StyleList(d_cnt).Type = "CM" Then
                FileList.Add(StyleList(d_cnt).Name)
            End If
        Next

        ' The output is deleted first because the writer below opens it in append mode; a failed
        ' delete returns False before anything is written.
        If F_DeleteFile(RepFileText, True) = False Then
            Return False
        End If

        WriteText = ""

        SWriter = New System.IO.StreamWriter(RepFileText, True, System.Text.Encoding.Unicode)
        Reader = New System.IO.StreamReader(TempFileText, System.Text.Encoding.Unicode)

        Try

            WriteText = Reader.ReadToEnd

            ' CRLF is replaced before bare LF, so the LF inside each CRLF pair is not turned into
            ' the LF placeholder. Splitting only on the CRLF placeholder means a bare LF stays
            ' inside its line as a placeholder until F_RepMCB2CommentReturn restores it.
            WriteText = Replace(WriteText, vbCrLf, "<C B2index4_vbCrLf>")
            WriteText = Replace(WriteText, vbLf, "<C B2index4_vbLF>")

            SpChar = Split(WriteText, "<C B2index4_vbCrLf>")

            For cnt = 0 To UBound(SpChar)

                TChar = SpChar(cnt)

                ' Empty lines pass through unchanged and do not update the table or quoting state.
                If TChar <> "" Then
                    KKFlg = False

                    For j = 0 To FileList.Count - 1
                        ' The match is a case-insensitive prefix test for <"name">. After Exit
                        ' For, j still holds the matching index, and the token text uses it.
                        If LCase(Left(TChar, Len("<""" & FileList(j) & """>"))) = LCase("<""" & FileList(j) & """>") Then
                            KKFlg = True
                            Exit For
                        End If
                    Next

                    ' TableFlg turns on at a "<TableText name=" line and off at a "</TableText>"
                    ' line. Since the closing line clears the flag before it is handled, neither
                    ' boundary line is rewritten as CSV.
                    If TableFormat Then
                        If TableFlg = False Then
                            If LCase(Left(TChar, Len("<TableText name="))) = LCase("<TableText name=") Then
                                TableFlg = True
                            End If
                        Else
                            If LCase(Left(TChar, Len("</TableText>"))) = LCase("</TableText>") Then
                                TableFlg = False
                            End If
                        End If
                    End If

                    ' The whole line is hidden. For example, <"memo">abc becomes <"memo"><C
                    ' B2index_1_stamp>, and AfterString keeps the complete original line,
                    ' including its tag prefix.
                    If KKFlg Then
                        i_counter = i_counter + 1

                        'コメントIDdの作成　連番
                        TChar2 = ""
                        If F_GetDayTime(TChar2, 1) = False Then
                            Return False
                        End If

                        BeforeText = TChar

                        AfterText = "<""" & FileList(j) & """>" & "<C B2index_" & i_counter & "_" & TChar2 & ">"

                        TChar = Replace(TChar, BeforeText, AfterText)

                        RepTable.BeforeString = AfterText
                        RepTable.AfterString = BeforeText

                        RepTableList.Add(RepTable)

                    Else
                        ' In RepMode 1, the text after the first "<C POSI end>" is hidden: x<C
                        ' POSI end>tail becomes x<C POSI end><C B2index_2_stamp>. If the marker
                        ' appears twice, only the text between the first and second markers is
                        ' taken.
                        If RepMode = 1 Then
                            If InStr(LCase(TChar), LCase("<C POSI end>")) > 0 Then

                                i_counter = i_counter + 1

                                'コメントID
                                TChar2 = ""
                                If F_GetDayTime(TChar2, 1) = False Then
                                    Return False
                                End If

                                SpString = Split(TChar, "<C POSI end>")

                                BeforeText = SpString(1)

                                AfterText = "<C B2index_" & i_counter & "_" & TChar2 & ">"

                                TChar = Replace(TChar, "<C POSI end>" & BeforeText, "<C POSI end>" & AfterText)

                                RepTable.BeforeString = AfterText
                                RepTable.AfterString = BeforeText

                                RepTableList.Add(RepTable)
                            End If
                        End If

                        ' Body lines of a table are treated as comma-separated fields. The quotes
                        ' around a quoted field and the commas between fields become tokens, while
                        ' commas inside a quoted field stay literal. CCounter is 1 while inside a
                        ' quoted field and is not reset between lines, so a quoted field can
                        ' continue onto the next line.
                        If TableFormat Then

                            If TableFlg = True Then
                                If LCase(Left(TChar, Len("<TableText name="))) <> LCase("<TableText name=") Then
                                    'カンマ区切り表記を"表記に置き換え
                                    SpChars = Split(TChar, ",")

                                    For j_counter = 0 To UBound(SpChars)
                                        TChar2 = SpChars(j_counter)
                                        i = 0
                                        KKFlg = False

                                        ' A field opens a quoted value when it starts with an odd
                                        ' number of quotes followed by another character. "b gives
                                        ' a count of 1 and opens; ""x gives 2, an escaped quote,
                                        ' and does not. A field made only of quotes never reaches
                                        ' another character, so it does not open.
                                        If CCounter = 0 And Mid(TChar2, 1, 1) = """" Then
                                            For k = 1 To Len(TChar2)
                                                SearchName = Mid(TChar2, k, 1)
                                                If SearchName = """" Then
                                                    i = i + 1
                                                Else
                                                    If i Mod 2 = 1 Then
                                                        KKFlg = True
                                                        CCounter = 1
                                                        Exit For
                                                    End If
                                                End If
                                            Next

                                            If KKFlg = True Then
                                                i_counter = i_counter + 1

                                                'コメントIDdの作成　連番
                                                TChar = ""
                                                If F_GetDayTime(TChar, 1) = False Then
                                                    Return False
                                                End If

                                                BeforeText = """"

                                                AfterText = "<C B2index_" & i_counter & "_" & TChar & ">"

                                                ' Only the first character, the opening quote, is
                                                ' replaced; the entry's AfterString is a single
                                                ' quote.
                                                TChar2 = AfterText & Mid(TChar2, 2)

                                                RepTable.BeforeString = AfterText
                                                RepTable.AfterString = BeforeText

                                                RepTableList.Add(RepTable)

                                            End If
                                        End If

                                        i = 0
                                        KKFlg = False

                                        ' A closing quote is found by counting quotes back from
                                        ' the end of the field. c" counts 1 and closes; c"" counts
                                        ' 2, an escaped quote, so the field stays open.
                                        If CCounter = 1 And Right(TChar2, 1) = """" Then
                                            For k = Len(TChar2) To 1 Step -1
                                                SearchName = Mid(TChar2, k, 1)
                                                If SearchName = """" Then
                                                    i = i + 1
                                                Else
                                                    If i Mod 2 = 1 Then
                                                        KKFlg = True
                                                        CCounter = 0
                                                        Exit For
                                                    End If
                                                End If
                                            Next

                                            If KKFlg = True Then
                                                i_counter = i_counter + 1

                                                'コメントIDdの作成　連番
                                                TChar = ""
                                                If F_GetDayTime(TChar, 1) = False Then
                                                    Return False
                                                End If

                                                BeforeText = """"

                                                AfterText = "<C B2index_" & i_counter & "_" & TChar & ">"

                                                TChar2 = Left(TChar2, Len(TChar2) - 1) & AfterText

                                                RepTable.BeforeString = AfterText
                                                RepTable.AfterString = BeforeText

                                                RepTableList.Add(RepTable)

                                            End If
                                        End If

                                        ' Every field except the last gets its separator back.
                                        ' Outside a quoted field the comma becomes a token; inside
                                        ' one it stays a literal comma. For a,"b,c",d the fields
                                        ' are a | "b | c" | d, and the result is a T1 T2b,cT3 T4
                                        ' d, where T1 and T4 stand for commas and T2 and T3 for
                                        ' quotes.
                                        If j_counter < UBound(SpChars) Then
                                            If CCounter = 0 Then
                                                i_counter = i_counter + 1

                                                'コメントIDdの作成　連番
                                                TChar = ""
                                                If F_GetDayTime(TChar, 1) = False Then
                                                    Return False
                                                End If

                                                BeforeText = ","

                                                AfterText = "<C B2index_" & i_counter & "_" & TChar & ">"

                                                TChar2 = TChar2 & AfterText

                                                RepTable.BeforeString = AfterText
                                                RepTable.AfterString = BeforeText

                                                RepTableList.Add(RepTable)
                                            Else
                                                TChar2 = TChar2 & ","
                                            End If
                                        End If
                                        SpChars(j_counter) = TChar2
                                    Next

                                    ' Fields are joined with no separator because each one already
                                    ' carries its comma or comma token. Any remaining doubled
                                    ' quotes are then collapsed to one; F_RepMCB2CommentReturn
                                    ' doubles them again.
                                    TChar = Join(SpChars, "")
                                    TChar = Replace(TChar, """""", """")

                                End If

                            End If

                        End If
                    End If
                End If

                ' Lines are joined with CRLF. A trailing CRLF in the source leaves a final empty
                ' element, so the output keeps it.
                SpChar(cnt) = TChar
            Next cnt

            '新規ファイルにセーブ

            WriteText = Join(SpChar, vbCrLf)

            SWriter.Write(WriteText)

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Finally closes both streams on every path. After an early False from F_GetDayTime,
            ' RepFileText may exist but stay empty because nothing has been written yet.
            SWriter.Close()
            Reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' タグを置き換え
    ''' </summary>
    ''' <remarks>　タグ前処理化　最終</remarks>
    Public Function F_RepMCB2CommentReturn(ByVal MotoFileText As String, _
                                           ByVal RepFileText As String, _
                                           ByVal RepTableList As List(Of T_TableList), _
                                           Optional ByVal TableFormat As Boolean = False) As Boolean


        ' Reverses F_RepMCB2CommentDelete on a converted temp copy of MotoFileText, writing
        ' RepFileText from scratch. Table quotes collapsed during the delete pass are doubled
        ' again, every token is replaced with its recorded text, and bare LF characters are
        ' restored from their placeholder.
        Dim cnt As Long
        Dim TChar As String
        Dim SpChar() As String

        Dim Reader As System.IO.StreamReader
        Dim SWriter As System.IO.StreamWriter
        Dim WriteText As String = ""

        Dim i As Integer

        Dim TableFlg As Boolean = False

        '抜き出し前処理化　最終処理

        Dim TempFileText As String
        Dim ErrMessage As String

        'コメントタグ再設定
        TempFileText = ""
        F_GetTempFile(g_DefaultTempPath & "TempFile.txt", TempFileText)
        ErrMessage = ""

        '抜き出し前処理化ファイル
        If F_CodeConvert(MotoFileText, TempFileText, 1, True, ErrMessage) = False Then
            If F_CopyFile(MotoFileText, TempFileText, True) = False Then
                Return False
            End If
        End If

        ' Existence is checked after the conversion attempt; a missing source returns False before
        ' the output is touched.
        If F_ExistFile(MotoFileText, True) = False Then
            Return False
        End If

        ' The output is deleted first because the writer appends.
        If F_DeleteFile(RepFileText, True) = False Then
            Return False
        End If

        WriteText = ""

        SWriter = New System.IO.StreamWriter(RepFileText, True, System.Text.Encoding.Unicode)
        Reader = New System.IO.StreamReader(TempFileText, System.Text.Encoding.Unicode)

        Try

            WriteText = Reader.ReadToEnd

            ' Lines are split on CRLF only; the LF placeholders written by the delete pass stay in
            ' the text until the join at the end.
            WriteText = Replace(WriteText, vbCrLf, "<C B2index4_vbCrLf>")

            SpChar = Split(WriteText, "<C B2index4_vbCrLf>")

            For cnt = 0 To UBound(SpChar)

                TChar = SpChar(cnt)

                ' The same TableText tracking as the delete pass, so the same lines are treated as
                ' table body.
                If TableFormat Then
                    If TableFlg = False Then
                        If LCase(Left(TChar, Len("<TableText name="))) = LCase("<TableText name=") Then
                            TableFlg = True
                        End If
                    Else
                        If LCase(Left(TChar, Len("</TableText>"))) = LCase("</TableText>") Then
                            TableFlg = False
                        End If
                    End If
                    ' Every quote on a table body line is doubled before tokens are restored,
                    ' which undoes the collapse in the delete pass. For example, "say ""hi"""
                    ' became T1say "hi"T2 during the delete pass. Doubling gives T1say ""hi""T2,
                    ' and restoring the tokens brings back "say ""hi""". Quotes that come back
                    ' from tokens arrive after this step and so are not doubled.
                    If TableFlg And LCase(Left(TChar, Len("<TableText name="))) <> LCase("<TableText name=") Then
                        TChar = Replace(TChar, """", """""")
                    End If
                End If

                ' The table is walked from the last entry to the first, so replacements are undone
                ' in the reverse of the order in which they were made.
                For i = RepTableList.Count - 1 To 0 Step -1
                    TChar = Replace(TChar, RepTableList(i).BeforeString, RepTableList(i).AfterString)
                Next

                SpChar(cnt) = TChar

            Next cnt

            WriteText = Join(SpChar, vbCrLf)

            ' The LF placeholders are turned back into bare LF characters only after the lines are
            ' rejoined with CRLF, so the original line-ending mix is restored.
            WriteText = Replace(WriteText, "<C B2index4_vbLF>", vbLf)

            SWriter.Write(WriteText)

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Finally closes both streams on every path.
            SWriter.Close()
            Reader.Close()
        End Try
    End Function

End Module
