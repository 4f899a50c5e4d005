' Compares each settings group of the current parameter set g_B2iPARAData against the snapshot
' g_B2iPARADataSaveZumi, and returns True when every compared field in that group matches and
' False at the first difference. Each function works the same way: it sets its result to True,
' then checks single fields and list counts in a fixed order, and walks lists element by element
' only after their counts have matched. The edit check hands its table comparison to
' F_CheckSaveValue_Main_Edit_DataTable. That function overwrites DBNull cells with empty strings
' in both data tables before it compares them, so calling it changes both tables. The environment
' check ends by delegating to F_CheckSaveValue_KANKYO_TableFolder.
Option Strict Off
Option Explicit On 

Imports VB = Microsoft.VisualBasic

Partial Module mdlLoadSave

    '==================================================================
    '   機能  : 「出力タグ」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Kako() As Boolean

        ' Loop index for UseIndexList. The count check below has already run when the loop starts,
        ' so every i is a valid position in both lists.
        Dim i As Long


        ' The result starts as True and is switched to False, with Exit Function, at the first
        ' mismatch. Fields after that one are never read, and the order of the checks only decides
        ' which field stops the scan, not the final result.
        F_CheckSaveValue_Main_Kako = True

        '出力タイトル
        If g_B2iPARAData.Para_Main_OutTab.AddTitle <> g_B2iPARADataSaveZumi.Para_Main_OutTab.AddTitle Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '要素数
        If g_B2iPARAData.Para_Main_OutTab.UseIndexList.Count <> g_B2iPARADataSaveZumi.Para_Main_OutTab.UseIndexList.Count Then
            ' Comparing counts first stops the element loop from reading past the end of the saved
            ' list. For example, 3 current entries against 2 saved entries return False here,
            ' before index 2 is ever read.
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '各要素
        For i = 0 To g_B2iPARAData.Para_Main_OutTab.UseIndexList.Count - 1
            ' Elements are compared by position, so the same indices in a different order count as
            ' a change. For example, {1,2} against {2,1} returns False at i = 0.
            If g_B2iPARAData.Para_Main_OutTab.UseIndexList(i) _
                <> g_B2iPARADataSaveZumi.Para_Main_OutTab.UseIndexList(i) Then
                F_CheckSaveValue_Main_Kako = False
                Exit Function
            End If
        Next i

        '過去用索引を使用するか
        If g_B2iPARAData.Para_Main_OutTab.KakoUse <> g_B2iPARADataSaveZumi.Para_Main_OutTab.KakoUse Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '過去用索引区切り
        If g_B2iPARAData.Para_Main_OutTab.KakoUse_Kugiri _
            <> g_B2iPARADataSaveZumi.Para_Main_OutTab.KakoUse_Kugiri Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '連番使用チェック
        If g_B2iPARAData.Para_Main_OutTab.RenbanUse <> g_B2iPARADataSaveZumi.Para_Main_OutTab.RenbanUse Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '連番使用時文字
        If g_B2iPARAData.Para_Main_OutTab.RenbanUse_Dash <> g_B2iPARADataSaveZumi.Para_Main_OutTab.RenbanUse_Dash Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        'ソート一致を除去
        If g_B2iPARAData.Para_Main_OutTab.SortSame <> g_B2iPARADataSaveZumi.Para_Main_OutTab.SortSame Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        'ソート名称
        If g_B2iPARAData.Para_Main_OutTab.SORTName <> g_B2iPARADataSaveZumi.Para_Main_OutTab.SORTName Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '出力ファイル名
        If g_B2iPARAData.Para_Main_OutTab.OutFile <> g_B2iPARADataSaveZumi.Para_Main_OutTab.OutFile Then
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

        '処理終了後は出力ファイルを表示する
        If g_B2iPARAData.Para_Main_OutTab.OpenOutFile <> g_B2iPARADataSaveZumi.Para_Main_OutTab.OpenOutFile Then
            ' This is the last field of the group. Getting past this If without a mismatch leaves
            ' the True that was set at the start.
            F_CheckSaveValue_Main_Kako = False
            Exit Function
        End If

    End Function

    '==================================================================
    '   機能  : 「出力背景」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Back() As Boolean

        Dim i As Long


        ' Same pattern as the tag check: one flag, then the entries of the file list in pairs,
        ' then the closing flag.
        F_CheckSaveValue_Main_Back = True

        '一覧画面上の選択位置を復元
        If g_B2iPARAData.Para_Main_Back.CPOSIkeep <> g_B2iPARADataSaveZumi.Para_Main_Back.CPOSIkeep Then
            F_CheckSaveValue_Main_Back = False
            Exit Function
        End If

        '背景ファイル一覧
        If g_B2iPARAData.Para_Main_Back.BackFileList.Count <> g_B2iPARADataSaveZumi.Para_Main_Back.BackFileList.Count Then
            ' The count guard keeps BackFileList(i) inside the saved list during the loop below.
            F_CheckSaveValue_Main_Back = False
            Exit Function
        End If
        ' Each entry must match in both FileName and SectionName at the same position. The same
        ' file listed with a different section, or two entries swapped, still counts as a change.
        For i = 0 To g_B2iPARAData.Para_Main_Back.BackFileList.Count - 1
            '背景ファイル名
            If g_B2iPARAData.Para_Main_Back.BackFileList(i).FileName _
                <> g_B2iPARADataSaveZumi.Para_Main_Back.BackFileList(i).FileName Then
                F_CheckSaveValue_Main_Back = False
                Exit Function
            End If

            'セクション名
            If g_B2iPARAData.Para_Main_Back.BackFileList(i).SectionName _
                <> g_B2iPARADataSaveZumi.Para_Main_Back.BackFileList(i).SectionName Then
                F_CheckSaveValue_Main_Back = False
                Exit Function
            End If
        Next i

        '処理終了後は出力ファイルを表示する
        If g_B2iPARAData.Para_Main_Back.OpenOutFile <> g_B2iPARADataSaveZumi.Para_Main_Back.OpenOutFile Then
            F_CheckSaveValue_Main_Back = False
            Exit Function
        End If

    End Function

    '==================================================================
    '   機能  : 「出力編集」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '   備考  : メインのDataGridViewのデータは対象外
    '==================================================================
    Public Function F_CheckSaveValue_Main_Edit() As Boolean

        Dim i As Long

        ' Unlike the other group checks, a match here also needs the data table comparison at the
        ' end. That comparison runs only after the sort name, the fixed column value and every
        ' column width have passed.
        F_CheckSaveValue_Main_Edit = True

        '2015.01追加 ソートタイプ
        If g_B2iPARAData.Para_Main_Edit.SORTName <> g_B2iPARADataSaveZumi.Para_Main_Edit.SORTName Then
            F_CheckSaveValue_Main_Edit = False
            Exit Function
        End If

        ' IndexList_FixCol is compared as a single value, while the column widths below are
        ' compared one list entry at a time.
        If g_B2iPARAData.Para_Main_Edit.IndexList_FixCol <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexList_FixCol Then
            F_CheckSaveValue_Main_Edit = False
            Exit Function
        End If

        'カラム表示幅
        If g_B2iPARAData.Para_Main_Edit.IndexList_ColView.Count <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexList_ColView.Count Then
            F_CheckSaveValue_Main_Edit = False
            Exit Function
        End If
        ' Widths are matched by position. The same widths in a different column order make the
        ' result False.
        For i = 0 To g_B2iPARAData.Para_Main_Edit.IndexList_ColView.Count - 1
            If g_B2iPARAData.Para_Main_Edit.IndexList_ColView(i) _
                <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexList_ColView(i) Then
                F_CheckSaveValue_Main_Edit = False
                Exit Function
            End If
        Next i

        ' Called last, so the DBNull replacement inside it happens only when every other edit
        ' setting matched. An earlier mismatch leaves both tables untouched.
        If F_CheckSaveValue_Main_Edit_DataTable() = False Then
            F_CheckSaveValue_Main_Edit = False
            Exit Function
        End If
    End Function

    '==================================================================
    '   機能  : 「出力編集」データテーブルが変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Edit_DataTable() As Boolean

        Dim i_Row As Integer

        ' The result starts as True and becomes False at the first differing count or cell.
        F_CheckSaveValue_Main_Edit_DataTable = True


        '行数
        If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows.Count _
                                            And g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows.Count > 0 Then
            ' A differing row count counts as a change only while the saved table has at least one
            ' row. For example, 0 saved rows against 5 current rows passes this test, and the row
            ' loop below is then skipped, so the result stays True as long as the column counts
            ' match.
            F_CheckSaveValue_Main_Edit_DataTable = False
            Exit Function
        End If

        'カラム数
        If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Columns.Count <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Columns.Count Then
            ' Column counts must match whether or not either table has rows.
            F_CheckSaveValue_Main_Edit_DataTable = False
            Exit Function
        End If

        ' Rows are compared only when both tables hold the same number of rows. The only way to
        ' get here with different counts is an empty saved table, which skips this block.
        If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count = g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows.Count Then
            ' Rows are paired by index, so the same rows in a different order count as a change.
            For i_Row = 0 To g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count - 1
                '各行（外字、除外、注はNULLを廃止）
                If IsDBNull(g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ")) Then
                    ' A DBNull cell is overwritten with an empty string, so a null and an empty
                    ' value compare as equal. The assignment changes the cell in the table reached
                    ' through g_B2iPARAData, and DataRow marks an Unchanged row as Modified when
                    ' this happens.
                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ") = ""
                End If

                If IsDBNull(g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー")) Then
                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー") = ""
                End If

                If IsDBNull(g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷")) Then
                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷") = ""
                End If


                If IsDBNull(g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係")) Then
                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係") = ""
                End If
                '↑ここまで外字、注、除外関連

                If IsDBNull(g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類")) Then
                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類") = ""
                End If

                ' The saved snapshot's table gets the same replacement for the same five columns.
                ' After this, both sides of each comparison below hold either a value or an empty
                ' string in these columns.
                If IsDBNull(g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ")) Then
                    g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ") = ""
                End If
                If IsDBNull(g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー")) Then
                    g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー") = ""
                End If

                If IsDBNull(g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷")) Then
                    g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷") = ""
                End If


                If IsDBNull(g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係")) Then
                    g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係") = ""
                End If
                '↑ここまで外字、注、除外関連

                If IsDBNull(g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類")) Then
                    g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類") = ""
                End If

                ' One combined test covers eight columns, and a single differing cell makes the
                ' function return False. ノンブル不使用, 索引削除 and メイン are compared as stored, without the
                ' empty-string replacement. With Option Strict Off the cells are compared as
                ' Object values at run time. Or evaluates every operand, so every cell in the row
                ' is read even after one has already differed.
                If g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("よみ") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("キー") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("印刷") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("関係") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("ノンブル不使用") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("ノンブル不使用") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("分類") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("索引削除") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("索引削除") _
                    Or g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("メイン") <> g_B2iPARADataSaveZumi.Para_Main_Edit.IndexDataTable.Rows(i_Row).Item("メイン") _
                    Then
                    F_CheckSaveValue_Main_Edit_DataTable = False
                    Exit Function
                End If
            Next i_Row
        End If

    End Function

    '==================================================================
    '   機能  : 「出力マーカー」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Marker() As Boolean

        Dim i As Long


        ' The checks run in this order: two flags, the ID command list, the settings file name,
        ' the marker file list, then the open-after-processing flag.
        F_CheckSaveValue_Main_Marker = True

        'ブックマーカーコマンドを使用する
        If g_B2iPARAData.Para_Main_Marker.MarkerStyleUse <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerStyleUse Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If

        'マーカー一致用を別処理
        If g_B2iPARAData.Para_Main_Marker.MarkerSame <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerSame Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If

        'ID一覧
        If g_B2iPARAData.Para_Main_Marker.IDCommand.Count <> g_B2iPARADataSaveZumi.Para_Main_Marker.IDCommand.Count Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If
        ' The count check above makes Item(i) valid in the saved list for every i in this loop.
        For i = 0 To g_B2iPARAData.Para_Main_Marker.IDCommand.Count - 1
            ' IDCommand entries are matched by position, and only their Command value is compared.
            With g_B2iPARAData.Para_Main_Marker.IDCommand.Item(i)
                'ID区分
                If .Command <> g_B2iPARADataSaveZumi.Para_Main_Marker.IDCommand.Item(i).Command Then
                    F_CheckSaveValue_Main_Marker = False
                    Exit Function
                End If
            End With
        Next

        '設定ファイル名
        If g_B2iPARAData.Para_Main_Marker.MarkerCommand <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerCommand Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If

        'マーカーファイル一覧
        If g_B2iPARAData.Para_Main_Marker.MarkerFileList.Count <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerFileList.Count Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If
        ' Marker files are compared like the background files: FileName and SectionName, position
        ' by position.
        For i = 0 To g_B2iPARAData.Para_Main_Marker.MarkerFileList.Count - 1
            'ファイル名
            If g_B2iPARAData.Para_Main_Marker.MarkerFileList(i).FileName _
                <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerFileList(i).FileName Then
                F_CheckSaveValue_Main_Marker = False
                Exit Function
            End If

            'セクション名
            If g_B2iPARAData.Para_Main_Marker.MarkerFileList(i).SectionName _
                <> g_B2iPARADataSaveZumi.Para_Main_Marker.MarkerFileList(i).SectionName Then
                F_CheckSaveValue_Main_Marker = False
                Exit Function
            End If
        Next i

        '処理終了後は出力ファイルを表示する
        If g_B2iPARAData.Para_Main_Marker.OpenOutFile <> g_B2iPARADataSaveZumi.Para_Main_Marker.OpenOutFile Then
            F_CheckSaveValue_Main_Marker = False
            Exit Function
        End If
    End Function

    '==================================================================
    '   機能  : 「画面表示設定」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Screen() As Boolean


        ' TreeViewIndex is the only field this check reads.
        F_CheckSaveValue_Main_Screen = True

        'ツリー表示か一覧表示か
        If g_B2iPARAData.Para_Main_Screen.TreeViewIndex <> g_B2iPARADataSaveZumi.Para_Main_Screen.TreeViewIndex Then
            F_CheckSaveValue_Main_Screen = False
            Exit Function
        End If

    End Function


    '==================================================================
    '   機能  : 「入力」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_Main_Input() As Boolean

        Dim i As Long

        ' The input file list is checked first, count and then entries. The index output file name
        ' is compared only after every entry matches.
        F_CheckSaveValue_Main_Input = True

        '編集済みテキスト一覧
        If g_B2iPARAData.Para_Main_Input.InFileList.Count <> g_B2iPARADataSaveZumi.Para_Main_Input.InFileList.Count Then
            F_CheckSaveValue_Main_Input = False
            Exit Function
        End If
        ' Entries are paired by index, so reordering the input files counts as a change.
        For i = 0 To g_B2iPARAData.Para_Main_Input.InFileList.Count - 1
            'ファイル名
            If g_B2iPARAData.Para_Main_Input.InFileList(i).FileName _
                <> g_B2iPARADataSaveZumi.Para_Main_Input.InFileList(i).FileName Then
                F_CheckSaveValue_Main_Input = False
                Exit Function
            End If

            'セクション名
            If g_B2iPARAData.Para_Main_Input.InFileList(i).SectionName _
                <> g_B2iPARADataSaveZumi.Para_Main_Input.InFileList(i).SectionName Then
                F_CheckSaveValue_Main_Input = False
                Exit Function
            End If
        Next i

        '索引出力ファイル名
        If g_B2iPARAData.Para_Main_Input.SakuOutFileName <> g_B2iPARADataSaveZumi.Para_Main_Input.SakuOutFileName Then
            ' Reached only when every input file entry matched.
            F_CheckSaveValue_Main_Input = False
            Exit Function
        End If
    End Function

    '==================================================================
    '   機能  : 「出力フォルダ」設定値が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_OutFolder() As Boolean

        ' Eleven single fields are compared in turn, and no lists are involved. The first field
        ' that differs returns False, and later fields are not read.
        F_CheckSaveValue_OutFolder = True

        '入力フォルダと同じ
        If g_B2iPARAData.Para_OutFolder.SameInFile <> g_B2iPARADataSaveZumi.Para_OutFolder.SameInFile Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'niniフォルダ
        If g_B2iPARAData.Para_OutFolder.NiniFolder <> g_B2iPARADataSaveZumi.Para_OutFolder.NiniFolder Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'niniフォルダ名(セパレータ)
        If g_B2iPARAData.Para_OutFolder.NiniFolderName <> g_B2iPARADataSaveZumi.Para_OutFolder.NiniFolderName Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        '書名フォルダへ索引ファイル追加
        If g_B2iPARAData.Para_OutFolder.BookTagAddSakuin <> g_B2iPARADataSaveZumi.Para_OutFolder.BookTagAddSakuin Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'マーカーファイルに文字列を追加する 'ID
        If g_B2iPARAData.Para_OutFolder.ID_AddString <> g_B2iPARADataSaveZumi.Para_OutFolder.ID_AddString Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        '過去用索引フォルダ
        If g_B2iPARAData.Para_OutFolder.KakoSakuin <> g_B2iPARADataSaveZumi.Para_OutFolder.KakoSakuin Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'Marker
        If g_B2iPARAData.Para_OutFolder.Marker_AddString <> g_B2iPARADataSaveZumi.Para_OutFolder.Marker_AddString Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'Back
        If g_B2iPARAData.Para_OutFolder.Back_AddString <> g_B2iPARADataSaveZumi.Para_OutFolder.Back_AddString Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        '一太郎形式索引情報ファイル名称 _SmooothSakuin.txt
        If g_B2iPARAData.Para_OutFolder.SakuinInfoFile <> g_B2iPARADataSaveZumi.Para_OutFolder.SakuinInfoFile Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        'タグ情報に変換して書込む
        If g_B2iPARAData.Para_OutFolder.TagConv <> g_B2iPARADataSaveZumi.Para_OutFolder.TagConv Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

        '入力にセットしたファイルを使用する
        If g_B2iPARAData.Para_OutFolder.PreInput <> g_B2iPARADataSaveZumi.Para_OutFolder.PreInput Then
            F_CheckSaveValue_OutFolder = False
            Exit Function
        End If

    End Function

    '==================================================================
    '   機能  : 「環境設定」が変わったかどうかチェック
    '   返り  : 結果（ True:同じ False:異なる）
    '==================================================================
    Public Function F_CheckSaveValue_KANKYO() As Boolean

        ' Five fields are compared in turn, then the table folder check is delegated. Any False
        ' stops the scan.
        F_CheckSaveValue_KANKYO = True

        'ログを指定する
        If g_B2iPARAData.Para_KANKYO.Log_Output <> g_B2iPARADataSaveZumi.Para_KANKYO.Log_Output Then
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

        '成功時はログを削除する
        If g_B2iPARAData.Para_KANKYO.Log_SuccessDel <> g_B2iPARADataSaveZumi.Para_KANKYO.Log_SuccessDel Then
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

        '使用するMCB2.dllバージョン
        If g_B2iPARAData.Para_KANKYO.MCB2_Version <> g_B2iPARADataSaveZumi.Para_KANKYO.MCB2_Version Then
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

        'Add ver1.09  「拡」の異体字テーブルを別保存
        If g_B2iPARAData.Para_KANKYO.KakusuTableSave <> g_B2iPARADataSaveZumi.Para_KANKYO.KakusuTableSave Then
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

        '2010.11.30 追加
        If g_B2iPARAData.Para_KANKYO.TableFolder <> g_B2iPARADataSaveZumi.Para_KANKYO.TableFolder Then
            ' TableFolder is compared as a value here. The call below checks the same group
            ' further.
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

        ' The result of F_CheckSaveValue_KANKYO_TableFolder becomes part of this group's result.
        ' It is called only when the five fields above all match.
        If F_CheckSaveValue_KANKYO_TableFolder() = False Then
            F_CheckSaveValue_KANKYO = False
            Exit Function
        End If

    End Function

End Module
