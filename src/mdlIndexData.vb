Option Strict Off
Option Explicit On

''' <summary>
''' タブ２「索引データ生成」の実行処理。
''' Run2_Compile で索引情報ファイルを読んで並べ替え、Run3_Compile で同上・同一項目のまとめ・
''' ノンブル加工をして、索引ID書式テーブルの書式で索引データを書き出す。
''' 処理そのものは付加指令用の処理（mdlSORT, mdlAddCom, mdlNumble）を使う。
''' 索引データは Unicode（UTF-16）のテキストで、並べ替えた順に
''' 索引IDが変わるところで索引ID書式テーブルの1行目（【索引ID】）、
''' よみの頭文字が変わるところで2行目（【頭文字】）、
''' 項目ごとに3行目（【印刷】【関係】【ノンブル】。ノンブルの無い項目は【印刷】まで）を1行ずつ書く。
''' </summary>
Module mdlIndexData

    'Run2_Compile の並べ替え結果（Run3_Compile が使う）
    Private m_SortDataTable As DataTable

    ''' <summary>
    ''' Passed as the process name on every F_WriteLogFile call in this module, so the log lines
    ''' from both steps and from F_IndexDataError appear under one heading.
    ''' </summary>
    Private Const LogProcName As String = "索引データ生成処理"

    '**********************************************************************************
    '   機能      : 1CallFromFile.txt ==> 2CallFromFile.txt 相当処理
    '               索引情報ファイルを読み込み、指定の並び順で並べ替える
    '   返り値    : 成功=true,失敗=false（Msg に内容）
    '**********************************************************************************
    Public Function Run2_Compile(ByRef Para As IndexDialogPara, ByRef Msg As String, ByVal Prog As frmProgress, ByVal LogFile As String, ByVal TempPath As String, ByRef LogNo As Integer) As Boolean

        Dim IndexDataTable As DataTable
        Dim IndexRow As DataRow
        ' Stays Nothing until F_RunSortDataTable fills it. It is copied to m_SortDataTable only at
        ' the end of a run in which every step succeeded.
        Dim SortDataTable As DataTable = Nothing

        ' Clearing the shared result first means that a failed or cancelled run never leaves an
        ' earlier sort for Run3_Compile to use.
        m_SortDataTable = Nothing
        Msg = ""

        Try
            '設定テーブル読み込み
            Call F_LoadTable()
            'タブ２には省略箇所を補う指定はない
            g_B2iPARAData.Para_Op_Whole.Supple_Auto = False

            '索引情報ファイル読み込み
            If F_ReadIndexInfo(Para.P2_inFileNameText, g_indexAllData, Msg) = False Then
                ' Msg is passed as both the error text and the out parameter, so the reader's own
                ' message is kept and logged with the ▲ mark.
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            ' LogNo is ByRef and is raised before each log line. The caller's counter therefore
            ' keeps counting across Run2_Compile, Run3_Compile and any error entries.
            LogNo = LogNo + 1
            Call F_WriteLogFile(LogFile, LogProcName, LogNo, "○索引情報ファイル「" & Para.P2_inFileNameText & "」を読み込みました。（" & g_indexAllData.Count & "件）")
            Prog.PROGRESSset()
            ' A cancel returns False without calling F_IndexDataError, so nothing is logged and
            ' LogNo is not raised.
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                Return False
            End If

            '索引情報一覧の作成
            IndexDataTable = New DataTable(g_DataTableName)
            ' The columns must exist before the loop below, because every row value is set by
            ' column name.
            If F_SetTableFieldName(IndexDataTable, 0, Msg) = False Then
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            For Each OneIndex As IndexPara In g_indexAllData
                IndexRow = IndexDataTable.NewRow
                IndexRow("索引ID") = OneIndex.SakuinID
                IndexRow("よみ") = OneIndex.Yomi
                IndexRow("キー") = OneIndex.Key
                IndexRow("印刷") = OneIndex.Print
                IndexRow("関係") = OneIndex.Kankei
                'P2_NumbleUseCheck（ノンブルを出力しない）のときは全ての行をノンブル不使用にする
                IndexRow("ノンブル不使用") = (LCase(OneIndex.NumbleUse) = "y") Or Para.P2_NumbleUseCheck
                IndexRow("分類") = OneIndex.Bunrui
                IndexRow("id") = OneIndex.id
                IndexRow("索引対象") = OneIndex.SakuinTaisho
                IndexRow("ノンブル1") = OneIndex.NumbleNo
                IndexRow("ノンブル2") = ""
                IndexRow("段番号") = OneIndex.DanNo
                ' The delete and main flags use the same case-insensitive "y" test as the
                ' no-numble flag.
                IndexRow("索引削除") = (LCase(OneIndex.SakuinDelete) = "y")
                IndexRow("メイン") = (LCase(OneIndex.MainFlg) = "y")
                IndexDataTable.Rows.Add(IndexRow)
            Next
            Prog.PROGRESSset()

            '並べ替え
            If F_RunSortDataTable(IndexDataTable, Para.P2_SortKeyComb, SortDataTable, Msg) = False Then
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            '索引削除の行は索引データに出さない
            If F_DelRowSakuinDelete(SortDataTable) = False Then
                Return F_IndexDataError("索引削除の行を除く処理でエラーが発生しました。", Msg, LogFile, LogNo)
            End If
            LogNo = LogNo + 1
            Call F_WriteLogFile(LogFile, LogProcName, LogNo, "○「" & Para.P2_SortKeyComb & "」で並べ替えました。")
            Prog.PROGRESSset()
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                Return False
            End If

        Catch ex As Exception
            ' The exception text is dropped and Msg gets a fixed message. m_SortDataTable stays
            ' Nothing because the assignment below is skipped.
            Return F_IndexDataError("索引情報の並べ替えでエラーが発生しました。", Msg, LogFile, LogNo)
        End Try

        m_SortDataTable = SortDataTable
        Return True

    End Function

    '**********************************************************************************
    '   機能      : 2CallFromFile.txt ==> 3CallFromFile.txt 相当処理
    '               並べ替えた索引情報に同上・同一項目のまとめ・ノンブル加工をして、
    '               索引データ（P2_outFileNameText）を書き出す
    '   返り値    : 成功=true,失敗=false（Msg に内容）
    '**********************************************************************************
    Public Function Run3_Compile(ByRef Para As IndexDialogPara, ByRef Msg As String, ByVal Prog As frmProgress, ByVal LogFile As String, ByVal TempPath As String, ByRef LogNo As Integer) As Boolean

        Dim WorkDataTable As DataTable
        Dim NumbleKakoDataTable As DataTable
        Dim SameColList As New List(Of String)
        Dim AddStringList As New List(Of String)
        Dim NumbleCharaKIND As New List(Of String)
        Dim AddString() As String
        Dim FileMax As Long = 0

        Msg = ""
        ' Run3_Compile needs a successful Run2_Compile before it. Because the Finally block clears
        ' m_SortDataTable, each sort result can feed only one Run3_Compile call.
        If m_SortDataTable Is Nothing Then
            Return F_IndexDataError("並べ替えた索引情報がありません。", Msg, LogFile, LogNo)
        End If

        Try
            ' WorkDataTable is replaced by the ditto table when that option is on. The SUP_id_File
            ' loop further down reads whichever table is current at that point.
            WorkDataTable = m_SortDataTable

            '同一項目（索引ID：索引ID・頭文字・印刷・関係、分類：分類・よみ・印刷・索引対象）
            g_B2iPARAData.Para_Op_OutCommand.Same_SakuinID = (Para.P2_BunruiComb <> "分類")
            g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui = (Para.P2_BunruiComb = "分類")
            g_B2iPARAData.Para_Op_OutCommand.Same_Nini = False

            '同上
            If Para.P2_SameCheck = True Then
                Dim SameDataTable As New DataTable
                If F_SetTableFieldName(SameDataTable, 0, Msg) = False Then
                    Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
                End If
                If F_DittoPrint(WorkDataTable, SameDataTable, Para.P2_SameRangeStartText, Para.P2_SameRangeEndText, Para.P2_SameMarkText, Msg) = False Then
                    Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
                End If
                WorkDataTable = SameDataTable
            End If
            Prog.PROGRESSset()
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                Return False
            End If

            '同一項目のノンブルをまとめる
            If F_SetSameColList(SameColList, 1) = False Then
                Return F_IndexDataError("同一項目まとめの条件取得時にエラーが発生しました。", Msg, LogFile, LogNo)
            End If
            NumbleKakoDataTable = New DataTable
            If F_SetTableFieldName(NumbleKakoDataTable, 0, Msg) = False Then
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            If F_NumbleKako_Matome(WorkDataTable, NumbleKakoDataTable, SameColList) = False Then
                Return F_IndexDataError("ノンブルの同一項目まとめ処理時にエラーが発生しました。", Msg, LogFile, LogNo)
            End If
            'ノンブル不使用の行のノンブルを除く
            If F_NumbleKako_NumbleUse2(NumbleKakoDataTable, 1) = False Then
                Return F_IndexDataError("ノンブル不使用のノンブル削除処理でエラーが発生しました。", Msg, LogFile, LogNo)
            End If
            Prog.PROGRESSset()
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                Return False
            End If

            'ファイルごとの付加文字列（%N→@ノンブル1、%D→@段。足りないファイルは最後の文字列）
            For Each WorkRow As DataRow In WorkDataTable.Rows
                ' FileMax becomes the highest SUP_id_File found, and null values are skipped. For
                ' example, values 1, 3 and 2 give FileMax = 3, so three add-strings are built. If
                ' every value is null, FileMax stays 0 and both lists remain empty.
                If Not IsDBNull(WorkRow("SUP_id_File")) AndAlso WorkRow("SUP_id_File") > FileMax Then
                    FileMax = WorkRow("SUP_id_File")
                End If
            Next
            ' The default is a single empty string, so when P2_NumAddCheck is off every file gets
            ' "".
            AddString = New String() {""}
            If Para.P2_NumAddCheck = True Then
                AddString = Split(Para.P2_NumText, Para.P2_SPLITText)
            End If
            ' Files beyond the split pieces reuse the last piece through Math.Min. For example,
            ' P2_NumText "p.%N;%D段" split on ";" with FileMax = 3 gives "p.@ノンブル1", "@段段" and then
            ' "@段段" again.
            For i As Long = 0 To FileMax - 1
                AddStringList.Add(Replace(Replace(AddString(Math.Min(i, UBound(AddString))), "%N", "@ノンブル1"), "%D", "@段"))
                ' One default character kind is added per file, which keeps NumbleCharaKIND the
                ' same length as AddStringList.
                NumbleCharaKIND.Add(T_PARAIni_MAIN_OUTCOMMAND.Def_Numble_CharaKIND)
            Next

            '同じノンブルをまとめ、連続するノンブルを範囲にする
            If F_NumbleKako_MatomeRenban(NumbleKakoDataTable, Para.P2_NumAddCheck, AddStringList, NumbleCharaKIND, Para.P2_DarcyCheck, Msg) = False Then
                ' F_NumbleKako_MatomeRenban may fill Msg itself. The fixed text is used only when
                ' it left Msg empty.
                If Msg = "" Then Msg = "ノンブルのまとめ処理でエラーが発生しました。"
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            '出力データ生成（区切り文字・連続の文字・付加文字列。P2_DarcyAddCheck のときは
            '同じファイルの続くノンブルに付加文字列の文字を付けない）
            If F_NumbleKako_MakeOutFieldDataTable2(NumbleKakoDataTable, Para.P2_DarcyCheck, Para.P2_KugiriText, Para.P2_DarcyText, "", "", False, Para.P2_NumAddCheck, AddStringList, NumbleCharaKIND, Para.P2_DarcyAddCheck, False, True, True) = False Then
                Return F_IndexDataError("ノンブル加工のデータ生成時にエラーが発生しました。", Msg, LogFile, LogNo)
            End If
            Prog.PROGRESSset()
            If g_gblnCancelFlag = True Then
                Msg = "処理が中断されました。"
                Return False
            End If

            '索引データ出力
            If F_AddTagCommand2(NumbleKakoDataTable, Para.P2_outFileNameText, Msg) = False Then
                Return F_IndexDataError(Msg, Msg, LogFile, LogNo)
            End If
            LogNo = LogNo + 1
            ' The count is the number of rows after same-item merging, so it counts output items,
            ' not input lines.
            Call F_WriteLogFile(LogFile, LogProcName, LogNo, "○索引データ「" & Para.P2_outFileNameText & "」を出力しました。（" & NumbleKakoDataTable.Rows.Count & "項目）")
            Prog.PROGRESSset()

        Catch ex As Exception
            Return F_IndexDataError("索引データの作成でエラーが発生しました。", Msg, LogFile, LogNo)
        Finally
            ' This runs on every exit, including success, errors and cancel returns. As a result,
            ' the sort result is always discarded.
            m_SortDataTable = Nothing
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Run2_Compile / Run3_Compile のエラー内容を Msg に入れ、ログに書いて False を返す
    ''' </summary>
    Private Function F_IndexDataError(ByVal ErrText As String, ByRef Msg As String, ByVal LogFile As String, ByRef LogNo As Integer) As Boolean
        ' Msg is set before logging, so the caller's message and the log entry match.
        Msg = ErrText
        LogNo = LogNo + 1
        Call F_WriteLogFile(LogFile, LogProcName, LogNo, "▲" & Msg)
        Return False
    End Function

    ''' <summary>
    ''' 索引情報ファイル（g_IndexInfoTitleV322 の13項目、タブ区切り）を読む。
    ''' 空行と g_TitleLine で始まる行は飛ばす（F_CheckSakuinFile と同じ）。
    ''' </summary>
    ''' <param name="FileName">[in]索引情報ファイル</param>
    ''' <param name="IndexList">[out]1行1件の索引情報</param>
    ''' <param name="Msg">[out]エラー内容</param>
    Public Function F_ReadIndexInfo(ByVal FileName As String, ByRef IndexList As List(Of IndexPara), ByRef Msg As String) As Boolean

        Dim sr As System.IO.StreamReader
        Dim LineData As String
        Dim Fields() As String
        Dim OneIndex As IndexPara

        ' The out list is replaced before the file is opened. When the file cannot be opened, the
        ' caller gets an empty list.
        IndexList = New List(Of IndexPara)
        Try
            ' The file is read with the system's default ANSI code page, not as UTF-16.
            sr = New System.IO.StreamReader(FileName, System.Text.Encoding.Default)
        Catch ex As Exception
            Msg = "索引情報ファイル「" & FileName & "」が読み込めません。"
            Return False
        End Try
        Try
            LineData = sr.ReadLine()
            Do While LineData IsNot Nothing
                ' Skips blank lines, and any line whose first 10 characters match g_TitleLine's
                ' without regard to case, so header lines anywhere in the file are ignored.
                If LineData <> "" And LCase(Left(LineData, 10)) <> LCase(Left(g_TitleLine, 10)) Then
                    Fields = Split(LineData, vbTab)
                    ' Short lines are padded with tabs up to 13 fields. For example, a line of 10
                    ' fields (UBound 9) gets 3 tabs, which leaves fields 10 to 12 as "". Fields
                    ' past the 13th are ignored.
                    If UBound(Fields) < 12 Then
                        Fields = Split(LineData & StrDup(12 - UBound(Fields), vbTab), vbTab)
                    End If
                    ' Resetting every field here means no value from the previous line can carry
                    ' into this entry.
                    OneIndex = Nothing
                    OneIndex.SakuinID = Fields(0)
                    OneIndex.Yomi = Fields(1)
                    OneIndex.Key = Fields(2)
                    OneIndex.Print = Fields(3)
                    OneIndex.Kankei = Fields(4)
                    OneIndex.NumbleUse = Fields(5)
                    OneIndex.Bunrui = Fields(6)
                    OneIndex.id = Fields(7)
                    OneIndex.SakuinTaisho = Fields(8)
                    OneIndex.NumbleNo = Fields(9)
                    OneIndex.DanNo = Fields(10)
                    OneIndex.SakuinDelete = Fields(11)
                    OneIndex.MainFlg = Fields(12)
                    IndexList.Add(OneIndex)
                End If
                LineData = sr.ReadLine()
            Loop
        Catch ex As Exception
            Msg = "索引情報ファイル「" & FileName & "」が読み込めません。"
            Return False
        Finally
            sr.Close()
        End Try

        Return True

    End Function

    '**********************************************************************************
    '   機能      : 同一項目把握用ノンブルカラムの設定
    '               Mode 1：付加指令の同一項目（Para_Op_OutCommand）の項目名
    '   返り値    : 項目が設定できた=true
    '**********************************************************************************
    Public Function F_SetSameColList(ByRef SameColList As List(Of String), ByVal Mode As Integer) As Boolean

        ' The list is cleared first, so an unsupported Mode returns False with an empty list.
        SameColList.Clear()
        If Mode <> 1 Then
            Return False
        End If

        With g_B2iPARAData.Para_Op_OutCommand
            ' If both flags are set, Same_SakuinID wins. The user-defined list is used only when
            ' neither of the other flags is set.
            If .Same_SakuinID = True Then
                SameColList.Add("索引ID")
                SameColList.Add("よみの頭文字")
                SameColList.Add("印刷")
                SameColList.Add("関係")
            ElseIf .Same_Bunrui = True Then
                SameColList.Add("分類")
                SameColList.Add("よみ")
                SameColList.Add("印刷")
                SameColList.Add("索引対象")
            ElseIf .Same_Nini = True AndAlso .Same_NiniList IsNot Nothing Then
                SameColList.AddRange(.Same_NiniList)
            End If
        End With

        Return (SameColList.Count > 0)

    End Function

    '**********************************************************************************
    '   機能      : 索引情報ファイルから、索引情報一覧の形式（g_IndexInfoTitle の14項目、
    '               真偽は True/False、UTF-16）の一時ファイルを作る
    '   引数      : TitleMode = True のときは先頭に g_TitleLine を書く
    '   返り値    : 成功=true,失敗=false（ErrMessage に内容）
    '**********************************************************************************
    Public Function F_MakeTempInfoFile(ByVal InFileName As String, ByVal OutFileName As String, ByRef ErrMessage As String, ByVal TitleMode As Boolean) As Boolean

        Dim IndexList As List(Of IndexPara) = Nothing

        ' Uses the same reader, so the skip and padding rules are identical to those in
        ' Run2_Compile.
        If F_ReadIndexInfo(InFileName, IndexList, ErrMessage) = False Then
            Return False
        End If

        Try
            ' Encoding.Unicode writes UTF-16 with a byte-order mark.
            Dim sw As New System.IO.StreamWriter(OutFileName, False, System.Text.Encoding.Unicode)
            Try
                If TitleMode = True Then
                    sw.WriteLine(g_TitleLine)
                End If
                For Each OneIndex As IndexPara In IndexList
                    ' Each flag is written as "True" or "False" after the same "y" test. An empty
                    ' column is placed between NumbleNo and DanNo, giving 14 columns from the 13
                    ' input fields.
                    sw.WriteLine(OneIndex.SakuinID & vbTab & OneIndex.Yomi & vbTab & OneIndex.Key & vbTab & OneIndex.Print & vbTab & _
                                 OneIndex.Kankei & vbTab & CStr(LCase(OneIndex.NumbleUse) = "y") & vbTab & OneIndex.Bunrui & vbTab & _
                                 OneIndex.id & vbTab & OneIndex.SakuinTaisho & vbTab & OneIndex.NumbleNo & vbTab & "" & vbTab & _
                                 OneIndex.DanNo & vbTab & CStr(LCase(OneIndex.SakuinDelete) = "y") & vbTab & CStr(LCase(OneIndex.MainFlg) = "y"))
                Next
            Finally
                sw.Close()
            End Try
        Catch ex As Exception
            ErrMessage = "一時ファイル「" & OutFileName & "」が作成できませんでした。"
            Return False
        End Try

        Return True

    End Function

    '**********************************************************************************
    '   機能      : Excelで読み込めない文字修正
    '               索引情報ファイルを Unicode に変換して g_IMFileName に書き、
    '               見出し行（g_IndexInfoTitleV322）を付けたタブ区切りの Unicode テキストを
    '               g_ExcelFile に書く（Excel がそのまま開ける形式）
    '   返り値    : 成功=true,失敗=false
    '**********************************************************************************
    Public Function F_ImportFileEdit(ByVal FileName As String) As Boolean

        Dim ErrMessage As String = ""
        Dim LineData As String

        ' Both global paths must be set; otherwise nothing is written.
        If g_IMFileName = "" Or g_ExcelFile = "" Then
            Return False
        End If

        Try
            If F_MakeFolder(F_GetFolderPath(g_IMFileName)) = False Then Return False
            If F_MakeFolder(F_GetFolderPath(g_ExcelFile)) = False Then Return False

            '外字などを Unicode に変換（変換できないときはそのまま写す）
            Dim IMEncoding As System.Text.Encoding = System.Text.Encoding.Unicode
            ' If conversion fails, the file is copied unchanged and the reader switches to the
            ' default code page to match the copied bytes. ErrMessage from the conversion is
            ' dropped.
            If F_CodeConvert(FileName, g_IMFileName, 1, True, ErrMessage) = False Then
                If F_CopyFile(FileName, g_IMFileName, True) = False Then
                    Return False
                End If
                IMEncoding = System.Text.Encoding.Default
            End If

            Dim sr As New System.IO.StreamReader(g_IMFileName, IMEncoding)
            Dim sw As System.IO.StreamWriter
            Try
                sw = New System.IO.StreamWriter(g_ExcelFile, False, System.Text.Encoding.Unicode)
                Try
                    ' The header is written once, and title lines in the input are dropped by the
                    ' same test F_ReadIndexInfo uses. The output therefore has exactly one header
                    ' row.
                    sw.WriteLine(Join(g_IndexInfoTitleV322, vbTab))
                    LineData = sr.ReadLine()
                    Do While LineData IsNot Nothing
                        If LineData <> "" And LCase(Left(LineData, 10)) <> LCase(Left(g_TitleLine, 10)) Then
                            ' Lines are copied as they are, without the field padding
                            ' F_ReadIndexInfo applies.
                            sw.WriteLine(LineData)
                        End If
                        LineData = sr.ReadLine()
                    Loop
                Finally
                    sw.Close()
                End Try
            Finally
                sr.Close()
            End Try
        Catch ex As Exception
            ' Any failure, including a folder or file error, returns False with no message.
            Return False
        End Try

        Return True

    End Function

End Module
