' Turns the rows of a DataTable into a text file of index tag commands. For each row, up to three
' outputs can be written: one from layout template 0 when Out_索引ID changes, one from template 1
' when Out_よみ頭文字 changes, and one from template 2 when the item-grouping rule chosen by the option
' flags sees a change. Each row is compared only with the row just before it, so rows that belong
' together must already be adjacent. Text goes to a UTF-16 temp file, which is then converted or
' copied to OutFileName after the folder is created and any old file removed. The second public
' function stores the compared fields in an array of T_IndexParaOUT and blanks more DBNull columns
' first. Option Strict Off lets the Object-typed cell values be compared and passed to Replace as
' strings.
Option Strict Off
Option Explicit On

Partial Module mdlAddCom

    '**********************************************************************************
    '   機能      : 付加指令（タグ付加指令）処理
    '   返り値    : 成功=true,失敗=false
    '**********************************************************************************
    Public Function F_AddTagCommand(ByRef dtDataTable As DataTable, _
                ByVal OutFileName As String, ByRef ErrMessage As String) As Boolean

        ' Walks dtDataTable in row order and writes to a temp file first, so OutFileName is
        ' deleted and replaced only after every row has been written. Returns False with a fixed
        ' message in ErrMessage on any exception. DBNull cells in the columns it uses are
        ' overwritten with "" in the caller's table.
        Dim dtRow As DataRow
        Dim beforeRow As Long

        Dim ListOutString As List(Of String)

        Dim nRowNo As Long
        Dim varOutStr As String

        ErrMessage = ""

        ' nRowNo starts at -1 so the first increment makes it 0, matching the index of the current
        ' row; nRowNo - 1 is then the previous row in dtDataTable.Rows.
        nRowNo = -1
        varOutStr = ""
        beforeRow = -1
        ListOutString = New List(Of String)

        Dim firstFlg As Boolean
        firstFlg = False

        Dim tempFileName As String
        tempFileName = ""
        ' The StreamWriter below writes to whatever path tempFileName holds after this call.
        mdlOptionCommon.F_GetTempFile(g_DefaultTempPath & "tmpFile_Out.tmp", tempFileName)

        Try
            '出力ファイルオープン
            Dim swOut As New System.IO.StreamWriter(tempFileName, True, System.Text.Encoding.Unicode)
            ' If any row fails, the Catch returns False and the Finally still closes the writer
            ' before the function exits.
            Try
                For Each dtRow In dtDataTable.Rows

                    nRowNo = nRowNo + 1

                    'DBNull対策
                    If IsDBNull(dtRow("Out_索引ID")) = True Then
                        ' Blanking DBNull here lets the later <> comparisons and Replace calls
                        ' work on strings. The blank value is written back into the row, so the
                        ' previous row read through Rows(nRowNo - 1) is already normalized when
                        ' the next row compares against it.
                        dtRow("Out_索引ID") = ""
                    End If
                    If IsDBNull(dtRow("Out_よみ頭文字")) = True Then
                        dtRow("Out_よみ頭文字") = ""
                    End If
                    If IsDBNull(dtRow("Out_印刷")) = True Then
                        dtRow("Out_印刷") = ""
                    End If
                    If IsDBNull(dtRow("Out_関係")) = True Then
                        dtRow("Out_関係") = ""
                    End If
                    If IsDBNull(dtRow("Out_ノンブル1")) = True Then
                        dtRow("Out_ノンブル1") = ""
                    End If

                    ' ４．２　索引ＩＤ命令
                    ' 索引ＩＤ命令の作成
                    varOutStr = ""

                    firstFlg = False

                    ' The first row always starts a new 索引ID group. Later rows start one only when
                    ' Out_索引ID differs from the row just before, so non-adjacent duplicates each
                    ' produce a line.
                    If nRowNo = 0 Then
                        '先頭行のみ
                        firstFlg = True
                    ElseIf dtRow("Out_索引ID") <> dtDataTable.Rows(nRowNo - 1).Item("Out_索引ID") Then
                        '出力順序の1項目目が前の行と異なる場合
                        firstFlg = True
                    End If

                    If firstFlg = True Then
                        ' Template 0 is read only when the layout list has entries; otherwise
                        ' varOutStr stays "" and the check below writes nothing.
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            varOutStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(0)
                        End If
                        ' Example: the template "<ID:【索引ID】>" with Out_索引ID "A01" becomes
                        ' "<ID:A01>". A placeholder that is missing from the template is simply
                        ' left out.
                        varOutStr = Replace(varOutStr, "【索引ID】", dtRow("Out_索引ID"))
                        varOutStr = Replace(varOutStr, "【頭文字】", dtRow("Out_よみ頭文字"))
                        varOutStr = Replace(varOutStr, "【印刷】", dtRow("Out_印刷"))
                        varOutStr = Replace(varOutStr, "【関係】", dtRow("Out_関係"))

                        ' An empty result, from an empty template or one that reduces to nothing,
                        ' writes no line, not even a bare CrLf.
                        If varOutStr <> "" Then
                            swOut.Write(varOutStr + vbCrLf)
                        End If
                    End If

                    ' ４．３　頭文字命令
                    ' 頭文字命令の作成
                    varOutStr = ""

                    firstFlg = False

                    ' The initial-letter output uses the same first-row-or-change rule, keyed on
                    ' Out_よみ頭文字 alone. A change of 索引ID with the same initial therefore emits no
                    ' new initial line.
                    If nRowNo = 0 Then
                        firstFlg = True
                    ElseIf dtRow("Out_よみ頭文字") <> dtDataTable.Rows(nRowNo - 1).Item("Out_よみ頭文字") Then
                        '出力順序の1項目目が前の行と異なる場合
                        firstFlg = True
                    End If

                    If firstFlg = True Then
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            varOutStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(1)
                        End If
                        varOutStr = Replace(varOutStr, "【索引ID】", dtRow("Out_索引ID"))
                        varOutStr = Replace(varOutStr, "【頭文字】", dtRow("Out_よみ頭文字"))
                        varOutStr = Replace(varOutStr, "【印刷】", dtRow("Out_印刷"))
                        varOutStr = Replace(varOutStr, "【関係】", dtRow("Out_関係"))

                        If varOutStr <> "" Then
                            swOut.Write(varOutStr + vbCrLf)
                        End If
                    End If

                    ' ４．４　項目命令
                    ' 項目命令の作成
                    varOutStr = ""
                    firstFlg = False

                    ' The first row always emits an item line. After that, the flags are checked
                    ' in order Same_SakuinID, Same_Bunrui, Same_Nini, and only the first one set
                    ' is used. If none is set, firstFlg stays False, so only the first row's item
                    ' line is written.
                    If nRowNo = 0 Then
                        firstFlg = True
                    Else
                        If g_B2iPARAData.Para_Op_OutCommand.Same_SakuinID = True Then
                            ' A new item starts when any of the four normalized columns 索引ID,
                            ' よみ頭文字, 印刷 or 関係 differs from the previous row.
                            If Not (dtRow("Out_索引ID") = dtDataTable.Rows(nRowNo - 1).Item("Out_索引ID") And
                                    dtRow("Out_よみ頭文字") = dtDataTable.Rows(nRowNo - 1).Item("Out_よみ頭文字") And
                                    dtRow("Out_印刷") = dtDataTable.Rows(nRowNo - 1).Item("Out_印刷") And
                                    dtRow("Out_関係") = dtDataTable.Rows(nRowNo - 1).Item("Out_関係")) Then
                                firstFlg = True
                            End If
                        ElseIf g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui = True Then
                            ' 分類, よみ and 索引対象 are not blanked above, so F_DBNullToEmpty makes
                            ' DBNull compare equal to "". 印刷 was already normalized.
                            If Not (F_DBNullToEmpty(dtRow("Out_分類")) = F_DBNullToEmpty(dtDataTable.Rows(nRowNo - 1).Item("Out_分類")) And
                                    F_DBNullToEmpty(dtRow("Out_よみ")) = F_DBNullToEmpty(dtDataTable.Rows(nRowNo - 1).Item("Out_よみ")) And
                                    dtRow("Out_印刷") = dtDataTable.Rows(nRowNo - 1).Item("Out_印刷") And
                                    F_DBNullToEmpty(dtRow("Out_索引対象")) = F_DBNullToEmpty(dtDataTable.Rows(nRowNo - 1).Item("Out_索引対象"))) Then
                                firstFlg = True
                            End If
                        ElseIf g_B2iPARAData.Para_Op_OutCommand.Same_Nini = True Then
                            Dim bContinue As Boolean = True
                            ' Each name in Same_NiniList gets the prefix "Out_" to form a column
                            ' name; for example "分類" reads Out_分類. The loop stops at the first
                            ' column that differs. An empty list finds no difference, so no item
                            ' line is written after the first row.
                            For ni = 0 To g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Count - 1
                                If F_DBNullToEmpty(dtRow("Out_" + g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Item(ni))) _
                                    <> F_DBNullToEmpty(dtDataTable.Rows(nRowNo - 1).Item("Out_" + g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Item(ni))) Then
                                    bContinue = False
                                    Exit For
                                End If
                            Next

                            If bContinue = False Then
                                firstFlg = True
                            End If
                        End If
                    End If

                    If firstFlg = True Then
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            ' The item template at index 2 is the only one that also takes 【ノンブル】
                            ' and the 【削除】 truncation handling below.
                            varOutStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(2)
                        End If

                        varOutStr = Replace(varOutStr, "【索引ID】", dtRow("Out_索引ID"))
                        varOutStr = Replace(varOutStr, "【頭文字】", dtRow("Out_よみ頭文字"))
                        ' When Out_ノンブル1 is empty, the 【削除】 marker is placed right after the print
                        ' text so that the truncation below can cut the line there.
                        If dtRow("Out_ノンブル1") = "" Then
                            varOutStr = Replace(varOutStr, "【印刷】", dtRow("Out_印刷") & "【削除】")
                        Else
                            varOutStr = Replace(varOutStr, "【印刷】", dtRow("Out_印刷"))
                        End If
                        varOutStr = Replace(varOutStr, "【関係】", dtRow("Out_関係"))
                        ' Example: the template "【印刷】 p.【ノンブル】" with print "りんご" and an empty
                        ' ノンブル1 becomes "りんご【削除】 p.【ノンブル】", which is cut to "りんご". With ノンブル1 "12"
                        ' it becomes "りんご p.12". If the template has its own 【削除】 before 【印刷】, the
                        ' cut happens at that earlier point. 【関係】 is replaced before the cut, so
                        ' only relation text placed before the print text survives.
                        If dtRow("Out_ノンブル1") = "" And InStr(varOutStr, "【削除】") > 0 Then
                            ' If 【削除】 sits at position 1, Mid with length 0 returns "" and the
                            ' check below writes nothing.
                            varOutStr = Mid(varOutStr, 1, InStr(1, varOutStr, "【削除】") - 1)
                        Else
                            varOutStr = Replace(varOutStr, "【ノンブル】", dtRow("Out_ノンブル1"))
                        End If
                        ' Removes any 【削除】 markers left when ノンブル1 is not empty and the template
                        ' itself contains the marker.
                        varOutStr = Replace(varOutStr, "【削除】", "")

                        If varOutStr <> "" Then
                            swOut.Write(varOutStr + vbCrLf)
                        End If
                    End If

                Next
            Catch ex As Exception
                ErrMessage = "出力ファイルが作成できませんでした。"
                Return False
            Finally
                ' The writer must be closed here, before the temp file is converted or copied
                ' below.
                swOut.Close()
            End Try

            '出力フォルダ作成
            If mdlOptionCommon.F_MakeFolder(mdlOptionCommon.F_GetFolderPath(OutFileName)) = False Then
                ' The message names the folder taken from OutFileName.
                ErrMessage = "出力ファイルのフォルダ" & _
                            "「" & mdlOptionCommon.F_GetFolderPath(OutFileName) & "」" & _
                            "が作成できませんでした。"
                Return False
            End If

            '出力ファイルの削除
            If mdlOptionCommon.F_DeleteFile(OutFileName, True) = False Then
                ' An existing output file is removed before the converted file is written in its
                ' place.
                ErrMessage = "出力ファイル" & _
                            "「" & OutFileName & "」" & _
                            "が削除できませんでした。"
                Return False
            End If

            ' Conversion is tried first. If it fails, the raw temp file is copied instead, and
            ' only a failed copy returns False. When the copy succeeds, True is returned and
            ' ErrMessage keeps whatever F_CodeConvert wrote, so callers should test the return
            ' value.
            If mdlOptionCommon.F_CodeConvert(tempFileName, OutFileName, 1, True, ErrMessage) = False Then
                If mdlOptionCommon.F_CopyFile(tempFileName, OutFileName, True) = False Then
                    ErrMessage = "出力ファイルが作成できませんでした。"
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            ' Catches failures outside the row loop, such as opening the StreamWriter or
            ' exceptions from the folder, delete, convert and copy helpers.
            ErrMessage = "出力ファイルが作成できませんでした。"
            Return False
        End Try

    End Function

    '**********************************************************************************
    '   機能      : 付加指令（タグ付加指令）処理
    '   返り値    : 成功=true,失敗=false
    '**********************************************************************************
    Public Function F_AddTagCommand2(ByRef dtDataTable As DataTable, _
                ByVal OutFileName As String, ByRef ErrMessage As String) As Boolean

        ' Produces the same three outputs and file handling as F_AddTagCommand. It blanks DBNull
        ' in more columns, all of which must exist or the row throws and the function returns
        ' False. The compared values are copied into pIndexPara, one entry per row, indexed by
        ' nRowNo.
        Dim dtRow As DataRow
        Dim beforeRow As Long

        Dim ListOutString As List(Of String)

        Dim nRowNo As Long
        Dim WrtStr As String

        ErrMessage = ""

        nRowNo = -1
        WrtStr = ""
        beforeRow = -1
        ListOutString = New List(Of String)

        Dim firstFlg As Boolean
        firstFlg = False

        Dim tempFileName As String
        tempFileName = ""
        mdlOptionCommon.F_GetTempFile(g_DefaultTempPath & "tmpFile_Out.tmp", tempFileName)

        ' Allocated before the loop from the row count so that pIndexPara(nRowNo) and
        ' pIndexPara(nRowNo - 1) exist for every row visited.
        Dim pIndexPara(dtDataTable.Rows.Count) As T_IndexParaOUT

        Try
            '出力ファイルオープン
            Dim swOut As New System.IO.StreamWriter(tempFileName, True, System.Text.Encoding.Unicode)
            Try
                For Each dtRow In dtDataTable.Rows

                    nRowNo = nRowNo + 1

                    'DBNull対策
                    If IsDBNull(dtRow("Out_索引ID")) = True Then
                        ' Each column listed here is blanked in the caller's row. The copies into
                        ' pIndexPara below then never hold DBNull.
                        dtRow("Out_索引ID") = ""
                    End If
                    If IsDBNull(dtRow("Out_よみ")) = True Then
                        dtRow("Out_よみ") = ""
                    End If
                    If IsDBNull(dtRow("Out_よみ頭文字")) = True Then
                        dtRow("Out_よみ頭文字") = ""
                    End If
                    If IsDBNull(dtRow("Out_キー")) = True Then
                        dtRow("Out_キー") = ""
                    End If
                    If IsDBNull(dtRow("Out_印刷")) = True Then
                        dtRow("Out_印刷") = ""
                    End If
                    If IsDBNull(dtRow("Out_関係")) = True Then
                        dtRow("Out_関係") = ""
                    End If
                    If IsDBNull(dtRow("Out_ノンブル不使用")) = True Then
                        dtRow("Out_ノンブル不使用") = ""
                    End If
                    If IsDBNull(dtRow("Out_分類")) = True Then
                        dtRow("Out_分類") = ""
                    End If
                    If IsDBNull(dtRow("Out_id")) = True Then
                        dtRow("Out_id") = ""
                    End If
                    If IsDBNull(dtRow("Out_索引対象")) = True Then
                        dtRow("Out_索引対象") = ""
                    End If
                    If IsDBNull(dtRow("Out_ノンブル1")) = True Then
                        dtRow("Out_ノンブル1") = ""
                    End If
                    If IsDBNull(dtRow("Out_ノンブル2")) = True Then
                        dtRow("Out_ノンブル2") = ""
                    End If
                    If IsDBNull(dtRow("Out_段番号")) = True Then
                        dtRow("Out_段番号") = ""
                    End If
                    If IsDBNull(dtRow("Out_索引削除")) = True Then
                        dtRow("Out_索引削除") = ""
                    End If
                    If IsDBNull(dtRow("Out_メイン")) = True Then
                        dtRow("Out_メイン") = ""
                    End If
                    If IsDBNull(dtRow("Out_メイン2")) = True Then
                        dtRow("Out_メイン2") = ""
                    End If
                    If IsDBNull(dtRow("Out_メイン列")) = True Then
                        dtRow("Out_メイン列") = ""
                    End If
                    If IsDBNull(dtRow("Out_メイン列2")) = True Then
                        dtRow("Out_メイン列2") = ""
                    End If

                    ' Only these eight fields are kept per row. The 索引ID, initial, Same_SakuinID
                    ' and Same_Bunrui comparisons read them from the array instead of the table.
                    With pIndexPara(nRowNo)
                        .OUT_SakuinID = dtRow("Out_索引ID")
                        .OUT_Yomi_Kashira = dtRow("Out_よみ頭文字")
                        .OUT_Print = dtRow("Out_印刷")
                        .OUT_Kankei = dtRow("Out_関係")
                        .OUT_NumbleNo1 = dtRow("Out_ノンブル1")
                        .OUT_Bunrui = dtRow("Out_分類")
                        .OUT_SakuinTaisho = dtRow("Out_索引対象")
                        .OUT_Yomi = dtRow("Out_よみ")
                    End With

                    ' ４．２　索引ＩＤ命令
                    ' 索引ＩＤ命令の作成
                    WrtStr = ""

                    firstFlg = False

                    ' The first row always starts an ID group; later rows start one when
                    ' OUT_SakuinID differs from the previous entry.
                    If nRowNo = 0 Then
                        '先頭行のみ
                        firstFlg = True
                    ElseIf pIndexPara(nRowNo).OUT_SakuinID <> pIndexPara(nRowNo - 1).OUT_SakuinID Then
                        '出力順序の1項目目が前の行と異なる場合
                        firstFlg = True
                    End If

                    If firstFlg = True Then
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            WrtStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(0)
                        End If
                        WrtStr = Replace(WrtStr, "【索引ID】", pIndexPara(nRowNo).OUT_SakuinID)
                        WrtStr = Replace(WrtStr, "【頭文字】", pIndexPara(nRowNo).OUT_Yomi_Kashira)
                        WrtStr = Replace(WrtStr, "【印刷】", pIndexPara(nRowNo).OUT_Print)
                        WrtStr = Replace(WrtStr, "【関係】", pIndexPara(nRowNo).OUT_Kankei)

                        If WrtStr <> "" Then
                            swOut.Write(WrtStr + vbCrLf)
                        End If
                    End If

                    ' ４．３　頭文字命令
                    ' 頭文字命令の作成
                    WrtStr = ""

                    firstFlg = False

                    If nRowNo = 0 Then
                        firstFlg = True
                    ElseIf pIndexPara(nRowNo).OUT_Yomi_Kashira <> pIndexPara(nRowNo - 1).OUT_Yomi_Kashira Then
                        '出力順序の1項目目が前の行と異なる場合
                        firstFlg = True
                    End If

                    If firstFlg = True Then
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            WrtStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(1)
                        End If
                        WrtStr = Replace(WrtStr, "【索引ID】", pIndexPara(nRowNo).OUT_SakuinID)
                        WrtStr = Replace(WrtStr, "【頭文字】", pIndexPara(nRowNo).OUT_Yomi_Kashira)
                        WrtStr = Replace(WrtStr, "【印刷】", pIndexPara(nRowNo).OUT_Print)
                        WrtStr = Replace(WrtStr, "【関係】", pIndexPara(nRowNo).OUT_Kankei)

                        If WrtStr <> "" Then
                            swOut.Write(WrtStr + vbCrLf)
                        End If
                    End If

                    ' ４．４　項目命令
                    ' 項目命令の作成
                    WrtStr = ""
                    firstFlg = False

                    If nRowNo = 0 Then
                        firstFlg = True
                    Else
                        If g_B2iPARAData.Para_Op_OutCommand.Same_SakuinID = True Then
                            ' Same four-field rule as in F_AddTagCommand, comparing array entries
                            ' that already hold "" in place of DBNull.
                            If Not (pIndexPara(nRowNo).OUT_SakuinID = pIndexPara(nRowNo - 1).OUT_SakuinID And
                                    pIndexPara(nRowNo).OUT_Yomi_Kashira = pIndexPara(nRowNo - 1).OUT_Yomi_Kashira And
                                    pIndexPara(nRowNo).OUT_Print = pIndexPara(nRowNo - 1).OUT_Print And
                                    pIndexPara(nRowNo).OUT_Kankei = pIndexPara(nRowNo - 1).OUT_Kankei) Then
                                firstFlg = True
                            End If
                        ElseIf g_B2iPARAData.Para_Op_OutCommand.Same_Bunrui = True Then
                            ' These four fields were blanked before copying, so they are compared
                            ' directly without F_DBNullToEmpty.
                            If Not (pIndexPara(nRowNo).OUT_Bunrui = pIndexPara(nRowNo - 1).OUT_Bunrui And
                                    pIndexPara(nRowNo).OUT_Yomi = pIndexPara(nRowNo - 1).OUT_Yomi And
                                    pIndexPara(nRowNo).OUT_Print = pIndexPara(nRowNo - 1).OUT_Print And
                                    pIndexPara(nRowNo).OUT_SakuinTaisho = pIndexPara(nRowNo - 1).OUT_SakuinTaisho) Then
                                firstFlg = True
                            End If
                        ElseIf g_B2iPARAData.Para_Op_OutCommand.Same_Nini = True Then
                            Dim bContinue As Boolean = True
                            For ni = 0 To g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Count - 1
                                ' Same_Nini still reads the table rows, because its column list
                                ' can name columns that pIndexPara does not store.
                                If F_DBNullToEmpty(dtRow("Out_" + g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Item(ni))) _
                                    <> F_DBNullToEmpty(dtDataTable.Rows(nRowNo - 1).Item("Out_" + g_B2iPARAData.Para_Op_OutCommand.Same_NiniList.Item(ni))) Then
                                    bContinue = False
                                    Exit For
                                End If
                            Next

                            If bContinue = False Then
                                firstFlg = True
                            End If
                        End If
                    End If

                    If firstFlg = True Then
                        If g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Count > 0 Then
                            WrtStr = g_B2iPARAData.Para_KANKYO.TableSAKULAYOUTData.Item(2)
                        End If

                        WrtStr = Replace(WrtStr, "【索引ID】", pIndexPara(nRowNo).OUT_SakuinID)
                        WrtStr = Replace(WrtStr, "【頭文字】", pIndexPara(nRowNo).OUT_Yomi_Kashira)
                        ' Same 【削除】 marker handling as in F_AddTagCommand: an empty OUT_NumbleNo1
                        ' cuts the line right after the print text.
                        If pIndexPara(nRowNo).OUT_NumbleNo1 = "" Then
                            WrtStr = Replace(WrtStr, "【印刷】", pIndexPara(nRowNo).OUT_Print + "【削除】")
                        Else
                            WrtStr = Replace(WrtStr, "【印刷】", pIndexPara(nRowNo).OUT_Print)
                        End If
                        WrtStr = Replace(WrtStr, "【関係】", pIndexPara(nRowNo).OUT_Kankei)
                        If pIndexPara(nRowNo).OUT_NumbleNo1 = "" And InStr(WrtStr, "【削除】") > 0 Then
                            WrtStr = Mid(WrtStr, 1, InStr(1, WrtStr, "【削除】") - 1)
                        Else
                            WrtStr = Replace(WrtStr, "【ノンブル】", pIndexPara(nRowNo).OUT_NumbleNo1)
                        End If
                        WrtStr = Replace(WrtStr, "【削除】", "")

                        If WrtStr <> "" Then
                            swOut.Write(WrtStr + vbCrLf)
                        End If
                    End If

                Next
            Catch ex As Exception
                ErrMessage = "出力ファイルが作成できませんでした。"
                Return False
            Finally
                swOut.Close()
            End Try

            '出力フォルダ作成
            If mdlOptionCommon.F_MakeFolder(mdlOptionCommon.F_GetFolderPath(OutFileName)) = False Then
                ErrMessage = "出力ファイルのフォルダ" & _
                            "「" & mdlOptionCommon.F_GetFolderPath(OutFileName) & "」" & _
                            "が作成できませんでした。"
                Return False
            End If

            '出力ファイルの削除
            If mdlOptionCommon.F_DeleteFile(OutFileName, True) = False Then
                ErrMessage = "出力ファイル" & _
                            "「" & OutFileName & "」" & _
                            "が削除できませんでした。"
                Return False
            End If

            ' Conversion first, copy as fallback. As above, ErrMessage may hold F_CodeConvert's
            ' text even when True is returned.
            If mdlOptionCommon.F_CodeConvert(tempFileName, OutFileName, 1, True, ErrMessage) = False Then
                If mdlOptionCommon.F_CopyFile(tempFileName, OutFileName, True) = False Then
                    ErrMessage = "出力ファイルが作成できませんでした。"
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            ErrMessage = "出力ファイルが作成できませんでした。"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps DBNull to "" and returns any other value unchanged, so cells can be compared with =
    ''' under late binding.
    ''' </summary>
    Private Function F_DBNullToEmpty(ByVal value As Object) As Object
        If IsDBNull(value) Then
            Return ""
        End If
        Return value
    End Function

End Module
