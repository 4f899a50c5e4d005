' Converts index tags of the form <C IDXn "reading">text<C /IDXn> into <C 索引=...> tags for a list
' of input files, writing each result to its paired output file. F_ErrCheckConvTag validates the
' settings and reports whether any .mcd input is present. F_DoConvTag then turns each input into a
' temporary text file, shields comments with F_RepMCB2CommentDelete, runs F_ConvertTagTool,
' restores the comments, and writes the result back, either by importing into the output .mcd
' document or by re-encoding the text. The global g_RepCommentTable carries each file's saved
' comment data between the delete and return steps, indexed in step with InTextFileList, and is
' cleared in the Finally block. F_MakeConvInputTextFile separately builds input text files from
' the global g_B2iPARAData settings.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Module mdlConvTag
    '------------------------------------------------------------------
    '   機能：索引タグ置換実行処理
    ' 　返値：True/False(True：実行終了、False：中断終了)
    ' 　機能：索引タグを置換する処理です。
    '------------------------------------------------------------------
    Function F_DoConvTag(ByRef ConvTagLocalData As T_ConvTag, ByVal MCB2DocFlg As Boolean, ByRef ErrMessage As String, Optional ByVal B2autoSetting As Boolean = True, Optional ByVal LogFileName As String = "") As Boolean

        Dim FuncName As String
        Dim i As Integer
        Dim j As Integer
        Dim InFile As New List(Of String)
        Dim OutFile As New List(Of String)
        Dim CDocument As Object
        Dim FileOpenFlg As Boolean
        Dim Hani_Table_Flg As Boolean
        ' One flag per input file, recorded in the pre-processing loop so that the replace loop
        ' restores comments with the same flag used to remove them.
        Dim HaniTableFlgList As New List(Of Boolean)
        Dim TableList As List(Of T_TableList)
        Dim ResultTextFileName As String = ""
        Dim ResultIndexTextFileName As String = ""
        ' Temporary input and output text paths; entry i always belongs to InFileList(i) and
        ' OutFileList(i).
        Dim InTextFileList As New List(Of String)
        Dim OutTextFileList As New List(Of String)
        Dim StyleList As List(Of T_StyleList)
        Dim StyleTextFileList As New List(Of String)
        Dim TickCount As Long

        Dim EncNo As Integer
        Dim ConvEncNo As Integer

        ' Start time passed to every F_WriteLog2 call below.
        TickCount = DateTime.Now.Ticks
        FuncName = "索引タグ置換"

        CDocument = New Object()

        FileOpenFlg = False

        Hani_Table_Flg = False

        F_DoConvTag = False

        Try
            '  プログレスバー処理開始設定
            g_frmProgressBar.F_PROGRESSopen("索引タグ置換処理中", 5)
            ' The count 5 given to F_PROGRESSopen matches the five PROGRESSset calls made through
            ' this function.
            g_frmProgressBar.PROGRESSset()

            ' Any running instance is ended first and a fresh one is loaded. Only a load failure
            ' aborts, and the Finally block still ends the application.
            If MCB2DocFlg = True Then
                'MCB2強制終了
                If F_EndMCB2(g_AppMCB2, False, True) = False Then

                End If

                '   MC-B2起動
                If F_LoadOnlyMCB2(g_AppMCB2, g_ChangeMCB2Version, True) = False Then

                    ErrMessage = "MC-B2起動エラー"
                    Exit Function

                End If

            End If

            '   置換元テキストデータの作成
            g_frmProgressBar.PROGRESSset()

            g_frmProgressBar.PROGRESSset()

            ' First pass: for each input, reserve two temporary names, create the output folder,
            ' and produce the input text. OutFileList is indexed with the same i, so it must have
            ' at least as many entries as InFileList.
            For i = 0 To ConvTagLocalData.InFileList.Count - 1

                ' F_GetTempFile returns the reserved name through its second argument, which is
                ' then added to the lists.
                Call F_GetTempFile(g_DefaultTempPath & "TempDoInFile.text", ResultTextFileName)

                Call F_GetTempFile(g_DefaultTempPath & "TempDoOutFile.text", ResultIndexTextFileName)

                InTextFileList.Add(ResultTextFileName)
                OutTextFileList.Add(ResultIndexTextFileName)
                '   出力フォルダの作成
                If F_MakeFolder(F_GetFolderPath(ConvTagLocalData.OutFileList(i).FileName)) = False Then
                    ErrMessage = "出力フォルダの作成エラー"
                    Exit Function
                End If

                '   入力ファイルをテキストファイルに変換
                If LCase(F_GetFileExtension(ConvTagLocalData.InFileList(i).FileName, False)) = LCase("mcd") Then

                    ' Reset for each document, so only a document this call actually opened is
                    ' closed below.
                    FileOpenFlg = False

                    '   入力ファイル（MCドキュメント)をドキュメント出力先にコピー
                    If (ConvTagLocalData.InFileList(i).FileName) <> (ConvTagLocalData.OutFileList(i).FileName) Then
                        If F_CopyFile(ConvTagLocalData.InFileList(i).FileName, ConvTagLocalData.OutFileList(i).FileName, True) = False Then
                            ErrMessage = "入力ファイルのコピーエラー"
                            Exit Function
                        End If
                    End If
                    '   ドキュメントをオープンする
                    If F_OpenMCB2File(g_AppMCB2, CDocument, ConvTagLocalData.InFileList(i).FileName, FileOpenFlg, ErrMessage, False) = False Then
                        ErrMessage = "ドキュメントオープンエラー"
                        Exit Function
                    End If

                    'MC-B2文書のテキストエクスポート
                    If F_ExportMCB2ExText(g_AppMCB2, ConvTagLocalData.InFileList(i).FileName, ConvTagLocalData.InFileList(i).SectionName, InTextFileList(i)) = False Then
                        ErrMessage = "MC-B2文書のテキストエクスポート時のエラー"
                        Exit Function
                    End If

                    '   ドキュメントをクローズする
                    If FileOpenFlg = True Then

                        If F_CloseMCB2File(g_AppMCB2, CDocument, ConvTagLocalData.InFileList(i).FileName) = False Then
                            ErrMessage = "MC-B2文書のオープンファイルクローズ時のエラー"
                            Exit Function

                        End If
                    End If

                Else
                    '   入力ファイルのコード変換
                    If F_CodeConvert(ConvTagLocalData.InFileList(i).FileName, InTextFileList(i), 1, True, ErrMessage) = False Then

                        If F_CopyFile(ConvTagLocalData.InFileList(i).FileName, InTextFileList(i), True) = False Then
                            ErrMessage = "入力ファイルのコード変換時のエラー"
                            Exit Function
                        End If

                    End If

                End If

            Next

            g_frmProgressBar.PROGRESSset()

            ' Rebuilt for every run. One inner list is added per file in input order, so
            ' g_RepCommentTable(i) lines up with InTextFileList(i).
            g_RepCommentTable = New List(Of List(Of T_TableList))
            TableList = New List(Of T_TableList)
            StyleList = New List(Of T_StyleList)

            Call F_WriteLog2(FuncName & "：［前処理］開始", LogFileName, TickCount, False)

            For i = 0 To ConvTagLocalData.InFileList.Count - 1
                '   スタイル一覧を作成する
                TableList = New List(Of T_TableList)
                StyleList.Clear()
                Hani_Table_Flg = False

                g_RepCommentTable.Add(TableList)

                If LCase(F_GetFileExtension(ConvTagLocalData.InFileList(i).FileName, False)) = LCase("mcd") Then
                    If F_MakeStyleList(ConvTagLocalData.InFileList(i).FileName, StyleList) = False Then
                        Exit Function
                    End If

                    ' Hani_Table_Flg is reset for each file and kept per file for the replace
                    ' loop.
                    If g_B2iPARAData.Para_Op_Whole.Hani_TableObject = True Then
                        '   表外文テキストボックス内部の置換が設定されている場合
                        Hani_Table_Flg = True
                    End If
                Else

                    ' For non-.mcd inputs, the flag depends on whether the text is detected as
                    ' MC-B2 text format rather than on the global setting.
                    If F_CheckMCB2TextFormat(InTextFileList(i)) = True Then
                        Hani_Table_Flg = True
                    End If

                End If

                '   コメント置換情報の退避
                HaniTableFlgList.Add(Hani_Table_Flg)
                ' Rewrites the text file in place (same path for input and output), storing
                ' removed comment data in this file's table.
                If F_RepMCB2CommentDelete(InTextFileList(i), InTextFileList(i), g_RepCommentTable(i), StyleList, 0, Hani_Table_Flg) = False Then
                    Exit Function
                End If

            Next
            Call F_WriteLog2(FuncName & "：［前処理］終了", LogFileName, TickCount, True)

            '   全置換実行
            For i = 0 To InTextFileList.Count - 1

                Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_開始", LogFileName, TickCount, False)

                '   置換実行処理
                If F_ConvertTagTool(InTextFileList(i), OutTextFileList(i), ConvTagLocalData, ErrMessage) = False Then
                    ErrMessage = "実行処理時のエラー" & ErrMessage
                    Exit Function
                End If
                Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_置換", LogFileName, TickCount, True)

                '   出力ファイル置換文字の復帰
                Hani_Table_Flg = HaniTableFlgList(i)
                If F_RepMCB2CommentReturn(OutTextFileList(i), OutTextFileList(i), g_RepCommentTable(i), Hani_Table_Flg) = False Then
                    Exit Function
                End If

                Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_後処理", LogFileName, TickCount, True)

                If LCase(F_GetFileExtension(ConvTagLocalData.InFileList(i).FileName, False)) = LCase("mcd") Then

                    ' Opens the output path, which holds the copy made in the first pass, or the
                    ' input itself when both paths are equal.
                    If F_OpenMCB2File(g_AppMCB2, CDocument, ConvTagLocalData.OutFileList(i).FileName, FileOpenFlg, ErrMessage, False) = False Then
                        ErrMessage = "ドキュメントオープンエラー"
                        Exit Function
                    End If
                    Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_MC-B2オープン", LogFileName, TickCount, True)

                    ResultTextFileName = ""

                    ' The output text is copied to a new temporary name and deleted. F_DeleteCPOSI
                    ' then writes the position-stripped text back to the original temporary path,
                    ' which the import uses.
                    Call F_GetTempFile(g_DefaultTempPath & "TempPOSI.text", ResultTextFileName)
                    If F_CopyFile(OutTextFileList(i), ResultTextFileName, True) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Exit Function
                    End If
                    Call F_DeleteFile(OutTextFileList(i), True)
                    If F_DeleteCPOSI(ResultTextFileName, OutTextFileList(i), ErrMessage) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Exit Function
                    End If
                    Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_位置情報削除", LogFileName, TickCount, True)

                    '   MC-B2(mc)　用出力テキストデータのインポート
                    If F_ImportMCB2Text(ConvTagLocalData.OutFileList(i).FileName, ConvTagLocalData.OutFileList(i).SectionName, OutTextFileList(i), g_AppMCB2, CDocument, g_B2iPARAData.Para_Op_Whole.Hani_Honbun, g_B2iPARAData.Para_Op_Whole.Hani_TextBox, g_B2iPARAData.Para_Op_Whole.Hani_TableObject, True) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Exit Function
                    End If

                    Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_MC-B2取込", LogFileName, TickCount, True)

                    If F_SaveMCB2File(g_AppMCB2, CDocument, "") = False Then

                        ErrMessage = "MC-B2文書の保存時のエラー"
                        Exit Function
                    End If

                    Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_MC-B2保存", LogFileName, TickCount, True)

                    If FileOpenFlg = True Then
                        If F_CloseMCB2File(g_AppMCB2, CDocument, ConvTagLocalData.OutFileList(i).FileName) = False Then
                            ErrMessage = "出力ファイルクローズ時のエラー"
                            Exit Function
                        End If
                        Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_MC-B2閉じる", LogFileName, TickCount, True)
                    End If

                Else
                    '   出力ファイルのコード変換
                    EncNo = 2
                    If F_GetFileEncodeNo(ConvTagLocalData.InFileList(i).FileName, EncNo, ErrMessage) = True Then
                        ConvEncNo = 2
                        If EncNo > 2 Then
                            ConvEncNo = 1
                        End If
                        '入力ファイルと出力ファイルのエンコードを比較 エンコード指定で作成
                        If F_CodeConvert(OutTextFileList(i), ConvTagLocalData.OutFileList(i).FileName, ConvEncNo, True, ErrMessage) = False Then
                            '   出力ファイルのコード変換
                            If F_CopyFile(OutTextFileList(i), ConvTagLocalData.OutFileList(i).FileName, True) = False Then
                                ErrMessage = "出力ファイルのコード変換時のエラー"
                                Exit Function
                            End If
                        End If
                    Else
                        ' When the input encoding cannot be detected, the converted text is copied
                        ' to the output unchanged.
                        If F_CopyFile(OutTextFileList(i), ConvTagLocalData.OutFileList(i).FileName, True) = False Then
                            ErrMessage = "出力ファイルのコード変換時のエラー"
                            Exit Function
                        End If

                    End If
                End If
                Call F_WriteLog2(FuncName & "：［索引タグ置換処理］" & CStr(i + 1) & "_終了", LogFileName, TickCount, True)

            Next
            '   全体の進行状況の設定
            g_frmProgressBar.PROGRESSset()

            F_DoConvTag = True
            Exit Function

        Catch ex As Exception

            ' Any exception ends the run with its message, and the Finally block below still runs.
            ErrMessage = ex.Message
            F_DoConvTag = False
            Exit Function
        Finally
            ' MC-B2 is ended only when this call started it. g_MessageMode decides whether
            ' g_ChangeMCB2Version or False is passed.
            If MCB2DocFlg Then
                If g_MessageMode = False Then
                    If F_EndMCB2(g_AppMCB2, g_ChangeMCB2Version, False) = False Then
                    End If
                Else
                    If F_EndMCB2(g_AppMCB2, False, False) = False Then
                    End If
                End If
            End If
            ' Clears the shared comment tables so data from this run is not reused by the next
            ' one.
            g_RepCommentTable.Clear()
            g_frmProgressBar.F_PROGRESSClose()

        End Try

    End Function
    '------------------------------------------------------------------
    '   機能：索引タグ置換
    ' 　返値：True/False(True：終了、False：中断終了)
    ' 　機能：索引タグを置換する処理です。
    '------------------------------------------------------------------
    Function F_ConvertTagTool(ByVal Infilename As String, ByVal OutFilename As String, ByRef ConvTagLocalData As T_ConvTag, ByRef ErrMessage As String) As Boolean

        Dim IOtextdata As String
        Dim index As Integer

        IOtextdata = ""

        '   タグの変換
        Try

            ' The whole file is read into one string, so memory use grows with the file size.
            If F_RaedToEndFile(Infilename, IOtextdata, True) = False Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                F_ConvertTagTool = False
                Exit Function
            End If

            ' Escaped backslashes are hidden first, so that text like \\< is read as an escaped
            ' backslash followed by a real <. Escaped angle brackets are then hidden, so they
            ' cannot take part in a tag match.
            IOtextdata = IOtextdata.Replace("\\", "【￥】")
            IOtextdata = IOtextdata.Replace("\<", "【￥＜】")
            IOtextdata = IOtextdata.Replace("\>", "【￥＞】")

            ' Handles IDX0 through IDX9, so ConvTagList needs at least ten entries. Example: <C
            ' IDX3 "あ">語<C /IDX3> becomes <C 索引="S" よみ="あ" 関係=K>語<C /索引>, where S and K are
            ' ConvTagList(3).SakuinID and Kankei. The lazy groups pair each opening tag with the
            ' nearest closing tag. Since . does not match a newline, a tag split across lines is
            ' left unchanged.
            For index = 0 To 9
                IOtextdata = System.Text.RegularExpressions.Regex.Replace(IOtextdata, "<C IDX" & CStr(index) & " \""(.*?)\"">(.*?)<C /IDX" & CStr(index) & ">", "<C 索引=""" & ConvTagLocalData.ConvTagList(index).SakuinID & """ よみ=""$1"" 関係=" & ConvTagLocalData.ConvTagList(index).Kankei & ">$2<C /索引>")
            Next

            IOtextdata = IOtextdata.Replace("【￥＜】", "\<")
            IOtextdata = IOtextdata.Replace("【￥＞】", "\>")
            IOtextdata = IOtextdata.Replace("【￥】", "\\")

            ' Overwrites the output as UTF-16 little-endian.
            Using writer As System.IO.StreamWriter = New System.IO.StreamWriter(OutFilename, False, System.Text.Encoding.Unicode)
                writer.Write(IOtextdata)
            End Using
        Catch ex As Exception
            ' Any read, regex or write exception is reported with this fixed message, and the
            ' exception text is discarded.
            ErrMessage = "索引タグを置換できませんでした。"
            F_ConvertTagTool = False
            Exit Function

        End Try
        F_ConvertTagTool = True

    End Function
    '------------------------------------------------------------------
    '   機能：索引タグ置換の実行前チェック処理
    '   機能：入力ファイル、出力フォルダ、MC-B2の使用可否を確認する処理です。
    '   引数：ConvTagLocalData：置換設定、MCB2DocFlg：MC-B2文書の有無、ErrMessage：エラーメッセージ
    '　返値：True/False(True：終了、False：中断終了)
    '------------------------------------------------------------------
    Function F_ErrCheckConvTag(ByVal ConvTagLocalData As T_ConvTag, ByRef MCB2DocFlg As Boolean, ByRef ErrMessage As String) As Boolean

        Dim i As Integer

        ' Cleared so a True result always comes with an empty message.
        ErrMessage = ""

        '   入力リストの存在確認
        If ConvTagLocalData.InFileList.Count = 0 Then

            ErrMessage = "入力ファイルが指定されていないため、実行できません。"
            F_ErrCheckConvTag = False

            Exit Function

        End If

        ' Every input must exist. MCB2DocFlg is only ever switched on here, so a True value passed
        ' in by the caller is kept.
        For i = 0 To ConvTagLocalData.InFileList.Count - 1
            If F_ExistFile(ConvTagLocalData.InFileList(i).FileName, True) = False Then
                ErrMessage = "入力ファイルが存在しないため、実行できません。" & vbCrLf & ConvTagLocalData.InFileList(i).FileName
                F_ErrCheckConvTag = False

                Exit Function
            End If
            If MCB2DocFlg = False Then
                If LCase(F_GetFileExtension(ConvTagLocalData.InFileList(i).FileName, False)) = LCase("mcd") Then
                    MCB2DocFlg = True
                End If
            End If

        Next

        '   出力フォルダの存在確認
        If ConvTagLocalData.Conv_NiniFolder And ConvTagLocalData.OutFolderName = "" Then

            ErrMessage = "出力フォルダが未指定のため、実行できません。"
            F_ErrCheckConvTag = False

            Exit Function

        End If
        If ConvTagLocalData.Conv_NiniFolder And F_GetDriveExistence(ConvTagLocalData.OutFolderName) = False Then

            ErrMessage = "出力フォルダのドライブが存在しないため、実行できません。"
            F_ErrCheckConvTag = False

            Exit Function
        End If

        '   MC-B2インストール確認
        If MCB2DocFlg = True Then
            If g_MCB2Install = False Then
                ErrMessage = "MC-B2が使用できない状態のため、MC-B2文書を対象した実行はできません。"
                F_ErrCheckConvTag = False

                Exit Function
            End If
            ' On failure the function returns its default False, with ErrMessage filled by
            ' F_CheckMCB2VerAndFile.
            If F_CheckMCB2VerAndFile(ConvTagLocalData.InFileList, ErrMessage, False) = False Then

                Exit Function
            End If
        End If

        F_ErrCheckConvTag = True

        Exit Function

    End Function
    '------------------------------------------------------------------
    '   機能：置換用入力テキストファイルの作成処理
    '   機能：入力ファイルをエクスポートまたはコード変換してテキストファイルを作成する処理です。
    '   引数：MCDFileUsed：MC-B2文書の有無、ErrMessage：エラーメッセージ
    '　返値：True/False(True：終了、False：中断終了)
    '------------------------------------------------------------------
    Function F_MakeConvInputTextFile(ByVal MCDFileUsed As Boolean, ByRef ErrMessage As String) As Boolean
        Dim i As Integer
        Dim iFileListitem As T_FileList
        ErrMessage = ""
        Try
            ' MC-B2 is loaded only when an .mcd input is expected, and the Finally block ends it
            ' on every path.
            If MCDFileUsed = True Then
                If F_LoadMCB2(g_AppMCB2, False, g_ChangeMCB2Version, True) = False Then

                    ErrMessage = "MC-B2起動時のエラー"
                    F_MakeConvInputTextFile = False
                    Exit Function

                End If
            End If

            ' Works from the global parameter data rather than from arguments. Entry i maps to
            ' Para_TextFile.InTextFile(i) for .mcd files and to ConvInTextFileList(i) for others,
            ' so both lists must cover every index.
            For i = 0 To g_B2iPARAData.Para_ConvTag.InFileList.Count - 1

                iFileListitem = g_B2iPARAData.Para_ConvTag.InFileList(i)
                If LCase(F_GetFileExtension(iFileListitem.FileName, False)) = LCase("mcd") Then

                    ' Checked per file, so a run stops at the first .mcd input when MC-B2 is not
                    ' installed.
                    If g_MCB2Install = True Then

                        '   入力ファイル（MCドキュメント)をｴｸｽﾎﾟｰﾄ
                        If F_ExportMCB2ExText(g_AppMCB2, iFileListitem.FileName, iFileListitem.SectionName, g_B2iPARAData.Para_TextFile.InTextFile(i)) = False Then
                            ErrMessage = "MC-B2文書のexエクスポート時のエラー"
                            F_MakeConvInputTextFile = False
                            Exit Function
                        End If

                    Else
                        ErrMessage = "MC-B2が使用できないためのエラー"

                        F_MakeConvInputTextFile = False
                        Exit Function
                    End If

                Else

                    '   入力ファイルのコード変換
                    If F_CodeConvert(iFileListitem.FileName, g_B2iPARAData.Para_TextFile.ConvInTextFileList(i), 1, True, ErrMessage) = False Then
                        If F_CopyFile(iFileListitem.FileName, g_B2iPARAData.Para_TextFile.ConvInTextFileList(i), True) = False Then
                            ErrMessage = "入力ファイルのコード変換時のエラー"
                            F_MakeConvInputTextFile = False
                            Exit Function
                        End If
                    End If

                End If

            Next

            F_MakeConvInputTextFile = True

        Catch ex As Exception
            ErrMessage = ex.Message
            F_MakeConvInputTextFile = False
            Exit Function
        Finally
            ' If ending MC-B2 fails, ErrMessage is overwritten, but the return value already set
            ' is not changed.
            If MCDFileUsed = True Then
                'MCB2強制終了
                If F_EndMCB2(g_AppMCB2, g_ChangeMCB2Version, False) = False Then
                    ErrMessage = "MC-B2終了エラー"
                End If
            End If
        End Try

    End Function

End Module
