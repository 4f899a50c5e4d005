Imports B2index.mdlSORT
Module mdlSplitTab
    '①区切りで分割

    Public Function F_ErrCheckOUTTAB(ByVal MainOutTabLocalData As T_MAIN_OUTTAB, ByRef ErrMessage As String) As Boolean
        '*********************************************************************************
        '　機能：出力データの正しさチェック
        '　引数：MainOutTabLocalData : チェック対象の出力データ
        '　　　　ErrMessage   : メッセージ
        '　戻値：False=エラー、True=正常
        '*********************************************************************************
        F_ErrCheckOUTTAB = False

        '①索引情報ファイル
        If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count = 0 Then
            ' The row count comes from the global edit table, while the later checks use the
            ' settings passed in. The export itself reads g_B2iPARAData.Para_Main_OutTab, so these
            ' checks cover it only when the same settings are stored there.
            ErrMessage = "データ編集の索引情報一覧にデータがないため、実行できません。"
            Exit Function
        End If

        '②出力ファイル
        If MainOutTabLocalData.OutFile = "" Then
            ' The checks run in this fixed order and stop at the first failure, so ErrMessage
            ' describes only one missing setting even when several are absent.
            ErrMessage = "タブ区切り索引ファイルが設定されていないため、実行できません。" & vbCrLf & "入力ファイルが指定されているか確認してください。"
            Exit Function
        End If

        '③出力フォルダ
        If g_B2iPARAData.Para_OutFolder.SagyoFolder = "" Then
            ' The output folder is read from the global g_B2iPARAData.Para_OutFolder rather than
            ' from MainOutTabLocalData, so the settings passed in do not affect this check.
            ErrMessage = "出力フォルダが指定されていないため、実行できません。" & vbCrLf & "入力ファイルが指定されているか確認してください。"
            Exit Function
        End If

        '④ソート順
        If MainOutTabLocalData.SORTName = "" Then
            ' An empty SORTName is rejected here because F_DoOutTabFile passes
            ' g_B2iPARAData.Para_Main_OutTab.SORTName straight to F_RunSortDataTable without
            ' checking it.
            ErrMessage = "ソート順が指定されていないため、実行できません。"
            ' The extra hint is added only when SortSame is set.
            If MainOutTabLocalData.SortSame = True Then
                ErrMessage = ErrMessage & vbCrLf & "データ編集画面でソート順が指定されているか確認してください。"
            End If
            Exit Function
        End If

        '⑤抽出項目
        If MainOutTabLocalData.UseIndexList.Count = 0 Then
            ' With an empty UseIndexList, F_DoOutTabFile would have no title names and no Out_
            ' columns, so every line it writes would be empty apart from its CRLF.
            ErrMessage = "索引の抽出内容が指定されていないため、実行できません。"
            Exit Function
        End If


        ' The separator is required only with KakoUse, and the dash only with both KakoUse and
        ' RenbanUse.
        If MainOutTabLocalData.KakoUse = True Then
            If MainOutTabLocalData.KakoUse_Kugiri = "" Then
                ErrMessage = "ノンブル間の区切り文字が指定されていないため、実行できません。"
                Exit Function
            End If
            If MainOutTabLocalData.RenbanUse = True Then
                If MainOutTabLocalData.RenbanUse_Dash = "" Then
                    ErrMessage = "連続するノンブルの処理の使用する文字が指定されていないため、実行できません。"
                    Exit Function
                End If
            End If

        End If

        ' Reached only when every check passed. ErrMessage is left untouched on success, and every
        ' earlier exit returns the False set at the start.
        F_ErrCheckOUTTAB = True
    End Function


    '***********************************************************************
    '「該当行を分割して作成」処理
    '***********************************************************************
    Public Function F_DoOutTabFile(ByRef ErrMessage As String, Optional ByVal LogFileName As String = "", Optional ByVal ErrCheckMode As Boolean = True) As Boolean
        '********************************************************************************
        '　機能：分割してタブ区切りプレーンテキストファイル出力を行う
        '　引数：ErrMessage : メッセージ、LogFileName : ログファイル名、ErrCheckMode : エラーチェック実行有無
        '　戻値：成否（True,False）
        '********************************************************************************
        Dim I As Integer
        ' Export order: optional relation check, sort, optional page merge and formatting, field
        ' clean-up, then write. Any step returning False ends the run with False. Settings are
        ' read from g_B2iPARAData.Para_Main_OutTab and are not validated here; F_ErrCheckOUTTAB is
        ' called separately. StartTime is handed to every F_WriteLog2 call.
        Dim StartTime As Long = DateTime.Now.Ticks
        Dim LogMessage As String
        ' KakoOutFieldList holds the plain names from UseIndexList. It serves as the title row and
        ' as the OutNameField list given to F_KakoOutFieldDataTable2.
        Dim KakoOutFieldList As New List(Of String)
        ' KakoOutFieldNameList holds the same names with an "Out_" prefix. These are the table
        ' columns F_WriteFileDataTable reads from each row.
        Dim KakoOutFieldNameList As New List(Of String)
        ' MainNumbleFieldList receives at most one name, and it is handed to both the renban step
        ' and the output-building step.
        Dim MainNumbleFieldList As New List(Of String)
        ' SortDataTable is filled by F_RunSortDataTable. Every later step in this function works
        ' on it, and it is the table finally written.
        Dim SortDataTable As DataTable
        ' NumbleKakoDataTable is used only while KakoUse is on. It is filled from SortDataTable
        ' and copied back into SortDataTable afterwards.
        Dim NumbleKakoDataTable As DataTable
        Dim SameColList As List(Of String)

        ' LogMessage is the prefix shared by every log line of this run. Each step appends its own
        ' bracketed name and a start or end marker.
        LogMessage = "タブ区切り索引作成"
        ' All work runs inside this Try. Any unexpected exception from any step becomes a False
        ' result, with the exception text appended to ErrMessage.
        Try

            ' Opened with 12 steps. The Finally block closes it on every path, including each Exit
            ' Function.
            g_frmProgressBar.F_PROGRESSopen("タブ区切り索引ファイル作成中", 12)

            'ＰＲＯＣ５０：表示処理
            g_frmProgressBar.PROGRESSset()
            '①出力データの定義

            '出力項目
            If g_B2iPARAData.Para_Main_OutTab.UseIndexList.Count > 0 Then
                ' Two parallel lists: plain names for the title row and "Out_" names for the data
                ' columns read from the table.
                For I = 0 To g_B2iPARAData.Para_Main_OutTab.UseIndexList.Count - 1
                    KakoOutFieldList.Add(g_B2iPARAData.Para_Main_OutTab.UseIndexList.Item(I))
                    KakoOutFieldNameList.Add("Out_" & g_B2iPARAData.Para_Main_OutTab.UseIndexList.Item(I))

                    '巻数作成用（Out_で作成したものをメイン採用項目で取得する為、まずはMain採用項目を作る）
                    If MainNumbleFieldList.Count = 0 And (g_B2iPARAData.Para_Main_OutTab.UseIndexList.Item(I) = "ノンブル1" Or g_B2iPARAData.Para_Main_OutTab.UseIndexList.Item(I) = "ノンブル2") Then
                        ' The Count = 0 test keeps only the first match. Example: UseIndexList
                        ' {よみ, ノンブル2, ノンブル1} gives {ノンブル2}. When neither name is present, the list
                        ' stays empty.
                        MainNumbleFieldList.Add(g_B2iPARAData.Para_Main_OutTab.UseIndexList.Item(I))
                    End If
                Next
            End If

            'エラーチェックモードの場合
            If ErrCheckMode = True Then
                '索引情報１データのエラーチェック
                F_WriteLog2(LogMessage & "：［エラーチェック］開始", LogFileName, StartTime, False)
                ' F_CheckKankei checks the global index table before any work table exists. If it
                ' fails, its own ErrMessage text is replaced by the fixed message below.
                If F_CheckKankei(g_B2iPARAData.Para_Main_Edit.IndexDataTable, ErrMessage) = False Then
                    'エラーの時，異常終了
                    ErrMessage = "索引情報一覧の関係の値が正しくありません。"
                    Exit Function
                End If
                ' End-of-step log lines are written only on success, so a failing step leaves its
                ' start line in the log without a matching end line.
                F_WriteLog2(LogMessage & "：［エラーチェック］終了", LogFileName, StartTime, True)
            End If

            '作業用テーブル作成
            SortDataTable = New DataTable

            '②並び変え
            F_WriteLog2(LogMessage & "：［ソート処理］開始", LogFileName, StartTime, False)
            ' F_RunSortDataTable reads the global index table and fills the new SortDataTable, and
            ' no later step here reads the global table again. If the sort fails, its ErrMessage
            ' is passed up unchanged.
            If F_RunSortDataTable(g_B2iPARAData.Para_Main_Edit.IndexDataTable, g_B2iPARAData.Para_Main_OutTab.SORTName, SortDataTable, ErrMessage, False, False) = False Then
                Exit Function
            End If
            F_WriteLog2(LogMessage & "：［ソート処理］終了", LogFileName, StartTime, True)
            g_frmProgressBar.PROGRESSset()

            '同一項目をまとめる
            If g_B2iPARAData.Para_Main_OutTab.KakoUse = True Then

                F_WriteLog2(LogMessage & "：［同一項目のノンブルまとめ］開始", LogFileName, StartTime, False)
                ' The page-merging steps run only with KakoUse, in a fixed order: merge,
                ' number-use, renban, build the Out_ fields, copy back.
                SameColList = New List(Of String)

                '"ノンブルまとめ＞同一項目把握用ノンブルカラム"をセットする
                If F_SetSameColList(SameColList, 1) = False Then
                    ' F_SetSameColList is called with mode 1 to fill SameColList, which
                    ' F_NumbleKako_Matome then receives below.
                    ErrMessage = "同上項目まとめの条件取得時にエラーが発生しました。"
                    Exit Function
                End If

                '作業用テーブル作成
                NumbleKakoDataTable = New DataTable
                ' The column layout of the new NumbleKakoDataTable is set before it receives any
                ' rows. On failure, F_SetTableFieldName's own ErrMessage is overwritten by the
                ' fixed text.
                If F_SetTableFieldName(NumbleKakoDataTable, 0, ErrMessage) = False Then
                    ErrMessage = "ノンブル加工テーブルの設定時にエラーが発生しました。"
                    Exit Function
                End If


                '連続する同一項目のノンブルをまとめる処理
                If F_NumbleKako_Matome(SortDataTable, NumbleKakoDataTable, SameColList) = False Then
                    ErrMessage = "ノンブルの同一項目まとめ処理時にエラーが発生しました。"
                    Exit Function
                End If

                F_WriteLog2(LogMessage & "：［同一項目のノンブルまとめ］終了", LogFileName, StartTime, True)

                'ノンブル不使用処理
                F_WriteLog2(LogMessage & "：［ノンブル加工］開始", LogFileName, StartTime, False)
                Dim SetNom As Integer = 1
                ' SetNom is a local set to 1 just before the call, so F_NumbleKako_NumbleUse2
                ' always receives 1 on this path.
                If F_NumbleKako_NumbleUse2(NumbleKakoDataTable, SetNom) = False Then
                    ErrMessage = "ノンブル不使用のノンブル削除処でエラーが発生しました。"
                    Exit Function
                End If
                'ノンブルまとめ処理

                '－－２．連番処理－－
                Dim AddStringList As New List(Of String)
                ' AddStringList holds exactly one entry, an empty string. The same list object is
                ' passed to both F_NumbleKako_MatomeRenban and
                ' F_NumbleKako_MakeOutFieldDataTable2.
                AddStringList.Add("")
                ' RenbanUse comes straight from the settings. When F_NumbleKako_MatomeRenban
                ' fails, its ErrMessage is passed up unchanged.
                If F_NumbleKako_MatomeRenban(NumbleKakoDataTable, False, MainNumbleFieldList, AddStringList, g_B2iPARAData.Para_Main_OutTab.RenbanUse, ErrMessage, True) = False Then
                    Exit Function
                End If

                '－－３．出力データ生成
                If F_NumbleKako_MakeOutFieldDataTable2(NumbleKakoDataTable, g_B2iPARAData.Para_Main_OutTab.RenbanUse, g_B2iPARAData.Para_Main_OutTab.KakoUse_Kugiri, g_B2iPARAData.Para_Main_OutTab.RenbanUse_Dash, "", "", False, False, MainNumbleFieldList, AddStringList, False, True, True, True) = False Then
                    ' The separator and dash passed to this step are the two values
                    ' F_ErrCheckOUTTAB requires when KakoUse and RenbanUse are on.
                    ErrMessage = "メインノンブル、ノンブル加工のデータ生成時にエラーが発生しました。"
                    Exit Function
                End If
                'メインテーブル（ＳｏｒｔＤ．Ｔ．）に移送する
                If F_CopyAllDataTable(NumbleKakoDataTable, SortDataTable, 2) = False Then
                    ' If this copy fails, the clean-up and write steps never run, because they
                    ' read only SortDataTable and not NumbleKakoDataTable.
                    ErrMessage = "出力データのコピー時にエラーが発生しました。"
                    Exit Function
                End If
                F_WriteLog2(LogMessage & "：［ノンブル加工］終了", LogFileName, StartTime, True)
            End If
            ' Without KakoUse the block above is skipped, and SortDataTable still holds the rows
            ' exactly as F_RunSortDataTable left them.
            g_frmProgressBar.PROGRESSset()

            '③出力項目のみ抽出
            F_WriteLog2(LogMessage & "：［出力データ作成］開始", LogFileName, StartTime, False)
            ' MatomeFlg is False here, so parts are not collapsed and only tabs are replaced.
            ' F_ErrCheckOUTTAB requires KakoUse_Kugiri only when KakoUse is on, so it may be ""
            ' here, and the parts of a multi-part value then run together.
            If F_KakoOutFieldDataTable2(SortDataTable, g_B2iPARAData.Para_Main_OutTab.KakoUse_Kugiri, True, KakoOutFieldList, False, True) = False Then
                ' F_KakoOutFieldDataTable2 returns False only from its Catch, so this fixed text
                ' is the only detail the caller gets.
                ErrMessage = "出力データ生成時にエラーが発生しました。"
                Exit Function
            End If
            F_WriteLog2(LogMessage & "：［出力データ作成］終了", LogFileName, StartTime, True)

            'ＰＲＯＣ８０：表示処理
            g_frmProgressBar.PROGRESSset()

            '④出力
            F_WriteLog2(LogMessage & "：［出力ファイル作成］開始", LogFileName, StartTime, False)
            ' Titles come from the plain names and data from the "Out_" columns, in matching
            ' order.
            If F_WriteFileDataTable(SortDataTable, g_B2iPARAData.Para_Main_OutTab.OutFile, g_B2iPARAData.Para_Main_OutTab.AddTitle, KakoOutFieldList, KakoOutFieldNameList, ErrMessage) = False Then
                ' F_WriteFileDataTable sets its own ErrMessage on every failure path, so nothing
                ' is added here.
                Exit Function
            End If
            F_WriteLog2(LogMessage & "：［出力ファイル作成］終了", LogFileName, StartTime, True)
            'ＰＲＯＣ８０：表示処理
            g_frmProgressBar.PROGRESSset()
            ' True is set only after the file has been written. Every earlier exit leaves the
            ' function's default value of False.
            F_DoOutTabFile = True
        Catch ex As Exception
            ' The exception text is appended after a line break so the user sees both the general
            ' and the specific message.
            ErrMessage = "タブ区切り索引ファイル作成時にエラーが発生しました。" & vbCrLf & ex.Message
            F_DoOutTabFile = False
            Exit Function
        Finally
            g_frmProgressBar.F_PROGRESSClose()
        End Try

    End Function


    ''' <summary>
    ''' For every row, sorts the tab-separated values of Matome_NumbleNo1, Matome_NumbleNo2 and,
    ''' with DanMode, Matome_DanNo in ascending numeric order, drops repeats and writes them back
    ''' tab-separated. Example: "12" &amp; vbTab &amp; "3" &amp; vbTab &amp; "12" becomes "3" &amp;
    ''' vbTab &amp; "12". Each part is stored as Int64, so it must be a whole number. An empty or
    ''' non-numeric part throws, and the function returns False with earlier rows already rewritten.
    ''' Leading zeros are lost: "03" comes back as "3".
    ''' </summary>
    Public Function F_NumbleKako_MatomeOneKobetsu(ByRef MatomeDataTable As DataTable, ByVal DanMode As Boolean) As Boolean
        ' One work table is reused for every column of every row. Its single Int64 column makes
        ' the sort numeric, so "3" comes before "12" rather than after it.
        Dim dtSortWork As New DataTable   ':ソート作業用（添字なしの分割した文字をまとめる場所）
        Dim I As Long
        Dim LineCount As Integer
        Dim strNumble() As String
        Dim Dw As DataRow
        Dim dwWork As DataRow
        ' There are two passes by default, one for each page column.
        Dim SortLoopMax As Integer = 2
        Dim SortLoop As Integer
        ' SORTListData describes one ascending key on ST_Data. It is built once and reused for
        ' every F_SelectSortDataTable call.
        Dim SORTListData As New T_SORTList   ':ソートデータ指定用処理（分割した項目ソート用）

        '分割データ用作業テーブルフィールド名設定
        dtSortWork.Columns.Add("ST_Data", GetType(System.Int64))

        '分割データ用作業テーブルソート順種類指定
        SORTListData.SORTName = "ノンブルソート"
        SORTListData.SORTKeyList = New List(Of T_SORTKeyItem)
        Dim SORTKeyItem As New T_SORTKeyItem
        SORTKeyItem.TableList = New List(Of String)
        SORTKeyItem.No = 1
        SORTKeyItem.SortKey = "ST_Data ASC"
        SORTListData.SORTKeyList.Add(SORTKeyItem)

        ' The third pass, over Matome_DanNo, runs only with DanMode.
        If DanMode = True Then
            SortLoopMax = SortLoopMax + 1
        End If

        Try

            'メインデータテーブルを１行ずつ処理
            For Each Dw In MatomeDataTable.Rows

                ' Each pass reads, sorts and rewrites one column of the current row before the
                ' next pass starts, so values from different columns never mix.
                For SortLoop = 1 To SortLoopMax

                    ' Cleared on every pass, so values never carry over between columns or rows.
                    dtSortWork.Rows.Clear()

                    '分割データの各要素を新規行として登録する
                    If SortLoop = 1 Then
                        strNumble = Split(Dw.Item("Matome_NumbleNo1"), vbTab)
                    ElseIf SortLoop = 2 Then
                        strNumble = Split(Dw.Item("Matome_NumbleNo2"), vbTab)
                    Else
                        strNumble = Split(Dw.Item("Matome_DanNo"), vbTab)
                    End If

                    ' Every part becomes its own row, duplicates included. Repeats are removed
                    ' only after sorting.
                    For I = 0 To UBound(strNumble)
                        dwWork = dtSortWork.NewRow
                        dwWork.Item("ST_Data") = strNumble(I)
                        dtSortWork.Rows.Add(dwWork)
                    Next I
                    'ソートしてカウント
                    If F_SelectSortDataTable(SORTListData, dtSortWork) = False Then
                        ' A sort failure ends the whole function, and the rows and columns handled
                        ' before it stay rewritten.
                        F_NumbleKako_MatomeOneKobetsu = False
                        Exit Function
                    End If

                    'ソート後のデータを並び順にセットして行き、まとめていく
                    LineCount = -1
                    For Each dwWork In dtSortWork.Rows
                        LineCount = LineCount + 1
                        ' The first value overwrites the column and later ones are appended. This
                        ' is safe only because the old content was already split into strNumble.
                        If LineCount = 0 Then
                            If SortLoop = 1 Then
                                Dw.Item("Matome_NumbleNo1") = dwWork.Item("ST_Data")
                            ElseIf SortLoop = 2 Then
                                Dw.Item("Matome_NumbleNo2") = dwWork.Item("ST_Data")
                            Else
                                Dw.Item("Matome_DanNo") = dwWork.Item("ST_Data")
                            End If
                        Else
                            '重複した文字が入っていれば無視する
                            If dtSortWork.Rows(LineCount - 1).Item("ST_Data") <> dwWork.Item("ST_Data") Then
                                If SortLoop = 1 Then
                                    ' Appending each new value with a leading tab rebuilds the
                                    ' tab-separated form, so the result can be split again the
                                    ' same way.
                                    Dw.Item("Matome_NumbleNo1") &= vbTab & dwWork.Item("ST_Data")
                                ElseIf SortLoop = 2 Then
                                    Dw.Item("Matome_NumbleNo2") &= vbTab & dwWork.Item("ST_Data")
                                Else
                                    Dw.Item("Matome_DanNo") &= vbTab & dwWork.Item("ST_Data")
                                End If
                            End If
                        End If
                    Next

                Next SortLoop
            Next

            ' True is returned only after every row and every pass has been rewritten.
            F_NumbleKako_MatomeOneKobetsu = True

        Catch ex As Exception
            F_NumbleKako_MatomeOneKobetsu = False
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Writes dtDataTable to OutFileName as tab-separated lines ending in CRLF. OutNameList gives
    ''' the title row and OutDataList the columns read from each row, in the same order.
    ''' F_DoOutTabFile passes the plain names as titles and the "Out_" names as columns. Values are
    ''' written as they stand, so a tab or line break inside a value shifts the columns or rows.
    ''' DBNull cells are set to "" in dtDataTable itself.
    ''' </summary>
    Public Function F_WriteFileDataTable(ByRef dtDataTable As DataTable, ByVal OutFileName As String, ByVal TitleMode As Boolean, ByVal OutNameList As List(Of String), ByVal OutDataList As List(Of String), ByRef ErrMessage As String) As Boolean
        '********************************************************************************
        '　機能：作業テーブルから出力ファイルを出力する
        '　引数：dtDataTable   :前処理処理後のテーブル
        '　　　　ErrMessage   : メッセージ
        '　戻値：成否（True,False）
        '********************************************************************************
        ErrMessage = ""

        Dim Dw As DataRow
        Dim I As Integer
        Dim WriteData As String
        Dim WriteFieldName As String = ""
        Dim WriteFieldData As String = ""
        Dim RecCount As Long = -1
        Dim TmpFile As String = ""
        Dim sw As System.IO.StreamWriter

        'テンポラリファイル取得      '出力ファイル名をシステム一時ファイルに出力する。
        F_GetTempFile(g_DefaultTempPath & "tmpFile_Out.tmp", TmpFile)
        Try
            'ファイルのオープン
            sw = New System.IO.StreamWriter(TmpFile, True, System.Text.Encoding.Unicode)
            ' The inner Try makes sure the writer is closed even when a row fails. Its Catch
            ' returns False before any folder, delete or copy step runs.
            Try
                'タイトル行出力
                If TitleMode = True Then
                    ' Example: OutNameList {よみ, ノンブル1} gives the title line よみ, a tab, ノンブル1, then
                    ' CRLF. A tab goes before every name except the first, so the line never ends
                    ' in a tab.
                    WriteFieldName = ""
                    For I = 0 To OutNameList.Count - 1
                        If I > 0 Then
                            WriteFieldName = WriteFieldName & vbTab
                        End If
                        WriteFieldData = OutNameList.Item(I)
                        WriteFieldName = WriteFieldName & WriteFieldData
                    Next

                    sw.Write(WriteFieldName & vbCrLf)
                End If

                'テーブルのデータを１行づつファイルに書き込む
                For Each Dw In dtDataTable.Rows
                    ' WriteData is rebuilt from empty for each row. Values are joined in
                    ' OutDataList order with one tab between them.
                    WriteData = ""
                    For I = 0 To OutDataList.Count - 1
                        If I > 0 Then
                            WriteData = WriteData & vbTab
                        End If
                        ' Replaced before the String conversion on the next line.
                        If IsDBNull(Dw.Item(OutDataList.Item(I))) Then Dw.Item(OutDataList.Item(I)) = ""
                        ' A name in OutDataList that is not a column of dtDataTable throws here,
                        ' and the inner Catch turns that into False.
                        WriteFieldData = Dw.Item(OutDataList.Item(I))
                        WriteData = WriteData & WriteFieldData
                    Next
                    sw.Write(WriteData & vbCrLf)
                Next
            Catch ex As Exception
                ErrMessage = "出力ファイルが作成できませんでした。"
                Return (False)
            Finally
                ' Closed on every path, so the temporary file is complete and released before it
                ' is converted or copied.
                sw.Close()
            End Try

            '出力ファイルの作成
            If F_MakeFolder(F_GetFolderPath(OutFileName)) = False Then
                ' The folder part of OutFileName is created first, so an output path in a folder
                ' that does not yet exist can still be written.
                ErrMessage = "出力ファイルのフォルダ「" & F_GetFolderPath(OutFileName) & "」が作成できませんでした。"
                Return (False)
            End If

            '出力ファイルがある場合は一旦削除してからコピーする
            If F_DeleteFile(OutFileName, True) = False Then
                ' An existing output file must be deleted before the new one is produced. If
                ' deletion fails, the old file stays and the temporary file is not used.
                ErrMessage = "出力ファイル「" & OutFileName & "」が削除できませんでした。"
                Return (False)
            End If

            ' F_CodeConvert with mode 1 is tried first. Only when it fails is the UTF-16 temporary
            ' file copied as it is, so the output encoding depends on which path succeeded.
            If F_CodeConvert(TmpFile, OutFileName, 1, True, ErrMessage) = False Then
                ' F_CodeConvert's ErrMessage is replaced by the generic text only when the plain
                ' copy also fails.
                If F_CopyFile(TmpFile, OutFileName, True) = False Then
                    ErrMessage = "出力ファイルが作成できませんでした。"
                    Return (False)
                End If
            End If

            F_WriteFileDataTable = True

        Catch ex As Exception
            ' This outer Catch also covers a failure to open the temporary file, because the
            ' StreamWriter is created inside the outer Try.
            ErrMessage = "出力ファイルが作成できませんでした。"
            F_WriteFileDataTable = False
        End Try
    End Function

    ''' <summary>
    ''' Fills each row's Out_ columns, from Matome_ or renban_ columns when SetDataFlg is True and
    ''' from SUP_ columns otherwise. It then formats both page slots through F_MakeOutFieldeOneLine.
    ''' A row with an empty Out_id keeps its text fields but loses all page, column and main data.
    ''' </summary>
    Public Function F_MakeOutFieldDataTable(ByRef KakoDataTable As DataTable, ByVal RenbanUse As Boolean, ByVal NumbleKugiri As String, ByVal RenbanDash As String, ByVal MainStart As String, ByVal MainEnd As String, ByVal MainFlg As Boolean, ByVal AddStringUse As Boolean, ByVal AddStringList As List(Of String), ByVal AddStrBeforeSame As Boolean, ByVal UseNom_NotView As Boolean, Optional ByVal SetDataFlg As Boolean = True, Optional ByVal FieldDataMatome As Boolean = False) As Boolean
        '*********************************************************************************
        '　機能：項目データから出力データを生成する
        '　引数：KakoDataTable : 加工対象のテーブル
        '　戻値：False=エラー、True=正常
        '*********************************************************************************
        Dim KakoDw As DataRow
        ' Main_Ret and Main_Ret2 receive the formatted page text and the main column from
        ' F_MakeOutFieldeOneLine, one slot at a time.
        Dim Main_Ret As String = ""
        Dim Main_Ret2 As String = ""
        ' id_File_Moto and id_File_renban hold the id_File values belonging to slot 1 and slot 2
        ' of the current row.
        Dim id_File_Moto As String = ""
        Dim id_File_renban As String = ""

        Try

            ' Rows are handled one at a time. A False from F_MatomeField or F_MakeOutFieldeOneLine
            ' ends the loop, and the rows already processed stay rewritten.
            For Each KakoDw In KakoDataTable.Rows
                If SetDataFlg = True Then

                    '--------------------------
                    'ノンブルまとめ時の処理
                    '--------------------------
                    KakoDw.Item("Out_索引ID") = KakoDw.Item("Matome_SakuinID")
                    KakoDw.Item("Out_よみ") = KakoDw.Item("Matome_Yomi")
                    KakoDw.Item("Out_よみ頭文字") = KakoDw.Item("Matome_Yomi_Kashira")
                    KakoDw.Item("Out_キー") = KakoDw.Item("Matome_Key")
                    KakoDw.Item("Out_印刷") = KakoDw.Item("Matome_Print")
                    KakoDw.Item("Out_関係") = KakoDw.Item("Matome_Kankei")
                    KakoDw.Item("Out_ノンブル不使用") = KakoDw.Item("Matome_NumbleUse")
                    KakoDw.Item("Out_分類") = KakoDw.Item("Matome_Bunrui")
                    KakoDw.Item("Out_id") = KakoDw.Item("Matome_id")
                    KakoDw.Item("Out_索引対象") = KakoDw.Item("Matome_SakuinTaisho")
                    KakoDw.Item("Out_索引削除") = KakoDw.Item("Matome_SakuinDelete")

                    '※メイン列
                    KakoDw.Item("Out_メイン列") = ""
                    ' The main columns start empty. They are filled only from the Main_Ret2
                    ' results further down.
                    KakoDw.Item("Out_メイン列2") = ""

                    ' DBNull becomes "" so InStr, Split and the comparisons below work on strings.
                    If IsDBNull(KakoDw.Item("Out_索引ID")) Then KakoDw.Item("Out_索引ID") = ""
                    If IsDBNull(KakoDw.Item("Out_よみ")) Then KakoDw.Item("Out_よみ") = ""
                    If IsDBNull(KakoDw.Item("Out_よみ頭文字")) Then KakoDw.Item("Out_よみ頭文字") = ""
                    If IsDBNull(KakoDw.Item("Out_キー")) Then KakoDw.Item("Out_キー") = ""
                    If IsDBNull(KakoDw.Item("Out_印刷")) Then KakoDw.Item("Out_印刷") = ""
                    If IsDBNull(KakoDw.Item("Out_関係")) Then KakoDw.Item("Out_関係") = ""
                    If IsDBNull(KakoDw.Item("Out_ノンブル不使用")) Then KakoDw.Item("Out_ノンブル不使用") = ""
                    If IsDBNull(KakoDw.Item("Out_分類")) Then KakoDw.Item("Out_分類") = ""
                    If IsDBNull(KakoDw.Item("Out_id")) Then KakoDw.Item("Out_id") = ""
                    If IsDBNull(KakoDw.Item("Out_索引対象")) Then KakoDw.Item("Out_索引対象") = ""
                    If IsDBNull(KakoDw.Item("Out_索引削除")) Then KakoDw.Item("Out_索引削除") = ""


                    ' Out_id and Out_索引削除 are never collapsed here.
                    If FieldDataMatome = True Then
                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_索引ID"), vbTab) > 0 Then
                            ' When a row item is passed ByRef, Visual Basic copies the result back
                            ' into the row.
                            If F_MatomeField(KakoDw.Item("Out_索引ID")) = False Then
                                Return (False)
                            End If
                        End If


                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_よみ"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_よみ")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_よみ頭文字"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_よみ頭文字")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_キー"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_キー")) = False Then
                                Return (False)
                            End If
                        End If


                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_印刷"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_印刷")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_関係"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_関係")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_ノンブル不使用"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_ノンブル不使用")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_分類"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_分類")) = False Then
                                Return (False)
                            End If
                        End If

                        'タブの中身をタブ区切、同じなら一つにする処理
                        If InStr(KakoDw.Item("Out_索引対象"), vbTab) > 0 Then
                            If F_MatomeField(KakoDw.Item("Out_索引対象")) = False Then
                                Return (False)
                            End If
                        End If

                    End If


                    '--------------------------
                    '通常処理
                    '--------------------------
                    If RenbanUse = False Then
                        ' Without RenbanUse both slots share Matome_DanNo, Matome_MainFlg and
                        ' Matome_id_File, so the slots can differ only in their page values.
                        KakoDw.Item("Out_ノンブル1") = KakoDw.Item("Matome_NumbleNo1")
                        KakoDw.Item("Out_ノンブル2") = KakoDw.Item("Matome_NumbleNo2")
                        KakoDw.Item("Out_段番号") = KakoDw.Item("Matome_DanNo")
                        KakoDw.Item("Out_段番号2") = KakoDw.Item("Matome_DanNo")
                        KakoDw.Item("Out_メイン") = KakoDw.Item("Matome_MainFlg")
                        KakoDw.Item("Out_メイン2") = KakoDw.Item("Matome_MainFlg")
                        id_File_Moto = KakoDw.Item("Matome_id_File")
                        id_File_renban = KakoDw.Item("Matome_id_File")
                    Else
                        ' With RenbanUse each slot has its own set of columns: slot 2 reads
                        ' renban_DanNo2, renban_MainFlg2 and renban_id_File2.
                        KakoDw.Item("Out_ノンブル1") = KakoDw.Item("renban_NumbleNo1")
                        KakoDw.Item("Out_ノンブル2") = KakoDw.Item("renban_NumbleNo2")
                        KakoDw.Item("Out_段番号") = KakoDw.Item("renban_DanNo")
                        KakoDw.Item("Out_段番号2") = KakoDw.Item("renban_DanNo2")
                        KakoDw.Item("Out_メイン") = KakoDw.Item("renban_MainFlg")
                        KakoDw.Item("Out_メイン2") = KakoDw.Item("renban_MainFlg2")
                        id_File_Moto = KakoDw.Item("renban_id_File")
                        id_File_renban = KakoDw.Item("renban_id_File2")
                    End If
                Else

                    '--------------------------
                    '仮番号を採番する前の処理
                    '--------------------------
                    KakoDw.Item("Out_索引ID") = KakoDw.Item("索引ID")
                    ' This branch copies the SUP_ columns directly and does not replace DBNull
                    ' with "", unlike the Matome_ branch above.
                    KakoDw.Item("Out_よみ") = KakoDw.Item("SUP_Yomi")
                    KakoDw.Item("Out_よみ頭文字") = KakoDw.Item("SUP_Yomi_Kashira")
                    KakoDw.Item("Out_キー") = KakoDw.Item("SUP_Key")
                    KakoDw.Item("Out_印刷") = KakoDw.Item("SUP_Print")
                    KakoDw.Item("Out_関係") = KakoDw.Item("SUP_Kankei")

                    KakoDw.Item("Out_ノンブル不使用") = KakoDw.Item("SUP_NumbleUse")


                    KakoDw.Item("Out_分類") = KakoDw.Item("SUP_Bunrui")
                    KakoDw.Item("Out_id") = KakoDw.Item("SUP_id")
                    KakoDw.Item("Out_索引対象") = KakoDw.Item("SUP_SakuinTaisho")
                    KakoDw.Item("Out_ノンブル1") = KakoDw.Item("SUP_NumbleNo1")
                    KakoDw.Item("Out_ノンブル2") = KakoDw.Item("SUP_NumbleNo2")
                    KakoDw.Item("Out_段番号") = KakoDw.Item("SUP_DanNo")
                    ' Both slots take SUP_DanNo here, and further down both slots also take
                    ' SUP_MainFlg and SUP_id_File.
                    KakoDw.Item("Out_段番号2") = KakoDw.Item("SUP_DanNo")
                    KakoDw.Item("Out_索引削除") = KakoDw.Item("SUP_SakuinDelete")

                    '※メイン項目
                    KakoDw.Item("Out_メイン") = KakoDw.Item("SUP_MainFlg")
                    KakoDw.Item("Out_メイン2") = KakoDw.Item("SUP_MainFlg")

                    '※メイン列
                    KakoDw.Item("Out_メイン列") = ""
                    KakoDw.Item("Out_メイン列2") = ""

                    id_File_Moto = KakoDw.Item("SUP_id_File")
                    id_File_renban = KakoDw.Item("SUP_id_File")

                    '--------------------------
                    'ノンブル不使用の時、メインチェック、段、ノンブル１，２をはずす
                    '--------------------------
                    If UseNom_NotView = True Then
                        ' The test ignores case and accepts only "True" or "Y". Any other value,
                        ' including "False" or "", leaves the page data in place. Only this SUP_
                        ' branch applies the rule.
                        If LCase(KakoDw.Item("Out_ノンブル不使用")) = LCase("True") Or LCase(KakoDw.Item("Out_ノンブル不使用")) = LCase("Y") Then
                            KakoDw.Item("Out_ノンブル1") = ""
                            KakoDw.Item("Out_ノンブル2") = ""
                            KakoDw.Item("Out_段番号") = ""
                            KakoDw.Item("Out_段番号2") = ""
                            ' The flags are set to the text "False", which the main-flag tests in
                            ' F_MakeOutFieldeOneLine do not treat as main.
                            KakoDw.Item("Out_メイン") = "False"
                            KakoDw.Item("Out_メイン2") = "False"
                            KakoDw.Item("Out_メイン列") = ""
                            KakoDw.Item("Out_メイン列2") = ""
                        End If
                    End If

                End If

                Main_Ret = ""
                Main_Ret2 = ""

                If KakoDw.Item("Out_id") = "" Then
                    '採用なしは無視
                    KakoDw.Item("Out_ノンブル1") = ""
                    KakoDw.Item("Out_ノンブル2") = ""
                    KakoDw.Item("Out_段番号") = ""
                    KakoDw.Item("Out_段番号2") = ""
                    KakoDw.Item("Out_メイン") = "False"
                    KakoDw.Item("Out_メイン2") = "False"
                    KakoDw.Item("Out_メイン列") = ""
                    KakoDw.Item("Out_メイン列2") = ""
                Else

                    '連番・段番号による区切加工
                    'ノンブル１
                    If F_MakeOutFieldeOneLine(KakoDw.Item("Out_ノンブル1"), KakoDw.Item("Out_段番号"), KakoDw.Item("Out_メイン"), id_File_Moto, NumbleKugiri, RenbanDash, MainStart, MainEnd, MainFlg, AddStringUse, AddStrBeforeSame, AddStringList, 1, Main_Ret, Main_Ret2) = False Then
                        F_MakeOutFieldDataTable = False
                        Exit Function
                    End If
                    ' Out_ノンブル1 now holds display text joined with NumbleKugiri and RenbanDash
                    ' instead of the tab-separated raw value.
                    KakoDw.Item("Out_ノンブル1") = Main_Ret
                    KakoDw.Item("Out_メイン列") = Main_Ret2

                    ' The two results are cleared between the calls. F_MakeOutFieldeOneLine also
                    ' clears both outputs when it starts.
                    Main_Ret = ""
                    Main_Ret2 = ""

                    'ノンブル２
                    If F_MakeOutFieldeOneLine(KakoDw.Item("Out_ノンブル2"), KakoDw.Item("Out_段番号2"), KakoDw.Item("Out_メイン2"), id_File_renban, NumbleKugiri, RenbanDash, MainStart, MainEnd, MainFlg, AddStringUse, AddStrBeforeSame, AddStringList, 2, Main_Ret, Main_Ret2) = False Then
                        F_MakeOutFieldDataTable = False
                        Exit Function
                    End If
                    KakoDw.Item("Out_ノンブル2") = Main_Ret
                    KakoDw.Item("Out_メイン列2") = Main_Ret2

                    '段番号の区切「／」を連番区切に置き換える
                    KakoDw.Item("Out_段番号") = Replace(KakoDw.Item("Out_段番号"), "／", RenbanDash)
                    KakoDw.Item("Out_段番号2") = Replace(KakoDw.Item("Out_段番号2"), "／", RenbanDash)

                End If

            Next

            ' True is returned only after every row has had both slots formatted.
            F_MakeOutFieldDataTable = True

        Catch ex As Exception
            F_MakeOutFieldDataTable = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Formats one page-number slot of one row. NumbleNo, DanNo, MainFlg and id_FileNo run in
    ''' parallel: a tab separates groups and "／" separates the parts inside a group. Each of them
    ''' must have at least as many groups and parts as NumbleNo, or an index throws and the result
    ''' is False. Parts of a group are joined with RenbanDash and groups with NumbleKugiri. Every
    ''' part flagged as main is also copied, tab-separated and without brackets, into
    ''' ResoultMainRetsu. Example: NumbleNo "12／13" &amp; vbTab &amp; "20", MainFlg "False／False"
    ''' &amp; vbTab &amp; "True", RenbanDash "-", NumbleKugiri ", ", MainStart "[", MainEnd "]" and
    ''' MainUseFlg True give "12-13, [20]" and a main column of "20".
    ''' </summary>
    Public Function F_MakeOutFieldeOneLine(ByRef NumbleNo As String, ByRef DanNo As String, ByRef MainFlg As String, ByRef id_FileNo As String, ByVal NumbleKugiri As String, ByVal RenbanDash As String, ByVal MainStart As String, ByVal MainEnd As String, ByVal MainUseFlg As Boolean, ByVal AddStringUse As Boolean, ByVal AddStrBeforeSame As Boolean, ByVal AddStringList As List(Of String), ByVal Num1or2Flg As Short, ByRef ResoultNumble As String, ByRef ResoultMainRetsu As String) As Boolean
        ' M_Start holds the pieces of the first AddStringList entry after it is split on "@".
        Dim M_Start() As String
        Dim I_REIGAI As Integer
        ' AddString collects the markers this slot uses as its default template, such as "@ノンブル1"
        ' or "@ノンブル1@段".
        Dim AddString As String
        Dim NumbleOneWork As String
        Dim M_SplitNum As Integer
        ' AddStrBefore carries the last raw part of the previous nonempty id_File entry across
        ' entries for the same-as-before test.
        Dim AddStrBefore As String
        ' Overwrite keeps each raw part before it is replaced by a template, so the first-part
        ' comparison uses raw values.
        Dim Overwrite As String
        Dim DanNo_Out As String
        Dim Num_Out() As String
        Dim Dan_Out() As String
        Dim Main_Out() As String
        Dim File_Out() As String

        Dim NumSp() As String
        Dim DanSp() As String
        Dim MainSp() As String
        Dim FileSp() As String


        'NumbleNo= ノンブル、DanNoでスプリットしたリスト
        NumSp = Split(NumbleNo, vbTab)
        DanSp = Split(DanNo, vbTab)
        MainSp = Split(MainFlg, vbTab)
        FileSp = Split(id_FileNo, vbTab)

        'ノンブルが一つなら"ノンブル"を２つならNumber順に"ノンブル1"　→　"ノンブル2"
        '　ただし追加文字列（仮採番条件）がある場合、仮採番条件を採用する

        AddString = ""

        '追加文字列探し（ノンブルは優先順位最上位）
        NumbleOneWork = ""
        AddStrBefore = ""
        Overwrite = ""
        DanNo_Out = ""
        ' Both outputs are cleared first, so whatever the caller passed in never appears in the
        ' result.
        ResoultMainRetsu = ""
        ResoultNumble = ""

        Try
            ' Example for slot 1: AddStringList(0) "p.@ノンブル1（@段）" splits into "p.", "ノンブル1（" and
            ' "段）", which gives AddString "@ノンブル1@段". For slot 2 the same entry gives only "@段".
            If AddStringUse = True And AddStringList.Count > 0 Then
                ' Only the first entry of AddStringList is searched for markers. The loop starts
                ' at 1, so text before the first "@" is skipped. Each later piece is matched by
                ' its first five characters against this slot's "ノンブル1" or "ノンブル2", or by its
                ' first character against "段".
                M_Start = Split(AddStringList.Item(0), "@")

                For I_REIGAI = 1 To UBound(M_Start)
                    If Num1or2Flg = 1 And LCase(Left(M_Start(I_REIGAI), 5)) = LCase("ノンブル1") Then
                        AddString = AddString & "@ノンブル1"
                    ElseIf Num1or2Flg = 2 And LCase(Left(M_Start(I_REIGAI), 5)) = LCase("ノンブル2") Then
                        AddString = AddString & "@ノンブル2"
                    ElseIf LCase(Left(M_Start(I_REIGAI), 1)) = LCase("段") Then
                        AddString = AddString & "@段"
                    End If
                Next
            Else
                ' Without AddStringUse, or with an empty list, the template is just the slot
                ' marker, so each part prints as the bare page number.
                If Num1or2Flg = 1 Then
                    AddString = "@ノンブル1"
                ElseIf Num1or2Flg = 2 Then
                    AddString = "@ノンブル2"
                End If
            End If

            ' When no marker matched, the plain slot marker is the default, so AddString always
            ' holds something for slot 1 or 2.
            If AddString = "" Then
                If Num1or2Flg = 1 Then
                    AddString = "@ノンブル1"
                ElseIf Num1or2Flg = 2 Then
                    AddString = "@ノンブル2"
                End If
            End If

            ' AddString is empty only when Num1or2Flg is neither 1 nor 2, and then the file parts
            ' stay as given.
            If AddString <> "" Then

                ' This pass rewrites FileSp in place, turning each id_File number into the
                ' template text to use for the page part at the same position.
                For M_SplitNum = 0 To UBound(FileSp)
                    Overwrite = ""
                    DanNo_Out = ""
                    '連番区切り
                    If FileSp(M_SplitNum) <> "" Then
                        File_Out = Split(FileSp(M_SplitNum), "／")
                        ' DanNo_Out keeps the last raw part of this entry. It is copied into
                        ' AddStrBefore, so the first part of the next nonempty entry is compared
                        ' against it.
                        DanNo_Out = File_Out(UBound(File_Out))    'タブ区切り／から一番最後をセットする

                        For I_REIGAI = 0 To UBound(File_Out)
                            Overwrite = File_Out(I_REIGAI)

                            If AddStringUse = True Then
                                '番号が仮採番条件リストの範囲内なら、該当する仮採番条件を当てはめる
                                If AddStringList.Count >= CType(File_Out(I_REIGAI), Double) Then
                                    Try
                                        File_Out(I_REIGAI) = AddStringList.Item(CType(File_Out(I_REIGAI), Double) - 1)
                                    Catch ex As Exception
                                        File_Out(I_REIGAI) = AddString '仮採番条件がリストに無い場合「@ノンブル１又はノンブル２」を置き換え用文字列とする
                                    End Try
                                End If

                                ' With AddStrBeforeSame, a part equal to the one before it is
                                ' reduced to AddString. The first part is compared by its raw
                                ' value with the last raw part of the previous nonempty entry.
                                ' Later parts are compared after template substitution.
                                If AddStrBeforeSame = True Then
                                    If I_REIGAI = 0 Then
                                        If AddStrBefore = Overwrite Then
                                            ' Example: entries "3" and "3／4" with AddStrBeforeSame
                                            ' set. The first part of the second entry equals the
                                            ' previous entry's last raw part "3", so it is reduced
                                            ' to AddString.
                                            File_Out(I_REIGAI) = AddString
                                        End If
                                    Else
                                        ' The previous part has already been substituted at this
                                        ' point, so two parts match only when they resolve to the
                                        ' same template text.
                                        If File_Out(I_REIGAI - 1) = File_Out(I_REIGAI) Then
                                            File_Out(I_REIGAI) = AddString
                                        End If
                                    End If
                                End If
                            Else
                                ' Without AddStringUse every part becomes AddString, so only the
                                ' group and part shape of id_FileNo matters, not its values.
                                File_Out(I_REIGAI) = AddString
                            End If

                            AddStrBefore = DanNo_Out
                        Next
                        '新しい区切り文字の生成
                        FileSp(M_SplitNum) = Join(File_Out, "／")

                    End If
                Next

            End If

            For M_SplitNum = 0 To UBound(NumSp)
                If NumSp(M_SplitNum) <> "" Then
                    '区切り文字の分割
                    Num_Out = Split(NumSp(M_SplitNum), "／")
                    Dan_Out = Split(DanSp(M_SplitNum), "／")
                    Main_Out = Split(MainSp(M_SplitNum), "／")
                    File_Out = Split(FileSp(M_SplitNum), "／")

                    ' A separator goes before each nonempty group when text already precedes it,
                    ' so empty groups add nothing and the text never ends with the separator.
                    If ResoultNumble <> "" Then
                        ResoultNumble = ResoultNumble & NumbleKugiri
                    End If

                    For I_REIGAI = 0 To UBound(Num_Out)
                        ' The templates come from FileSp as rewritten by the loop above, so this
                        ' loop must run after it.
                        NumbleOneWork = File_Out(I_REIGAI)

                        ' A template without this slot's marker is discarded and replaced by the
                        ' bare marker. Example: slot 2 with AddString "@段" gets the template "@段",
                        ' which lacks "@ノンブル2", so only the page number is printed.
                        If Num1or2Flg = 1 Then
                            '文字絞込み（仮採番含む）
                            If InStr(NumbleOneWork, "@ノンブル1") <= 0 Then
                                NumbleOneWork = "@ノンブル1"
                            End If
                            NumbleOneWork = Replace(NumbleOneWork, "@ノンブル1", Num_Out(I_REIGAI))
                        ElseIf Num1or2Flg = 2 Then
                            If InStr(NumbleOneWork, "@ノンブル2") <= 0 Then
                                NumbleOneWork = "@ノンブル2"
                            End If
                            NumbleOneWork = Replace(NumbleOneWork, "@ノンブル2", Num_Out(I_REIGAI))
                        End If

                        ' "@段" is filled with the DanNo part at the same position. DanNo must
                        ' still have that part even when the template has no "@段", or the index
                        ' throws.
                        NumbleOneWork = Replace(NumbleOneWork, "@段", Dan_Out(I_REIGAI))

                        '文字絞込み（ノンブル採用以降）
                        NumbleOneWork = Replace(NumbleOneWork, "@ノンブル1", "")
                        NumbleOneWork = Replace(NumbleOneWork, "@ノンブル2", "")

                        'メインノンブルならメイン列にノンブルを結列
                        If LCase(Main_Out(I_REIGAI)) = LCase("True") Or LCase(Main_Out(I_REIGAI)) = LCase("Y") Then
                            If ResoultMainRetsu <> "" Then ResoultMainRetsu = ResoultMainRetsu & vbTab
                            ResoultMainRetsu = ResoultMainRetsu & NumbleOneWork
                            If MainUseFlg = True Then
                                'メイン採用ありの場合、メインのカッコを結列する
                                NumbleOneWork = MainStart & NumbleOneWork & MainEnd
                            End If
                        End If

                        ' Parts inside one group are joined with RenbanDash, not NumbleKugiri.
                        If I_REIGAI > 0 Then
                            ResoultNumble = ResoultNumble & RenbanDash
                        End If
                        ResoultNumble = ResoultNumble & NumbleOneWork
                    Next
                End If
            Next

            ' True is returned only after every group has been formatted without an exception.
            F_MakeOutFieldeOneLine = True

        Catch ex As Exception
            F_MakeOutFieldeOneLine = False
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Same processing as F_KakoOutFieldDataTable2 but done directly on the row. A DBNull value
    ''' becomes "" and skips the rest of that column's steps.
    ''' </summary>
    Public Function F_KakoOutFieldDataTable(ByRef KakoDataTable As DataTable, ByVal NumbleKugiri As String, ByVal MainFlg As Boolean, ByVal OutNameField As List(Of String), Optional ByVal MatomeFlg As Boolean = False, Optional ByVal KankeiFlg As Boolean = True) As Boolean
        '********************************************************************************
        '　機能：項目データの出力データだけ抽出する（整理）
        '　引数：MainFlg　True=メイン採用あり、Nothing or False=メイン採用無し
        '　戻値：False=エラー、True=正常
        '********************************************************************************
        Dim I As Integer
        Dim KakoDw As DataRow
        Dim KakoOutput() As String
        Dim WorkString As String = ""
        Dim WorkLong As Long = -1
        Dim WorkBoolean As Boolean = True
        Dim WorkStringSplit() As String
        Dim NumbleUseHyoujiFlg As Boolean = False
        Dim MainFlgHyoujiFlg As Boolean = False
        Dim MainFlgUseFlg As Boolean = False
        Dim MainColumnFlg As Boolean = False

        For I = 0 To OutNameField.Count - 1
            If OutNameField.Item(I) = "ノンブル1" Then
                MainFlgUseFlg = True
            End If
            If OutNameField.Item(I) = "ノンブル2" Then
                MainColumnFlg = True
            End If
            If MainFlgUseFlg = True And MainColumnFlg = True Then Exit For
        Next

        Try

            For Each KakoDw In KakoDataTable.Rows

                ' Rows(WorkLong) and KakoDw refer to the same row, so reads through one and writes
                ' through the other act on the same record.
                WorkLong = WorkLong + 1

                '■索引ID
                If IsDBNull(KakoDw.Item("Out_索引ID")) Then
                    ' For DBNull only "" is written, and the collapse and tab steps are skipped
                    ' for this column.
                    KakoDataTable.Rows(WorkLong).Item("Out_索引ID") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        ' MatomeFlg collapses a value only when every part equals the first, empty
                        ' parts included. Example: "A" & vbTab & vbTab & "A" is left alone here,
                        ' while F_MatomeField would reduce it to "A".
                        WorkStringSplit = Split(KakoDw.Item("Out_索引ID"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_索引ID") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_索引ID")
                    ' Example with NumbleKugiri ", ": "A" & vbTab & "B" is stored as "A, B".
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_索引ID") = WorkString
                End If

                '■よみ
                If IsDBNull(KakoDw.Item("Out_よみ")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_よみ") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_よみ"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_よみ") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_よみ")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_よみ") = WorkString
                End If

                '■よみ頭文字
                If IsDBNull(KakoDw.Item("Out_よみ頭文字")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_よみ頭文字") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_よみ頭文字"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_よみ頭文字") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_よみ頭文字")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_よみ頭文字") = WorkString
                End If

                '■キー
                If IsDBNull(KakoDw.Item("Out_キー")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_キー") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_キー"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_キー") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_キー")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_キー") = WorkString
                End If

                '■印刷
                If IsDBNull(KakoDw.Item("Out_印刷")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_印刷") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_印刷"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_印刷") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_印刷")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_印刷") = WorkString
                End If

                '■関係
                If IsDBNull(KakoDw.Item("Out_関係")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_関係") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_関係"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_関係") = WorkStringSplit(0)
                        End If
                    End If

                    ' KankeiFlg True keeps every part. False blanks parts that are exactly "0" but
                    ' still writes the separator after them, so "2" & vbTab & "0" with ", " gives
                    ' "2, ".
                    If KankeiFlg = True Then
                        WorkString = KakoDw.Item("Out_関係")
                        WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                        KakoDataTable.Rows(WorkLong).Item("Out_関係") = WorkString
                    Else
                        KakoOutput = Split(KakoDw.Item("Out_関係"), vbTab)
                        KakoDataTable.Rows(WorkLong).Item("Out_関係") = ""
                        For I = 0 To UBound(KakoOutput)
                            If LCase(KakoOutput(I)) = LCase("0") Then
                                KakoDataTable.Rows(WorkLong).Item("Out_関係") = KakoDataTable.Rows(WorkLong).Item("Out_関係") & ""
                            Else
                                KakoDataTable.Rows(WorkLong).Item("Out_関係") = KakoDataTable.Rows(WorkLong).Item("Out_関係") & KakoOutput(I)
                            End If
                            If I <> UBound(KakoOutput) Then
                                KakoDataTable.Rows(WorkLong).Item("Out_関係") = KakoDataTable.Rows(WorkLong).Item("Out_関係") & NumbleKugiri
                            End If
                        Next
                    End If

                End If

                '■ノンブル不使用
                If IsDBNull(KakoDw.Item("Out_ノンブル不使用")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_ノンブル不使用"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_ノンブル不使用") = WorkStringSplit(0)
                        End If
                    End If

                    ' Same "Y" rule as in F_KakoOutFieldDataTable2. With no true part the value is
                    ' "".
                    KakoOutput = Split(KakoDw.Item("Out_ノンブル不使用"), vbTab)
                    KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = ""
                    ' The flag is reset for each row, so a true part in an earlier row cannot keep
                    ' this row's value.
                    NumbleUseHyoujiFlg = False
                    For I = 0 To UBound(KakoOutput)
                        If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                            KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") & "Y"
                            NumbleUseHyoujiFlg = True
                        End If

                        If I <> UBound(KakoOutput) Then
                            KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") & NumbleKugiri
                        End If
                    Next
                    ' Example with ",": "False" & vbTab & "false" builds "," in the loop, and this
                    ' test turns it into "".
                    If NumbleUseHyoujiFlg = False Then
                        KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = ""
                    End If
                End If

                '■分類
                If IsDBNull(KakoDw.Item("Out_分類")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_分類") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_分類"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_分類") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_分類")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_分類") = WorkString
                End If

                '■id
                If IsDBNull(KakoDw.Item("Out_id")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_id") = ""
                Else
                    ' Out_id gets no MatomeFlg collapse, so an id repeated across merged parts
                    ' stays repeated.
                    WorkString = KakoDw.Item("Out_id")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_id") = WorkString
                End If

                '■索引対象
                If IsDBNull(KakoDw.Item("Out_索引対象")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_索引対象") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_索引対象"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_索引対象") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_索引対象")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_索引対象") = WorkString
                End If

                '■段番号
                If IsDBNull(KakoDw.Item("Out_段番号")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_段番号") = ""
                Else
                    ' Out_段番号 also skips the collapse; only its tabs are replaced.
                    WorkString = KakoDw.Item("Out_段番号")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_段番号") = WorkString
                End If

                '■メイン
                If IsDBNull(KakoDw.Item("Out_メイン")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_メイン"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_メイン") = WorkStringSplit(0)
                        End If
                    End If

                    ' Flags are rebuilt from the value after any collapse. With MatomeFlg, "True"
                    ' & vbTab & "True" becomes "True" and then "Y". Without it, the result is "Y"
                    ' & NumbleKugiri & "Y".
                    KakoOutput = Split(KakoDw.Item("Out_メイン"), vbTab)
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン") = ""
                    MainFlgHyoujiFlg = False
                    For I = 0 To UBound(KakoOutput)
                        If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                            KakoDataTable.Rows(WorkLong).Item("Out_メイン") = KakoDataTable.Rows(WorkLong).Item("Out_メイン") & "Y"
                            MainFlgHyoujiFlg = True
                        End If

                        If I <> UBound(KakoOutput) Then
                            KakoDataTable.Rows(WorkLong).Item("Out_メイン") = KakoDataTable.Rows(WorkLong).Item("Out_メイン") & NumbleKugiri
                        End If
                    Next
                    If MainFlgHyoujiFlg = False Then
                        KakoDataTable.Rows(WorkLong).Item("Out_メイン") = ""
                    End If
                End If

                '■メイン列
                If IsDBNull(KakoDw.Item("Out_メイン列")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン列") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_メイン列"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_メイン列") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_メイン列")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン列") = WorkString
                End If

                '■メイン列2
                If IsDBNull(KakoDw.Item("Out_メイン列2")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン列2") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_メイン列2"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_メイン列2") = WorkStringSplit(0)
                        End If
                    End If

                    WorkString = KakoDw.Item("Out_メイン列2")
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    KakoDataTable.Rows(WorkLong).Item("Out_メイン列2") = WorkString
                End If

                '■索引削除
                If IsDBNull(KakoDw.Item("Out_索引削除")) Then
                    KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = ""
                Else

                    If MatomeFlg = True Then
                        'フィールド内にタブ区切りの値が複数あれば分割してチェック
                        WorkBoolean = True

                        WorkStringSplit = Split(KakoDw.Item("Out_索引削除"), vbTab)
                        For I = 1 To UBound(WorkStringSplit)
                            If WorkStringSplit(0) <> WorkStringSplit(I) Then
                                WorkBoolean = False
                                Exit For
                            End If
                        Next

                        If WorkBoolean = True Then
                            KakoDw.Item("Out_索引削除") = WorkStringSplit(0)
                        End If
                    End If

                    KakoOutput = Split(KakoDw.Item("Out_索引削除"), vbTab)
                    KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = ""
                    ' MainFlgHyoujiFlg is reused for the 索引削除 column and reset first, so the
                    ' result for メイン does not carry over.
                    MainFlgHyoujiFlg = False
                    For I = 0 To UBound(KakoOutput)
                        If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                            KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = KakoDataTable.Rows(WorkLong).Item("Out_索引削除") & "Y"
                            MainFlgHyoujiFlg = True
                        End If

                        If I <> UBound(KakoOutput) Then
                            KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = KakoDataTable.Rows(WorkLong).Item("Out_索引削除") & NumbleKugiri
                        End If
                    Next
                    If MainFlgHyoujiFlg = False Then
                        KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = ""
                    End If
                End If

            Next

            ' True is returned only after every column of every row has been rewritten.
            F_KakoOutFieldDataTable = True

        Catch ex As Exception
            F_KakoOutFieldDataTable = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Prepares the Out_ columns for writing. DBNull becomes "", identical parts are optionally
    ''' collapsed, and every tab inside a value becomes NumbleKugiri. Flag columns become "Y" for
    ''' each true part. Out_ノンブル1, Out_ノンブル2 and Out_段番号2 pass through untouched.
    ''' </summary>
    Public Function F_KakoOutFieldDataTable2(ByRef KakoDataTable As DataTable, ByVal NumbleKugiri As String, ByVal MainFlg As Boolean, ByVal OutNameField As List(Of String), Optional ByVal MatomeFlg As Boolean = False, Optional ByVal KankeiFlg As Boolean = True) As Boolean
        '********************************************************************************
        '　機能：項目データの出力データだけ抽出する（整理）
        '　引数：MainFlg　True=メイン採用あり、Nothing or False=メイン採用無し
        '　戻値：False=エラー、True=正常
        '********************************************************************************
        Dim I As Integer
        Dim KakoDw As DataRow
        Dim KakoOutput() As String
        Dim WorkString As String = ""
        Dim WorkLong As Long = -1
        Dim WorkBoolean As Boolean = True
        Dim WorkStringSplit() As String
        Dim MainFlgHyoujiFlg As Boolean = False
        Dim MainFlgUseFlg As Boolean = False
        Dim MainColumnFlg As Boolean = False

        ' OutData holds one row's values as strings while they are processed, so the table is
        ' touched only at the start and the end of each row.
        Dim OutData As mdlSORT.T_IndexParaOUT

        ' One OutData is reused for all rows. Every member is assigned for each row before use, so
        ' nothing carries over.
        OutData = New T_IndexParaOUT

        For I = 0 To OutNameField.Count - 1
            If OutNameField.Item(I) = "ノンブル1" Then
                MainFlgUseFlg = True
            End If
            If OutNameField.Item(I) = "ノンブル2" Then
                MainColumnFlg = True
            End If
            If MainFlgUseFlg = True And MainColumnFlg = True Then Exit For
        Next

        Try

            ' Each row is finished before the next one starts. An exception in any row ends the
            ' loop with False, and the rows already handled stay rewritten.
            For Each KakoDw In KakoDataTable.Rows

                ' WorkLong counts rows in For Each order, so Rows(WorkLong) is the same row as
                ' KakoDw.
                WorkLong = WorkLong + 1

                'DBNullを空文字に置き換える
                If IsDBNull(KakoDw.Item("Out_索引ID")) Then
                    ' DBNull is replaced in the row first, so the String members of OutData can be
                    ' assigned from the cells without a conversion error.
                    KakoDw.Item("Out_索引ID") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_よみ")) Then
                    KakoDw.Item("Out_よみ") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_よみ頭文字")) Then
                    KakoDw.Item("Out_よみ頭文字") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_キー")) Then
                    KakoDw.Item("Out_キー") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_印刷")) Then
                    KakoDw.Item("Out_印刷") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_関係")) Then
                    KakoDw.Item("Out_関係") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_ノンブル不使用")) Then
                    KakoDw.Item("Out_ノンブル不使用") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_分類")) Then
                    KakoDw.Item("Out_分類") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_id")) Then
                    KakoDw.Item("Out_id") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_索引対象")) Then
                    KakoDw.Item("Out_索引対象") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_段番号")) Then
                    KakoDw.Item("Out_段番号") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_メイン")) Then
                    KakoDw.Item("Out_メイン") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_メイン列")) Then
                    KakoDw.Item("Out_メイン列") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_メイン列2")) Then
                    KakoDw.Item("Out_メイン列2") = ""
                End If
                If IsDBNull(KakoDw.Item("Out_索引削除")) Then
                    KakoDw.Item("Out_索引削除") = ""
                End If

                ' From here on the values are plain strings, and no cell is read again until the
                ' write-back.
                OutData.OUT_SakuinID = KakoDw.Item("Out_索引ID")
                OutData.OUT_Yomi = KakoDw.Item("Out_よみ")
                OutData.OUT_Yomi_Kashira = KakoDw.Item("Out_よみ頭文字")
                OutData.OUT_Key = KakoDw.Item("Out_キー")
                OutData.OUT_Print = KakoDw.Item("Out_印刷")
                OutData.OUT_Kankei = KakoDw.Item("Out_関係")
                OutData.OUT_NumbleUse = KakoDw.Item("Out_ノンブル不使用")
                OutData.OUT_Bunrui = KakoDw.Item("Out_分類")
                OutData.OUT_id = KakoDw.Item("Out_id")
                OutData.OUT_SakuinTaisho = KakoDw.Item("Out_索引対象")
                OutData.OUT_DanNo = KakoDw.Item("Out_段番号")
                OutData.OUT_MainFlg = KakoDw.Item("Out_メイン")
                OutData.OUT_Main1 = KakoDw.Item("Out_メイン列")
                OutData.OUT_Main2 = KakoDw.Item("Out_メイン列2")
                OutData.OUT_SakuinDelete = KakoDw.Item("Out_索引削除")

                '■索引ID
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    ' Example with MatomeFlg and ", ": "7" & vbTab & "7" becomes "7" before the
                    ' tab step, while "7" & vbTab & "8" continues and becomes "7, 8".
                    WorkStringSplit = Split(OutData.OUT_SakuinID, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_SakuinID = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_SakuinID
                ' Tabs must be gone before F_WriteFileDataTable, which separates columns with
                ' tabs. A tab left inside a value would add a column.
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_SakuinID = WorkString

                '■よみ
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Yomi, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Yomi = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Yomi
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Yomi = WorkString

                '■よみ頭文字
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Yomi_Kashira, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Yomi_Kashira = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Yomi_Kashira
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Yomi_Kashira = WorkString

                '■キー
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Key, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Key = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Key
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Key = WorkString

                '■印刷
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Print, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Print = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Print
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Print = WorkString

                '■関係
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Kankei, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Kankei = WorkStringSplit(0)
                    End If
                End If

                ' With KankeiFlg False, each "0" part is blanked and the separators are kept. With
                ' ", ", "0" & vbTab & "2" gives ", 2".
                If KankeiFlg = True Then
                    WorkString = OutData.OUT_Kankei
                    WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                    OutData.OUT_Kankei = WorkString
                Else
                    KakoOutput = Split(OutData.OUT_Kankei, vbTab)
                    OutData.OUT_Kankei = ""
                    For I = 0 To UBound(KakoOutput)
                        If LCase(KakoOutput(I)) = LCase("0") Then
                            OutData.OUT_Kankei = OutData.OUT_Kankei & ""
                        Else
                            OutData.OUT_Kankei = OutData.OUT_Kankei & KakoOutput(I)
                        End If
                        If I <> UBound(KakoOutput) Then
                            OutData.OUT_Kankei = OutData.OUT_Kankei & NumbleKugiri
                        End If
                    Next
                End If

                '■ノンブル不使用
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_NumbleUse, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_NumbleUse = WorkStringSplit(0)
                    End If
                End If

                ' Each part becomes "Y" when it reads "True" or "Y" in any case, and empty
                ' otherwise, with NumbleKugiri kept between parts. If no part is true, the whole
                ' value is "". With ",", "True" & vbTab & "False" & vbTab & "y" gives "Y,,Y".
                KakoOutput = Split(OutData.OUT_NumbleUse, vbTab)
                OutData.OUT_NumbleUse = ""
                MainFlgHyoujiFlg = False
                For I = 0 To UBound(KakoOutput)
                    If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                        OutData.OUT_NumbleUse = OutData.OUT_NumbleUse & "Y"
                        MainFlgHyoujiFlg = True
                    End If

                    If I <> UBound(KakoOutput) Then
                        OutData.OUT_NumbleUse = OutData.OUT_NumbleUse & NumbleKugiri
                    End If
                Next
                If MainFlgHyoujiFlg = False Then
                    OutData.OUT_NumbleUse = ""
                End If

                '■分類
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Bunrui, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Bunrui = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Bunrui
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Bunrui = WorkString

                '■id
                WorkString = OutData.OUT_id
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_id = WorkString

                '■索引対象
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_SakuinTaisho, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_SakuinTaisho = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_SakuinTaisho
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_SakuinTaisho = WorkString

                '■段番号
                WorkString = OutData.OUT_DanNo
                ' Only tabs are replaced in Out_段番号. With ", " the value "1-2" & vbTab & "5"
                ' becomes "1-2, 5".
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_DanNo = WorkString

                '■メイン
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_MainFlg, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_MainFlg = WorkStringSplit(0)
                    End If
                End If

                ' The collapse runs before the flag conversion, so with MatomeFlg "True" & vbTab &
                ' "True" gives a single "Y" rather than two.
                KakoOutput = Split(OutData.OUT_MainFlg, vbTab)
                OutData.OUT_MainFlg = ""
                MainFlgHyoujiFlg = False
                For I = 0 To UBound(KakoOutput)
                    If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                        OutData.OUT_MainFlg = OutData.OUT_MainFlg & "Y"
                        MainFlgHyoujiFlg = True
                    End If

                    If I <> UBound(KakoOutput) Then
                        OutData.OUT_MainFlg = OutData.OUT_MainFlg & NumbleKugiri
                    End If
                Next
                If MainFlgHyoujiFlg = False Then
                    OutData.OUT_MainFlg = ""
                End If


                '■メイン列
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Main1, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Main1 = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Main1
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Main1 = WorkString

                '■メイン列2
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_Main2, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_Main2 = WorkStringSplit(0)
                    End If
                End If

                WorkString = OutData.OUT_Main2
                WorkString = Replace(WorkString, vbTab, NumbleKugiri)
                OutData.OUT_Main2 = WorkString

                '■索引削除
                If MatomeFlg = True Then
                    'フィールド内にタブ区切りの値が複数あれば分割してチェック
                    WorkBoolean = True

                    WorkStringSplit = Split(OutData.OUT_SakuinDelete, vbTab)
                    For I = 1 To UBound(WorkStringSplit)
                        If WorkStringSplit(0) <> WorkStringSplit(I) Then
                            WorkBoolean = False
                            Exit For
                        End If
                    Next

                    If WorkBoolean = True Then
                        OutData.OUT_SakuinDelete = WorkStringSplit(0)
                    End If
                End If

                ' Only "True" and "Y" count as true. Any other text, such as "1", is treated as
                ' false and blanked.
                KakoOutput = Split(OutData.OUT_SakuinDelete, vbTab)
                OutData.OUT_SakuinDelete = ""
                MainFlgHyoujiFlg = False
                For I = 0 To UBound(KakoOutput)
                    If LCase(KakoOutput(I)) = LCase("True") Or LCase(KakoOutput(I)) = LCase("Y") Then
                        OutData.OUT_SakuinDelete = OutData.OUT_SakuinDelete & "Y"
                        MainFlgHyoujiFlg = True
                    End If

                    If I <> UBound(KakoOutput) Then
                        OutData.OUT_SakuinDelete = OutData.OUT_SakuinDelete & NumbleKugiri
                    End If
                Next
                If MainFlgHyoujiFlg = False Then
                    OutData.OUT_SakuinDelete = ""
                End If

                ' The row is written only after every member has been processed.
                KakoDataTable.Rows(WorkLong).Item("Out_索引ID") = OutData.OUT_SakuinID
                KakoDataTable.Rows(WorkLong).Item("Out_よみ") = OutData.OUT_Yomi
                KakoDataTable.Rows(WorkLong).Item("Out_よみ頭文字") = OutData.OUT_Yomi_Kashira
                KakoDataTable.Rows(WorkLong).Item("Out_キー") = OutData.OUT_Key
                KakoDataTable.Rows(WorkLong).Item("Out_印刷") = OutData.OUT_Print
                KakoDataTable.Rows(WorkLong).Item("Out_関係") = OutData.OUT_Kankei
                KakoDataTable.Rows(WorkLong).Item("Out_ノンブル不使用") = OutData.OUT_NumbleUse
                KakoDataTable.Rows(WorkLong).Item("Out_分類") = OutData.OUT_Bunrui
                KakoDataTable.Rows(WorkLong).Item("Out_id") = OutData.OUT_id
                KakoDataTable.Rows(WorkLong).Item("Out_索引対象") = OutData.OUT_SakuinTaisho
                KakoDataTable.Rows(WorkLong).Item("Out_段番号") = OutData.OUT_DanNo
                KakoDataTable.Rows(WorkLong).Item("Out_メイン") = OutData.OUT_MainFlg
                KakoDataTable.Rows(WorkLong).Item("Out_メイン列") = OutData.OUT_Main1
                KakoDataTable.Rows(WorkLong).Item("Out_メイン列2") = OutData.OUT_Main2
                KakoDataTable.Rows(WorkLong).Item("Out_索引削除") = OutData.OUT_SakuinDelete

            Next

            ' True is returned only after every row has been written back from OutData.
            F_KakoOutFieldDataTable2 = True

        Catch ex As Exception
            F_KakoOutFieldDataTable2 = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Collapses a tab-separated field to one value when all its nonempty parts are equal; empty
    ''' parts are ignored. "A" &amp; vbTab &amp; vbTab &amp; "A" becomes "A", and "A" &amp; vbTab
    ''' &amp; "B" stays as it is. A field of tabs only becomes "". FieldString is changed in place.
    ''' </summary>
    Public Function F_MatomeField(ByRef FieldString As String) As Boolean
        '********************************************************************************
        '　機能：フィールド内のタブ区切りの文字が全て同じなら一つにまとめる
        '　引数：FieldString   : 対象文字列
        '　戻値：成否（True,False）
        '********************************************************************************
        Dim I As Integer
        Dim SeikeiData() As String
        ' TandokuMaeData holds the last nonempty part seen, and that is the value the field
        ' collapses to.
        Dim TandokuMaeData As String = ""
        Dim OneMain As Boolean

        'Fieldに複数のタブがあったとき、タブごとの文字が同じであったらまとめる
        OneMain = True

        Try
            ' Example: vbTab & "A" & vbTab & "A" splits into "", "A" and "A". The empty part is
            ' passed over, both "A"s match, and the field becomes "A".
            SeikeiData = Split(FieldString, vbTab)

            'フィールドの文字が全て一緒なら一つにまとめる
            For I = 0 To UBound(SeikeiData)
                ' A part is compared only once a nonempty reference exists, so leading empty parts
                ' never cause a mismatch.
                If SeikeiData(I) <> "" And TandokuMaeData <> "" Then
                    If TandokuMaeData <> SeikeiData(I) Then
                        ' The first mismatch stops the scan and leaves FieldString exactly as it
                        ' was passed in.
                        OneMain = False
                        Exit For
                    End If
                End If
                ' Only nonempty parts become the reference, so an empty part never breaks the
                ' match.
                If SeikeiData(I) <> "" Then TandokuMaeData = SeikeiData(I)
            Next

            If OneMain = True Then
                ' A value with no tab also reaches this line and is rewritten to itself, and ""
                ' stays "".
                FieldString = TandokuMaeData
            End If

            F_MatomeField = True

        Catch ex As Exception
            ' Only an exception gives False. A field that does not collapse still returns True.
            F_MatomeField = False
            Exit Function
        End Try
    End Function
End Module
