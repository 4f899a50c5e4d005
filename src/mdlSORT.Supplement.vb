' Fills in the blank sort fields of each index row and writes the results back into ST_ and SUP_
' columns of the same DataTable. F_SupplementAutoData turns DBNull into "" and strips a leading
' "\/" from print, reading and index target. It then lets a row with an empty reading, key,
' relation, print or classification copy that value from the earliest earlier row with the same
' index target or print. When no reading can be found it can ask the user and also patch the
' shared edit table. F_NonSupplementDataSet copies existing ST_ values into SUP_ columns without
' any inference, and the structures hold these per-row working values.
Partial Module mdlSORT

    ''' <summary>
    ''' 省略データの自動登録処理
    ''' </summary>
    Public Function F_SupplementAutoData(ByRef SORTDataTable As System.Data.DataTable, ByVal YomiInputFilg As Boolean, ByRef ErrMessage As String, ByVal SORTName As String) As Boolean

        Dim RowData As System.Data.DataRow

        ' Holds one working record per row, indexed by row position, so a later row can read the
        ' already completed values of any earlier row.
        Dim SORTpara() As T_IndexPara

        ' Starts at -1 and is incremented at the top of each pass, so the first row is slot 0 and
        ' index always equals the current row's position.
        Dim index As Long

        Dim SakuinFlg As Boolean
        Dim printFlg As Boolean
        Dim i As Integer
        Dim j As Long

        ' Set when a row's reading is empty and no earlier row can supply one; it drives the
        ' dialog and the abort logic.
        Dim EnkeiFlg As Boolean
        ' True only when SORTName equals an entry of g_DefSortName; the search stops at the first
        ' match.
        Dim DefFlg As Boolean

        ' Receives the reading typed into the dialog.
        Dim Shusei As String = ""


        'エラーメッセージのクリア
        ErrMessage = ""

        SakuinFlg = False
        printFlg = False

        index = -1
        DefFlg = False


        ' VB ReDim takes an upper bound, so this gives Rows.Count + 1 slots and every row index
        ' fits; with zero rows the loop body never runs and the function returns True.
        ReDim SORTpara(SORTDataTable.Rows.Count)


        '定義ファイルにあるソート名かの検索 
        For i = 0 To UBound(g_DefSortName)
            If SORTName = g_DefSortName(i) Then
                DefFlg = True
                Exit For
            End If
        Next

        Try

            ' Rows are handled in table order, and each row only looks back at rows before it, so
            ' row order decides which row acts as the source of copied values.
            For Each RowData In SORTDataTable.Rows
                index += 1
                '索引ID
                Try
                    ' Each read column is changed from DBNull to "" in the row itself, so the
                    ' string comparisons and Left/Mid calls below never see DBNull.
                    If IsDBNull(RowData.Item("索引ID")) Then
                        RowData.Item("索引ID") = ""
                    End If

                    If IsDBNull(RowData.Item("よみ")) Then
                        RowData.Item("よみ") = ""
                    End If

                    If IsDBNull(RowData.Item("キー")) Then
                        RowData.Item("キー") = ""
                    End If

                    If IsDBNull(RowData.Item("印刷")) Then
                        RowData.Item("印刷") = ""
                    End If

                    If IsDBNull(RowData.Item("関係")) Then
                        RowData.Item("関係") = ""
                    End If

                    If IsDBNull(RowData.Item("分類")) Then
                        RowData.Item("分類") = ""
                    End If

                    If IsDBNull(RowData.Item("id")) Then
                        RowData.Item("id") = ""
                    End If

                    If IsDBNull(RowData.Item("索引対象")) Then
                        RowData.Item("索引対象") = ""
                    End If
                    If IsDBNull(RowData.Item("ST_Yomi_Kashira")) Then
                        RowData.Item("ST_Yomi_Kashira") = ""
                    End If

                    ' Row values are converted to String as they are stored in the String fields
                    ' of the working record.
                    SORTpara(index).SakuinID = RowData.Item("索引ID")

                    'よみの設定
                    SORTpara(index).Yomi = RowData.Item("よみ")

                    'キーの設定
                    SORTpara(index).Key = RowData.Item("キー")

                    '印刷の設定
                    SORTpara(index).Print = RowData.Item("印刷")

                    SORTpara(index).Kankei = RowData.Item("関係")

                    'numbleflgはib2で不要
                    SORTpara(index).Bunrui = RowData.Item("分類")

                    'id
                    SORTpara(index).id = RowData.Item("id")

                    'index_main1
                    SORTpara(index).SakuinTaisho = RowData.Item("索引対象")

                    '最初の索引対象
                    SORTpara(index).FirstSakuinTaisyo = -1

                    '最初の印刷
                    SORTpara(index).FirstPrint = -1

                    ' Keeps the relation as it was read, so the relation step tests the row's own
                    ' value and not anything filled in later.
                    SORTpara(index).Kankei_ORG = SORTpara(index).Kankei

                    SORTpara(index).Yomi_Kashira = RowData.Item("ST_Yomi_Kashira")
                    SORTpara(index).Yomi_ORG = SORTpara(index).Yomi


                    '印刷がソート記号"\/"で始まっている場合の条件
                    If Left(SORTpara(index).Print, 2) = "\/" Then
                        ' Mid from position 3 drops the two marker characters, e.g. "\/ABC"
                        ' becomes "ABC". Stripping happens before the look-back search, so "\/ABC"
                        ' and "ABC" count as equal there.
                        SORTpara(index).Print = Mid(SORTpara(index).Print, 3)
                    End If

                    '読みがソート記号"\/"で始まっている場合の条件
                    If Left(SORTpara(index).Yomi, 2) = "\/" Then
                        SORTpara(index).Yomi = Mid(SORTpara(index).Yomi, 3)
                    End If

                    '索引対象がソート記号"\/"で始まっている場合の条件
                    If Left(SORTpara(index).SakuinTaisho, 2) = "\/" Then
                        SORTpara(index).SakuinTaisho = Mid(SORTpara(index).SakuinTaisho, 3)
                    End If

                Catch ex As Exception
                    ' Any failure while reading columns ends the whole run; rows handled before
                    ' this one keep the values already written to them.
                    ErrMessage = "データのセットに失敗しました。"
                    Return False
                End Try


                '同ファイル内の最初の索引対象と印刷を探す 
                If index > 0 Then

                    ' Reset for each row, so the search below finds the first match for this row
                    ' only.
                    SakuinFlg = False
                    printFlg = False

                    ' Scanning from 0 upward makes the earliest matching row the source. For
                    ' example, if rows 0 and 2 both have target "A", row 3 with target "A" gets
                    ' FirstSakuinTaisyo = 0.
                    For j = 0 To index - 1

                        ' Empty targets also compare equal, so a row with an empty index target
                        ' links to the first earlier row whose target is also empty.
                        If SORTpara(index).SakuinTaisho = SORTpara(j).SakuinTaisho And SakuinFlg = False Then
                            SORTpara(index).FirstSakuinTaisyo = j
                            SakuinFlg = True
                        End If

                        ' An empty print never searches, so FirstPrint stays -1 for rows without a
                        ' print value.
                        If SORTpara(index).Print <> "" And printFlg = False Then
                            If SORTpara(index).Print = SORTpara(j).Print Then
                                SORTpara(index).FirstPrint = j
                                printFlg = True
                            End If
                        End If

                        ' Stops early once both sources are found; otherwise the scan runs to the
                        ' row before this one.
                        If SakuinFlg = True And printFlg = True Then
                            Exit For
                        End If
                    Next
                End If


                Try
                    EnkeiFlg = False

                    'よみの設定
                    If SORTpara(index).Yomi = "" Then

                        ' Reading rules: with no matching target, a reading comes only from a
                        ' matching print; with a matching target, an empty print takes the target
                        ' match's reading, and a print that matches an earlier row takes that
                        ' row's reading.
                        If SORTpara(index).FirstSakuinTaisyo = -1 Then
                            ' Nothing to inherit from: there is either no print, or a print that
                            ' no earlier row shares.
                            If SORTpara(index).Print = "" Or (SORTpara(index).Print <> "" And SORTpara(index).FirstPrint = -1) Then
                                EnkeiFlg = True
                            Else
                                If SORTpara(index).FirstPrint > -1 Then
                                    ' Copies the earlier row's final reading, which was already
                                    ' stripped and filled when that row was handled.
                                    SORTpara(index).Yomi = SORTpara(SORTpara(index).FirstPrint).Yomi
                                End If
                            End If
                        Else
                            If SORTpara(index).Print = "" Then
                                ' Example: row 0 has target "A", print "P" and reading "えい"; row 1
                                ' has target "A", an empty print and an empty reading, so it gets
                                ' "えい" from row 0.
                                SORTpara(index).Yomi = SORTpara(SORTpara(index).FirstSakuinTaisyo).Yomi
                            Else
                                ' The target matches, but a print no earlier row shares means this
                                ' row is treated as having no source.
                                If SORTpara(index).FirstPrint = -1 Then
                                    EnkeiFlg = True
                                Else
                                    SORTpara(index).Yomi = SORTpara(SORTpara(index).FirstPrint).Yomi
                                End If
                            End If
                        End If


                    End If

                    If EnkeiFlg = True And YomiInputFilg = True And g_MessageMode = True Then

                        If g_ProgressVisible = True Then
                            g_frmProgressBar.Visible = False
                        End If

                        ' The row position, key, stripped target and print are passed to the
                        ' dialog; a True result means Shusei holds the entered reading.
                        If F_InputYomiDialog(index, Shusei,
                                             SORTpara(index).Key,
                                             SORTpara(index).SakuinTaisho,
                                             SORTpara(index).Print,
                                             ErrMessage) = True Then
                            SORTpara(index).Yomi = Shusei
                            ' A typed reading replaces any stored one, so the ST_ and SUP_
                            ' Yomi_Kashira columns are written empty for this row.
                            SORTpara(index).Yomi_Kashira = ""
                            SORTpara(index).Yomi_ORG = Shusei

                            '編集中のdatatableの変更個所を修正
                            For intCtr As Integer = 0 To g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows.Count - 1
                                ' Matches on id and updates only the first edit-table row with
                                ' that id, so the edit screen shows the reading that was entered.
                                If SORTpara(index).id = g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(intCtr).Item("id") Then
                                    g_B2iPARAData.Para_Main_Edit.IndexDataTable.Rows(intCtr).Item("よみ") = Shusei
                                    Exit For
                                End If
                            Next
                        Else
                            ' Cancelling or failing the dialog stops the whole run with False;
                            ' rows after this one are not processed at all.
                            F_MessageShow("[よみ]が未入力です。データ編集画面で確認してください。", MessageBoxButtons.OK,
                                          MessageBoxIcon.Exclamation,
                                          MessageBoxDefaultButton.Button1)

                            'キャンセル時処理
                            ErrMessage = "「よみ」の入力で処理終了が選択されました。"
                            Return False
                        End If

                        If g_ProgressVisible = True Then
                            g_frmProgressBar.Visible = True
                        End If

                    ElseIf EnkeiFlg = True And g_MessageMode = False And YomiInputFilg = True Then
                        'キャンセル時処理
                        ErrMessage = "「よみ」の入力で処理終了が選択されました。"
                        Return False
                    End If

                Catch ex As Exception
                    ErrMessage = "「よみ」がない場合の処理でエラーが発生しました。"
                    Return False
                End Try

                Try

                    'キーの設定

                    If SORTpara(index).Key = "" Then
                        ' Key inheritance follows the same sources as the reading, but an
                        ' unresolved key simply stays empty and causes no prompt or error.
                        If SORTpara(index).FirstSakuinTaisyo = -1 Then
                            If SORTpara(index).Print <> "" And SORTpara(index).FirstPrint > -1 Then
                                ' Uses the earlier row's already completed key.
                                SORTpara(index).Key = SORTpara(SORTpara(index).FirstPrint).Key
                            End If
                        Else
                            If SORTpara(index).Print = "" Then
                                SORTpara(index).Key = SORTpara(SORTpara(index).FirstSakuinTaisyo).Key
                            Else
                                If SORTpara(index).FirstPrint > -1 Then
                                    SORTpara(index).Key = SORTpara(SORTpara(index).FirstPrint).Key
                                End If
                            End If

                        End If
                    End If

                Catch ex As Exception
                    ErrMessage = "「キー」がない場合の処理でエラーが発生しました。"
                    Return False
                End Try

                Try
                    'numbleflgはib2で不要

                    '関係の設定
                    If SORTpara(index).Kankei_ORG = "" Then
                        ' Relation is filled only when the row's original value was empty. Kankei
                        ' is a String field, so the default 0 is stored as "0".
                        If SORTpara(index).FirstSakuinTaisyo = -1 Then
                            If SORTpara(index).Print = "" Then
                                SORTpara(index).Kankei = 0
                            Else
                                If SORTpara(index).FirstPrint = -1 Then
                                    SORTpara(index).Kankei = 0
                                Else
                                    ' Copies from the first earlier row with the same print.
                                    SORTpara(index).Kankei = SORTpara(SORTpara(index).FirstPrint).Kankei
                                End If
                            End If
                        Else
                            If SORTpara(index).Print = "" Or SORTpara(index).Print = Nothing Then
                                ' With a matching target and no print, the relation comes from the
                                ' first same-target row.
                                SORTpara(index).Kankei = SORTpara(SORTpara(index).FirstSakuinTaisyo).Kankei
                            Else
                                If SORTpara(index).FirstPrint = -1 Then
                                    ' A matching target with an unshared print gets the default
                                    ' rather than the target match's relation.
                                    SORTpara(index).Kankei = 0
                                Else
                                    SORTpara(index).Kankei = SORTpara(SORTpara(index).FirstPrint).Kankei
                                End If
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ErrMessage = "「関係」がない場合の処理でエラーが発生しました。"
                    Return False
                End Try

                Try

                    '印刷の設定
                    If SORTpara(index).Print = "" Then
                        ' Print is filled last, so the reading, key and relation steps above still
                        ' saw it as empty and used the target-match branches.
                        If SORTpara(index).FirstSakuinTaisyo = -1 Then
                            ' Without a target match, the row's own stripped target becomes its
                            ' print, e.g. target "\/Foo" with an empty print gives print "Foo".
                            SORTpara(index).Print = SORTpara(index).SakuinTaisho
                        Else
                            ' The earlier row's print was already filled in its own pass, so a
                            ' chain of same-target rows all end up with one print.
                            SORTpara(index).Print = SORTpara(SORTpara(index).FirstSakuinTaisyo).Print
                        End If
                    End If


                Catch ex As Exception
                    ErrMessage = "「印刷」がない場合の処理でエラーが発生しました。"
                    Return False
                End Try

                Try

                    '分類の設定
                    If SORTpara(index).Bunrui = "" And SORTpara(index).FirstSakuinTaisyo > -1 Then
                        ' Classification is inherited only through a target match, never through
                        ' print.
                        SORTpara(index).Bunrui = SORTpara(SORTpara(index).FirstSakuinTaisyo).Bunrui
                    End If
                Catch ex As Exception
                    ErrMessage = "「分類」がない場合の処理でエラーが発生しました。"
                    Return False
                End Try

                ' The same completed values go to both the ST_ and SUP_ column sets, so the two
                ' sets are identical right after this function.
                RowData.Item("ST_Yomi_Kashira") = SORTpara(index).Yomi_Kashira
                RowData.Item("ST_Yomi") = SORTpara(index).Yomi
                RowData.Item("ST_Key") = SORTpara(index).Key
                RowData.Item("ST_Print") = SORTpara(index).Print
                RowData.Item("ST_Kankei") = SORTpara(index).Kankei
                RowData.Item("ST_Bunrui") = SORTpara(index).Bunrui

                RowData.Item("SUP_Yomi_Kashira") = SORTpara(index).Yomi_Kashira
                RowData.Item("SUP_Yomi") = SORTpara(index).Yomi
                RowData.Item("SUP_Key") = SORTpara(index).Key
                RowData.Item("SUP_Print") = SORTpara(index).Print
                RowData.Item("SUP_Kankei") = SORTpara(index).Kankei
                RowData.Item("SUP_Bunrui") = SORTpara(index).Bunrui
                ' Restores the reading as originally read, including any "\/" prefix, or the
                ' dialog's reading when one was entered.
                RowData.Item("よみ") = SORTpara(index).Yomi_ORG
                ' Stores the index target without the "\/" marker.
                RowData.Item("SUP_SakuinTaisho") = SORTpara(index).SakuinTaisho

            Next
        Catch ex As Exception
            ErrMessage = "省略箇所の自動付加処理でエラーが発生しました。"
            Return False
        Finally
            ' Finally runs on every exit path, including the early Return False statements in the
            ' inner Try blocks, so this flag is set True whether the run succeeds or fails.
            g_gblnCancelFlag = True
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Fills the SUP_ columns directly from the ST_ columns of the same row, with no look-back or
    ''' inference; the only change is stripping "\/" from the index target.
    ''' </summary>
    Public Function F_NonSupplementDataSet(ByRef SORTDataTable As System.Data.DataTable, ByRef ErrMessage As String) As Boolean

        Dim RowData As System.Data.DataRow
        ' One record is reused for all rows; every field that is written back is reassigned on
        ' each row, so no values carry over from the previous row.
        Dim SORTpara As T_IndexParaSUP
        Dim Shusei As String

        'エラーメッセージのクリア
        ErrMessage = ""

        Shusei = ""
        SORTpara = Nothing

        Try

            For Each RowData In SORTDataTable.Rows
                '省略対象索引ファイル

                If IsDBNull(RowData.Item("SUP_Kakusu_SakuinTaisho")) Then
                    ' SUP_ columns that are DBNull get "", 0 or False first, matching the kind of
                    ' value each column holds.
                    RowData.Item("SUP_Kakusu_SakuinTaisho") = ""
                End If

                '省略対象のProfile
                If IsDBNull(RowData.Item("SUP_Kakusu_Print")) Then
                    RowData.Item("SUP_Kakusu_Print") = ""
                End If

                If IsDBNull(RowData.Item("SUP_Yomi_Kashira")) Then
                    RowData.Item("SUP_Yomi_Kashira") = ""
                End If

                If IsDBNull(RowData.Item("SUP_Yomi")) Then
                    RowData.Item("SUP_Yomi") = ""
                End If

                If IsDBNull(RowData.Item("SUP_Key")) Then
                    RowData.Item("SUP_Key") = ""
                End If

                If IsDBNull(RowData.Item("SUP_Print")) Then
                    RowData.Item("SUP_Print") = ""
                End If

                If IsDBNull(RowData.Item("SUP_Kankei")) Then
                    RowData.Item("SUP_Kankei") = 0
                End If

                If IsDBNull(RowData.Item("SUP_NumbleUse")) Then
                    RowData.Item("SUP_NumbleUse") = False
                End If

                If IsDBNull(RowData.Item("SUP_Bunrui")) Then
                    RowData.Item("SUP_Bunrui") = ""
                End If

                If IsDBNull(RowData.Item("SUP_NumbleNo1")) Then
                    RowData.Item("SUP_NumbleNo1") = ""
                End If

                If IsDBNull(RowData.Item("SUP_NumbleNo2")) Then
                    RowData.Item("SUP_NumbleNo2") = ""
                End If

                If IsDBNull(RowData.Item("SUP_DanNo")) Then
                    RowData.Item("SUP_DanNo") = ""
                End If

                If IsDBNull(RowData.Item("SUP_SakuinDelete")) Then
                    RowData.Item("SUP_SakuinDelete") = False
                End If

                If IsDBNull(RowData.Item("SUP_MainFlg")) Then
                    RowData.Item("SUP_MainFlg") = False
                End If

                ' The ST_ columns read here are not checked for DBNull; a DBNull in a String-typed
                ' field fails the conversion, and the outer Catch then returns False.
                SORTpara.SUP_id_file = RowData.Item("ST_id_File")
                SORTpara.SUP_id_auto = RowData.Item("ST_id_Auto")
                SORTpara.SUP_Yomi_Kashira = RowData.Item("ST_Yomi_Kashira")
                SORTpara.SUP_SakuinID = RowData.Item("索引ID")
                SORTpara.SUP_Yomi = RowData.Item("ST_Yomi")
                SORTpara.SUP_Key = RowData.Item("ST_Key")
                SORTpara.SUP_Print = RowData.Item("ST_Print")
                SORTpara.SUP_Kankei = RowData.Item("ST_Kankei")
                ' The ST_ flag and number columns are held as text here because every SUP_ field
                ' is a String.
                SORTpara.SUP_NumbleUse = RowData.Item("ST_NumbleUse")
                SORTpara.SUP_Bunrui = RowData.Item("ST_Bunrui")
                SORTpara.SUP_id = RowData.Item("ST_id")
                ' The target is taken from the raw "索引対象" column, not from an ST_ column, so it
                ' goes through its own strip below.
                SORTpara.SUP_SakuinTaisho = RowData.Item("索引対象")
                SORTpara.SUP_Kakusu_SakuinTaisho = RowData.Item("ST_Kakusu_SakuinTaisho")
                SORTpara.SUP_Kakusu_Print = RowData.Item("ST_Kakusu_Print")
                SORTpara.SUP_NumbleNo1 = RowData.Item("ST_NumbleNo1")
                SORTpara.SUP_NumbleNo2 = RowData.Item("ST_NumbleNo2")
                SORTpara.SUP_DanNo = RowData.Item("ST_DanNo")
                SORTpara.SUP_SakuinDelete = RowData.Item("ST_SakuinDelete")
                SORTpara.SUP_MainFlg = RowData.Item("ST_MainFlg")

                '索引対象がソート記号"\/"で始まっている場合の条件
                If Left(SORTpara.SUP_SakuinTaisho, 2) = "\/" Then
                    ' Same two-character strip as in F_SupplementAutoData, e.g. "\/X" becomes "X".
                    SORTpara.SUP_SakuinTaisho = Mid(SORTpara.SUP_SakuinTaisho, 3)
                End If

                '省略対象の可能性のあるファイル
                RowData.Item("SUP_id_file") = SORTpara.SUP_id_file
                ' Copies every collected value back into the matching SUP_ column of the same row.
                RowData.Item("SUP_id_auto") = SORTpara.SUP_id_auto
                RowData.Item("SUP_Yomi_Kashira") = SORTpara.SUP_Yomi_Kashira
                RowData.Item("SUP_SakuinID") = SORTpara.SUP_SakuinID
                RowData.Item("SUP_id") = SORTpara.SUP_id
                RowData.Item("SUP_SakuinTaisho") = SORTpara.SUP_SakuinTaisho
                RowData.Item("SUP_Kakusu_SakuinTaisho") = SORTpara.SUP_Kakusu_SakuinTaisho
                RowData.Item("SUP_Kakusu_Print") = SORTpara.SUP_Kakusu_Print
                RowData.Item("SUP_Yomi") = SORTpara.SUP_Yomi
                RowData.Item("SUP_Key") = SORTpara.SUP_Key
                RowData.Item("SUP_Print") = SORTpara.SUP_Print
                RowData.Item("SUP_Kankei") = SORTpara.SUP_Kankei
                RowData.Item("SUP_NumbleUse") = SORTpara.SUP_NumbleUse
                RowData.Item("SUP_Bunrui") = SORTpara.SUP_Bunrui
                RowData.Item("SUP_NumbleNo1") = SORTpara.SUP_NumbleNo1
                RowData.Item("SUP_NumbleNo2") = SORTpara.SUP_NumbleNo2
                RowData.Item("SUP_DanNo") = SORTpara.SUP_DanNo
                RowData.Item("SUP_SakuinDelete") = SORTpara.SUP_SakuinDelete
                RowData.Item("SUP_MainFlg") = SORTpara.SUP_MainFlg

            Next
        Catch ex As Exception
            ' One message covers any failure; rows already processed keep their new SUP_ values.
            ErrMessage = "データセットでエラーが発生しました。"
            Return False
        Finally

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Working record for one row in F_SupplementAutoData: original values, stripped or inherited
    ''' values, and the positions of the rows they came from.
    ''' </summary>
    Public Structure T_IndexPara
        '索引ID
        Public SakuinID As String

        'よみの設定
        Public Yomi As String

        'キーの設定
        Public Key As String

        '印刷の設定
        Public Print As String

        ''' <summary>
        ''' Relation is a String, so the default 0 written by F_SupplementAutoData is stored as "0".
        ''' </summary>
        Public Kankei As String
        Public NumbleUse As String
        Public Bunrui As String

        'id
        Public id As String

        'index_main1
        Public SakuinTaisho As String

        '索引対象番号１
        Public NumbleNo1 As String
        '索引対象番号２
        Public NumbleNo2 As String
        '段番号
        Public DanNo As String
        '索引削除フラグ
        Public SakuinDelete As String
        'メインフラグ
        Public MainFlg As String

        '最初の索引対象
        Public FirstSakuinTaisyo As Long

        '最初の印刷
        Public FirstPrint As Long

        ''' <summary>
        ''' Kankei_ORG and Yomi_ORG keep the values as read from the row, separate from the
        ''' inherited copies in Kankei and Yomi.
        ''' </summary>
        Public Kankei_ORG As String
        Public Yomi_ORG As String
        Public Yomi_Kashira As String

        ''' <summary>
        ''' Group holding the ST_ column values with their typed forms (Long, Integer, Boolean)
        ''' rather than String.
        ''' </summary>
        Public ST_id_fileNo As Long
        Public ST_id_autoNo As Long
        Public ST_Kakusu_SakuinTaisho As String
        Public ST_Kakusu_Print As String
        Public ST_Yomi_Kashira As String

        Public ST_SakuinID As Integer

        'よみの設定
        Public ST_Yomi As String

        'キーの設定
        Public ST_Key As String

        '印刷の設定
        Public ST_Print As String

        Public ST_Kankei As Integer

        Public ST_NumbleUse As Boolean

        Public ST_Bunrui As String

        'id
        Public ST_id As String

        'index_main1
        Public ST_SakuinTaisho As String

        '索引対象番号１
        Public ST_NumbleNo1 As Long
        '索引対象番号２
        Public ST_NumbleNo2 As Long
        '段番号
        Public ST_DanNo As Long
        '索引削除フラグ
        Public ST_SakuinDelete As Boolean
        'メインフラグ
        Public ST_MainFlg As Boolean

    End Structure

    ''' <summary>
    ''' Output-side record whose fields are all String and carry the OUT_ prefix.
    ''' </summary>
    Public Structure T_IndexParaOUT

        '索引ID
        Public OUT_SakuinID As String

        'よみの設定
        Public OUT_Yomi As String

        'キーの設定
        Public OUT_Key As String

        '印刷の設定
        Public OUT_Print As String

        Public OUT_Kankei As String
        Public OUT_NumbleUse As String
        Public OUT_Bunrui As String

        'id
        Public OUT_id As String

        'index_main1
        Public OUT_SakuinTaisho As String

        '索引対象番号１
        Public OUT_NumbleNo1 As String
        '索引対象番号２
        Public OUT_NumbleNo2 As String
        '段番号
        Public OUT_DanNo As String
        '索引削除フラグ
        Public OUT_SakuinDelete As String
        'メインフラグ
        Public OUT_MainFlg As String

        Public OUT_Yomi_Kashira As String

        Public OUT_Main1 As String
        Public OUT_Main2 As String
    End Structure

    ''' <summary>
    ''' Record used by F_NonSupplementDataSet; that method fills only the SUP_ group and holds each
    ''' value as a String.
    ''' </summary>
    Public Structure T_IndexParaSUP

        ''' <summary>
        ''' File and auto-number identifiers copied from ST_id_File and ST_id_Auto.
        ''' </summary>
        Public SUP_id_file As String
        Public SUP_id_auto As String

        Public SUP_Kakusu_SakuinTaisho As String
        Public SUP_Kakusu_Print As String
        Public SUP_Yomi_Kashira As String

        Public SUP_SakuinID As String

        'よみの設定
        Public SUP_Yomi As String

        'キーの設定
        Public SUP_Key As String

        '印刷の設定
        Public SUP_Print As String

        Public SUP_Kankei As String

        Public SUP_NumbleUse As String

        Public SUP_Bunrui As String

        'id
        Public SUP_id As String

        'index_main1
        Public SUP_SakuinTaisho As String

        '索引対象番号１
        Public SUP_NumbleNo1 As String
        '索引対象番号２
        Public SUP_NumbleNo2 As String
        '段番号
        Public SUP_DanNo As String
        '索引削除フラグ
        Public SUP_SakuinDelete As String
        'メインフラグ
        Public SUP_MainFlg As String


        ''' <summary>
        ''' Matome_ group mirrors the SUP_ fields under a separate prefix.
        ''' </summary>
        Public Matome_SakuinID As String
        'よみの設定
        Public Matome_Yomi As String

        'キーの設定
        Public Matome_Key As String

        '印刷の設定
        Public Matome_Print As String

        Public Matome_Kankei As String
        Public Matome_NumbleUse As String
        Public Matome_Bunrui As String

        'id
        Public Matome_id As String

        'index_main1
        Public Matome_SakuinTaisho As String

        '索引対象番号１
        Public Matome_NumbleNo1 As String
        '索引対象番号２
        Public Matome_NumbleNo2 As String
        '段番号
        Public Matome_DanNo As String
        '索引削除フラグ
        Public Matome_SakuinDelete As String
        'メインフラグ
        Public Matome_MainFlg As String

        Public Matome_id_File As String
        Public Matome_id_Auto As String

        Public Matome_Yomi_Kashira As String


        ''' <summary>
        ''' renban_ group holds number, section, main-flag and file-id fields under its own prefix.
        ''' </summary>
        Public renban_NumbleNo1 As String
        '索引対象番号２
        Public renban_NumbleNo2 As String
        '段番号
        Public renban_DanNo As String

        'メインフラグ
        Public renban_MainFlg As String

        Public renban_id_File As String

    End Structure

    ''' <summary>
    ''' Three parallel string lists for reading, print and target; as fields of a Structure they are
    ''' Nothing until assigned.
    ''' </summary>
    Public Structure T_KakusuData

        Public Kakusu_Yomi As List(Of String)
        Public Kakusu_Print As List(Of String)
        Public Kakusu_Taisyo As List(Of String)

    End Structure

    ''' <summary>
    ''' One Boolean per index column, using the same field names as T_IndexPara; each starts False.
    ''' </summary>
    Public Structure T_SORTKAKOFLG

        Public SakuinID As Boolean

        Public Yomi As Boolean

        Public Key As Boolean

        Public Print As Boolean

        Public Kankei As Boolean

        Public NumbleUse As Boolean

        Public Bunrui As Boolean

        Public id As Boolean

        Public SakuinTaisho As Boolean

        Public NumbleNo1 As Boolean
        Public NumbleNo2 As Boolean

        Public DanNo As Boolean

        Public SakuinDelete As Boolean

        Public MainFlg As Boolean

        Public Kakusu_SakuinTaisho As Boolean

        Public Kakusu_Print As Boolean

        Public Yomi_Kashira As Boolean

    End Structure

End Module
