' Copies each row of a source index table into a sort working table and fills that table's many
' column groups. For each row, DBNull cells become empty strings and the raw values are copied.
' Parsed "ST_" values are derived: the numeric parts of the id, the mapped index ID, the relation
' number, the page and column numbers and the booleans. These feed the "ST_", "SUP_" and "Out_"
' columns, while the "Matome_" and "renban_" columns start empty. F_CopySortData returns False at
' the first failure in the guarded conversions and keeps any rows already added to dtSORTTable.
' F_SetYomiKashira separately maps the first character of a reading through the shared
' TableKASHIRAData lookup held in g_B2iPARAData.
Option Explicit On
Imports System.io
Imports System.collections
Imports System.text.RegularExpressions
Partial Friend Module mdlSORT
    ''' <summary>
    ''' Builds one dtSORTTable row per MotoDataTable row, in source order, and returns True only
    ''' when every row was added. The DBNull substitutions below are written back into MotoDataTable
    ''' itself, so the caller's source rows change too.
    ''' </summary>
    Function F_CopySortData(ByRef MotoDataTable As System.Data.DataTable, ByRef SORTList As mdlglobal.T_SORTList, ByRef dtSORTTable As System.Data.DataTable) As Boolean

        Dim Index_Max As Long
        Dim k As Integer
        Dim i As Integer
        Dim chkFlg As Boolean
        Dim rowT As System.Data.DataRow

        Dim strArray() As String

        ' VB sizes arrays by upper bound, so this holds Rows.Count + 1 elements. Index_Max starts
        ' at -1 and grows by one per row, so it stays in range. An empty source table skips the
        ' loop and returns True with nothing added.
        Dim TmpIndexPara(MotoDataTable.Rows.Count) As T_IndexPara

        Index_Max = -1
        chkFlg = False
        ' Scans g_DefSortName for the sort list's name and sets chkFlg at the first match.
        For k = 0 To UBound(g_DefSortName)
            If SORTList.SORTName = g_DefSortName(k) Then
                chkFlg = True
                Exit For
            End If
        Next

        Try
            For Each rowM As System.Data.DataRow In MotoDataTable.Rows
                Index_Max = Index_Max + 1
                Try
                    ' Only these eleven columns are normalized. ノンブル不使用, 索引削除 and メイン are read as
                    ' they are, so they must hold values that the CBool calls below accept, or the
                    ' function returns False.
                    If IsDBNull(rowM("索引ID")) Then rowM("索引ID") = ""
                    If IsDBNull(rowM("よみ")) Then rowM("よみ") = ""
                    If IsDBNull(rowM("キー")) Then rowM("キー") = ""
                    If IsDBNull(rowM("印刷")) Then rowM("印刷") = ""
                    If IsDBNull(rowM("関係")) Then rowM("関係") = ""
                    If IsDBNull(rowM("分類")) Then rowM("分類") = ""
                    If IsDBNull(rowM("id")) Then rowM("id") = ""
                    If IsDBNull(rowM("索引対象")) Then rowM("索引対象") = ""
                    If IsDBNull(rowM("ノンブル1")) Then rowM("ノンブル1") = ""
                    If IsDBNull(rowM("ノンブル2")) Then rowM("ノンブル2") = ""
                    If IsDBNull(rowM("段番号")) Then rowM("段番号") = ""

                    TmpIndexPara(Index_Max).SakuinID = rowM("索引ID")
                    TmpIndexPara(Index_Max).Yomi = rowM("よみ")
                    TmpIndexPara(Index_Max).Key = rowM("キー")
                    TmpIndexPara(Index_Max).Print = rowM("印刷")
                    TmpIndexPara(Index_Max).Kankei = rowM("関係")
                    TmpIndexPara(Index_Max).NumbleUse = rowM("ノンブル不使用")
                    TmpIndexPara(Index_Max).Bunrui = rowM("分類")
                    TmpIndexPara(Index_Max).id = rowM("id")
                    TmpIndexPara(Index_Max).SakuinTaisho = rowM("索引対象")
                    TmpIndexPara(Index_Max).NumbleNo1 = rowM("ノンブル1")
                    TmpIndexPara(Index_Max).NumbleNo2 = rowM("ノンブル2")
                    TmpIndexPara(Index_Max).DanNo = rowM("段番号")
                    TmpIndexPara(Index_Max).SakuinDelete = rowM("索引削除")
                    TmpIndexPara(Index_Max).MainFlg = rowM("メイン")

                    ' These are the defaults before parsing. An ST_SakuinID of -1 stays when no
                    ' SAKUID table entry matches the index ID.
                    TmpIndexPara(Index_Max).ST_id_fileNo = 0
                    TmpIndexPara(Index_Max).ST_id_autoNo = 0
                    TmpIndexPara(Index_Max).ST_Kakusu_SakuinTaisho = ""
                    TmpIndexPara(Index_Max).ST_Kakusu_Print = ""
                    TmpIndexPara(Index_Max).ST_Yomi_Kashira = ""
                    TmpIndexPara(Index_Max).ST_SakuinID = -1

                    ' The ST_ text fields start as copies of the raw values. Page, column and
                    ' relation numbers start at 0 and are parsed further down.
                    TmpIndexPara(Index_Max).ST_Yomi = TmpIndexPara(Index_Max).Yomi
                    TmpIndexPara(Index_Max).ST_Key = TmpIndexPara(Index_Max).Key
                    TmpIndexPara(Index_Max).ST_Print = TmpIndexPara(Index_Max).Print
                    TmpIndexPara(Index_Max).ST_Bunrui = TmpIndexPara(Index_Max).Bunrui
                    TmpIndexPara(Index_Max).ST_Kankei = 0
                    TmpIndexPara(Index_Max).ST_NumbleUse = CBool(TmpIndexPara(Index_Max).NumbleUse)
                    TmpIndexPara(Index_Max).ST_id = TmpIndexPara(Index_Max).id
                    TmpIndexPara(Index_Max).ST_SakuinTaisho = TmpIndexPara(Index_Max).SakuinTaisho
                    TmpIndexPara(Index_Max).ST_NumbleNo1 = 0
                    TmpIndexPara(Index_Max).ST_NumbleNo2 = 0
                    TmpIndexPara(Index_Max).ST_DanNo = 0
                    TmpIndexPara(Index_Max).ST_SakuinDelete = CBool(TmpIndexPara(Index_Max).SakuinDelete)
                    TmpIndexPara(Index_Max).ST_MainFlg = CBool(TmpIndexPara(Index_Max).MainFlg)
                Catch ex As Exception
                    ' Any conversion failure for this row ends the whole copy. Rows added for
                    ' earlier source rows stay in dtSORTTable.
                    F_CopySortData = False
                    Exit Function
                End Try

                ' An id such as "12_345" gives file number 12 and auto number 345. With "12_34_5",
                ' only the first two parts are used (12 and 34). Text like "_5" or "a_1" makes
                ' CLng throw, and the function returns False. An id without an underscore keeps 0
                ' and 0.
                If TmpIndexPara(Index_Max).id.ToString.Contains("_") = True Then
                    strArray = Split(TmpIndexPara(Index_Max).id.ToString, "_")
                    Try
                        TmpIndexPara(Index_Max).ST_id_fileNo = CLng(strArray(0))
                        TmpIndexPara(Index_Max).ST_id_autoNo = CLng(strArray(1))
                    Catch ex As Exception
                        F_CopySortData = False
                        Exit Function
                    End Try
                Else
                    TmpIndexPara(Index_Max).ST_id_fileNo = 0
                    TmpIndexPara(Index_Max).ST_id_autoNo = 0
                End If

                ' Only the first entry whose BeforeString equals the index ID is used. An empty
                ' AfterString maps to 0, numeric text maps to its integer, and text CInt rejects
                ' maps to -1.
                For i = 0 To g_B2iPARAData.Para_KANKYO.TableSAKUIDData.Count - 1
                    If TmpIndexPara(Index_Max).SakuinID = g_B2iPARAData.Para_KANKYO.TableSAKUIDData(i).BeforeString Then
                        Try
                            If g_B2iPARAData.Para_KANKYO.TableSAKUIDData(i).AfterString = "" Then
                                TmpIndexPara(Index_Max).ST_SakuinID = 0
                            Else
                                TmpIndexPara(Index_Max).ST_SakuinID = CInt(g_B2iPARAData.Para_KANKYO.TableSAKUIDData(i).AfterString)
                            End If
                        Catch ex As Exception
                            TmpIndexPara(Index_Max).ST_SakuinID = -1
                        End Try
                        Exit For
                    End If
                Next

                ' A relation value that is not numeric is ignored without an error, so ST_Kankei
                ' stays 0 and the copy continues.
                Try
                    If TmpIndexPara(Index_Max).Kankei <> "" Then
                        TmpIndexPara(Index_Max).ST_Kankei = CInt(TmpIndexPara(Index_Max).Kankei)
                    End If
                Catch ex As Exception
                End Try

                ' One leading "\/" prefix is removed from the sort copy only. The raw SakuinTaisho
                ' written to the 索引対象 columns keeps it.
                If Left(TmpIndexPara(Index_Max).ST_SakuinTaisho, 2) = "\/" Then
                    TmpIndexPara(Index_Max).ST_SakuinTaisho = Mid(TmpIndexPara(Index_Max).ST_SakuinTaisho, 3)
                End If

                ' Page number 1 goes through VB implicit conversion to the ST field's type. Empty
                ' text or text that does not convert gives 0, so "12" becomes 12 and "xii" becomes
                ' 0 without failing the row.
                If IsDBNull(TmpIndexPara(Index_Max).NumbleNo1) Then
                    TmpIndexPara(Index_Max).ST_NumbleNo1 = 0
                Else
                    If TmpIndexPara(Index_Max).NumbleNo1 = "" Then
                        TmpIndexPara(Index_Max).ST_NumbleNo1 = 0
                    Else
                        Try
                            TmpIndexPara(Index_Max).ST_NumbleNo1 = TmpIndexPara(Index_Max).NumbleNo1
                        Catch ex As Exception
                            TmpIndexPara(Index_Max).ST_NumbleNo1 = 0
                        End Try
                    End If
                End If
                ' Page number 2 follows the same empty-or-unconvertible-gives-0 rule as page
                ' number 1.
                If IsDBNull(TmpIndexPara(Index_Max).NumbleNo2) Then
                    TmpIndexPara(Index_Max).ST_NumbleNo2 = 0
                Else
                    If TmpIndexPara(Index_Max).NumbleNo2 = "" Then
                        TmpIndexPara(Index_Max).ST_NumbleNo2 = 0
                    Else
                        Try
                            TmpIndexPara(Index_Max).ST_NumbleNo2 = TmpIndexPara(Index_Max).NumbleNo2
                        Catch ex As Exception
                            TmpIndexPara(Index_Max).ST_NumbleNo2 = 0
                        End Try
                    End If
                End If
                ' The column number follows the same rule. This keeps rows with bad numbering in
                ' the table with 0 rather than dropping them.
                If IsDBNull(TmpIndexPara(Index_Max).DanNo) Then
                    TmpIndexPara(Index_Max).ST_DanNo = 0
                Else
                    If TmpIndexPara(Index_Max).DanNo = "" Then
                        TmpIndexPara(Index_Max).ST_DanNo = 0
                    Else
                        Try
                            TmpIndexPara(Index_Max).ST_DanNo = TmpIndexPara(Index_Max).DanNo
                        Catch ex As Exception
                            TmpIndexPara(Index_Max).ST_DanNo = 0
                        End Try
                    End If
                End If

                If IsDBNull(TmpIndexPara(Index_Max).Yomi) Then
                    TmpIndexPara(Index_Max).Yomi = ""
                    TmpIndexPara(Index_Max).ST_Yomi_Kashira = ""
                End If

                ' The head letter is left empty for every row here, whatever the reading holds.
                TmpIndexPara(Index_Max).ST_Yomi_Kashira = ""

                If IsDBNull(TmpIndexPara(Index_Max).Kankei) Then
                    TmpIndexPara(Index_Max).Kankei = ""
                End If

                ' The plain Japanese-named columns receive the values from the source row, after
                ' the DBNull substitution.
                rowT = dtSORTTable.NewRow()
                ' Both First columns start at the text "-1" for every row.
                rowT("FirstSakuinTaisyo") = "-1"
                rowT("FirstPrint") = "-1"
                rowT("索引ID") = TmpIndexPara(Index_Max).SakuinID
                rowT("よみ") = TmpIndexPara(Index_Max).Yomi
                rowT("キー") = TmpIndexPara(Index_Max).Key
                rowT("印刷") = TmpIndexPara(Index_Max).Print
                rowT("関係") = TmpIndexPara(Index_Max).Kankei
                rowT("ノンブル不使用") = TmpIndexPara(Index_Max).NumbleUse
                rowT("分類") = TmpIndexPara(Index_Max).Bunrui
                rowT("id") = TmpIndexPara(Index_Max).id
                rowT("索引対象") = TmpIndexPara(Index_Max).SakuinTaisho
                rowT("ノンブル1") = TmpIndexPara(Index_Max).NumbleNo1
                rowT("ノンブル2") = TmpIndexPara(Index_Max).NumbleNo2
                rowT("段番号") = TmpIndexPara(Index_Max).DanNo
                rowT("索引削除") = TmpIndexPara(Index_Max).SakuinDelete
                rowT("メイン") = TmpIndexPara(Index_Max).MainFlg

                ' The Matome_ and renban_ columns are given empty strings rather than left at
                ' their column defaults.
                rowT("Matome_SakuinID") = ""
                rowT("Matome_Yomi") = ""
                rowT("Matome_Yomi_Kashira") = ""
                rowT("Matome_Key") = ""
                rowT("Matome_Print") = ""
                rowT("Matome_Kankei") = ""
                rowT("Matome_NumbleUse") = ""
                rowT("Matome_Bunrui") = ""
                rowT("Matome_id") = ""
                rowT("Matome_SakuinTaisho") = ""
                rowT("Matome_NumbleNo1") = ""
                rowT("Matome_NumbleNo2") = ""
                rowT("Matome_DanNo") = ""
                rowT("Matome_SakuinDelete") = ""
                rowT("Matome_MainFlg") = ""
                rowT("Matome_id_File") = ""
                rowT("Matome_id_Auto") = ""

                rowT("renban_NumbleNo1") = ""
                rowT("renban_NumbleNo2") = ""
                rowT("renban_DanNo") = ""
                rowT("renban_DanNo2") = ""
                rowT("renban_MainFlg") = ""
                rowT("renban_MainFlg2") = ""
                rowT("renban_id_File") = ""
                rowT("renban_id_File2") = ""

                ' The Out_ columns hold display forms: text fields as copied, and flags as "Y" or
                ' an empty string.
                rowT.Item("Out_索引ID") = TmpIndexPara(Index_Max).SakuinID
                rowT.Item("Out_よみ") = TmpIndexPara(Index_Max).Yomi
                rowT.Item("Out_よみ頭文字") = TmpIndexPara(Index_Max).ST_Yomi_Kashira
                rowT.Item("Out_キー") = TmpIndexPara(Index_Max).Key
                rowT.Item("Out_印刷") = TmpIndexPara(Index_Max).Print
                rowT.Item("Out_関係") = TmpIndexPara(Index_Max).Kankei
                ' The comparison ignores case, so "True", "TRUE" or "true" gives "Y". Any other
                ' value, including "False" or "1", gives an empty string.
                If LCase(TmpIndexPara(Index_Max).NumbleUse) = LCase("True") Then
                    rowT.Item("Out_ノンブル不使用") = "Y"
                Else
                    rowT.Item("Out_ノンブル不使用") = ""
                End If
                rowT.Item("Out_分類") = TmpIndexPara(Index_Max).Bunrui
                rowT.Item("Out_id") = TmpIndexPara(Index_Max).id
                rowT.Item("Out_索引対象") = TmpIndexPara(Index_Max).SakuinTaisho
                rowT.Item("Out_ノンブル1") = TmpIndexPara(Index_Max).NumbleNo1
                rowT.Item("Out_ノンブル2") = TmpIndexPara(Index_Max).NumbleNo2
                rowT.Item("Out_段番号") = TmpIndexPara(Index_Max).DanNo
                If LCase(TmpIndexPara(Index_Max).SakuinDelete) = LCase("True") Then
                    rowT.Item("Out_索引削除") = "Y"
                Else
                    rowT.Item("Out_索引削除") = ""
                End If

                ' Both main-flag output columns always receive the same value.
                If LCase(TmpIndexPara(Index_Max).MainFlg) = LCase("True") Then
                    rowT.Item("Out_メイン") = "Y"
                    rowT.Item("Out_メイン2") = "Y"
                Else
                    rowT.Item("Out_メイン") = ""
                    rowT.Item("Out_メイン2") = ""
                End If

                rowT("Out_メイン列") = ""
                rowT("Out_メイン列2") = ""


                ' ST_SakuinTaisho had one "\/" removed above, and this removes another one. So
                ' "\/\/abc" gives ST_SakuinTaisho "\/abc" and SUP_SakuinTaisho "abc".
                If Left(TmpIndexPara(Index_Max).ST_SakuinTaisho, 2) = "\/" Then
                    rowT("SUP_SakuinTaisho") = Mid(TmpIndexPara(Index_Max).ST_SakuinTaisho, 3)
                Else
                    rowT("SUP_SakuinTaisho") = TmpIndexPara(Index_Max).ST_SakuinTaisho
                End If


                ' The ST_ columns take the parsed values, such as numeric id parts, the mapped
                ' index ID and converted flags, rather than the raw text.
                rowT("ST_id_File") = TmpIndexPara(Index_Max).ST_id_fileNo
                rowT("ST_id_Auto") = TmpIndexPara(Index_Max).ST_id_autoNo
                rowT("ST_Kakusu_SakuinTaisho") = TmpIndexPara(Index_Max).ST_Kakusu_SakuinTaisho
                rowT("ST_Kakusu_Print") = TmpIndexPara(Index_Max).ST_Kakusu_Print
                rowT("ST_Yomi_Kashira") = TmpIndexPara(Index_Max).ST_Yomi_Kashira
                rowT("ST_SakuinID") = TmpIndexPara(Index_Max).ST_SakuinID
                rowT("ST_Yomi") = TmpIndexPara(Index_Max).ST_Yomi
                rowT("ST_Key") = TmpIndexPara(Index_Max).ST_Key
                rowT("ST_Print") = TmpIndexPara(Index_Max).ST_Print
                rowT("ST_Kankei") = TmpIndexPara(Index_Max).ST_Kankei
                rowT("ST_NumbleUse") = TmpIndexPara(Index_Max).ST_NumbleUse
                rowT("ST_Bunrui") = TmpIndexPara(Index_Max).ST_Bunrui
                rowT("ST_id") = TmpIndexPara(Index_Max).ST_id
                rowT("ST_SakuinTaisho") = TmpIndexPara(Index_Max).ST_SakuinTaisho
                rowT("ST_NumbleNo1") = TmpIndexPara(Index_Max).ST_NumbleNo1
                rowT("ST_NumbleNo2") = TmpIndexPara(Index_Max).ST_NumbleNo2
                rowT("ST_DanNo") = TmpIndexPara(Index_Max).ST_DanNo
                rowT("ST_SakuinDelete") = TmpIndexPara(Index_Max).ST_SakuinDelete
                rowT("ST_MainFlg") = TmpIndexPara(Index_Max).ST_MainFlg

                ' The SUP_ columns mirror the ST_ values with one difference: SUP_SakuinID gets
                ' the raw index ID, not the mapped ST_SakuinID.
                rowT("SUP_id_File") = TmpIndexPara(Index_Max).ST_id_fileNo
                rowT("SUP_id_Auto") = TmpIndexPara(Index_Max).ST_id_autoNo
                rowT("SUP_Kakusu_SakuinTaisho") = TmpIndexPara(Index_Max).ST_Kakusu_SakuinTaisho
                rowT("SUP_Kakusu_Print") = TmpIndexPara(Index_Max).ST_Kakusu_Print
                rowT("SUP_Yomi_Kashira") = TmpIndexPara(Index_Max).ST_Yomi_Kashira
                rowT("SUP_SakuinID") = TmpIndexPara(Index_Max).SakuinID
                rowT("SUP_Yomi") = TmpIndexPara(Index_Max).ST_Yomi
                rowT("SUP_Key") = TmpIndexPara(Index_Max).ST_Key
                rowT("SUP_Print") = TmpIndexPara(Index_Max).ST_Print
                rowT("SUP_Kankei") = TmpIndexPara(Index_Max).ST_Kankei
                rowT("SUP_NumbleUse") = TmpIndexPara(Index_Max).ST_NumbleUse
                rowT("SUP_Bunrui") = TmpIndexPara(Index_Max).ST_Bunrui
                rowT("SUP_id") = TmpIndexPara(Index_Max).ST_id
                rowT("SUP_NumbleNo1") = TmpIndexPara(Index_Max).ST_NumbleNo1
                rowT("SUP_NumbleNo2") = TmpIndexPara(Index_Max).ST_NumbleNo2
                rowT("SUP_DanNo") = TmpIndexPara(Index_Max).ST_DanNo
                rowT("SUP_SakuinDelete") = TmpIndexPara(Index_Max).ST_SakuinDelete
                rowT("SUP_MainFlg") = TmpIndexPara(Index_Max).ST_MainFlg

                ' The length is taken from the raw value before any prefix is stripped, so "\/abc"
                ' records 5.
                rowT("Matome_SakuinTaisyoLength") = TmpIndexPara(Index_Max).SakuinTaisho.ToString.Length

                ' Each row is added as soon as it is complete. A failure on a later row therefore
                ' leaves a partly filled table behind while the function returns False.
                dtSORTTable.Rows.Add(rowT)
                rowT = Nothing

            Next

        Catch ex As Exception
            ' This catches failures outside the inner handlers, such as a column name that does
            ' not exist in either table.
            F_CopySortData = False
            Exit Function
        End Try

        F_CopySortData = True

    End Function
    ''' <summary>
    ''' Returns the head letter of a reading. An empty reading returns an empty string. Otherwise
    ''' one leading "\/" is removed and the first character is looked up. For "\/abc" the character
    ''' is "a"; the AfterString of the first TableKASHIRAData entry whose BeforeString is "a" is
    ''' returned, and "a" itself is returned when no entry matches.
    ''' </summary>
    Public Function F_SetYomiKashira(ByVal YomiData As String, ByVal ANSIUniFlg As Boolean) As String

        Dim i As Integer
        Dim PoW As String
        If YomiData = "" Then
            F_SetYomiKashira = ""
        Else

            PoW = ""
            If Left(YomiData, 2) = "\/" Then
                YomiData = Mid(YomiData, 3)
            End If

            ' Left with a count of 1 takes the first character, and the prefix strip above ensures
            ' that character belongs to the reading itself.
            PoW = Left(YomiData, 1)
            Try
                For i = 0 To g_B2iPARAData.Para_KANKYO.TableKASHIRAData.Count - 1
                    If PoW = g_B2iPARAData.Para_KANKYO.TableKASHIRAData(i).BeforeString Then
                        PoW = g_B2iPARAData.Para_KANKYO.TableKASHIRAData(i).AfterString
                        Exit For
                    End If
                Next
                F_SetYomiKashira = PoW
            Catch ex As Exception
                ' If the lookup throws, the whole stripped reading is returned instead of one
                ' character.
                F_SetYomiKashira = YomiData
            End Try
        End If
    End Function
End Module
