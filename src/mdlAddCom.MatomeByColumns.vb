' Collapses runs of adjacent rows in a source table into summary rows of a second table; a run
' continues while every column chosen by display name matches the row just before it.
' F_SetMatomeCol turns the chosen display names into flags, and F_NumbleKako_Matome2 calls it
' first; the flags then decide which columns are compared and which are joined. For each run, the
' summary row keeps the first row's values in its SUP_ columns and tab-joins every row's values
' for the columns that were not compared into its Matome_ columns. With NumbleUseFlg 2 it also
' spreads a True NumbleUse across a whole run and writes it back into the source rows.
Partial Module mdlAddCom
    ''' <summary>
    ''' Each row is compared only with the row just before it, so the input must already be ordered
    ''' with rows meant to merge placed next to each other. OrgDataTable is changed as well as read:
    ''' nulls are replaced, and with NumbleUseFlg 2 the NumbleUse and Out_ columns are rewritten.
    ''' Returns True once every row has been processed.
    ''' </summary>
    Public Function F_NumbleKako_Matome2(ByRef OrgDataTable As DataTable, ByRef MatomeDataTable As DataTable, ByVal MatomeColList As System.Collections.Generic.List(Of String), ByVal NumbleUseFlg As Integer) As Boolean
        Dim row As DataRow
        Dim WRow As DataRow
        Dim i As Long
        Dim OldRepeto As Integer

        ' Index of the last summary row added to MatomeDataTable; it stays -1 until the first one
        ' exists.
        Dim NewSupMatomeSya As Long
        ' A snapshot of each source row's values after null replacement, kept by index so each row
        ' can be compared with the one before it.
        Dim OrgKanri As T_IndexParaSUP()
        Dim KAKOFLG As T_SORTKAKOFLG
        Dim SyainMatome As String
        Dim j As Integer
        Dim syain() As String

        MatomeDataTable.Rows.Clear()

        WRow = MatomeDataTable.NewRow
        ' Starts at -1 so that the first increment in the loop makes it 0, keeping it in step with
        ' OrgDataTable.Rows(i) and OrgKanri(i).
        i = -1
        NewSupMatomeSya = -1
        WRow.Delete()
        OldRepeto = 0
        KAKOFLG = New T_SORTKAKOFLG

        ' A False return here stops before any source row is touched, though MatomeDataTable has
        ' already been cleared.
        If F_SetMatomeCol(KAKOFLG, MatomeColList) = False Then
            Return False
        End If

        ' ReDim makes Rows.Count the upper bound, so there is one slot per source row plus an
        ' unused last slot.
        ReDim OrgKanri(OrgDataTable.Rows.Count)

        Try
            For Each row In OrgDataTable.Rows

                i = i + 1
                ' Counts how many selected columns equal the previous row's values; it stays 0 for
                ' the first row, which has no row before it.
                OldRepeto = 0

                ' Nulls are replaced in the source row itself, so the caller's table changes. The
                ' defaults ("", "0" for Kankei, False for the three flag columns) let the equality
                ' checks and string joins below run without DBNull. SUP_id_File, SUP_id_Auto and
                ' SUP_Yomi_Kashira are copied exactly as they are.
                If IsDBNull(row("SUP_SakuinID")) = True Then
                    row("SUP_SakuinID") = ""
                End If
                If IsDBNull(row("SUP_Yomi")) = True Then
                    row("SUP_Yomi") = ""
                End If
                If IsDBNull(row("SUP_Key")) = True Then
                    row("SUP_Key") = ""
                End If
                If IsDBNull(row("SUP_Print")) = True Then
                    row("SUP_Print") = ""
                End If
                If IsDBNull(row("SUP_Kankei")) = True Then
                    row("SUP_Kankei") = "0"
                End If
                If IsDBNull(row("SUP_NumbleUse")) = True Then
                    row("SUP_NumbleUse") = False
                End If
                If IsDBNull(row("SUP_Bunrui")) = True Then
                    row("SUP_Bunrui") = ""
                End If
                If IsDBNull(row("SUP_id")) = True Then
                    row("SUP_id") = ""
                End If
                If IsDBNull(row("SUP_SakuinTaisho")) = True Then
                    row("SUP_SakuinTaisho") = ""
                End If
                If IsDBNull(row("SUP_NumbleNo1")) = True Then
                    row("SUP_NumbleNo1") = ""
                End If
                If IsDBNull(row("SUP_NumbleNo2")) = True Then
                    row("SUP_NumbleNo2") = ""
                End If
                If IsDBNull(row("SUP_DanNo")) = True Then
                    row("SUP_DanNo") = ""
                End If
                If IsDBNull(row("SUP_SakuinDelete")) = True Then
                    row("SUP_SakuinDelete") = False
                End If
                If IsDBNull(row("SUP_MainFlg")) = True Then
                    row("SUP_MainFlg") = False
                End If

                OrgKanri(i).SUP_id_file = row.Item("SUP_id_File")
                OrgKanri(i).SUP_id_auto = row.Item("SUP_id_Auto")
                OrgKanri(i).SUP_Yomi_Kashira = row.Item("SUP_Yomi_Kashira")
                OrgKanri(i).SUP_SakuinID = row.Item("SUP_SakuinID")
                OrgKanri(i).SUP_Yomi = row.Item("SUP_Yomi")
                OrgKanri(i).SUP_Key = row.Item("SUP_Key")
                OrgKanri(i).SUP_Print = row.Item("SUP_Print")
                OrgKanri(i).SUP_Kankei = row.Item("SUP_Kankei")
                OrgKanri(i).SUP_NumbleUse = row.Item("SUP_NumbleUse")
                OrgKanri(i).SUP_Bunrui = row.Item("SUP_Bunrui")
                OrgKanri(i).SUP_id = row.Item("SUP_id")
                OrgKanri(i).SUP_SakuinTaisho = row.Item("SUP_SakuinTaisho")
                OrgKanri(i).SUP_NumbleNo1 = row.Item("SUP_NumbleNo1")
                OrgKanri(i).SUP_NumbleNo2 = row.Item("SUP_NumbleNo2")
                OrgKanri(i).SUP_DanNo = row.Item("SUP_DanNo")
                OrgKanri(i).SUP_SakuinDelete = row.Item("SUP_SakuinDelete")
                OrgKanri(i).SUP_MainFlg = row.Item("SUP_MainFlg")

                ' Each selected column whose value equals the previous row's adds one. Example:
                ' with the list {"よみ","キー"}, a row whose Yomi and Key both match the row before
                ' reaches 2, which equals the list count, so it joins that run. If only Yomi
                ' matches, the count is 1 and the row starts a new summary row.
                If i > 0 Then

                    If KAKOFLG.SakuinID = True Then
                        If OrgKanri(i - 1).SUP_SakuinID = OrgKanri(i).SUP_SakuinID Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.Yomi = True Then
                        If OrgKanri(i - 1).SUP_Yomi = OrgKanri(i).SUP_Yomi Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.Key = True Then
                        If OrgKanri(i - 1).SUP_Key = OrgKanri(i).SUP_Key Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.Print = True Then
                        If OrgKanri(i - 1).SUP_Print = OrgKanri(i).SUP_Print Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.Kankei = True Then
                        If OrgKanri(i - 1).SUP_Kankei = OrgKanri(i).SUP_Kankei Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.NumbleUse = True Then
                        If OrgKanri(i - 1).SUP_NumbleUse = OrgKanri(i).SUP_NumbleUse Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.Bunrui = True Then
                        If OrgKanri(i - 1).SUP_Bunrui = OrgKanri(i).SUP_Bunrui Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.id = True Then
                        If OrgKanri(i - 1).SUP_id = OrgKanri(i).SUP_id Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.SakuinTaisho = True Then
                        If OrgKanri(i - 1).SUP_SakuinTaisho = OrgKanri(i).SUP_SakuinTaisho Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.NumbleNo1 = True Then
                        If OrgKanri(i - 1).SUP_NumbleNo1 = OrgKanri(i).SUP_NumbleNo1 Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.NumbleNo2 = True Then
                        If OrgKanri(i - 1).SUP_NumbleNo2 = OrgKanri(i).SUP_NumbleNo2 Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.DanNo = True Then
                        If OrgKanri(i - 1).SUP_DanNo = OrgKanri(i).SUP_DanNo Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.SakuinDelete = True Then
                        If OrgKanri(i - 1).SUP_SakuinDelete = OrgKanri(i).SUP_SakuinDelete Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                    If KAKOFLG.MainFlg = True Then
                        If OrgKanri(i - 1).SUP_MainFlg = OrgKanri(i).SUP_MainFlg Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If
                    If KAKOFLG.Yomi_Kashira = True Then
                        If OrgKanri(i - 1).SUP_Yomi_Kashira = OrgKanri(i).SUP_Yomi_Kashira Then
                            OldRepeto = OldRepeto + 1
                        End If
                    End If

                End If

                ' The run continues only when the number of matches equals MatomeColList.Count. A
                ' name F_SetMatomeCol does not recognise, or a repeated name, still counts toward
                ' Count but adds at most one match, so such lists never merge. With an empty list,
                ' Count is 0, so even the first row comes here while NewSupMatomeSya is -1, and
                ' the resulting exception is caught.
                If OldRepeto = MatomeColList.Count Then
                    ' The compared columns are equal across the run, so only the other columns are
                    ' appended, each after a tab. Each Matome_ value grows to hold one
                    ' tab-separated entry per row of the run.
                    If KAKOFLG.SakuinID = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinID") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinID") & vbTab & OrgKanri(i).SUP_SakuinID
                    End If
                    ' Matome_Yomi_Kashira follows the Yomi flag, not the Yomi_Kashira flag, so it
                    ' is appended whenever Yomi is not a compared column.
                    If KAKOFLG.Yomi = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Yomi") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Yomi") & vbTab & OrgKanri(i).SUP_Yomi
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Yomi_Kashira") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Yomi_Kashira") & vbTab & OrgKanri(i).SUP_Yomi_Kashira
                    End If
                    If KAKOFLG.Key = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Key") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Key") & vbTab & OrgKanri(i).SUP_Key
                    End If
                    If KAKOFLG.Print = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Print") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Print") & vbTab & OrgKanri(i).SUP_Print
                    End If
                    If KAKOFLG.Kankei = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Kankei") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Kankei") & vbTab & OrgKanri(i).SUP_Kankei
                    End If
                    If KAKOFLG.NumbleUse = False Then
                        ' A Boolean appended with & becomes the text "True" or "False", which the
                        ' searches below look for.
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleUse") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleUse") & vbTab & OrgKanri(i).SUP_NumbleUse
                        ' With NumbleUseFlg 2, a False row joining a run whose joined text already
                        ' holds "True" is turned True itself. The search ignores case and includes
                        ' the value just appended. The joined text keeps "False" for this row
                        ' until the block further down replaces it.
                        If NumbleUseFlg = 2 And OrgKanri(i).SUP_NumbleUse = False Then
                            If InStr(LCase(MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleUse")), LCase("True")) > 0 Then
                                OrgKanri(i).SUP_NumbleUse = True
                            End If
                        End If
                    End If
                    If KAKOFLG.Bunrui = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Bunrui") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_Bunrui") & vbTab & OrgKanri(i).SUP_Bunrui
                    End If
                    If KAKOFLG.id = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id") & vbTab & OrgKanri(i).SUP_id
                    End If
                    If KAKOFLG.SakuinTaisho = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinTaisho") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinTaisho") & vbTab & OrgKanri(i).SUP_SakuinTaisho
                    End If
                    If KAKOFLG.NumbleNo1 = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleNo1") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleNo1") & vbTab & OrgKanri(i).SUP_NumbleNo1
                    End If
                    If KAKOFLG.NumbleNo2 = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleNo2") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleNo2") & vbTab & OrgKanri(i).SUP_NumbleNo2
                    End If
                    If KAKOFLG.DanNo = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_DanNo") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_DanNo") & vbTab & OrgKanri(i).SUP_DanNo
                    End If
                    If KAKOFLG.SakuinDelete = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinDelete") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_SakuinDelete") & vbTab & OrgKanri(i).SUP_SakuinDelete
                    End If
                    If KAKOFLG.MainFlg = False Then
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_MainFlg") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_MainFlg") & vbTab & OrgKanri(i).SUP_MainFlg
                    End If

                    ' No flag selects the two id columns, so they are appended in every case, and
                    ' each summary row lists the file and auto ids of all its rows.
                    MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id_File") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id_File") & vbTab & OrgKanri(i).SUP_id_file
                    MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id_Auto") = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_id_Auto") & vbTab & OrgKanri(i).SUP_id_auto

                Else

                    ' A new run starts here. The row's values fill both the SUP_ columns, kept as
                    ' the run's first values, and the Matome_ columns, which start each joined
                    ' list.
                    WRow = MatomeDataTable.NewRow

                    ' Incremented just before Add, so it equals the index the new row receives;
                    ' MatomeDataTable was cleared at the start and only this branch adds rows.
                    NewSupMatomeSya = NewSupMatomeSya + 1
                    WRow.Item("SUP_SakuinID") = OrgKanri(i).SUP_SakuinID
                    WRow.Item("SUP_Yomi") = OrgKanri(i).SUP_Yomi
                    WRow.Item("SUP_Yomi_Kashira") = OrgKanri(i).SUP_Yomi_Kashira
                    WRow.Item("SUP_Key") = OrgKanri(i).SUP_Key
                    WRow.Item("SUP_Print") = OrgKanri(i).SUP_Print
                    WRow.Item("SUP_Kankei") = OrgKanri(i).SUP_Kankei
                    WRow.Item("SUP_NumbleUse") = OrgKanri(i).SUP_NumbleUse
                    WRow.Item("SUP_Bunrui") = OrgKanri(i).SUP_Bunrui
                    WRow.Item("SUP_id") = OrgKanri(i).SUP_id
                    WRow.Item("SUP_SakuinTaisho") = OrgKanri(i).SUP_SakuinTaisho
                    WRow.Item("SUP_NumbleNo1") = OrgKanri(i).SUP_NumbleNo1
                    WRow.Item("SUP_NumbleNo2") = OrgKanri(i).SUP_NumbleNo2
                    WRow.Item("SUP_DanNo") = OrgKanri(i).SUP_DanNo
                    WRow.Item("SUP_SakuinDelete") = OrgKanri(i).SUP_SakuinDelete
                    WRow.Item("SUP_MainFlg") = OrgKanri(i).SUP_MainFlg
                    WRow.Item("SUP_id_File") = OrgKanri(i).SUP_id_file
                    WRow.Item("SUP_id_Auto") = OrgKanri(i).SUP_id_auto
                    WRow.Item("SUP_Yomi_Kashira") = OrgKanri(i).SUP_Yomi_Kashira

                    WRow.Item("Matome_SakuinID") = OrgKanri(i).SUP_SakuinID
                    WRow.Item("Matome_Yomi") = OrgKanri(i).SUP_Yomi
                    WRow.Item("Matome_Yomi_Kashira") = OrgKanri(i).SUP_Yomi_Kashira
                    WRow.Item("Matome_Key") = OrgKanri(i).SUP_Key
                    WRow.Item("Matome_Print") = OrgKanri(i).SUP_Print
                    WRow.Item("Matome_Kankei") = OrgKanri(i).SUP_Kankei
                    WRow.Item("Matome_NumbleUse") = OrgKanri(i).SUP_NumbleUse
                    WRow.Item("Matome_Bunrui") = OrgKanri(i).SUP_Bunrui
                    WRow.Item("Matome_id") = OrgKanri(i).SUP_id
                    WRow.Item("Matome_SakuinTaisho") = OrgKanri(i).SUP_SakuinTaisho
                    WRow.Item("Matome_NumbleNo1") = OrgKanri(i).SUP_NumbleNo1
                    WRow.Item("Matome_NumbleNo2") = OrgKanri(i).SUP_NumbleNo2
                    WRow.Item("Matome_DanNo") = OrgKanri(i).SUP_DanNo
                    WRow.Item("Matome_SakuinDelete") = OrgKanri(i).SUP_SakuinDelete
                    WRow.Item("Matome_MainFlg") = OrgKanri(i).SUP_MainFlg
                    WRow.Item("Matome_id_File") = OrgKanri(i).SUP_id_file
                    WRow.Item("Matome_id_Auto") = OrgKanri(i).SUP_id_auto

                    MatomeDataTable.Rows.Add(WRow)

                End If

                ' When the current row ends up with NumbleUse True under NumbleUseFlg 2, its
                ' source row gets True and the three Out_ columns below are emptied.
                ' OrgDataTable.Rows(i) is the row of the current iteration, because i counts rows
                ' from 0.
                If NumbleUseFlg = 2 And OrgKanri(i).SUP_NumbleUse = True Then

                    OrgDataTable.Rows(i).Item("SUP_NumbleUse") = OrgKanri(i).SUP_NumbleUse
                    OrgDataTable.Rows(i).Item("Out_ノンブル不使用") = OrgKanri(i).SUP_NumbleUse
                    OrgDataTable.Rows(i).Item("Out_ノンブル1") = ""
                    OrgDataTable.Rows(i).Item("Out_ノンブル2") = ""
                    OrgDataTable.Rows(i).Item("Out_段番号") = ""

                    ' NewSupMatomeSya points at the current run's summary row in both branches, so
                    ' this is the run's joined NumbleUse text; for a run of one row it is just
                    ' "True".
                    SyainMatome = MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleUse")

                    ' If the joined text still holds "False", every earlier row of the run is set
                    ' the same way. The split gives one entry per run row, so UBound is the run
                    ' length minus one, and rows i-1 back to the run's first row are reached.
                    ' Example: "False", "False", "True" joined by tabs at i = 5 splits into 3
                    ' entries with UBound 2, so rows 4 and 3 are updated and the text becomes all
                    ' "True".
                    If InStr(LCase(SyainMatome), LCase("False")) > 0 Then
                        syain = Split(SyainMatome, vbTab)
                        For j = 1 To UBound(syain)
                            OrgDataTable.Rows(i - j).Item("SUP_NumbleUse") = OrgKanri(i).SUP_NumbleUse
                            OrgDataTable.Rows(i - j).Item("Out_ノンブル不使用") = OrgKanri(i).SUP_NumbleUse
                            OrgDataTable.Rows(i - j).Item("Out_ノンブル1") = ""
                            OrgDataTable.Rows(i - j).Item("Out_ノンブル2") = ""
                            OrgDataTable.Rows(i - j).Item("Out_段番号") = ""
                        Next
                        ' Replace matches the exact text "False" produced by the Boolean join, so
                        ' the summary then shows True for every row of the run.
                        MatomeDataTable.Rows(NewSupMatomeSya).Item("Matome_NumbleUse") = Replace(SyainMatome, "False", "True")
                    End If

                End If

            Next

            Return True

        Catch ex As Exception
            ' Any exception, such as a missing column or a failed cast, ends the loop. Summary
            ' rows already added stay in MatomeDataTable, and values already written to
            ' OrgDataTable stay changed.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets one flag for each entry of MatomeColList that matches a display name below; entries
    ''' that match nothing are ignored. KAKOFLG is ByRef so the caller's variable receives the
    ''' flags. A list or entry that is Nothing raises an exception inside the Try and gives False;
    ''' otherwise the result is True.
    ''' </summary>
    Public Function F_SetMatomeCol(ByRef KAKOFLG As T_SORTKAKOFLG, ByRef MatomeColList As System.Collections.Generic.List(Of String)) As Boolean

        ' Clearing every flag first keeps flags from an earlier use of the same variable from
        ' carrying over.
        KAKOFLG.SakuinID = False
        KAKOFLG.Yomi = False
        KAKOFLG.Key = False
        KAKOFLG.Print = False
        KAKOFLG.Kankei = False
        KAKOFLG.NumbleUse = False
        KAKOFLG.Bunrui = False
        KAKOFLG.id = False
        KAKOFLG.SakuinTaisho = False
        KAKOFLG.NumbleNo1 = False
        KAKOFLG.NumbleNo2 = False
        KAKOFLG.DanNo = False
        KAKOFLG.SakuinDelete = False
        KAKOFLG.MainFlg = False
        KAKOFLG.Yomi_Kashira = False

        Try
            For i As Integer = 0 To MatomeColList.Count - 1
                ' Repeated names set the same flag again, so a flag records only that a column was
                ' chosen, not how often.
                Select Case MatomeColList(i).ToString
                    Case "索引ID"
                        KAKOFLG.SakuinID = True
                    Case "よみ"
                        KAKOFLG.Yomi = True
                    Case "キー"
                        KAKOFLG.Key = True
                    Case "印刷"
                        KAKOFLG.Print = True
                    Case "関係"
                        KAKOFLG.Kankei = True
                    Case "ノンブル不使用"
                        KAKOFLG.NumbleUse = True
                    Case "分類"
                        KAKOFLG.Bunrui = True
                    Case "id"
                        KAKOFLG.id = True
                    Case "索引対象"
                        KAKOFLG.SakuinTaisho = True
                    Case "ノンブル1"
                        KAKOFLG.NumbleNo1 = True
                    Case "ノンブル2"
                        KAKOFLG.NumbleNo2 = True
                    Case "段番号"
                        KAKOFLG.DanNo = True
                    Case "索引削除"
                        KAKOFLG.SakuinDelete = True
                    Case "メイン"
                        KAKOFLG.MainFlg = True
                    Case "よみの頭文字"
                        KAKOFLG.Yomi_Kashira = True
                End Select
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


End Module
