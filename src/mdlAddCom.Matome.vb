' Collapses runs of consecutive rows in a source table into single rows of a result table. A run
' is a stretch of rows whose chosen key columns all equal those of the row just before.
' F_SetMatomeCol turns a list of key names into per-column flags. Each source row is copied into
' an array of records and compared field by field with the previous record. A row that starts a
' run adds a new result row with its own values, while a row that continues a run appends its
' non-key values, tab-separated, onto the Matome_ columns of the latest result row; only adjacent
' rows are compared, so equal keys separated by a different row land in separate result rows.
Option Strict Off
Option Explicit On

Partial Module mdlAddCom
    ''' <summary>
    ''' Returns True when every source row was processed, and False when the key list is rejected or
    ''' any step throws. OrgDataTable is changed too: DBNull cells in the guarded columns are
    ''' overwritten with defaults. MatomeDataTable must already have the SUP_ and Matome_ columns
    ''' that are filled below.
    ''' </summary>
    Public Function F_NumbleKako_Matome(ByRef OrgDataTable As DataTable, ByRef MatomeDataTable As DataTable, ByVal MatomeColList As List(Of String)) As Boolean
        ' Holds one record per source row, indexed by OrgRowCnt, so the previous row's values stay
        ' at hand for the comparison.
        Dim KensaList() As mdlSORT.T_IndexParaSUP

        ' The result is rebuilt from scratch on every call, including when the key list is
        ' rejected, which leaves it empty.
        MatomeDataTable.Rows.Clear()
        Dim MatomeRow As DataRow = MatomeDataTable.NewRow()
        ' Both counters start at -1 so their first increment yields index 0. MatomeRowCnt points
        ' at the last result row added, which is the row a continuing source row appends to.
        Dim OrgRowCnt As Long = -1
        Dim MatomeRowCnt As Long = -1
        ' Counts the flagged key columns on which the current row equals the previous one, and is
        ' reset for each row.
        Dim UPRecordCnt As Integer = 0

        MatomeRow.Delete()

        Dim CheckCol As New mdlSORT.T_SORTKAKOFLG

        ' F_SetMatomeCol fills CheckCol from the names. A False return ends the call with False
        ' and leaves an empty MatomeDataTable.
        If F_SetMatomeCol(CheckCol, MatomeColList) = False Then
            F_NumbleKako_Matome = False
        Else
            ' ReDim takes the upper bound, so this gives Count + 1 slots, one more than the number
            ' of rows that get filled.
            ReDim KensaList(OrgDataTable.Rows.Count)

            Try
                For Each OrgRow As DataRow In OrgDataTable.Rows
                    OrgRowCnt = OrgRowCnt + 1

                    '対象のidが出てきているか？
                    UPRecordCnt = 0
                    ' DBNull values are replaced with empty text, 0 or False and written back into
                    ' the source row, so the copies below and the equality tests work on ordinary
                    ' values. SUP_id_File, SUP_id_Auto and SUP_Yomi_Kashira get no such
                    ' replacement.
                    If IsDBNull(OrgRow("SUP_SakuinID")) Then OrgRow("SUP_SakuinID") = ""
                    If IsDBNull(OrgRow("SUP_Yomi")) Then OrgRow("SUP_Yomi") = ""
                    If IsDBNull(OrgRow("SUP_Key")) Then OrgRow("SUP_Key") = ""
                    If IsDBNull(OrgRow("SUP_Print")) Then OrgRow("SUP_Print") = ""
                    If IsDBNull(OrgRow("SUP_Kankei")) Then OrgRow("SUP_Kankei") = 0
                    If IsDBNull(OrgRow("SUP_NumbleUse")) Then OrgRow("SUP_NumbleUse") = False
                    If IsDBNull(OrgRow("SUP_Bunrui")) Then OrgRow("SUP_Bunrui") = ""
                    If IsDBNull(OrgRow("SUP_id")) Then OrgRow("SUP_id") = ""
                    If IsDBNull(OrgRow("SUP_SakuinTaisho")) Then OrgRow("SUP_SakuinTaisho") = ""
                    If IsDBNull(OrgRow("SUP_NumbleNo1")) Then OrgRow("SUP_NumbleNo1") = ""
                    If IsDBNull(OrgRow("SUP_NumbleNo2")) Then OrgRow("SUP_NumbleNo2") = ""
                    If IsDBNull(OrgRow("SUP_DanNo")) Then OrgRow("SUP_DanNo") = ""
                    If IsDBNull(OrgRow("SUP_SakuinDelete")) Then OrgRow("SUP_SakuinDelete") = False
                    If IsDBNull(OrgRow("SUP_MainFlg")) Then OrgRow("SUP_MainFlg") = False

                    ' Copying the values into the record lets the next iteration compare against
                    ' this row through KensaList(OrgRowCnt - 1).
                    KensaList(OrgRowCnt).SUP_id_file = OrgRow("SUP_id_File")
                    KensaList(OrgRowCnt).SUP_id_auto = OrgRow("SUP_id_Auto")
                    KensaList(OrgRowCnt).SUP_Yomi_Kashira = OrgRow("SUP_Yomi_Kashira")

                    KensaList(OrgRowCnt).SUP_SakuinID = OrgRow("SUP_SakuinID")
                    KensaList(OrgRowCnt).SUP_Yomi = OrgRow("SUP_Yomi")
                    KensaList(OrgRowCnt).SUP_Key = OrgRow("SUP_Key")
                    KensaList(OrgRowCnt).SUP_Print = OrgRow("SUP_Print")
                    KensaList(OrgRowCnt).SUP_Kankei = OrgRow("SUP_Kankei")
                    KensaList(OrgRowCnt).SUP_NumbleUse = OrgRow("SUP_NumbleUse")
                    KensaList(OrgRowCnt).SUP_Bunrui = OrgRow("SUP_Bunrui")
                    KensaList(OrgRowCnt).SUP_id = OrgRow("SUP_id")
                    KensaList(OrgRowCnt).SUP_SakuinTaisho = OrgRow("SUP_SakuinTaisho")
                    KensaList(OrgRowCnt).SUP_NumbleNo1 = OrgRow("SUP_NumbleNo1")
                    KensaList(OrgRowCnt).SUP_NumbleNo2 = OrgRow("SUP_NumbleNo2")
                    KensaList(OrgRowCnt).SUP_DanNo = OrgRow("SUP_DanNo")
                    KensaList(OrgRowCnt).SUP_SakuinDelete = OrgRow("SUP_SakuinDelete")
                    KensaList(OrgRowCnt).SUP_MainFlg = OrgRow("SUP_MainFlg")

                    ' The first row has no predecessor, so its UPRecordCnt stays 0 and it opens a
                    ' new result row whenever at least one key is selected.
                    If OrgRowCnt > 0 Then
                        If CheckCol.SakuinID Then
                            If KensaList(OrgRowCnt - 1).SUP_SakuinID = KensaList(OrgRowCnt).SUP_SakuinID Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.Yomi Then
                            If KensaList(OrgRowCnt - 1).SUP_Yomi = KensaList(OrgRowCnt).SUP_Yomi Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.Key Then
                            If KensaList(OrgRowCnt - 1).SUP_Key = KensaList(OrgRowCnt).SUP_Key Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.Print Then
                            If KensaList(OrgRowCnt - 1).SUP_Print = KensaList(OrgRowCnt).SUP_Print Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.Kankei Then
                            If KensaList(OrgRowCnt - 1).SUP_Kankei = KensaList(OrgRowCnt).SUP_Kankei Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.NumbleUse Then
                            If KensaList(OrgRowCnt - 1).SUP_NumbleUse = KensaList(OrgRowCnt).SUP_NumbleUse Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.Bunrui Then
                            If KensaList(OrgRowCnt - 1).SUP_Bunrui = KensaList(OrgRowCnt).SUP_Bunrui Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.id Then
                            If KensaList(OrgRowCnt - 1).SUP_id = KensaList(OrgRowCnt).SUP_id Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.SakuinTaisho Then
                            If KensaList(OrgRowCnt - 1).SUP_SakuinTaisho = KensaList(OrgRowCnt).SUP_SakuinTaisho Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.NumbleNo1 Then
                            If KensaList(OrgRowCnt - 1).SUP_NumbleNo1 = KensaList(OrgRowCnt).SUP_NumbleNo1 Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.NumbleNo2 Then
                            If KensaList(OrgRowCnt - 1).SUP_NumbleNo2 = KensaList(OrgRowCnt).SUP_NumbleNo2 Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.DanNo Then
                            If KensaList(OrgRowCnt - 1).SUP_DanNo = KensaList(OrgRowCnt).SUP_DanNo Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.SakuinDelete Then
                            If KensaList(OrgRowCnt - 1).SUP_SakuinDelete = KensaList(OrgRowCnt).SUP_SakuinDelete Then
                                UPRecordCnt += 1
                            End If
                        End If
                        If CheckCol.MainFlg Then
                            If KensaList(OrgRowCnt - 1).SUP_MainFlg = KensaList(OrgRowCnt).SUP_MainFlg Then
                                UPRecordCnt += 1
                            End If
                        End If
                        ' Yomi_Kashira is a key in its own right here, checked independently of
                        ' Yomi.
                        If CheckCol.Yomi_Kashira Then
                            If KensaList(OrgRowCnt - 1).SUP_Yomi_Kashira = KensaList(OrgRowCnt).SUP_Yomi_Kashira Then
                                UPRecordCnt += 1
                            End If
                        End If
                    End If

                    ' Every selected key matched the previous row, so this row continues the
                    ' current run. The test compares the match count with the list length, which
                    ' lines up only when each name in MatomeColList sets one distinct flag.
                    ' Example with keys {Yomi, Key}: rows (A, K1, P1), (A, K1, P2), (B, K1, P3)
                    ' give counts 0, 2, 1. The first and third rows open result rows, and the
                    ' second turns the first row's Matome_Print into "P1" & vbTab & "P2".
                    If UPRecordCnt = MatomeColList.Count Then
                        ' Key columns are equal within a run, so only non-key columns are
                        ' appended. The Matome_ key columns keep the value seeded when the run
                        ' began.
                        If CheckCol.SakuinID = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinID") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinID") & vbTab & KensaList(OrgRowCnt).SUP_SakuinID
                        End If
                        ' Matome_Yomi_Kashira follows the Yomi flag, not its own. It is appended
                        ' whenever Yomi is not a key, even if Yomi_Kashira is one.
                        If CheckCol.Yomi = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Yomi") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Yomi") & vbTab & KensaList(OrgRowCnt).SUP_Yomi
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Yomi_Kashira") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Yomi_Kashira") & vbTab & KensaList(OrgRowCnt).SUP_Yomi_Kashira
                        End If
                        If CheckCol.Key = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Key") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Key") & vbTab & KensaList(OrgRowCnt).SUP_Key
                        End If
                        If CheckCol.Print = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Print") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Print") & vbTab & KensaList(OrgRowCnt).SUP_Print
                        End If
                        ' With Option Strict Off, & turns the number or Boolean into text, so
                        ' columns such as Matome_Kankei or Matome_NumbleUse collect strings like
                        ' "0", tab, "1" or "False", tab, "True".
                        If CheckCol.Kankei = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Kankei") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Kankei") & vbTab & KensaList(OrgRowCnt).SUP_Kankei
                        End If

                        If CheckCol.NumbleUse = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleUse") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleUse") & vbTab & KensaList(OrgRowCnt).SUP_NumbleUse
                        End If
                        If CheckCol.Bunrui = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_Bunrui") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_Bunrui") & vbTab & KensaList(OrgRowCnt).SUP_Bunrui
                        End If
                        If CheckCol.id = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_id") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_id") & vbTab & KensaList(OrgRowCnt).SUP_id
                        End If
                        If CheckCol.SakuinTaisho = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinTaisho") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinTaisho") & vbTab & KensaList(OrgRowCnt).SUP_SakuinTaisho
                        End If
                        If CheckCol.NumbleNo1 = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleNo1") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleNo1") & vbTab & KensaList(OrgRowCnt).SUP_NumbleNo1
                        End If
                        If CheckCol.NumbleNo2 = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleNo2") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_NumbleNo2") & vbTab & KensaList(OrgRowCnt).SUP_NumbleNo2
                        End If
                        If CheckCol.DanNo = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_DanNo") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_DanNo") & vbTab & KensaList(OrgRowCnt).SUP_DanNo
                        End If
                        If CheckCol.SakuinDelete = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinDelete") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_SakuinDelete") & vbTab & KensaList(OrgRowCnt).SUP_SakuinDelete
                        End If
                        If CheckCol.MainFlg = False Then
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_MainFlg") =
                                MatomeDataTable.Rows(MatomeRowCnt)("Matome_MainFlg") & vbTab & KensaList(OrgRowCnt).SUP_MainFlg
                        End If

                        ' File and auto ids have no key flag and are appended for every merged
                        ' row. As a result, the result row lists the identifiers of all source
                        ' rows in its run, in source order.
                        MatomeDataTable.Rows(MatomeRowCnt)("Matome_id_File") =
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_id_File") & vbTab & KensaList(OrgRowCnt).SUP_id_file
                        MatomeDataTable.Rows(MatomeRowCnt)("Matome_id_Auto") =
                            MatomeDataTable.Rows(MatomeRowCnt)("Matome_id_Auto") & vbTab & KensaList(OrgRowCnt).SUP_id_auto

                    Else
                        ' This source row starts a new run. The result row is built detached,
                        ' filled, and then added at the end.
                        MatomeRow = MatomeDataTable.NewRow
                        MatomeRowCnt = MatomeRowCnt + 1
                        ' The SUP_ columns hold the first row of the run and are never appended to
                        ' afterwards.
                        MatomeRow("SUP_SakuinID") = KensaList(OrgRowCnt).SUP_SakuinID
                        MatomeRow("SUP_Yomi") = KensaList(OrgRowCnt).SUP_Yomi
                        MatomeRow("SUP_Yomi_Kashira") = KensaList(OrgRowCnt).SUP_Yomi_Kashira
                        MatomeRow("SUP_Key") = KensaList(OrgRowCnt).SUP_Key
                        MatomeRow("SUP_Print") = KensaList(OrgRowCnt).SUP_Print
                        MatomeRow("SUP_Kankei") = KensaList(OrgRowCnt).SUP_Kankei
                        MatomeRow("SUP_NumbleUse") = KensaList(OrgRowCnt).SUP_NumbleUse
                        MatomeRow("SUP_Bunrui") = KensaList(OrgRowCnt).SUP_Bunrui
                        MatomeRow("SUP_id") = KensaList(OrgRowCnt).SUP_id
                        MatomeRow("SUP_SakuinTaisho") = KensaList(OrgRowCnt).SUP_SakuinTaisho
                        MatomeRow("SUP_NumbleNo1") = KensaList(OrgRowCnt).SUP_NumbleNo1
                        MatomeRow("SUP_NumbleNo2") = KensaList(OrgRowCnt).SUP_NumbleNo2
                        MatomeRow("SUP_DanNo") = KensaList(OrgRowCnt).SUP_DanNo
                        MatomeRow("SUP_SakuinDelete") = KensaList(OrgRowCnt).SUP_SakuinDelete
                        MatomeRow("SUP_MainFlg") = KensaList(OrgRowCnt).SUP_MainFlg
                        MatomeRow("SUP_id_File") = KensaList(OrgRowCnt).SUP_id_file
                        MatomeRow("SUP_id_Auto") = KensaList(OrgRowCnt).SUP_id_auto
                        MatomeRow("SUP_Yomi_Kashira") = KensaList(OrgRowCnt).SUP_Yomi_Kashira

                        ' The Matome_ columns are seeded with the same first values. Continuing
                        ' rows extend them with tab-separated entries, so a run of n rows yields n
                        ' entries in each appended column.
                        MatomeRow("Matome_SakuinID") = KensaList(OrgRowCnt).SUP_SakuinID
                        MatomeRow("Matome_Yomi") = KensaList(OrgRowCnt).SUP_Yomi
                        MatomeRow("Matome_Yomi_Kashira") = KensaList(OrgRowCnt).SUP_Yomi_Kashira
                        MatomeRow("Matome_Key") = KensaList(OrgRowCnt).SUP_Key
                        MatomeRow("Matome_Print") = KensaList(OrgRowCnt).SUP_Print
                        MatomeRow("Matome_Kankei") = KensaList(OrgRowCnt).SUP_Kankei
                        MatomeRow("Matome_NumbleUse") = KensaList(OrgRowCnt).SUP_NumbleUse
                        MatomeRow("Matome_Bunrui") = KensaList(OrgRowCnt).SUP_Bunrui
                        MatomeRow("Matome_id") = KensaList(OrgRowCnt).SUP_id
                        MatomeRow("Matome_SakuinTaisho") = KensaList(OrgRowCnt).SUP_SakuinTaisho
                        MatomeRow("Matome_NumbleNo1") = KensaList(OrgRowCnt).SUP_NumbleNo1
                        MatomeRow("Matome_NumbleNo2") = KensaList(OrgRowCnt).SUP_NumbleNo2
                        MatomeRow("Matome_DanNo") = KensaList(OrgRowCnt).SUP_DanNo
                        MatomeRow("Matome_SakuinDelete") = KensaList(OrgRowCnt).SUP_SakuinDelete
                        MatomeRow("Matome_MainFlg") = KensaList(OrgRowCnt).SUP_MainFlg
                        MatomeRow("Matome_id_File") = KensaList(OrgRowCnt).SUP_id_file
                        MatomeRow("Matome_id_Auto") = KensaList(OrgRowCnt).SUP_id_auto

                        ' The row is added only after every field is set, so a failure while
                        ' filling leaves no partial row in the table.
                        MatomeDataTable.Rows.Add(MatomeRow)
                    End If
                Next

                ' Reached only when every source row was handled.
                F_NumbleKako_Matome = True
            Catch ex As Exception
                ' Any exception, such as a missing column or a value that cannot be stored in the
                ' record, ends the loop. Result rows already added stay in MatomeDataTable, and
                ' source rows already processed keep their replaced DBNull values.
                F_NumbleKako_Matome = False
            End Try
        End If

        ' The function name doubles as the result variable that is set on each path above.
        Return F_NumbleKako_Matome
    End Function


End Module
