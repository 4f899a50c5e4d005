Option Strict Off
Option Explicit On

''' <summary>
''' frmMain の実行処理（１．索引抽出、３．本文書き戻し）と、各実行・一括実行が共通で使うログ、
''' 出力ファイルチェック、一時ファイル削除。
''' 索引情報ファイル：Encoding.Default、タイトル行なし、索引タグ１つにつき１行、
''' g_IndexInfoTitleV322 の13項目をタブ区切り（フラグは Y/N、id は「入力ファイル番号_タグ番号」）。
''' </summary>
Module mdlRunCompile

    ''' <summary>
    ''' 実行ログに１行書き込む（F_WriteLog：日時、番号、処理名、内容）。呼び出し側は実行ごとに
    ''' ログファイルを削除してから 1,2,3… と番号を付ける。
    ''' </summary>
    Public Sub F_WriteLogFile(ByVal LogFile As String, ByVal ProcName As String, ByVal No As Integer, ByVal Msg As String)
        ' The number is the caller's running LogNo, which each run method increments before every
        ' call, so log lines stay numbered in the order they are written.
        Call F_WriteLog(CStr(No) & vbTab & ProcName & vbTab & Msg, LogFile)
    End Sub

    ''' <summary>
    ''' 一時フォルダ（F_GetTempFolder）内のファイル削除。AllFile = True（起動時・終了時）は全て、
    ''' False（実行後）はログファイル（*.log）を残して削除する。
    ''' </summary>
    Public Sub F_TempFileDelete(ByVal AllFile As Boolean)
        Dim TempFolder As String = ""
        Dim FileList As New ArrayList
        Dim i As Integer

        Call F_GetTempFolder(g_DefaultTempPath, TempFolder)
        ' If the temp folder cannot be listed, nothing is deleted and the caller gets no error.
        If F_GetFolderInFile(TempFolder, "*", FileList) = False Then Exit Sub
        For i = 0 To FileList.Count - 1
            ' The extension test ignores case, so with AllFile False a file such as "run.LOG" is
            ' kept while "TempIDFile.txt" is deleted.
            If AllFile = True Or LCase(F_GetFileExtension(FileList(i), False)) <> "log" Then
                Call F_DeleteFile(FileList(i), True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 出力ファイルのチェック。Tab（1：索引抽出、2：索引データ生成、3：本文書き戻し）で作られる
    ''' はずの各ファイルを、存在して空でなければ OkFile に、そうでなければ NgFile に１行ずつ追加する
    ''' （一括実行は３タブ分を同じ文字列で受ける）。
    ''' </summary>
    Public Function F_CheckOutFile(ByVal Tab As Integer, ByRef Para As IndexDialogPara, ByRef OkFile As String, _
                                   ByRef NgFile As String, ByRef Msg As String) As Boolean
        Dim OutFileList As New ArrayList
        Dim i As Integer

        Try
            ' A Tab value other than 1, 2 or 3 leaves the list empty, so nothing is added and the
            ' function still returns True.
            Select Case Tab
                Case 1
                    OutFileList.Add(Para.P1_outFileNameText)
                    ' The ID and marker lists are added whole, so their lengths, not the input
                    ' file count, decide how many files are checked.
                    If Para.P1_IDUSECheck = True Then OutFileList.AddRange(Para.P1_IDFileList)
                    If Para.P1_MarkerUSECheck = True Then OutFileList.AddRange(Para.P1_MarkerFileList)
                Case 2
                    OutFileList.Add(Para.P2_outFileNameText)
                Case 3
                    '書戻しファイルは ID属性付加ファイルの数だけ
                    For i = 0 To Para.P3_IDFileList.Count - 1
                        OutFileList.Add(Para.P3_BackFileList(i))
                    Next
            End Select

            ' OkFile and NgFile are appended to, not reset, and a line break goes only between
            ' entries. For example, "a" then "b" gives "a" & vbCrLf & "b".
            For i = 0 To OutFileList.Count - 1
                If F_ExistFile(OutFileList(i), True) = True Then
                    If OkFile <> "" Then OkFile = OkFile & vbCrLf
                    OkFile = OkFile & OutFileList(i)
                Else
                    If NgFile <> "" Then NgFile = NgFile & vbCrLf
                    NgFile = NgFile & OutFileList(i)
                End If
            Next
        Catch ex As Exception
            ' OkFile and NgFile may already hold part of the result when this message is returned.
            Msg = "出力ファイルのチェックでエラーが発生しました。"
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' １．索引抽出。入力ファイルごとに索引タグへ id（入力ファイル番号_タグ番号、共に1から）を付加し
    ''' （F_AddId、P1_IDUSECheck のときは ID属性付加ファイルへ、それ以外は一時ファイルへ）、
    ''' ページ情報と組にした索引タグ（F_ReadGetIndex3）から索引情報ファイルを作る。
    ''' P1_MarkerUSECheck のときは校正用ファイルも作る（F_ChangeMakerTag）。
    ''' 中止ボタンまたはエラーで False（エラー内容は Msg）。
    ''' </summary>
    Public Function Run1_Compile(ByRef Para As IndexDialogPara, ByRef Msg As String, ByVal Prog As frmProgress, _
                                 ByVal LogFile As String, ByVal TempPath As String, ByRef LogNo As Integer) As Boolean
        Dim ProcName As String = "索引抽出処理"
        Dim SakuinList As New List(Of T_SakuinElement)   'ページ情報付きの索引タグ（全入力ファイル分）
        Dim OutText As New System.Text.StringBuilder
        Dim InFile As String
        Dim IDFile As String
        Dim TagNo As Integer
        Dim Rtn As Boolean
        Dim i As Integer

        Try
            ' The same index i selects from P1_InFileList, P1_IDFileList and P1_MarkerFileList, so
            ' the lists must line up by position.
            For i = 0 To Para.P1_InFileList.Count - 1
                ' The flag is only checked between files, so a file already in progress is
                ' finished, and the check after the loop reports the cancellation.
                If g_gblnCancelFlag = True Then Exit For
                InFile = Para.P1_InFileList(i)

                'ID属性付加
                IDFile = ""
                If Para.P1_IDUSECheck = True Then
                    IDFile = Para.P1_IDFileList(i)
                Else
                    ' Without ID files, every input writes its id-tagged copy to a path from
                    ' F_GetTempFile, and only the tags read from it are kept.
                    Call F_GetTempFile(TempPath & "TempIDFile.txt", IDFile)
                End If
                ' TagNo restarts at 1 for every file, and the file number i + 1 keeps ids unique
                ' across files.
                TagNo = 1
                Rtn = F_AddId(InFile, i + 1, TagNo, IDFile)
                If Rtn = False Then Msg = "索引タグにid属性を付加できませんでした。"
                'ページ情報と組にした索引タグ
                If Rtn = True Then Rtn = F_ReadGetIndex3(IDFile, SakuinList, Msg)
                '校正用ファイル
                If Rtn = True And Para.P1_MarkerUSECheck = True Then Rtn = F_ChangeMakerTag(InFile, Para.P1_MarkerFileList(i), Msg)
                ' The path of the failing input is added to Msg, and line breaks are replaced by
                ' spaces so the entry stays on one log line.
                If Rtn = False Then
                    Msg = Msg & vbCrLf & InFile
                    LogNo = LogNo + 1
                    Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Replace(Msg, vbCrLf, " "))
                    Return False
                End If

                LogNo = LogNo + 1
                Call F_WriteLogFile(LogFile, ProcName, LogNo, "○「" & InFile & "」の索引タグを取得しました。")
                ' The progress bar moves once per input file and once more after the info file is
                ' written.
                Prog.PROGRESSset()
            Next
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                LogNo = LogNo + 1
                Call F_WriteLogFile(LogFile, ProcName, LogNo, "△" & Msg)
                Return False
            End If

            '索引情報ファイル（g_IndexInfoTitleV322 の並び、ノンブル番号はページ情報 p= の１つ目）
            For Each Sakuin As T_SakuinElement In SakuinList
                ' Column 12 is always "N"; Run4_Compile reads it back as the delete flag
                ' (Cols(11)). Column 8, the id, is the key Run4_Compile matches on. Nomble and
                ' Main become "Y" only when their value is "Y" in any case, and otherwise "N".
                OutText.Append(Sakuin.SakuinID & vbTab & Sakuin.Yomi & vbTab & Sakuin.Key & vbTab & Sakuin.Print & vbTab & _
                               Sakuin.Relation & vbTab & IIf(UCase(Sakuin.Nomble) = "Y", "Y", "N") & vbTab & Sakuin.Bunrui & vbTab & _
                               Sakuin.ID & vbTab & Sakuin.Sakuin & vbTab & Sakuin.CPOSI.Nom1 & vbTab & Sakuin.CPOSI.Dan_Number & vbTab & _
                               "N" & vbTab & IIf(UCase(Sakuin.Main) = "Y", "Y", "N") & vbCrLf)
            Next
            ' Append is False, so an existing info file is overwritten.
            Dim sw As New IO.StreamWriter(Para.P1_outFileNameText, False, System.Text.Encoding.Default)
            sw.Write(OutText.ToString)
            sw.Close()
            Prog.PROGRESSset()

            LogNo = LogNo + 1
            ' The count is the total number of tags across all input files.
            Call F_WriteLogFile(LogFile, ProcName, LogNo, "○索引情報ファイル「" & Para.P1_outFileNameText & "」に " & SakuinList.Count & " 件出力しました。")
        Catch ex As Exception
            Msg = ex.Message
            LogNo = LogNo + 1
            Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Msg)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' ３．本文書き戻し。ID属性付加ファイルの索引タグ（F_ReadGetIndex3、属性は書かれたまま）に、
    ''' 索引情報ファイルの同じ id の行の値を対応させて書戻しテーブルを作り（F_MakeReplaceTable2）、
    ''' ファイルごとに書戻しファイルを作る（F_ReplaceID2。索引削除 Y のタグは外して文字列を残し、
    ''' P3_PageTagLeaveCheck でなければページ情報タグも外す）。
    ''' 中止ボタンまたはエラーで False（エラー内容は Msg）。
    ''' </summary>
    Public Function Run4_Compile(ByRef Para As IndexDialogPara, ByRef Msg As String, ByVal Prog As frmProgress, _
                                 ByVal LogFile As String, ByVal TempPath As String, ByRef LogNo As Integer) As Boolean
        Dim ProcName As String = "本文書き戻し処理"
        Dim SakuinList As New List(Of T_SakuinElement)   'ID属性付加ファイルの索引タグ（全ファイル分）
        Dim InfoTable As New Dictionary(Of String, T_SakuinElement)   '索引情報ファイルの行（id 別）
        Dim SakuinElementList As New List(Of T_SakuinElement)   'SakuinList と同じ並びの索引情報
        Dim StringList As New List(Of String)   '書戻しテーブル
        Dim Info As T_SakuinElement
        Dim Cols() As String
        Dim BackFile As String
        Dim i As Integer

        Try
            ' Tags from every ID file are gathered into SakuinList before the info file is read,
            ' because the replacement table is built once for all files.
            For i = 0 To Para.P3_IDFileList.Count - 1
                If g_gblnCancelFlag = True Then Exit For
                If F_ReadGetIndex3(Para.P3_IDFileList(i), SakuinList, Msg, False) = False Then
                    Msg = Msg & vbCrLf & Para.P3_IDFileList(i)
                    LogNo = LogNo + 1
                    Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Replace(Msg, vbCrLf, " "))
                    Return False
                End If
                Prog.PROGRESSset()
            Next

            '索引情報ファイル（Y/N は TRUE/FALSE に読み替える。同じ id は最初の行）
            Dim sr As New IO.StreamReader(Para.P3_infoFileNameText, System.Text.Encoding.Default)
            Do While sr.Peek > -1
                Cols = Split(sr.ReadLine(), vbTab)
                ' Lines with fewer than 13 fields are padded so indexes up to 12 do not throw. The
                ' padded elements are Nothing, so, for example, a 9-field line gets SakuDel and
                ' Main "FALSE".
                If UBound(Cols) < 12 Then ReDim Preserve Cols(12)
                ' Lines with an empty id, such as blank lines, are skipped.
                If Cols(7) <> "" AndAlso InfoTable.ContainsKey(Cols(7)) = False Then
                    Info = Nothing
                    Info.SakuinID = Cols(0)
                    Info.Yomi = Cols(1)
                    Info.Key = Cols(2)
                    Info.Print = Cols(3)
                    Info.Relation = Cols(4)
                    Info.Nomble = IIf(UCase(Cols(5)) = "Y", "TRUE", "FALSE")
                    Info.Bunrui = Cols(6)
                    Info.ID = Cols(7)
                    Info.Sakuin = Cols(8)
                    ' Columns 9 and 10 (page number and Dan_Number) are not read back.
                    Info.SakuDel = IIf(UCase(Cols(11)) = "Y", "TRUE", "FALSE")
                    Info.Main = IIf(UCase(Cols(12)) = "Y", "TRUE", "FALSE")
                    InfoTable.Add(Cols(7), Info)
                End If
            Loop
            sr.Close()

            'id で対応付け（索引情報ファイルにない id があれば数が合わず、F_MakeReplaceTable2 がエラーにする）
            For Each Sakuin As T_SakuinElement In SakuinList
                If InfoTable.ContainsKey(Sakuin.ID) = True Then SakuinElementList.Add(InfoTable(Sakuin.ID))
            Next
            ' If cancel was pressed while the ID files were being read, the table is not built,
            ' the write loop exits at its first check, and the cancellation is reported below.
            If g_gblnCancelFlag = False Then
                If F_MakeReplaceTable2(SakuinElementList, SakuinList, StringList, Msg) = False Then
                    LogNo = LogNo + 1
                    Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Msg)
                    Return False
                End If
                Prog.PROGRESSset()
            End If

            ' The output path comes from P3_BackFileList at the same index, so it must line up
            ' with P3_IDFileList.
            For i = 0 To Para.P3_IDFileList.Count - 1
                If g_gblnCancelFlag = True Then Exit For
                BackFile = Para.P3_BackFileList(i)
                If F_ReplaceID2(Para.P3_IDFileList(i), BackFile, StringList, BackFile, Para.P3_PageTagLeaveCheck, Msg) = False Then
                    Msg = Msg & vbCrLf & Para.P3_IDFileList(i)
                    LogNo = LogNo + 1
                    Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Replace(Msg, vbCrLf, " "))
                    Return False
                End If
                LogNo = LogNo + 1
                Call F_WriteLogFile(LogFile, ProcName, LogNo, "○「" & BackFile & "」に書き戻しました。")
                Prog.PROGRESSset()
            Next
            ' A cancel during writing leaves the files already written in place and returns False.
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                LogNo = LogNo + 1
                Call F_WriteLogFile(LogFile, ProcName, LogNo, "△" & Msg)
                Return False
            End If
        Catch ex As Exception
            ' Exceptions here include a missing or unreadable info file. Only ex.Message is kept,
            ' without the file name.
            Msg = ex.Message
            LogNo = LogNo + 1
            Call F_WriteLogFile(LogFile, ProcName, LogNo, "▲" & Msg)
            Return False
        End Try
        Return True
    End Function

End Module
