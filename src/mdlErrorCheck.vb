' Validates the settings of three dialog tabs before processing starts, and checks the
' tab-separated index information file line by line. Each tab check first confirms the table
' folder through F_CheckTableFolder, then verifies the input files. It then checks every output
' path by creating and deleting a file wherever none exists yet. Problems come back through the
' ByRef ErrMessage, or are written as entries through F_WriteIniFileValue, keyed by file name and
' line number. The BatchTab1 flag lets tabs 2 and 3 accept inputs that are still missing but equal
' paths from tab 1, so in a batch the tab 1 outputs serve as inputs for the later tabs.
Option Explicit On

Module mdlErrorCheck
    ''' <summary>
    ''' Checks the tab 1 settings and returns True only when every check passes. On False,
    ''' ErrMessage holds the reason, and ErrFlg is True only when the opening and closing index tag
    ''' counts differ, so the caller can tell that case apart. ExistFileList receives the output
    ''' paths that already exist on disk. CountFile is passed to F_CountTag as the log that records
    ''' where the counts diverge.
    ''' </summary>
    Public Function F_TabErrorCheck1(ByRef NowPara As IndexDialogPara, _
                                ByRef ErrMessage As String, _
                                ByRef ErrFlg As Boolean, _
                                ByVal CountFile As String, _
                                ByRef ExistFileList As ArrayList) _
                                 As Boolean
        Dim i As Integer
        Dim StartTag As Long
        Dim EndTag As Long
        Dim echk As String

        echk = ""

        ErrFlg = False
        ' ------------------------------------------------------------------------
        ' 入力ファイル
        ' ------------------------------------------------------------------------
        Try
            ' Cleared first so the list only holds paths found by this call; entries are added
            ' only in the output section further down.
            ExistFileList.Clear()
            ' Mode 1 requires the table folder and the index ID table; on failure ErrMessage is
            ' the text set by F_CheckTableFolder.
            If F_CheckTableFolder(1, ErrMessage) = False Then : Return False : End If
            If NowPara.P1_InFileList.Count = 0 Then
                ErrMessage = "入力ファイルが指定されていません。"
                Return False
            End If
            For i = 0 To NowPara.P1_InFileList.Count - 1
                If F_ExistFile(CType(NowPara.P1_InFileList.Item(i), String), True) = False Then
                    ErrMessage = "指定されている次の入力ファイルが存在しません。" & vbCrLf & _
                            NowPara.P1_InFileList.Item(i) & vbCrLf
                    Return False
                End If
                ' F_CountTag returns False only when the file is missing or reading fails;
                ' otherwise StartTag and EndTag hold totals for the whole file. Only the totals
                ' are compared here, so a file with 3 opening and 3 closing tags passes regardless
                ' of where they sit.
                If F_CountTag(CType(NowPara.P1_InFileList.Item(i), String), _
                            StartTag, EndTag, CountFile) = False Then
                    ErrMessage = "入力ファイルに問題がないか確認してください。" & vbCrLf & _
                            NowPara.P1_InFileList.Item(i) & vbCrLf
                    Return False
                Else
                    ' For example, 5 opening and 4 closing tags take this branch; 4 opening and 5
                    ' closing take the next one. Both set ErrFlg, unlike every other failure in
                    ' this function.
                    If StartTag > EndTag Then
                        ErrMessage = "索引タグの 終了タグ数(" & EndTag & "個) が 開始タグ数(" & StartTag & "個) より少ない可能性があります。" & vbCrLf & _
                                        "入力ファイルに問題がないか確認してください。" & vbCrLf & _
                                        NowPara.P1_InFileList.Item(i) & vbCrLf
                        ErrFlg = True
                        Return False
                    Else
                        If StartTag < EndTag Then
                            ErrMessage = "索引タグの 開始タグ数(" & StartTag & "個) が 終了タグ数(" & EndTag & "個) より少ない可能性があります。" & vbCrLf & _
                                            "入力ファイルに問題がないか確認してください。" & vbCrLf & _
                                            NowPara.P1_InFileList.Item(i) & vbCrLf
                            ErrFlg = True
                            Return False
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Any exception in the input block, such as Count on a list that is Nothing, ends up
            ' with this same "not specified" message.
            ErrMessage = "入力ファイルが指定されていません。"
            Return False
        End Try
        ' ------------------------------------------------------------------------
        ' 出力ファイル
        ' ------------------------------------------------------------------------
        ' ---------------------------------------------------------------- Exist
        If NowPara.P1_outFileNameText = "" Then
            ' The main output path is required even when ID or marker output is switched off; only
            ' its drive is checked at this point, and its folder is created later.
            ErrMessage = "出力ファイルが指定されていません。"
            Return False
        ElseIf F_GetDriveExistence(NowPara.P1_outFileNameText) = False Then
            ErrMessage = "出力ファイルで指定されているドライブが存在しません。"
            Return False
        Else
            ' ---------------------------------------------------------------- ID
            If NowPara.P1_IDUSECheck = True Then
                Try
                    ' The ID list must match the input list one for one, so input i pairs with ID
                    ' file i. Or evaluates both sides, and any exception from a missing list is
                    ' caught below.
                    If NowPara.P1_IDFileList.Count = 0 Or _
                        NowPara.P1_InFileList.Count <> NowPara.P1_IDFileList.Count Then
                        ErrMessage = "ID属性を付加したファイルが指定されていません。"
                        Return False
                    End If
                Catch ex As Exception
                    ErrMessage = "ID属性を付加したファイルが指定されていません。"
                    Return False
                End Try
                Try
                    ' Only the drive of each ID output path is checked here; creating folders
                    ' waits until the marker paths have passed the same drive check.
                    For i = 0 To NowPara.P1_IDFileList.Count - 1
                        If F_GetDriveExistence(CType(NowPara.P1_IDFileList.Item(i), String)) = False Then
                            ErrMessage = "ID属性を付加したファイルの出力先に指定されているドライブが存在しません。"
                            Return False
                        End If
                    Next
                Catch ex As Exception
                    ErrMessage = "ID属性を付加したファイルの出力先にファイルが指定されていません。"
                    Return False
                End Try
            End If
            ' ---------------------------------------------------------------- Marker
            If NowPara.P1_MarkerUSECheck = True Then
                Try
                    ' Marker outputs follow the same one-for-one pairing rule with the input files
                    ' as the ID outputs.
                    If NowPara.P1_MarkerFileList.Count = 0 Or _
                        NowPara.P1_InFileList.Count <> NowPara.P1_MarkerFileList.Count Then
                        ErrMessage = "校正用ファイルが指定されていません。"
                        Return False
                    End If
                Catch ex As Exception
                    ErrMessage = "校正用ファイルが指定されていません。"
                    Return False
                End Try
                Try
                    For i = 0 To NowPara.P1_MarkerFileList.Count - 1
                        If F_GetDriveExistence(CType(NowPara.P1_MarkerFileList.Item(i), String)) = False Then
                            ErrMessage = "校正用ファイルの出力先に指定されているドライブが存在しません。"
                            Return False
                        End If
                    Next
                Catch ex As Exception
                    ErrMessage = "校正用ファイルの出力先にファイルが指定されていません。"
                    Return False
                End Try
            End If
            ' ---------------------------------------------------------------- Make Folder
            If NowPara.P1_IDUSECheck = True Then
                Try
                    For i = 0 To NowPara.P1_IDFileList.Count - 1
                        F_MakeFolder(F_GetFolderPath(CType(NowPara.P1_IDFileList.Item(i), String)))
                    Next
                Catch ex As Exception
                    ErrMessage = "ID属性を付加したファイルの出力先となるフォルダが作成できません。"
                    Return False
                End Try

                Try
                    For i = 0 To NowPara.P1_IDFileList.Count - 1
                        ' ファイルが既に存在する場合のチェック
                        If F_ExistFile(NowPara.P1_IDFileList.Item(i), True) = False Then
                            ' 存在しない場合にファイルを作成
                            If F_MakeFile(CType(NowPara.P1_IDFileList.Item(i), String)) = False Then
                                ErrMessage = "ID属性を付加したファイルの出力先にファイルが作成できません。"
                                Return False
                            End If
                            F_DeleteFile(NowPara.P1_IDFileList.Item(i), True)
                        Else
                            ' Existing ID outputs are handed back through ExistFileList instead of
                            ' failing the check.
                            ExistFileList.Add(NowPara.P1_IDFileList.Item(i))
                        End If
                    Next
                Catch ex As Exception
                    ErrMessage = "ID属性を付加したファイルの出力先にファイルが作成できません。"
                    Return False
                End Try
            End If
            ' ---------------------------------------------------------------- Make Folder
            If NowPara.P1_MarkerUSECheck = True Then
                Try
                    For i = 0 To NowPara.P1_MarkerFileList.Count - 1
                        ' Same folder creation and file probe as for the ID outputs, applied to
                        ' the marker file paths.
                        F_MakeFolder(F_GetFolderPath(CType(NowPara.P1_MarkerFileList.Item(i), String)))
                    Next
                Catch ex As Exception
                    ErrMessage = "校正用ファイルの出力先となるフォルダが作成できません。"
                    Return False
                End Try

                Try
                    For i = 0 To NowPara.P1_MarkerFileList.Count - 1
                        ' ファイルが既に存在する場合のチェック
                        If F_ExistFile(NowPara.P1_MarkerFileList.Item(i), True) = False Then
                            ' 存在しない場合にファイルを作成
                            If F_MakeFile(CType(NowPara.P1_MarkerFileList.Item(i), String)) = False Then
                                ErrMessage = "校正用ファイルの出力先にファイルが作成できません。"
                                Return False
                            End If
                            F_DeleteFile(NowPara.P1_MarkerFileList.Item(i), True)
                        Else
                            ' Existing marker outputs join the same list, after any ID paths.
                            ExistFileList.Add(NowPara.P1_MarkerFileList.Item(i))
                        End If
                    Next
                Catch ex As Exception
                    ErrMessage = "校正用ファイルの出力先にファイルが作成できません。"
                    Return False
                End Try
            End If
            ' ---------------------------------------------------------------- Output File
            If NowPara.P1_outFileNameText <> "" Then
                Try
                    F_MakeFolder(F_GetFolderPath(NowPara.P1_outFileNameText))
                Catch ex As Exception
                    ErrMessage = "出力ファイルの出力先となるフォルダが作成できません。"
                    Return False
                End Try
                Try
                    ' ファイルが既に存在する場合のチェック
                    If F_ExistFile(NowPara.P1_outFileNameText, True) = False Then
                        ' 存在しない場合にファイルを作成
                        If F_MakeFile(NowPara.P1_outFileNameText) = False Then
                            ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
                            Return False
                        End If
                        F_DeleteFile(NowPara.P1_outFileNameText, True)
                    Else
                        ExistFileList.Add(NowPara.P1_outFileNameText)
                    End If
                Catch ex As Exception
                    ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
                    Return False
                End Try
            End If
        End If
        ' Reaching here means all inputs exist with balanced tag totals and every output location
        ' accepted a probe file.
        Return True
    End Function

    '**********************************************************************************
    Public Function F_TabErrorCheck2(ByRef NowPara As IndexDialogPara, _
                                    ByRef ErrMessage As String, _
                                    ByVal BatchTab1 As Boolean) _
                                    As Boolean

        ' Checks the tab 2 settings, requiring all the tables of mode 2. The input may be absent
        ' only when BatchTab1 is True and it equals the tab 1 output path, because that file is
        ' produced by tab 1 first.
        Dim xxx As Integer
        Dim ttt() As String

        If F_CheckTableFolder(2, ErrMessage) = False Then : Return False : End If
        ' ------------------------------------------------------------------------
        ' 索引用ファイル
        ' ------------------------------------------------------------------------
        ' ---------------------------------------------------------------- Exist
        ' 確認1 
        If NowPara.P2_inFileNameText = "" Then
            ErrMessage = "入力ファイルが指定されていません。"
            Return False
        ElseIf F_ExistFile(NowPara.P2_inFileNameText, True) = False Then
            ' For example, with BatchTab1 True and both paths set to the same file, a missing
            ' input passes. With BatchTab1 False, the same missing input fails.
            If Not (BatchTab1 = True And NowPara.P1_outFileNameText = NowPara.P2_inFileNameText) Then
                ErrMessage = "指定されている入力ファイルが存在しません。"
                Return False
            End If
        End If

        If NowPara.P2_SameCheck = True Then

            ' The repeat mark replaces duplicates, so it must be given whenever the repeat option
            ' is on.
            If NowPara.P2_SameMarkText = "" Then
                ErrMessage = "同上マークが入力されていません。"
                Return False
            End If

            ' At least one range bound must be set; leaving both empty would make the range run
            ' from the start to the end of the entry, which is rejected.
            If NowPara.P2_SameRangeStartText = "" And _
                NowPara.P2_SameRangeEndText = "" Then
                ErrMessage = "同上処理範囲の開始文字と終了文字のいずれかに文字を入力してください。" & vbCrLf & _
                            "先頭から末尾までを同上処理することはできません。"
                Return False
            End If

        End If

        If NowPara.P2_NumAddCheck = True Then
            ' The page number text must be present, together with the separator that divides it
            ' into per-file segments.
            If NowPara.P2_NumText = "" Then
                ErrMessage = "ノンブルに付加する任意の文字列が指定されていません。"
                Return False
            End If
            If NowPara.P2_SPLITText = "" Then
                ErrMessage = "ノンブルに付加する任意の文字列をファイルごとに" & vbCrLf & _
                            "区切るための文字列は、必ず指定しておいてください。"
                Return False
            End If

            ' 確認 
            If InStr(1, NowPara.P2_NumText, NowPara.P2_SPLITText) > 0 Then
                ttt = Split(NowPara.P2_NumText, NowPara.P2_SPLITText)
                For xxx = 0 To UBound(ttt)
                    ' 確認 
                    If InStr(1, ttt(xxx), "%N") = 0 Then
                        ErrMessage = "ノンブルに付加する任意の文字列には、全てのファイル(属性ID)に対して、" & vbCrLf & _
                                    "必ず、ノンブル番号""%N""を設定してください。"
                        Return False
                    End If
                    ' 確認 
                    If InStr(1, NowPara.P2_NumText, "%D") > 0 And InStr(1, ttt(xxx), "%D") = 0 Then
                        ErrMessage = "ノンブルに付加する任意の文字列に段番号""%D""を使用する場合は" & vbCrLf & _
                                    "全てのファイル(属性ID)に対して、段番号""%D""を設定する必要があります。"
                        Return False
                    End If
                Next xxx
            Else
                ' 確認 
                If InStr(1, NowPara.P2_NumText, "%N") = 0 Then
                    ErrMessage = "ノンブルに任意の文字列を付加する場合、指定する任意の文字列内に" & vbCrLf & _
                                "必ず、ノンブル番号""%N""を入力してください。"
                    Return False
                End If
            End If
        End If

        ' AndAlso means the text is only examined when the consecutive page number option is on.
        If NowPara.P2_DarcyCheck = True AndAlso NowPara.P2_DarcyText = "" Then
            ErrMessage = "連続するノンブル処理で使用する文字が指定されていません。"
            Return False
        End If

        ' ------------------------------------------------------------------------
        ' 出力ファイル名
        ' ------------------------------------------------------------------------
        If NowPara.P2_outFileNameText = "" Then
            ErrMessage = "出力ファイル名が指定されていません"
            Return False
        ElseIf F_GetDriveExistence(NowPara.P2_outFileNameText) = False Then
            ErrMessage = "出力ファイル名で指定されているドライブが存在しません。"
            Return False
        Else
            ' Same create-and-delete probe as tab 1, but an output that already exists is accepted
            ' silently; tab 2 has no list to report it in.
            Try
                ' ファイルが既に存在する場合のチェック
                If F_ExistFile(NowPara.P2_outFileNameText, True) = False Then
                    ' 存在しない場合にファイルを作成
                    If F_MakeFile(NowPara.P2_outFileNameText) = False Then
                        ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
                        Return False
                    End If
                    F_DeleteFile(NowPara.P2_outFileNameText, True)
                End If
            Catch ex As Exception
                ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
                Return False
            End Try
        End If

        Return True
    End Function

    '**********************************************************************************
    Public Function F_TabErrorCheck3(ByRef NowPara As IndexDialogPara, ByRef ErrMessage As String, _
                            ByVal BatchTab1 As Boolean) As Boolean

        ' Checks the tab 3 settings. Each ID input file must exist; in a batch, a missing one is
        ' allowed when the tab 1 ID output at the same index is the same path.
        Dim i As Integer

        Try
            If NowPara.P3_IDFileList.Count = 0 Then
                ErrMessage = "入力ファイルが指定されていません。"
                Return False
            End If
            For i = 0 To NowPara.P3_IDFileList.Count - 1
                If F_ExistFile(CType(NowPara.P3_IDFileList.Item(i), String), True) = False Then
                    If BatchTab1 = True Then
                        ' Items are compared by position, so the exemption only applies when the
                        ' tab 3 and tab 1 ID lists have the same order. An index past the end of
                        ' P1_IDFileList throws and lands in the catch below.
                        If NowPara.P1_IDFileList.Item(i) <> NowPara.P3_IDFileList.Item(i) Then
                            ErrMessage = "指定されている次の入力ファイルが存在しません。" & vbCrLf & _
                                    NowPara.P3_IDFileList.Item(i) & vbCrLf
                            Return False
                        End If
                    Else
                        ErrMessage = "指定されている次の入力ファイルが存在しません。" & vbCrLf & _
                                    NowPara.P3_IDFileList.Item(i) & vbCrLf
                        Return False
                    End If
                End If
            Next
        Catch ex As Exception
            ' Every exception in the input loop gives the "not specified" message, including an
            ' index error from the batch comparison.
            ErrMessage = "入力ファイルが指定されていません。"
            Return False
        End Try

        If NowPara.P3_infoFileNameText = "" Then
            ErrMessage = "参照ファイルが指定されていません。"
            Return False
        ElseIf F_ExistFile(NowPara.P3_infoFileNameText, True) = False Then
            ' The reference file follows the same batch exemption as the tab 2 input: it may be
            ' missing when it equals the tab 1 output path.
            If Not (BatchTab1 = True And NowPara.P1_outFileNameText = NowPara.P3_infoFileNameText) Then
                ErrMessage = "参照ファイルが存在しません。"
                Return False
            End If
        End If

        Try
            ' There must be at least as many output names as ID inputs; extra output names are
            ' accepted. For example, 3 ID files with 2 outputs fail, and 3 with 4 pass.
            If NowPara.P3_BackFileList.Count = 0 Or NowPara.P3_IDFileList.Count > NowPara.P3_BackFileList.Count Then
                ErrMessage = "出力ファイル名が指定されていません。"
                Return False
            Else
                ' ============================================================================================
                For i = 0 To NowPara.P3_BackFileList.Count - 1
                    If F_GetDriveExistence(CType(NowPara.P3_BackFileList.Item(i), String)) = False Then
                        ErrMessage = "出力ファイル名で指定されているドライブが存在しません。"
                        Return False
                    End If
                Next
            End If
        Catch ex As Exception
            ErrMessage = "出力ファイル名が指定されていません。"
            Return False
        End Try
        ' ============================================================================================
        Try
            ' Every output name, including any extras, is probed by creating and deleting a file
            ' where none exists; existing files are accepted.
            For i = 0 To NowPara.P3_BackFileList.Count - 1
                ' ファイルが既に存在する場合のチェック
                If F_ExistFile(CType(NowPara.P3_BackFileList.Item(i), String), True) = False Then
                    ' 存在しない場合にファイルを作成
                    If F_MakeFile(CType(NowPara.P3_BackFileList.Item(i), String)) = False Then
                        ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
                        Return False
                    End If
                    F_DeleteFile(NowPara.P3_BackFileList.Item(i), True)
                End If
            Next
        Catch ex As Exception
            ErrMessage = "出力ファイルの出力先にファイルが作成できません。"
            Return False
        End Try
        Return True
    End Function

    '**********************************************************************************
    '　機能：「開始タグ」と「終了タグ」の数を数える
    '　引数：ファイルパス名
    '**********************************************************************************
    Public Function F_CountTag(ByVal FileName As String, _
                                ByRef StartTag As Long, _
                                ByRef EndTag As Long, ByVal WriteFile As String) As Boolean

        ' Returns False when the file is missing or cannot be read, and True otherwise, even when
        ' the totals differ; the caller compares StartTag and EndTag. Each line where the running
        ' totals differ is logged to WriteFile under FileName.
        Dim oFileReader As IO.StreamReader
        Dim readText As String
        Dim vAryData() As String
        Dim rowCounter As Long

        ' This early exit leaves StartTag and EndTag as the caller passed them; they are reset
        ' only once the file is known to exist.
        If F_ExistFile(FileName, True) = False Then
            Return False
        End If

        StartTag = 0
        EndTag = 0
        rowCounter = 0

        Try
            oFileReader = New IO.StreamReader(FileName, System.Text.Encoding.Default)
            readText = oFileReader.ReadLine()
            Do Until readText Is Nothing
                rowCounter += 1
                If readText <> "" Then
                    ' Escaped brackets become full-width characters first, so text written as \<C
                    ' 索引= is not counted as a tag.
                    readText = Replace(readText, "\<", "＜")
                    readText = Replace(readText, "\>", "＞")
                    vAryData = Nothing
                    ' The number of pieces minus one is the number of occurrences. For example,
                    ' "a<C 索引=x>b<C 索引=y>" splits into 3 pieces, UBound 2, so two opening tags are
                    ' added.
                    vAryData = Split(readText, "<C 索引=")
                    StartTag = StartTag + UBound(vAryData)
                    vAryData = Nothing
                    vAryData = Split(readText, "<C /索引>")
                    EndTag = EndTag + UBound(vAryData)
                End If
                If StartTag <> EndTag Then
                    Call F_WriteIniFileValue(WriteFile, FileName, rowCounter & "行目", "開始タグ(" & StartTag & "個) と 終了タグ(" & EndTag & "個) の個数が異なっています。", False)
                End If
                readText = oFileReader.ReadLine()
            Loop
            oFileReader.Close()
        Catch ex As Exception
            ' Any read error returns False; the reader is not closed on this path.
            Return False
        End Try
        Return True

    End Function

    '**********************************************************************************
    Public Function F_CheckSakuinFile(ByVal SakuinInfoFile As String, _
                                      ByVal CheckResult As String, _
                                      ByRef frmProgBarCheck As frmProgress) As Boolean

        ' Validates each data line of the index information file and appends the problems to
        ' CheckResult through F_WriteIniFileValue, under the file's name. It returns False when
        ' the file is missing, cannot be opened, fails to read, or has any bad field. It returns
        ' True when the file is clean or the user cancels.
        Dim FileReader As System.IO.StreamWriter
        Dim MyCount As Long
        Dim FileData As String

        If F_ExistFile(SakuinInfoFile, True) = True Then
            ' ----------------------------------------------------------------------------------------
            'ファイル出力
            'ファイルオープン
            ' Make file if not exist
            FileReader = New System.IO.StreamWriter(CheckResult, True, System.Text.Encoding.Default)

            Dim vAryData() As String
            Dim nowTime As System.DateTime
            Dim NowTimeStr As String
            Dim Nowchk As String

            ' A dated header block is appended to CheckResult before any line is checked; write
            ' errors are ignored, and the writer is closed in Finally.
            Try
                nowTime = New System.DateTime(System.DateTime.Now.Ticks)
                NowTimeStr = nowTime.ToString("yyyy-MM-dd HH:mm:ss")
                FileReader.WriteLine("■" & NowTimeStr & " のチェック結果")
                FileReader.WriteLine("[索引情報ファイル名]")
                FileReader.WriteLine("エラー位置=エラー内容")
                FileReader.WriteLine("-------------------------------------")
            Catch ex As Exception

            Finally
                FileReader.Close()
            End Try

            ' ----------------------------------------------------------------------------------------
            Dim FileSys As Object             'FileSystemObjectを保管する変数
            Dim TextStream As Object          'TextStreamオブジェクトを保管する変数

            Dim Rtn As Boolean
            Dim FindRtn As Boolean

            Dim MyCount2 As Long

            Dim i As Integer

            Rtn = True

            Try
                ' The stream's Line property after opening, minus one, is taken as the file's line
                ' count and sizes the progress bar; MyCount is the open mode value passed to
                ' OpenTextFile.
                MyCount = 8
                FileSys = CreateObject("Scripting.FileSystemObject")
                TextStream = FileSys.OpenTextFile(SakuinInfoFile, MyCount)

                MyCount2 = TextStream.Line - 1
                TextStream.Close()
                FileSys = Nothing
                TextStream = Nothing
            Catch ex As Exception
                ' If the count cannot be taken, the bar gets a fixed size of 10000, and Rtn False
                ' is passed to every F_PROGRESSset call below.
                MyCount2 = 10000
                Rtn = False
            End Try

            ' The maximum is one more than the line count because the bar starts at 1 before the
            ' first line.
            frmProgBarCheck.PROGRESSopen("索引情報ファイルのチェック中", CInt(MyCount2 + 1))
            frmProgBarCheck.ProBar.Value = 1
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(500)

            Dim IDList As ArrayList

            IDList = New ArrayList
            Dim IDLineList As ArrayList = New ArrayList
            Dim rtn2 As Boolean

            rtn2 = True
            Nowchk = F_GetFileName(SakuinInfoFile)
            ' MyCount2 is reused as the current line number. It counts every line, including blank
            ' and title lines, so logged line numbers match the file.
            MyCount2 = 0
            Dim ReadFile As IO.StreamReader


            Try
                ReadFile = New IO.StreamReader(SakuinInfoFile, System.Text.Encoding.Default)
            Catch ex As Exception
                Return False
            End Try
            Try
                FileData = ReadFile.ReadLine()
                Do While FileData IsNot Nothing
                    MyCount2 += 1
                    Call frmProgBarCheck.F_PROGRESSset(Rtn, "索引情報ファイルのチェック中")
                    ' Cancelling stops the scan and returns True, even if earlier lines produced
                    ' errors.
                    If g_gblnCancelFlag = True Then
                        ReadFile.Close()
                        Return True
                    End If

                    ' Blank lines are skipped, as is any line whose first 10 characters match
                    ' g_TitleLine's, ignoring case, so a header row is not checked as data.
                    If FileData <> "" And LCase(Left(FileData, 10)) <> LCase(Left(g_TitleLine, 10)) Then
                        vAryData = Split(FileData, vbTab)
                        ' Short lines are padded with tabs until there are 13 fields, so indexes 0
                        ' to 12 are always valid. For example, a line with 8 fields has UBound 7;
                        ' the loop adds 5 tabs (i = 7 to 11), giving UBound 12. Longer lines keep
                        ' their extra fields.
                        If UBound(vAryData) < 12 Then
                            For i = UBound(vAryData) To 11
                                FileData = FileData & vbTab
                            Next
                            vAryData = Split(FileData, vbTab)
                        End If
                        If vAryData(0) = "" Then
                            rtn2 = False
                            Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「索引ID」", "データがありません。", False)
                        ElseIf vAryData(0) <> "" Then
                            FindRtn = False
                            Dim NowTableDataForTree As TableOneData
                            ' The index ID must equal some SerchText in g_SAKUIDTableData; the
                            ' table is searched in order and the search stops at the first match.
                            For i = 0 To g_SAKUIDTableData.Count - 1
                                NowTableDataForTree = g_SAKUIDTableData.Item(i)
                                ' チェック 
                                If vAryData(0) = NowTableDataForTree.SerchText Then
                                    FindRtn = True
                                    Exit For
                                End If
                            Next
                            If FindRtn = False Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「索引ID」", "「" & g_TABLEfolderName & "\索引IDテーブル.txt」にない文字「" & vAryData(0) & "」が使用されています。", False)
                            End If
                        End If
                        ' The relation field is optional; when given, it must be a single digit.
                        ' For example, "12" and "-1" fail on length, and "a" fails IsNumeric.
                        If vAryData(4) <> "" Then
                            ' チェック 
                            If IsNumeric(vAryData(4)) = False Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「関係」", "半角数字0～9以外のデータ「" & vAryData(4) & "」が使用されています。", False)
                            ElseIf vAryData(4).Length > 1 Or CType(vAryData(4), Integer) < 0 Or 9 < CType(vAryData(4), Integer) Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「関係」", "半角数字0～9以外のデータ「" & vAryData(4) & "」が使用されています。", False)
                            End If
                        End If
                        ' Optional yes/no flag accepting only y or n in either case.
                        If vAryData(5) <> "" Then
                            ' チェック 
                            If LCase(vAryData(5)) <> "y" And LCase(vAryData(5)) <> "n" Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「ノンブル使用(N)/不使用(Y)」", "半角文字の""Y(y)""と""N(n)""以外のデータ「" & vAryData(5) & "」が使用されています。", False)
                            End If
                        End If
                        If vAryData(7) = "" Then
                            rtn2 = False
                            Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「id」", "データがありません。", False)
                        ElseIf vAryData(7) <> "" Then
                            ' The id must be two numeric parts joined by "_". For example, "12_3"
                            ' passes, "12" fails because there is only one part, and "a_3" fails
                            ' IsNumeric. Parts beyond the second are not checked.
                            Dim gokei() As String
                            gokei = Split(vAryData(7), "_")
                            If UBound(gokei) = 0 Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「id」", "id書式（半角数字_半角数字）と異なるデータ「" & vAryData(7) & "」が使用されています。", False)
                            ElseIf IsNumeric(gokei(0)) = False Or IsNumeric(gokei(1)) = False Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「id」", "id書式（半角数字_半角数字）と異なるデータ「" & vAryData(7) & "」が使用されています。", False)
                            End If
                            For i = 0 To IDList.Count - 1
                                If vAryData(7) = IDList.Item(i) Then
                                    rtn2 = False
                                    Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「id」", CStr(IDLineList.Item(i)) & "行目 と重複している「" & vAryData(7) & "」が使用されています。", False)
                                    Exit For
                                End If
                            Next
                        End If
                        ' Every checked line adds its id and line number at the same position,
                        ' keeping IDList and IDLineList aligned for the duplicate message. Empty
                        ' ids are added too but never matched, because empty ids skip the
                        ' duplicate search.
                        IDList.Add(vAryData(7))
                        IDLineList.Add(MyCount2)
                        ' The page number is required and must be numeric; the column number below
                        ' is optional but must be numeric when present.
                        If vAryData(9) = "" Then
                            rtn2 = False
                            Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「ノンブル番号」", "データがありません。", False)
                        ElseIf IsNumeric(vAryData(9)) = False Then
                            rtn2 = False
                            Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「ノンブル番号」", "半角数字以外のデータ「" & vAryData(9) & "」が使用されています。", False)
                        End If
                        If vAryData(10) <> "" Then
                            ' チェック 
                            If IsNumeric(vAryData(10)) = False Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「段番号」", "半角数字以外のデータ「" & vAryData(10) & "」が使用されています。", False)
                            End If
                        End If
                        ' The delete and main flags follow the same optional y/n rule as field 5.
                        If vAryData(11) <> "" Then
                            ' チェック 
                            If LCase(vAryData(11)) <> "y" And LCase(vAryData(11)) <> "n" Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「索引削除(Y)」", "半角文字の""Y(y)""と""N(n)""以外のデータ「" & vAryData(11) & "」が使用されています。", False)
                            End If
                        End If
                        If vAryData(12) <> "" Then
                            ' チェック 
                            If LCase(vAryData(12)) <> "y" And LCase(vAryData(12)) <> "n" Then
                                rtn2 = False
                                Call F_WriteIniFileValue(CheckResult, Nowchk, MyCount2.ToString & "行目の「メイン(Y/N)」", "半角文字の""Y(y)""と""N(n)""以外のデータ「" & vAryData(12) & "」が使用されています。", False)
                            End If
                        End If

                    End If
                    FileData = ReadFile.ReadLine()
                Loop
                ' rtn2 stays True only if no field on any line was reported.
                Return rtn2
            Catch ex As Exception
                Return False
            Finally
                ReadFile.Close()
            End Try
        Else
            Return False
        End If
    End Function

    '**********************************************************************************
    Public Function F_CheckTableFolder(ByVal CheckMode As Short, ByRef ErrMessage As String) As Boolean
        ' ErrMessage is cleared first, so after a True result the callers pass on an empty
        ' message.
        ErrMessage = ""

        If F_ExistDirectory(g_MYBasePath & g_TABLEfolderName) = False Then
            ErrMessage = "環境設定で指定されている設定テーブルのフォルダ「" & g_TABLEfolderName & "」が存在しません。"
            Return False
        ElseIf (CheckMode = 1 Or CheckMode = 2) And F_ExistFile(g_SAKUIDTable, True) = False Then
            ErrMessage = "「" & g_TABLEfolderName & "\索引IDテーブル.txt」が存在しません。"
            Return False
        ElseIf CheckMode = 2 And F_ExistFile(g_KASHIRATable, True) = False Then
            ErrMessage = "「" & g_TABLEfolderName & "\頭文字テーブル.txt」が存在しません。"
            Return False
        ElseIf CheckMode = 2 And F_ExistFile(g_SAKULAYOUTTable, True) = False Then
            ErrMessage = "「" & g_TABLEfolderName & "\索引ID書式テーブル.txt」が存在しません。"
            Return False
        ElseIf CheckMode = 2 And F_ExistFile(g_NUMBERTable, False) = False Then
            ErrMessage = "「" & g_TABLEfolderName & "\画数順テーブル.txt」が存在しません。"
            Return False
        ElseIf CheckMode = 2 And F_ExistFile(g_GAIJITable, False) = False Then
            ErrMessage = "「" & g_TABLEfolderName & "\外字ソートテーブル.txt」が存在しません。"
            Return False
        Else
            Return True
        End If

    End Function


End Module
