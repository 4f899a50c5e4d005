''' <summary>
''' Writes edited index information back into the documents it came from. F_DoBackIndexFile converts
''' each id-attributed text file to a working copy and checks and sorts the index table held in the
''' global parameters. It strips comments from the copies, collects the index tags present in all of
''' them and combines both into one replacement list. It then rewrites each file and delivers it
''' either by importing the text into an MC-B2 document, or as a plain text file re-encoded to match
''' its input. F_ErrCheckBackIndex validates the same global settings beforehand and reports whether
''' any input has the mcd extension, which is the condition that governs MC-B2 work in the main
''' routine. The two routines share state only through globals such as g_B2iPARAData,
''' g_RepCommentTable and g_AppMCB2.
''' </summary>
Module mdlBackIndex

    ''' <summary>
    ''' Returns True only when every file has been rewritten and delivered; any failed step returns
    ''' False at once, usually with ErrMessage set, and the Finally block still shuts MC-B2 down and
    ''' closes the progress bar. The lists IDTextFile, InFileList and BackFileList are all read with
    ''' the same index i, so they must line up one to one and in the same order.
    ''' </summary>
    Public Function F_DoBackIndexFile(ByVal MCDFileUsed As Boolean, ByRef ErrMessage As String, Optional ByVal LogFileName As String = "") As Boolean

        Dim SW_START As Long = Date.Now.Ticks   '処理開始時間

        Dim FuncName As String = "索引情報書戻し"

        ErrMessage = ""

        Dim ObjectTemp As New Object

        Dim i As Long
        Dim j As Integer

        Dim FileOpenFlg As Boolean = False

        Dim TempPOSIOutFile As String = "" '書戻しファイル使用の中間ファイル
        Dim TempPOSIOutFile2 As String = ""

        Dim MCB2IDFileListForDoIn As New List(Of String)   'id属性付加ファイルリスト
        Dim MCB2IDFileListForDoOut As New List(Of String)

        Dim SakuinElementList As New List(Of T_SakuinElement)  '目次要素リスト

        Dim SORTData As DataTable '目次情報一覧のソート用データ(XLSシートとしては目次情報シート内容)

        Dim StringList As New List(Of String)   '行リスト

        Dim SakuinList As New List(Of T_SakuinElement)   '目次要素リスト

        Dim HoutinTagDelete As Boolean = False

        If MCDFileUsed = True Then
            ' When MC-B2 documents are involved, the running instance is ended first; it is
            ' started again only after all text processing is done.
            F_EndMCB2(g_AppMCB2, False, True)
        End If

        g_B2iPARAData.Para_KANKYO.MCB2_VersionPCNow = F_GetB2autoNowVersion()

        Try

            g_frmProgressBar.F_PROGRESSopen("索引情報書戻し処理中", 19)

            g_frmProgressBar.PROGRESSset()

            '出力フォルダ作成
            If F_MakeOutFolderAll(g_B2iPARAData.Para_OutFolder.SagyoFolder) = False Then
                ErrMessage = "出力フォルダ作成時のエラー"
                Return False
            End If

            g_frmProgressBar.PROGRESSset()


            ' Each id-attributed file gets a pair of temp paths: the In path holds the working
            ' text and the Out path later receives the rewritten text, both at index i.
            For i = 0 To g_B2iPARAData.Para_TextFile.IDTextFile.Count - 1
                '一時ファイル取得
                F_GetTempFile(g_DefaultTempPath & "TempDoInFile.text", TempPOSIOutFile)

                '一時ファイル取得
                F_GetTempFile(g_DefaultTempPath & "TempDoOutFile.text", TempPOSIOutFile2)

                MCB2IDFileListForDoIn.Add(TempPOSIOutFile)

                MCB2IDFileListForDoOut.Add(TempPOSIOutFile2)

                'id属性付加ファイル
                If F_CodeConvert(g_B2iPARAData.Para_TextFile.IDTextFile(CInt(i)), TempPOSIOutFile, 1, True, ErrMessage) = False Then
                    If F_CopyFile(g_B2iPARAData.Para_TextFile.IDTextFile(CInt(i)), TempPOSIOutFile, True) = False Then
                        ErrMessage = "id属性付加ファイルのコード変換時のエラー"
                        Return False
                    End If
                End If
            Next

            g_frmProgressBar.PROGRESSset()


            F_WriteLog2(FuncName & "：［エラーチェック］開始", LogFileName, SW_START, False)

            '索引情報一覧の関係部分に文字列が正しく書かれているかをチェック
            If F_CheckKankei(g_B2iPARAData.Para_Main_Edit.IndexDataTable, ErrMessage) = False Then
                ErrMessage = "索引情報一覧の関係の値が正しくありません。"
                Return False
            End If

            F_WriteLog2(FuncName & "：［エラーチェック］終了", LogFileName, SW_START, True)

            F_WriteLog2(FuncName & "：［ソート処理］開始", LogFileName, SW_START, False)

            'ソート処理

            SORTData = New DataTable

            ' The sorted result goes into SORTData; the global IndexDataTable itself is only read
            ' here.
            If F_RunSortDataTable(g_B2iPARAData.Para_Main_Edit.IndexDataTable, g_DefSortName(5), SORTData, ErrMessage, False, True) = False Then
                ErrMessage = "ソート処理時のエラー（" & ErrMessage & "）"
                Return False
            End If

            F_WriteLog2(FuncName & "：［ソート処理］終了", LogFileName, SW_START, True)


            g_frmProgressBar.PROGRESSset()


            F_WriteLog2(FuncName & "：［書戻テーブル作成の前処理］開始", LogFileName, SW_START, False)

            '書戻し用テーブル作成の前処理

            If F_MakeSORTData(SORTData, SakuinElementList, ErrMessage) = False Then
                ErrMessage = "書戻し用テーブル作成の前処理時のエラー（" & ErrMessage & "）"
                Return False
            End If

            F_WriteLog2(FuncName & "：［書戻テーブル作成の前処理］終了", LogFileName, SW_START, True)


            g_frmProgressBar.PROGRESSset()


            ' A fresh outer list is built on every run; the Finally block clears it, so it holds
            ' data only while this call is running.
            g_RepCommentTable = New List(Of List(Of T_TableList))

            Dim RepCommentTableOne As New List(Of T_TableList)

            Dim StyleElementList As New List(Of T_StyleList)

            F_WriteLog2(FuncName & "：［対象ファイルの前処理］開始", LogFileName, SW_START, False)

            For i = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1

                RepCommentTableOne = New List(Of T_TableList)
                StyleElementList.Clear()

                ' Every pass adds a new RepCommentTableOne instance, created at the top of the
                ' loop, so the entries of g_RepCommentTable are indexed by i in step with
                ' InFileList.
                g_RepCommentTable.Add(RepCommentTableOne)

                ' Both sides go through LCase, so "MCD" and "mcd" are treated alike.
                If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Input.InFileList(CInt(i)).FileName, False)) = LCase("mcd") Then

                    ' Style information is collected only for mcd inputs; for other inputs
                    ' StyleElementList stays empty because it is cleared at the top of each pass.
                    If F_MakeStyleList(g_B2iPARAData.Para_Main_Input.InFileList(CInt(i)).FileName, StyleElementList) = False Then
                        Return False
                    End If

                    If g_B2iPARAData.Para_Op_Whole.Hani_TableObject = True Then HoutinTagDelete = True

                Else

                    If F_CheckMCB2TextFormat(MCB2IDFileListForDoIn(CInt(i))) = True Then

                        HoutinTagDelete = True

                    End If

                End If

                ' Removes comments from the working file in place and records them in this file's
                ' entry of g_RepCommentTable; F_RepMCB2CommentReturn later restores them from the
                ' same entry using the same HoutinTagDelete value.
                If F_RepMCB2CommentDelete(MCB2IDFileListForDoIn(CInt(i)), MCB2IDFileListForDoIn(CInt(i)), g_RepCommentTable(CInt(i)), StyleElementList, 1, HoutinTagDelete) = False Then Return False

                TempPOSIOutFile = ""

                '一時ファイル取得
                F_GetTempFile(g_DefaultTempPath & "TempDoInFile.text", TempPOSIOutFile)

                '前処理後ファイル
                If F_CopyFile(MCB2IDFileListForDoIn(CInt(i)), TempPOSIOutFile, True) = False Then
                    Return False
                End If

                '後処理 MC-B2文書のid属性付加ファイルをコード交換
                'この段階で前処理が行われているため、UTFをLFに変換
                If F_CodeConvert(TempPOSIOutFile, MCB2IDFileListForDoIn(CInt(i)), 1, True, ErrMessage) = False Then
                    If F_CopyFile(TempPOSIOutFile, MCB2IDFileListForDoIn(CInt(i)), True) = False Then
                        ErrMessage = "id属性付加ファイルのコード変換時のエラー"
                        Return False
                    End If
                End If

            Next

            F_WriteLog2(FuncName & "：［対象ファイルの前処理］終了", LogFileName, SW_START, True)

            F_WriteLog2(FuncName & "：［ページ情報/索引タグ情報の取得］開始", LogFileName, SW_START, False)

            '目次タグ取得
            For j = 0 To MCB2IDFileListForDoIn.Count - 1
                If F_ReadGetIndex3(MCB2IDFileListForDoIn(j), SakuinList, ErrMessage, False) = False Then
                    ErrMessage = "書戻し用テーブル作成の前処理時のエラー（" & ErrMessage & "）"
                    Return False
                End If
            Next

            F_WriteLog2(FuncName & "：［ページ情報/索引タグ情報の取得］終了", LogFileName, SW_START, True)


            g_frmProgressBar.PROGRESSset()


            F_WriteLog2(FuncName & "：［書戻用テーブル作成］開始", LogFileName, SW_START, False)

            '書戻用テーブルの作成
            If F_MakeReplaceTable2(SakuinElementList, SakuinList, StringList, ErrMessage) = False Then
                ErrMessage = "書戻し用テーブル作成のエラー（" & ErrMessage & "）"
                Return False
            End If

            F_WriteLog2(FuncName & "：［書戻用テーブル作成］終了", LogFileName, SW_START, True)

            g_frmProgressBar.PROGRESSset()

            If MCDFileUsed = True Then

                '2013/12/03 障害No.236 目次実行時と同じように、書戻し時にも入力ファイルを出力フォルダにコピーして作業するようにする Start

                If F_LoadOnlyMCB2(g_AppMCB2, g_ChangeMCB2Version, True) = False Then
                    ErrMessage = "MC-B2起動エラー"
                    Return False
                End If

                For i = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1

                    If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Input.InFileList(CInt(i)).FileName, False)) = LCase("mcd") Then

                        '入力ファイルを出力フォルダにコピー
                        If F_CopyFile(g_B2iPARAData.Para_Main_Input.InFileList(CInt(i)).FileName, g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, True) = False Then
                            ErrMessage = "入力ファイルのコピーエラー"
                            Return False
                        End If
                        '2013/12/03 End

                    End If

                Next

            End If

            g_frmProgressBar.PROGRESSset()

            For i = 0 To MCB2IDFileListForDoIn.Count - 1

                F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_開始", LogFileName, SW_START, False)

                ' Reads the In file, applies the replacements and writes the Out file; the output
                ' file name and the CPOSIkeep setting are passed along.
                If F_ReplaceID3(MCB2IDFileListForDoIn(CInt(i)), MCB2IDFileListForDoOut(CInt(i)), StringList, _
                                g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, _
                                g_B2iPARAData.Para_Main_Back.CPOSIkeep, ErrMessage) = False Then
                    ErrMessage = "書き戻しの置換エラー_" & ErrMessage
                    Return False
                End If

                F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_置換", LogFileName, SW_START, True)

                ' Restores the comments removed during preprocessing, this time into the Out file.
                If F_RepMCB2CommentReturn(MCB2IDFileListForDoOut(CInt(i)), MCB2IDFileListForDoOut(CInt(i)), g_RepCommentTable(CInt(i)), HoutinTagDelete) = False Then Return False

                F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_後処理", LogFileName, SW_START, True)

                'インポートする必要がある場合インポート

                If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, False)) = LCase("mcd") Then

                    'ドキュメントオープン

                    If F_OpenMCB2File(g_AppMCB2, ObjectTemp, g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, FileOpenFlg, ErrMessage, False) = False Then
                        ErrMessage = "ドキュメントオープンエラー"
                        Return False
                    End If

                    F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_MC-B2オープン", LogFileName, SW_START, True)

                    '後処理 位置情報削除 (位置情報の選択有無にかかわらず必ず削除)

                    TempPOSIOutFile = ""

                    '一時ファイル取得
                    F_GetTempFile(g_DefaultTempPath & "TempPOSI.text", TempPOSIOutFile)

                    ' The Out file is copied to a temp path so that F_DeleteCPOSI can write the
                    ' cleaned text back to the Out path before it is imported.
                    If F_CopyFile(MCB2IDFileListForDoOut(CInt(i)), TempPOSIOutFile, True) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Return False
                    End If

                    If F_DeleteCPOSI(TempPOSIOutFile, MCB2IDFileListForDoOut(CInt(i)), ErrMessage) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Return False
                    End If

                    F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_位置情報削除", LogFileName, SW_START, True)

                    'テキストインポート文字数字下げチェックBOXと同じ

                    If F_ImportMCB2Text(g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).SectionName, MCB2IDFileListForDoOut(CInt(i)), g_AppMCB2, ObjectTemp, _
                               g_B2iPARAData.Para_Op_Whole.Hani_Honbun, g_B2iPARAData.Para_Op_Whole.Hani_TextBox, g_B2iPARAData.Para_Op_Whole.Hani_TableObject, _
                               True) = False Then
                        ErrMessage = "テキストインポートエラー"
                        Return False
                    End If


                    F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_MC-B2取込", LogFileName, SW_START, True)

                    'MC-B2文書の保存

                    If F_SaveMCB2File(g_AppMCB2, ObjectTemp, "") = False Then
                        ErrMessage = "MC-B2文書の保存時のエラー"
                        Return False
                    End If

                    F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_MC-B2保存", LogFileName, SW_START, True)

                    'ドキュメントクローズ

                    If FileOpenFlg = True Then

                        If F_CloseMCB2File(g_AppMCB2, ObjectTemp, g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName) = False Then
                            ErrMessage = "出力ファイルクローズ時のエラー"
                            Return False
                        End If

                        F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_MC-B2閉じる", LogFileName, SW_START, True)

                    End If

                Else

                    ' If the encoding lookup fails, this default is never used, because the Else
                    ' branch copies the file unchanged.
                    Dim FileEncodeNo As Integer = 2

                    If F_GetFileEncodeNo(g_B2iPARAData.Para_Main_Input.InFileList(CInt(i)).FileName, FileEncodeNo, ErrMessage) = True Then

                        Dim EncodeNumber As Integer = 2

                        ' Worked example: FileEncodeNo 3 gives EncodeNumber 1, while a
                        ' FileEncodeNo of 1 or 2 keeps EncodeNumber at 2.
                        If FileEncodeNo > 2 Then
                            EncodeNumber = 1
                            'BOM付UFT-8の場合
                        End If

                        'FileEncodeNoはすでに読み込み時に取得している。FileEncodeNoの値が1(UFT-8)の場合、CodeKindにはTrueを指定することにより
                        'BOMなしで書き込みが行われるようになる。
                        'ＢＯＭ付き、ＢＯＭなしの情報はBackFileListから削除

                        If F_CodeConvert(MCB2IDFileListForDoOut(CInt(i)), g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, EncodeNumber, True, ErrMessage) = False Then
                            If F_CopyFile(MCB2IDFileListForDoOut(CInt(i)), g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, True) = False Then
                                ErrMessage = "出力ファイルのコード変換時のエラー"
                                Return False
                            End If
                        End If

                    Else

                        'UTF-8以外の設定がされている場合 "(UTF-16, SJISなど)"

                        If F_CopyFile(MCB2IDFileListForDoOut(CInt(i)), g_B2iPARAData.Para_Main_Back.BackFileList(CInt(i)).FileName, True) = False Then
                            ErrMessage = "出力ファイルのコード変換時のエラー"
                            Return False
                        End If

                    End If

                End If

                F_WriteLog2(FuncName & "：［索引タグ書戻し処理］" & i + 1 & "_終了", LogFileName, SW_START, True)

            Next

            g_frmProgressBar.PROGRESSset()

            g_frmProgressBar.PROGRESSset()

            Return True

        Catch ex As Exception

            ' Unexpected exceptions are turned into a False return carrying the exception text.
            ErrMessage = ex.Message

            Return False

        Finally

            ' Runs on success, on failure and after an exception alike. If ending MC-B2 fails,
            ' ErrMessage is overwritten, but a return value already chosen is kept, so a caller
            ' can get True together with this message.
            If MCDFileUsed = True Then

                'g_ChangeMCB2Version = 使用者がスタイル定義シートを変更する必要がある場合

                If g_MessageMode = False Then

                    If F_EndMCB2(g_AppMCB2, g_ChangeMCB2Version, False) = False Then
                        ErrMessage = "MC-B2終了エラー"
                    End If

                Else

                    If F_EndMCB2(g_AppMCB2, False, False) = False Then
                        ErrMessage = "MC-B2終了エラー"
                    End If

                End If

            End If

            g_RepCommentTable.Clear()

            g_frmProgressBar.F_PROGRESSClose()

        End Try

    End Function

    ''' <summary>
    ''' Validates the settings in a fixed order and returns at the first failure with a message for
    ''' the user. Only BackFileList is read from MainBackIndexLocalData; all other checks use the
    ''' global g_B2iPARAData. MCB2DocFlg comes back True when at least one input has the mcd
    ''' extension.
    ''' </summary>
    Public Function F_ErrCheckBackIndex(ByVal MainBackIndexLocalData As T_MAIN_BACK, ByRef MCB2DocFlg As Boolean, ByRef ErrMessage As String) As Boolean

        Dim i As Integer

        ErrMessage = ""

        ' MCB2DocFlg is reset here so that a value left over from the caller cannot carry through.
        MCB2DocFlg = False    '対象にMC-B2ファイルを含む場合はTrue

        'エラーチェック

        If g_B2iPARAData.Para_Main_Input.InFileList.Count = 0 Then
            ErrMessage = "入力ファイルが指定されていないため、実行できません。"
            Return False
        End If

        For i = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1

            'ファイル存在チェック
            If F_ExistFile(g_B2iPARAData.Para_Main_Input.InFileList(i).FileName, True) = False Then
                ErrMessage = "入力ファイルが存在しないため、実行できません。" & vbCrLf & g_B2iPARAData.Para_Main_Input.InFileList(i).FileName
                Return False
            End If

            ' After the first mcd input is found the extension test is skipped, but every file is
            ' still checked for existence.
            If MCB2DocFlg = False Then
                If LCase(F_GetFileExtension(g_B2iPARAData.Para_Main_Input.InFileList(i).FileName, False)) = LCase("mcd") Then
                    MCB2DocFlg = True
                End If
            End If

        Next

        For i = 0 To g_B2iPARAData.Para_TextFile.IDTextFile.Count - 1
            'ファイル存在チェック
            If F_ExistFile(g_B2iPARAData.Para_TextFile.IDTextFile(i), True) = False Then
                ErrMessage = "id属性付加ファイルが存在しないため、実行できません。" & vbCrLf & g_B2iPARAData.Para_TextFile.IDTextFile(i)
                Return False
            End If
        Next

        If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count = 0 Then
            ErrMessage = "データ編集の索引情報一覧にデータがないため、実行できません。"
            Return False
        End If

        ' An empty list is rejected, but the count is not compared with the number of inputs.
        If MainBackIndexLocalData.BackFileList.Count = 0 Then
            ErrMessage = "索引情報書戻しファイル名が指定されていないため、実行できません。"
            Return False
        End If


        ' SagyoFolder is tested only for being empty; its existence is not checked here, and
        ' F_DoBackIndexFile creates it.
        If g_B2iPARAData.Para_OutFolder.SagyoFolder = "" Then
            ErrMessage = "出力フォルダが指定されていないため、実行できません。" & vbCrLf & "入力ファイルが指定されているか確認してください。"
            Return False
        End If

        If MCB2DocFlg = True Then

            If g_MCB2Install = False Then
                ErrMessage = "MC-B2が使用できない状態のため、MC-B2文書を対象した実行はできません。"
                Return False
            End If

            '起動中のMC-B2バージョンチェックエラーは無視する
            If F_CheckMCB2VerAndFile(g_B2iPARAData.Para_Main_Input.InFileList, ErrMessage, False) = False Then
                Return False
            End If

        End If

        Return True

    End Function

End Module
