' Builds per-row sort keys for an index table: for each row and each configured sort key, the key
' column's value is given to that key's replacement table files, then stored as a string of U+XXXX
' code units in column ST_1, ST_2 and so on. F_SetNiniSORTKey2 first normalizes nulls, fills the
' reading-initial columns and round-trips six text fields through temporary files and
' F_CodeConvert, so that converted values can feed a second-stage replacement. F_SetNiniSORTKey
' does only the single-stage replacement. Both load tables through F_ReadSORTTable, which reuses
' parsed tables held in g_SORTTableList when the name, size and last-modified time match, and
' otherwise parses the file and adds it there.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text
Partial Module mdlSORT

    ''' <summary>
    ''' Returns True only after every row and every sort key has been handled. An exception, a
    ''' missing table file, or a False from F_CodeConvert, F_ReadSORTTable or F_ReplaceSORTTable2
    ''' returns False at once, and rows already handled keep the values written to them.
    ''' </summary>
    Public Function F_SetNiniSORTKey2(ByRef SORTList As T_SORTList, ByRef dtSORTTable As DataTable) As Boolean

        Dim i As Long
        Dim yalist2() As T_IndexPara
        Dim fp_temp As String
        Dim fp_temp2 As String
        Dim wCode As String
        Dim flg As Boolean
        Dim wsaki As String
        Dim wkey As String
        Dim wdatalist() As String
        Dim dr As DataRow
        Dim wtext As String
        Dim j As Integer
        Dim SORTTable As T_SORTTableData
        Dim wData As String
        Dim wXData As String
        Dim sdata As String
        Dim w1 As String
        Dim idata As String
        Dim ii As Long
        Dim wHex As String
        Dim wString As String
        Dim wnum As Long
        Dim wchar As String

        i = -1
        wkey = ""
        wData = ""
        ' ReDim sets an upper bound of Rows.Count, so the array has one slot more than there are
        ' rows; index i follows row order in both file passes and in the final loop.
        ReDim yalist2(dtSORTTable.Rows.Count)
        SORTTable = New T_SORTTableData
        fp_temp = ""
        fp_temp2 = ""
        wCode = ""
        wtext = ""
        ' The first path receives the raw tab-separated fields; the second receives the output of
        ' F_CodeConvert.
        Call F_GetTempFile(g_DefaultTempPath & "TempFile.text", fp_temp)
        Call F_GetTempFile(g_DefaultTempPath & "TempFile.text", fp_temp2)

        Dim fpw As StreamWriter
        Try
            ' Opens in append mode with UTF-16 (Encoding.Unicode).
            fpw = New StreamWriter(fp_temp, True, System.Text.Encoding.Unicode)
            Try
                For Each dr In dtSORTTable.Rows
                    '索引DB情報のセット
                    i += 1
                    Try
                        ' DBNull in these columns is replaced in the row itself, so the
                        ' assignments below and the key lookup in the final loop read a String or
                        ' Boolean; assigning DBNull to a String would throw.
                        If IsDBNull(dr.Item("索引ID")) Then
                            dr.Item("索引ID") = ""
                        End If
                        If IsDBNull(dr.Item("よみ")) Then
                            dr.Item("よみ") = ""
                        End If
                        If IsDBNull(dr.Item("キー")) Then
                            dr.Item("キー") = ""
                        End If
                        If IsDBNull(dr.Item("印刷")) Then
                            dr.Item("印刷") = ""
                        End If
                        If IsDBNull(dr.Item("分類")) Then
                            dr.Item("分類") = ""
                        End If
                        If IsDBNull(dr.Item("索引対象")) Then
                            dr.Item("索引対象") = ""
                        End If
                        If IsDBNull(dr.Item("関係")) Then
                            dr.Item("関係") = ""
                        End If
                        If IsDBNull(dr.Item("ノンブル不使用")) Then
                            dr.Item("ノンブル不使用") = False
                        End If
                        If IsDBNull(dr.Item("id")) Then
                            dr.Item("id") = ""
                        End If
                        If IsDBNull(dr.Item("ノンブル1")) Then
                            dr.Item("ノンブル1") = ""
                        End If
                        If IsDBNull(dr.Item("ノンブル2")) Then
                            dr.Item("ノンブル2") = ""
                        End If
                        If IsDBNull(dr.Item("段番号")) Then
                            dr.Item("段番号") = ""
                        End If
                        If IsDBNull(dr.Item("索引削除")) Then
                            dr.Item("索引削除") = False
                        End If
                        If IsDBNull(dr.Item("メイン")) Then
                            dr.Item("メイン") = False
                        End If
                        yalist2(i).SakuinID = dr.Item("索引ID")
                        yalist2(i).Yomi = dr.Item("よみ")
                        yalist2(i).Key = dr.Item("キー")
                        yalist2(i).Print = dr.Item("印刷")
                        yalist2(i).Bunrui = dr.Item("分類")
                        yalist2(i).SakuinTaisho = dr.Item("索引対象")
                        yalist2(i).Kankei = dr.Item("関係")
                        yalist2(i).NumbleUse = dr.Item("ノンブル不使用")
                        yalist2(i).id = dr.Item("id")
                        yalist2(i).NumbleNo1 = dr.Item("ノンブル1")
                        yalist2(i).NumbleNo2 = dr.Item("ノンブル2")
                        yalist2(i).DanNo = dr.Item("段番号")
                        yalist2(i).SakuinDelete = dr.Item("索引削除")
                        yalist2(i).MainFlg = dr.Item("メイン")
                        yalist2(i).Yomi_Kashira = dr.Item("ST_Yomi")
                        '2020/02/07 STよみ頭文字
                        If yalist2(i).Yomi_Kashira = "" Then
                        Else
                            ' Only a non-empty ST_Yomi fills the three initial columns; for an
                            ' empty one they keep what the row already holds.
                            yalist2(i).ST_Yomi_Kashira = F_SetYomiKashira(yalist2(i).Yomi_Kashira, False)
                            dr.Item("ST_Yomi_Kashira") = yalist2(i).ST_Yomi_Kashira
                            dr.Item("SUP_Yomi_Kashira") = yalist2(i).ST_Yomi_Kashira
                            dr.Item("Out_よみ頭文字") = yalist2(i).ST_Yomi_Kashira
                        End If
                    Catch ex As Exception
                        ' Any error while copying a row ends the whole function with False.
                        F_SetNiniSORTKey2 = False
                        Exit Function
                    End Try
                    ' One line per row with six tab-separated fields in fixed order: SakuinID,
                    ' Yomi, Key, Print, Bunrui, SakuinTaisho. A value holding a tab or line break
                    ' would shift the fields or lines read back below.
                    wtext = yalist2(i).SakuinID & Chr(9) & yalist2(i).Yomi & Chr(9) _
                    & yalist2(i).Key & Chr(9) & yalist2(i).Print & Chr(9) & yalist2(i).Bunrui _
                    & Chr(9) & yalist2(i).SakuinTaisho

                    fpw.WriteLine(wtext)
                Next
            Catch ex As Exception
                F_SetNiniSORTKey2 = False
                Exit Function
            Finally
                ' Finally closes the writer on every path out of the loop, so on success the file
                ' is flushed before F_CodeConvert reads it.
                fpw.Close()
            End Try
        Catch ex As Exception
            F_SetNiniSORTKey2 = False
            Exit Function
        End Try
        ' F_CodeConvert writes a converted copy of fp_temp into fp_temp2, which is read back below
        ' with Encoding.Default; on failure both temp files are removed.
        If F_CodeConvert(fp_temp, fp_temp2, 2, True, wCode) = False Then
            Call F_DeleteFile(fp_temp, True)
            Call F_DeleteFile(fp_temp2, True)
            F_SetNiniSORTKey2 = False
            Exit Function
        End If

        wsaki = ""
        sdata = ""
        i = -1
        Dim fps As StreamReader = Nothing
        Try
            fps = New StreamReader(fp_temp2, System.Text.Encoding.Default)
            wsaki = fps.ReadLine

            ' Line n of the converted file overwrites the six fields of yalist2(n), so the
            ' conversion must keep line count and order. Fields not written to the file keep the
            ' row values from the first pass. A line with fewer than six fields throws, and the
            ' function returns False.
            Do Until wsaki Is Nothing
                i = i + 1
                wdatalist = Split(wsaki, Chr(9))
                yalist2(i).SakuinID = wdatalist(0)
                yalist2(i).Yomi = wdatalist(1)
                yalist2(i).Key = wdatalist(2)
                yalist2(i).Print = wdatalist(3)
                yalist2(i).Bunrui = wdatalist(4)
                yalist2(i).SakuinTaisho = wdatalist(5)
                wsaki = fps.ReadLine
            Loop
            fps.Close()
        Catch ex As Exception
            If fps IsNot Nothing Then
                fps.Close()
            End If
            Call F_DeleteFile(fp_temp, True)
            Call F_DeleteFile(fp_temp2, True)
            F_SetNiniSORTKey2 = False
            Exit Function
        End Try
        ' On success both temp files are removed before the sort keys are built.
        Call F_DeleteFile(fp_temp, True)
        Call F_DeleteFile(fp_temp2, True)

        Dim k As Integer

        'SORT実施
        i = -1
        Try
            For Each dr In dtSORTTable.Rows
                i = i + 1
                For j = 0 To SORTList.SORTKeyList.Count - 1
                    ' The row's own value for the key column is what is encoded into the ST
                    ' column; the converted value only goes to F_ReplaceSORTTable2 as wData.
                    wkey = dr.Item(SORTList.SORTKeyList(j).Keyname)
                    wData = ""

                    ' Only the listed key names fill wData; any other name leaves it empty.
                    ' Boolean fields become "True" or "False" through the implicit conversion that
                    ' Option Strict Off allows.
                    Select Case SORTList.SORTKeyList(j).Keyname
                        Case "索引ID"
                            wData = yalist2(i).SakuinID
                        Case "よみ"
                            wData = yalist2(i).Yomi
                        Case "キー"
                            wData = yalist2(i).Key
                        Case "印刷"
                            wData = yalist2(i).Print
                        Case "関係"
                            wData = yalist2(i).Kankei
                        Case "分類"
                            wData = yalist2(i).Bunrui
                        Case "索引対象"
                            wData = yalist2(i).SakuinTaisho
                        Case "ノンブル不使用"
                            wData = yalist2(i).NumbleUse
                        Case "id"
                            wData = yalist2(i).id
                        Case "ノンブル1"
                            wData = yalist2(i).NumbleNo1
                        Case "ノンブル2"
                            wData = yalist2(i).NumbleNo2
                        Case "段番号"
                            wData = yalist2(i).DanNo
                        Case "索引削除"
                            wData = yalist2(i).SakuinDelete
                        Case "メイン"
                            wData = yalist2(i).MainFlg
                    End Select
                    ' Each table file of the key is applied in list order. F_ReadSORTTable runs
                    ' again for every row, and its cache avoids parsing a file again while its
                    ' name, size and time stay the same.
                    For k = 0 To SORTList.SORTKeyList(j).TableList.Count - 1
                        If F_ExistFile(SORTList.SORTKeyList(j).TableList(k), True) = False Then
                            F_SetNiniSORTKey2 = False
                            Exit Function
                        Else
                            SORTTable = New T_SORTTableData
                            If F_ReadSORTTable(SORTList.SORTKeyList(j).TableList(k), SORTTable) = False Then
                                F_SetNiniSORTKey2 = False
                                Exit Function
                            Else
                                '２段目SORT
                                If F_ReplaceSORTTable2(wkey, wData, SORTTable) = False Then
                                    F_SetNiniSORTKey2 = False
                                    Exit Function
                                End If
                            End If
                        End If
                    Next k
                    wXData = wkey
                    idata = ""
                    wHex = ""
                    ' Encodes each UTF-16 code unit as U+ followed by four uppercase hex digits.
                    ' AscW gives 0 to 65535 and Hex gives at most four digits, so prefixing 0000
                    ' and keeping the right four fixes the width. Example: "A" → 41 → "000041" →
                    ' "U+0041"; "あ" → 3042 → "U+3042". With a fixed width, an ordinal comparison
                    ' of two such strings follows code-unit order. An empty key gives an empty
                    ' string.
                    For ii = 1 To Len(wXData)
                        wHex = "0000" & Hex(AscW(Mid(wXData, ii, 1)))
                        idata = idata & "U+" & Right(wHex, 4)
                    Next
                    ' ST_1 holds the first sort key, ST_2 the second and so on, so the table must
                    ' already have one ST column per entry in SORTKeyList.
                    dr.Item("ST_" & CStr(j + 1)) = idata
                    '2019/07/22 Ⅱa)①エラー メイン一覧開いた状態でSORT処理_ST列消滅させる
                    dtSORTTable.Rows(i).Item("ST_" & CStr(j + 1)) = idata
                Next j
            Next
            F_SetNiniSORTKey2 = True
            Exit Function
        Catch ex As Exception
            F_SetNiniSORTKey2 = False
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Single-stage variant: the same per-row, per-key loop as the end of F_SetNiniSORTKey2,
    ''' without null normalization or code conversion, and only the row's key value goes to
    ''' F_ReplaceSORTTable. A DBNull in a key column throws on the String assignment, and the
    ''' function returns False.
    ''' </summary>
    Public Function F_SetNiniSORTKey(ByRef SORTList As T_SORTList, ByRef dtSORTTable As DataTable) As Boolean

        Dim wKey As String
        Dim dr As DataRow
        Dim j As Integer
        Dim SORTTable As T_SORTTableData
        Dim t As Integer
        Dim i As Long
        Dim wXData As String
        Dim wdata As String
        Dim ii As Long
        Dim wHex As String
        'string = 文字列
        'wnum = 数字
        'wchar = 文字
        Dim wString As String
        Dim wnum As Long
        Dim wchar As String

        i = -1
        wKey = ""
        SORTTable = New T_SORTTableData

        Try
            For Each dr In dtSORTTable.Rows
                '索引DB情報のセット
                i = i + 1
                For j = 0 To SORTList.SORTKeyList.Count - 1
                    wKey = dr.Item(SORTList.SORTKeyList(j).Keyname)
                    For t = 0 To SORTList.SORTKeyList(j).TableList.Count - 1

                        If F_ExistFile(SORTList.SORTKeyList(j).TableList(t), True) = False Then
                            F_SetNiniSORTKey = False
                            Exit Function
                        Else
                            SORTTable = New T_SORTTableData
                            If F_ReadSORTTable(SORTList.SORTKeyList(j).TableList(t), SORTTable) = False Then
                                F_SetNiniSORTKey = False
                                Exit Function
                            Else
                                If F_ReplaceSORTTable(wKey, SORTTable) = False Then
                                    F_SetNiniSORTKey = False
                                    Exit Function
                                End If
                            End If
                        End If
                    Next t
                    wXData = wKey
                    wdata = ""
                    wHex = ""
                    ' Same fixed-width U+XXXX encoding as in F_SetNiniSORTKey2.
                    For ii = 1 To Len(wXData)
                        wHex = "0000" & Hex(AscW(Mid(wXData, ii, 1)))
                        wdata = wdata & "U+" & Right(wHex, 4)
                    Next
                    dr.Item("ST_" & CStr(j + 1)) = wdata
                    '2019/07/22 Ⅱa)①エラー メイン一覧開いた状態でSORT処理_ST列消滅させる
                    dtSORTTable.Rows(i).Item("ST_" & CStr(j + 1)) = wdata
                Next j
            Next

            F_SetNiniSORTKey = True
        Catch ex As Exception
            F_SetNiniSORTKey = False
        End Try
    End Function
    ''' <summary>
    ''' Fills SORTTableData with the parsed contents of one table file. Name, size and last-modified
    ''' time form the cache key. The collections start empty so that F_GetSORTTableList has
    ''' somewhere to put parsed data on a cache miss.
    ''' </summary>
    Public Function F_ReadSORTTable(ByVal TableName As String, ByRef SORTTableData As T_SORTTableData) As Boolean

        Dim SORTTable As T_SORTTableData

        SORTTable = New T_SORTTableData
        SORTTable.FileName = TableName
        SORTTable.FileSize = F_GetFileSize(TableName)
        SORTTable.UpdatedDay = F_GetFileDateLastModified(TableName)

        SORTTable.TableData = New List(Of String)
        SORTTable.TableList = New List(Of T_TableList)
        SORTTable.TableFlg = ""
        SORTTable.Searchfield = 0
        SORTTable.Replacefield = 0
        SORTTable.h1TableList = New List(Of List(Of T_TableList))

        '2019.05.28 第２ソート対応
        If F_CheckSORTTableList(SORTTable) Then
            ' Cache hit: the stored lists are assigned by reference, so the returned data shares
            ' them with the g_SORTTableList entry.
            SORTTableData = SORTTable
            F_ReadSORTTable = True
            Exit Function
        Else
            ' Cache miss: the file is parsed. On failure nothing is cached and SORTTableData is
            ' left unchanged.
            If F_GetSORTTableList(SORTTable) = False Then
                F_ReadSORTTable = False
                Exit Function
            End If

            ' A changed file gets a new entry; older entries for the same name stay in the list.
            g_SORTTableList.Add(SORTTable)
            SORTTableData = SORTTable
            F_ReadSORTTable = True
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Searches g_SORTTableList for an entry with the same FileName, FileSize and UpdatedDay and
    ''' copies its parsed fields into SORTTable. It returns False for an empty list or no match, and
    ''' the first matching entry wins.
    ''' </summary>
    Public Function F_CheckSORTTableList(ByRef SORTTable As T_SORTTableData) As Boolean

        Dim i As Integer

        If g_SORTTableList.Count = 0 Then
            F_CheckSORTTableList = False
            Exit Function
        End If
        For i = 0 To g_SORTTableList.Count - 1
            ' All three values must match, so a file rewritten with a different size or
            ' modification time misses the cache and is parsed again.
            If g_SORTTableList(i).FileName = SORTTable.FileName And g_SORTTableList(i).FileSize = SORTTable.FileSize _
                And g_SORTTableList(i).UpdatedDay = SORTTable.UpdatedDay Then
                SORTTable.TableData = g_SORTTableList(i).TableData
                SORTTable.TableList = g_SORTTableList(i).TableList
                SORTTable.TableFlg = g_SORTTableList(i).TableFlg
                SORTTable.Searchfield = g_SORTTableList(i).Searchfield
                SORTTable.Replacefield = g_SORTTableList(i).Replacefield
                SORTTable.h1TableList = g_SORTTableList(i).h1TableList
                SORTTable.ScriptFile = g_SORTTableList(i).ScriptFile
                F_CheckSORTTableList = True
                Exit Function
            End If
        Next
        F_CheckSORTTableList = False
    End Function
End Module
