''' <summary>
''' Formats and merges the numble data of index rows. Each row carries per-entry NumbleNo1,
''' NumbleNo2 and DanNo values, main flags and file numbers as tab-joined strings in its Matome_
''' columns. F_NumbleKako_MatomeRenban drives the merge: F_NumbleKako_MakeNumSortKey builds one sort
''' definition and one use-flag record per file format, F_NumbleKako_MakeOneLineSortData explodes a
''' row into a scratch table, and F_NumbleKako_NumMatomeFileNo2 folds the sorted entries of each
''' file group back into the row. F_NumbleKako_NumRenban then collapses consecutive numbers into
''' first／last ranges in the renban_ columns. The MakeOutField functions render these strings as
''' display text through F_NumbleKako_MakeOutFieldeOneLine, which applies per-file templates and the
''' digit styles of F_ChangeNUMBLE_MOJISYU, while the two check functions validate ids and field
''' formats beforehand.
''' </summary>
Module mdlNumble
    ''' <summary>
    ''' Maps the style name MOJISYU to a code from 1 to 7 and rewrites the digits of ORGNUMBLE in
    ''' that style. Any other name, including an empty one, returns ORGNUMBLE unchanged. Codes 1 to
    ''' 3 wrap each digit run in markup, 4 makes each digit full-width, 5 swaps each digit for a
    ''' kanji numeral, and 6 and 7 convert the whole value to upper- or lower-case Roman numerals.
    ''' F_NumbleKako_MakeOutFieldeOneLine calls it once for each number it renders.
    ''' </summary>
    Public Function F_ChangeNUMBLE_MOJISYU(ByVal ORGNUMBLE As String, ByVal MOJISYU As String) As String
        Dim InputValue As String
        Dim CHANGECHARA As Integer = 0
        Dim ChangeNumbleCharaPRE() As String
        Select Case MOJISYU
            Case "ローマン"
                CHANGECHARA = 1

            Case "イタリック"
                CHANGECHARA = 2

            Case "半角"
                CHANGECHARA = 3

            Case "全角"
                CHANGECHARA = 4

            Case "漢数字"
                CHANGECHARA = 5

            Case "ローマ数字(大文字)"
                CHANGECHARA = 6
            Case "ローマ数字(小文字)"
                CHANGECHARA = 7
            Case Else
                '0(空)や指定されていない文字の場合は変換されない
                CHANGECHARA = 0
        End Select
        ' The Select above can only produce 0 to 7, so in practice this returns the input for code
        ' 0, the unknown-name case.
        If CHANGECHARA <= 0 Or 8 <= CHANGECHARA Then
            Return ORGNUMBLE
        End If
        InputValue = ORGNUMBLE

        ' The array is indexed by CHANGECHARA for codes 1 to 3, giving the prefix letters "p", "i"
        ' and "h"; index 0 is never read.
        ChangeNumbleCharaPRE = {"", "p", "i", "h", "f"}
        Select Case CHANGECHARA
            Case 1, 2, 3
                ' Each run of ASCII digits is wrapped on its own and all other text is kept. For
                ' example "12-3" with ローマン becomes "\_p12\/-\_p3\/". In a .NET replacement string
                ' only "$1" is special, so the backslashes are written literally.
                InputValue = System.Text.RegularExpressions.Regex.Replace(InputValue, "([0-9]+)", "\_" & ChangeNumbleCharaPRE(CHANGECHARA) & "$1\/")

            Case 4      'ノンブル変換で使用時は、subprocess.vbと異なる点に注意
                ' The replacements run digit by digit over the whole string. CompareMethod.Binary
                ' makes each match exact, and characters other than ASCII digits are left as they
                ' are.
                InputValue = Replace(InputValue, "0", "０", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "1", "１", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "2", "２", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "3", "３", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "4", "４", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "5", "５", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "6", "６", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "7", "７", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "8", "８", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "9", "９", , , CompareMethod.Binary)
            Case 5
                ' Digits map one to one without place values, so "105" becomes "一〇五" rather than a
                ' positional kanji number.
                InputValue = Replace(InputValue, "0", "〇", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "1", "一", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "2", "二", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "3", "三", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "4", "四", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "5", "五", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "6", "六", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "7", "七", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "8", "八", , , CompareMethod.Binary)
                InputValue = Replace(InputValue, "9", "九", , , CompareMethod.Binary)
            Case 6
                ' The whole original string goes to the converter, not only its digits. A value
                ' such as "12a" cannot be converted, the call returns False, and the original text
                ' is returned. Mode 0 keeps capital letters.
                If F_ChangeArabicToRoman(ORGNUMBLE, InputValue, 0) = False Then
                    '変換できないときは、元の文字数字を返却する
                    InputValue = ORGNUMBLE
                End If
            Case 7
                ' Same as case 6, but mode 1 lower-cases the result, so "14" becomes "xiv".
                If F_ChangeArabicToRoman(ORGNUMBLE, InputValue, 1) = False Then
                    '変換できないときは、元の文字数字を返却する
                    InputValue = ORGNUMBLE
                End If

        End Select
        Return InputValue
    End Function
    ''' <summary>
    ''' Builds the Roman numeral from the lowest decimal digit upward. i starts at the ones letters
    ''' "I" and "V" in RomanBetu and moves two places per digit, to "X"/"L", then "C"/"D", then "M".
    ''' Returns True with the result in ROMANSUCHI, or False when the string cannot be used as a
    ''' number, because the implicit conversion throws into the Catch. Values of 4000 or more come
    ''' back unchanged as text. Zero or a negative value skips the loop and gives an empty string,
    ''' also with True.
    ''' </summary>
    Function F_ChangeArabicToRoman(ByVal ARABICSUCHI As String, ByRef ROMANSUCHI As String, ByVal MOJIMode As Integer) As Boolean
        ROMANSUCHI = ""
        Dim iMod As Integer
        Const RomanBetu = "IVXLCDM"
        Dim i As Integer
        i = 1

        Try
            ' The comparison converts the string to a number. With no letter past "M", values from
            ' 4000 upward are handed back as digits. This limit also keeps the thousands digit at
            ' 3 or less, so only "M" is ever read at i = 7.
            If ARABICSUCHI >= 4000 Then
                ROMANSUCHI = ARABICSUCHI
                Return True
            End If
            Do Until ARABICSUCHI <= 0
                ' Trace for 1994: digit 4 at i=1 gives "IV"; digit 9 at i=3 gives "X" and "C",
                ' making "XCIV"; digit 9 at i=5 prepends "CM"; digit 1 at i=7 prepends "M". The
                ' result is "MCMXCIV".
                iMod = ARABICSUCHI Mod 10
                ARABICSUCHI = ARABICSUCHI \ 10

                Select Case iMod
                    Case 1 : ROMANSUCHI = Mid(RomanBetu, i, 1) & ROMANSUCHI
                    Case 2 : ROMANSUCHI = Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & ROMANSUCHI
                    Case 3 : ROMANSUCHI = Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & ROMANSUCHI
                    ' Four is the subtractive pair read as two adjacent letters, such as "IV",
                    ' "XL" or "CD".
                    Case 4 : ROMANSUCHI = Mid(RomanBetu, i, 2) & ROMANSUCHI
                    Case 5 : ROMANSUCHI = Mid(RomanBetu, i + 1, 1) & ROMANSUCHI
                    Case 6 : ROMANSUCHI = Mid(RomanBetu, i + 1, 1) & Mid(RomanBetu, i, 1) & ROMANSUCHI
                    Case 7 : ROMANSUCHI = Mid(RomanBetu, i + 1, 1) & Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & ROMANSUCHI
                    Case 8 : ROMANSUCHI = Mid(RomanBetu, i + 1, 1) & Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & Mid(RomanBetu, i, 1) & ROMANSUCHI
                    ' Nine is the one-letter followed by the letter two places on, which is the
                    ' next ten-letter: "IX", "XC" or "CM".
                    Case 9 : ROMANSUCHI = Mid(RomanBetu, i, 1) & Mid(RomanBetu, i + 2, 1) & ROMANSUCHI
                End Select
                i = i + 2
            Loop
            ' Only MOJIMode 1 lower-cases the result; every other value keeps capital letters.
            If MOJIMode = 1 Then ROMANSUCHI = LCase(ROMANSUCHI)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Prepares three parallel ByRef outputs for F_NumbleKako_MatomeRenban, replacing each list
    ''' rather than appending to it. FileNoSortList holds one sort definition per merge pass.
    ''' NumOneFormat maps each file number to the lowest file number with the same format text and
    ''' character kind. NumUseFlg tells, per file, which of NumbleNo1, NumbleNo2 and DanNo take part
    ''' in merging and which numble is the main one. With NumbleFormatUse, the definitions follow
    ''' the "@" tokens of each format; otherwise one definition covers all files. Returns False only
    ''' when the Try block throws.
    ''' </summary>
    Public Function F_NumbleKako_MakeNumSortKey(ByRef FileNoSortList As List(Of T_SORTList), ByVal NumbleFormatUse As Boolean, ByRef NumbleFormat As List(Of String), ByRef NumbleCharaKIND As List(Of String), ByRef NumOneFormat As List(Of String), ByRef NumUseFlg As List(Of T_NumbleKako_NumUseFlg), ByVal TabkugiriUse As Boolean) As Boolean
        Dim KeyItem As T_SORTKeyItem
        Dim FileNoSortItem As T_SORTList

        Dim tmpUseFlg As T_NumbleKako_NumUseFlg
        Dim i As Integer, j As Integer

        Dim MainNumble As Integer

        FileNoSortList = New List(Of T_SORTList)
        FileNoSortItem = Nothing
        KeyItem = Nothing

        NumUseFlg = New List(Of T_NumbleKako_NumUseFlg)
        tmpUseFlg.Numble1Use = False
        tmpUseFlg.Numble2Use = False
        tmpUseFlg.DanUse = False
        tmpUseFlg.MainNumble = 0
        NumOneFormat = New List(Of String)

        'DEBUG 20100302
        Dim idAdd() As String
        ' Defaults: each file is its own group, stored as the text of i+1, and has every flag off.
        ' This gives both lists one slot per format before the branches below overwrite them.
        For i = 0 To NumbleFormat.Count - 1
            NumOneFormat.Add(i + 1)
            NumUseFlg.Add(tmpUseFlg)
        Next
        Try
            If NumbleFormatUse = True Then
                For i = 0 To NumbleFormat.Count - 1
                    ' j runs from 0 up to i and stops at the first format equal to format i in
                    ' both text and character kind. Because i itself is included, a match always
                    ' exists. Example: formats A, A, B with equal kinds give NumOneFormat "1",
                    ' "1", "3".
                    For j = 0 To i
                        If NumbleFormat(i) = NumbleFormat(j) And NumbleCharaKIND(i) = NumbleCharaKIND(j) Then
                            NumOneFormat(i) = j + 1
                            Exit For
                        End If
                    Next
                Next
            Else
                'ファイル設定がない場合は全ファイルまとめて番号とする
                For i = 0 To NumbleFormat.Count - 1
                    NumOneFormat(i) = 1
                Next
            End If

            ' NumbleFormatUse with an empty format list falls through to the single-definition
            ' branch.
            If NumbleFormatUse = True And NumbleFormat.Count > 0 Then
                For i = 0 To NumbleFormat.Count - 1
                    'ファイルNo付加情報がある場合。
                    FileNoSortItem = Nothing
                    ' Each definition starts with the file number key (No 1), which keeps a file's
                    ' entries together. The numble keys follow in the order their tokens appear,
                    ' and the DanNo key (No 4) is always added last.
                    FileNoSortItem.SORTName = "ノンブルソート"
                    FileNoSortItem.SORTKeyList = New List(Of T_SORTKeyItem)
                    KeyItem = Nothing
                    'ファイルNo順ソート条件の生成
                    KeyItem.TableList = New List(Of String)
                    KeyItem.No = 1
                    '2014/2/7 DEBUG システムID　→　id_File へ変更
                    KeyItem.SortKey = "SUP_id_File ASC"

                    FileNoSortItem.SORTKeyList.Add(KeyItem)
                    tmpUseFlg.Numble1Use = False
                    tmpUseFlg.Numble2Use = False
                    tmpUseFlg.DanUse = False
                    tmpUseFlg.MainNumble = 0
                    MainNumble = 0
                    ' Text before the first "@" is literal decoration and is skipped by starting
                    ' at j = 1. Each later token is matched on its leading characters, so
                    ' "@ノンブル1頁" still counts as ノンブル1. Example: "@ノンブル2-@ノンブル1" adds the NumbleNo2
                    ' key, then the NumbleNo1 key, and makes 2 the main numble.
                    idAdd = Split(NumbleFormat(i), "@")
                    For j = 1 To UBound(idAdd)
                        ' The flag test means a repeated token adds no second key, so each kind
                        ' contributes at most one key.
                        If Left(idAdd(j), 5) = "ノンブル1" And tmpUseFlg.Numble1Use = False Then
                            '変換を行った場合の情報付加

                            'ノンブル1順ソート条件の生成
                            KeyItem = Nothing
                            KeyItem.TableList = New List(Of String)
                            KeyItem.No = 2
                            KeyItem.SortKey = "SUP_NumbleNo1 ASC"
                            FileNoSortItem.SORTKeyList.Add(KeyItem)
                            tmpUseFlg.Numble1Use = True
                            ' MainNumble records which of the two numbles appears first in the
                            ' format. The merge and range functions compare only that numble.
                            If tmpUseFlg.MainNumble = 0 Then tmpUseFlg.MainNumble = 1
                        ElseIf Left(idAdd(j), 5) = "ノンブル2" And tmpUseFlg.Numble2Use = False Then
                            'ノンブル2順ソート条件の生成
                            KeyItem = Nothing
                            KeyItem.TableList = New List(Of String)
                            KeyItem.No = 3
                            KeyItem.SortKey = "SUP_NumbleNo2 ASC"
                            FileNoSortItem.SORTKeyList.Add(KeyItem)
                            tmpUseFlg.Numble2Use = True
                            If tmpUseFlg.MainNumble = 0 Then tmpUseFlg.MainNumble = 2
                        ElseIf Left(idAdd(j), 1) = "段" And tmpUseFlg.DanUse = False Then
                            tmpUseFlg.DanUse = True

                        End If
                        ' The scan stops once all three kinds have been seen; later tokens could
                        ' add nothing.
                        If tmpUseFlg.Numble1Use = True And tmpUseFlg.Numble2Use = True And tmpUseFlg.DanUse = True Then Exit For
                    Next

                    '段番号順ソート条件の生成
                    KeyItem = Nothing
                    KeyItem.TableList = New List(Of String)
                    KeyItem.No = 4
                    KeyItem.SortKey = "SUP_DanNo ASC"
                    FileNoSortItem.SORTKeyList.Add(KeyItem)

                    FileNoSortList.Add(FileNoSortItem)

                    ' NumUseFlg is indexed like NumbleFormat, so slot i belongs to file number i+1
                    ' and to merge pass i.
                    NumUseFlg(i) = tmpUseFlg
                Next
            Else
                'ファイル設定がない場合は全ファイルまとめて番号とする
                tmpUseFlg.Numble1Use = True
                ' Without per-file formats, merging compares NumbleNo1 only. DanUse stays off, so
                ' entries that differ only in DanNo are merged, even though the DanNo key still
                ' orders them when TabkugiriUse is False.
                tmpUseFlg.Numble2Use = False
                tmpUseFlg.DanUse = False
                tmpUseFlg.MainNumble = 1
                'ファイルNo付加情報がある場合。
                FileNoSortItem.SORTName = "ノンブルソート"
                FileNoSortItem.SORTKeyList = New List(Of T_SORTKeyItem)
                KeyItem = Nothing
                'ファイルNo順ソート条件の生成
                KeyItem.TableList = New List(Of String)
                KeyItem.No = 1
                '2014/2/7 DEBUG システムID　→　id_File へ変更
                KeyItem.SortKey = "SUP_id_File ASC"
                FileNoSortItem.SORTKeyList.Add(KeyItem)
                ' When TabkugiriUse is False, all four keys are used in a fixed order.
                If TabkugiriUse = False Then
                    'ノンブル1順ソート条件の生成
                    KeyItem = Nothing
                    KeyItem.TableList = New List(Of String)
                    KeyItem.No = 2
                    KeyItem.SortKey = "SUP_NumbleNo1 ASC"
                    FileNoSortItem.SORTKeyList.Add(KeyItem)

                    'ノンブル2順ソート条件の生成
                    KeyItem = Nothing
                    KeyItem.TableList = New List(Of String)
                    KeyItem.No = 3
                    KeyItem.SortKey = "SUP_NumbleNo2 ASC"
                    FileNoSortItem.SORTKeyList.Add(KeyItem)

                    '段番号順ソート条件の生成
                    KeyItem = Nothing
                    KeyItem.TableList = New List(Of String)
                    KeyItem.No = 4
                    KeyItem.SortKey = "SUP_DanNo ASC"
                    FileNoSortItem.SORTKeyList.Add(KeyItem)
                Else
                    '表組み抽出の場合
                    tmpUseFlg.Numble1Use = False
                    tmpUseFlg.Numble2Use = False
                    tmpUseFlg.DanUse = False
                    tmpUseFlg.MainNumble = 0
                    ' With TabkugiriUse, the keys and flags come from the items of the global
                    ' Para_Main_OutTab.UseIndexList, in list order and matched by prefix. Items
                    ' that match no prefix add nothing.
                    With g_B2iPARAData.Para_Main_OutTab.UseIndexList
                        For i = 0 To .Count - 1
                            If Left(.Item(i), 5) = "ノンブル1" Then
                                tmpUseFlg.Numble1Use = True
                                If tmpUseFlg.MainNumble = 0 Then tmpUseFlg.MainNumble = 1
                                'ノンブル1順ソート条件の生成
                                KeyItem = Nothing
                                KeyItem.TableList = New List(Of String)
                                KeyItem.No = 2
                                KeyItem.SortKey = "SUP_NumbleNo1 ASC"
                                FileNoSortItem.SORTKeyList.Add(KeyItem)
                            ElseIf Left(.Item(i), 5) = "ノンブル2" Then
                                tmpUseFlg.Numble2Use = True
                                If tmpUseFlg.MainNumble = 0 Then tmpUseFlg.MainNumble = 2
                                'ノンブル2順ソート条件の生成
                                KeyItem = Nothing
                                KeyItem.TableList = New List(Of String)
                                KeyItem.No = 3
                                KeyItem.SortKey = "SUP_NumbleNo2 ASC"
                                FileNoSortItem.SORTKeyList.Add(KeyItem)
                            ElseIf Left(.Item(i), 3) = "段番号" Then
                                tmpUseFlg.DanUse = True
                                '段番号順ソート条件の生成
                                KeyItem = Nothing
                                KeyItem.TableList = New List(Of String)
                                KeyItem.No = 4
                                KeyItem.SortKey = "SUP_DanNo ASC"
                                FileNoSortItem.SORTKeyList.Add(KeyItem)
                            End If
                            If tmpUseFlg.Numble1Use = True And tmpUseFlg.Numble2Use = True And tmpUseFlg.DanUse = True Then Exit For
                        Next i
                    End With
                    ' DanUse is cleared after the loop. A DanNo key taken from the list therefore
                    ' still orders rows, but merging ignores the dan number.
                    tmpUseFlg.DanUse = False
                End If

                FileNoSortList.Add(FileNoSortItem)

                ' With no formats there are no default slots, so one entry is added for pass 0.
                ' Otherwise every slot gets the same flags, because only pass 0 has a sort
                ' definition here.
                If NumbleFormat.Count = 0 Then
                    NumUseFlg.Add(tmpUseFlg)
                Else
                    For i = 0 To NumbleFormat.Count - 1
                        NumUseFlg(i) = tmpUseFlg
                    Next
                End If
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Explodes one merged index row into NumTable, one table row per tab-separated entry; this is
    ''' the form that F_SelectSortDataTable and F_NumbleKako_NumMatomeFileNo2 work on. NumTable is
    ''' cleared first, so it holds only the current row's entries. Entry i takes element i of every
    ''' Matome_ column. A column with fewer elements supplies 0 for the numeric fields and an empty
    ''' string for the others. File numbers are remapped through NumOneFormat before the rows are
    ''' written.
    ''' </summary>
    Public Function F_NumbleKako_MakeOneLineSortData(ByRef NumTable As DataTable, ByRef row As DataRow, ByRef NumOneFormat As List(Of String)) As Boolean
        Dim rowToAdd As DataRow
        Dim i As Integer, j As Integer
        Dim NumbleNo1(), NumbleNo2(), DanNo(), NumbleUse(), SakuinDelete(), tmp(), tmp2() As String
        Dim tmpMainFlg() As String


        '2014/2/7 DEBUG この後の処理のDataTableはすべて新しいid_File基準で作成する事
        NumbleNo1 = Split(row.Item("Matome_NumbleNo1"), vbTab)
        NumbleNo2 = Split(row.Item("Matome_NumbleNo2"), vbTab)
        DanNo = Split(row.Item("Matome_DanNo"), vbTab)
        NumbleUse = Split(row.Item("Matome_NumbleUse"), vbTab)
        SakuinDelete = Split(row.Item("Matome_SakuinDelete"), vbTab)
        tmpMainFlg = Split(row.Item("Matome_MainFlg"), vbTab)
        '2014/2/7 DEBUG システムID　→　id_File へ変更
        tmp2 = Split(row.Item("Matome_id_File"), vbTab)
        tmp = Split(row.Item("Matome_id_Auto"), vbTab)
        Try

            'このデータに加工するのノンブルは動的に仮番号に変換する
            For j = 0 To UBound(tmp2)
                For i = 0 To NumOneFormat.Count - 1
                    If tmp2(j) = CStr(i + 1) Then
                        tmp2(j) = NumOneFormat(i)
                        Exit For
                    End If
                Next
            Next

            'ノンブル情報のを全てセットする
            NumTable.Rows.Clear()
            ' NumbleNo1 decides the number of table rows, so elements of other columns beyond its
            ' length are not copied.
            For i = 0 To UBound(NumbleNo1)
                rowToAdd = NumTable.NewRow

                ' An empty NumbleNo1 entry zeroes all three numeric fields. In the table that
                ' F_NumbleKako_MatomeRenban builds these are Long columns, and storing an empty
                ' string there would raise an exception.
                If NumbleNo1(i) = "" Then
                    rowToAdd("SUP_NumbleNo1") = 0
                    rowToAdd("SUP_NumbleNo2") = 0
                    rowToAdd("SUP_DanNo") = 0
                Else
                    rowToAdd("SUP_NumbleNo1") = NumbleNo1(i)
                    If UBound(NumbleNo2) >= i Then
                        rowToAdd("SUP_NumbleNo2") = NumbleNo2(i)
                    Else
                        rowToAdd("SUP_NumbleNo2") = 0
                    End If
                    If UBound(DanNo) >= i Then
                        rowToAdd("SUP_DanNo") = DanNo(i)
                    Else
                        rowToAdd("SUP_DanNo") = 0
                    End If

                End If
                If UBound(NumbleUse) >= i Then
                    rowToAdd("SUP_NumbleUse") = NumbleUse(i)
                Else
                    rowToAdd("SUP_NumbleUse") = ""
                End If
                If UBound(SakuinDelete) >= i Then
                    rowToAdd("SUP_SakuinDelete") = SakuinDelete(i)
                Else
                    rowToAdd("SUP_SakuinDelete") = ""
                End If
                If UBound(tmpMainFlg) >= i Then
                    rowToAdd("SUP_MainFlg") = tmpMainFlg(i)
                Else
                    rowToAdd("SUP_MainFlg") = ""
                End If
                'ファイルNo情報等
                If UBound(tmp2) >= i Then
                    '2014/2/7 DEBUG システムID　→　id_File へ変更
                    rowToAdd("SUP_id_File") = tmp2(i)
                Else
                    rowToAdd("SUP_id_File") = ""
                End If
                If UBound(tmp) >= i Then
                    rowToAdd("SUP_id_Auto") = tmp(i)
                Else
                    rowToAdd("SUP_id_Auto") = ""

                End If

                NumTable.Rows.Add(rowToAdd)
            Next i

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Merges the NumTable rows of file group M+1 into the tab-joined Matome_ columns of Row, in
    ''' NumTable's current order. A row whose compared fields all equal those of the row just before
    ''' it is folded into the previous entry; otherwise it starts a new entry. For M = 0 the group's
    ''' first row overwrites Row's columns; for later M it is appended after a tab. Returns False on
    ''' any exception.
    ''' </summary>
    Public Function F_NumbleKako_NumMatomeFileNo(ByRef NumTable As DataTable, ByRef Row As DataRow, ByRef M As Integer, ByRef NumUseFlg As List(Of T_NumbleKako_NumUseFlg)) As Boolean
        Dim NumbleCount As Integer = 0
        Dim NumbleAll As Integer = 0
        Dim rowTmp As DataRow
        Dim i As Long = -1
        Dim j As Long = -1
        ' NumbleAll counts the compared fields: the main numble when its use flag is set, plus
        ' DanNo when used. Example: Numble1Use with MainNumble 1 and DanUse give NumbleAll 2, so a
        ' row is a duplicate only when both NumbleNo1 and DanNo match. With every flag off,
        ' NumbleAll is 0 and each later row of the group merges into the first entry.
        If NumUseFlg(M).Numble1Use = True And (NumUseFlg(M).MainNumble = 1 Or NumUseFlg(M).MainNumble = 0) Then NumbleAll = NumbleAll + 1
        If NumUseFlg(M).Numble2Use = True And NumUseFlg(M).MainNumble = 2 Then NumbleAll = NumbleAll + 1
        If NumUseFlg(M).DanUse = True Then NumbleAll = NumbleAll + 1
        Try
            For Each rowTmp In NumTable.Rows
                i = i + 1
                ' Rows with no file number are skipped. The test against CStr(M+1) compares text,
                ' so "2" matches but "02" does not.
                If IsDBNull(rowTmp.Item("SUP_id_File")) = False Then '2014/2/7 DEBUG システムID　→　id_File へ変更
                    If CStr(M + 1) = rowTmp.Item("SUP_id_File") Then        '2014/2/7 DEBUG システムID　→　id_File へ変更
                        ' j counts the rows of this group, so j = 0 marks the group's first row.
                        j = j + 1
                        NumbleCount = 0
                        If j = 0 Then
                            '最初のデータのみ設定
                            If M = 0 Then
                                'ノンブルの一番最初のＮｏの場合はキーに設定
                                Row.Item("Matome_NumbleNo1") = rowTmp.Item("SUP_NumbleNo1")
                                Row.Item("Matome_NumbleNo2") = rowTmp.Item("SUP_NumbleNo2")
                                Row.Item("Matome_DanNo") = rowTmp.Item("SUP_DanNo")
                                Row.Item("Matome_NumbleUse") = rowTmp.Item("SUP_NumbleUse")
                                Row.Item("Matome_SakuinDelete") = rowTmp.Item("SUP_SakuinDelete")
                                Row.Item("Matome_MainFlg") = rowTmp.Item("SUP_MainFlg")
                                Row.Item("Matome_id_File") = rowTmp.Item("SUP_id_File")     '2014/2/7 DEBUG システムID　→　id_File へ変更
                                Row.Item("Matome_id_Auto") = rowTmp.Item("SUP_id_Auto")
                            Else
                                'ファイルごとにノンブル番号を設定
                                Row.Item("Matome_NumbleNo1") = Row.Item("Matome_NumbleNo1") & vbTab & rowTmp.Item("SUP_NumbleNo1")
                                Row.Item("Matome_NumbleNo2") = Row.Item("Matome_NumbleNo2") & vbTab & rowTmp.Item("SUP_NumbleNo2")
                                Row.Item("Matome_DanNo") = Row.Item("Matome_DanNo") & vbTab & rowTmp.Item("SUP_DanNo")
                                Row.Item("Matome_NumbleUse") = Row.Item("Matome_NumbleUse") & vbTab & rowTmp.Item("SUP_NumbleUse")
                                Row.Item("Matome_SakuinDelete") = Row.Item("Matome_SakuinDelete") & vbTab & rowTmp.Item("SUP_SakuinDelete")
                                Row.Item("Matome_MainFlg") = Row.Item("Matome_MainFlg") & vbTab & rowTmp.Item("SUP_MainFlg")
                                Row.Item("Matome_id_File") = Row.Item("Matome_id_File") & vbTab & rowTmp.Item("SUP_id_File")
                                Row.Item("Matome_id_Auto") = Row.Item("Matome_id_Auto") & vbTab & rowTmp.Item("SUP_id_Auto")
                            End If
                        Else
                            'データが2件目以上で、前回のデータと異なる場合
                            If NumUseFlg(M).Numble1Use = True And NumUseFlg(M).MainNumble = 1 Then
                                ' The comparison is against NumTable.Rows(i-1), the directly
                                ' preceding row in table order, which can belong to another group.
                                ' Sorting with the file number as the first key keeps each group
                                ' contiguous.
                                If NumTable.Rows(i - 1).Item("SUP_NumbleNo1") = rowTmp.Item("SUP_NumbleNo1") Then
                                    NumbleCount = NumbleCount + 1
                                End If
                            End If
                            If NumUseFlg(M).Numble2Use = True And NumUseFlg(M).MainNumble = 2 Then
                                If NumTable.Rows(i - 1).Item("SUP_NumbleNo2") = rowTmp.Item("SUP_NumbleNo2") Then
                                    NumbleCount = NumbleCount + 1
                                End If
                            End If
                            If NumUseFlg(M).DanUse = True Then
                                If NumTable.Rows(i - 1).Item("SUP_DanNo") = rowTmp.Item("SUP_DanNo") Then
                                    '段番号が前の行と同じ場合は加算
                                    NumbleCount = NumbleCount + 1
                                End If
                            End If

                            ' Example with NumbleAll 2 and sorted rows (5, dan 1), (5, dan 1), (5,
                            ' dan 2): the middle row merges, giving NumbleNo1 "5\t5" and DanNo
                            ' "1\t2", where \t is the tab.
                            If NumbleAll <> NumbleCount Then
                                '6個共に異なる場合は加算
                                Row.Item("Matome_NumbleNo1") = Row.Item("Matome_NumbleNo1") & vbTab & rowTmp.Item("SUP_NumbleNo1")
                                Row.Item("Matome_NumbleNo2") = Row.Item("Matome_NumbleNo2") & vbTab & rowTmp.Item("SUP_NumbleNo2")
                                Row.Item("Matome_DanNo") = Row.Item("Matome_DanNo") & vbTab & rowTmp.Item("SUP_DanNo")
                                Row.Item("Matome_NumbleUse") = Row.Item("Matome_NumbleUse") & vbTab & rowTmp.Item("SUP_NumbleUse")
                                Row.Item("Matome_SakuinDelete") = Row.Item("Matome_SakuinDelete") & vbTab & rowTmp.Item("SUP_SakuinDelete")
                                Row.Item("Matome_MainFlg") = Row.Item("Matome_MainFlg") & vbTab & rowTmp.Item("SUP_MainFlg")
                                Row.Item("Matome_id_File") = Row.Item("Matome_id_File") & vbTab & rowTmp.Item("SUP_id_File")
                                Row.Item("Matome_id_Auto") = Row.Item("Matome_id_Auto") & vbTab & rowTmp.Item("SUP_id_Auto")
                            Else
                                'メイン範囲でまとめ（段番号は最初の番号のみ設定）
                                Dim ChangeMainFlg As String = "False"
                                ' A merged duplicate can only upgrade the main flag. If either row
                                ' is main and the last entry ends in "False", those five
                                ' characters are cut and "True" is appended, so "True\tFalse"
                                ' becomes "True\tTrue". A "True" entry is never downgraded.
                                If LCase(NumTable.Rows(i - 1).Item("SUP_MainFlg")) = LCase("True") Or
                                        LCase(rowTmp.Item("SUP_MainFlg")) = LCase("True") Then ChangeMainFlg = "True"
                                If LCase(Right(Row.Item("Matome_MainFlg"), 5)) = LCase("False") And LCase(ChangeMainFlg) = LCase("True") Then
                                    Row.Item("Matome_MainFlg") = Mid(Row.Item("Matome_MainFlg"), 1, Len(Row.Item("Matome_MainFlg")) - 5)
                                    Row.Item("Matome_MainFlg") = Row.Item("Matome_MainFlg") & ChangeMainFlg
                                End If
                            End If

                        End If
                    End If
                End If
            Next rowTmp

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'DEBUG 20100302 フォームの変更に合わせて整理修正
    Public Function F_NumbleKako_NumMatomeFileNo2(ByRef NumTable As DataTable, ByRef Row As DataRow, ByRef M As Integer, ByRef NumUseFlg As List(Of T_NumbleKako_NumUseFlg)) As Boolean
        Dim NumbleCount As Integer = 0
        Dim NumbleAll As Integer = 0
        Dim rowTmp As DataRow
        Dim i As Long = -1
        Dim j As Long = -1
        ' VB array bounds are inclusive, so SupData has Rows.Count + 1 slots, and SupData(i)
        ' matches the i-th table row.
        Dim SupData(NumTable.Rows.Count) As T_IndexParaSUP
        Dim Line As T_IndexParaSUP = Nothing
        If NumUseFlg(M).Numble1Use = True And (NumUseFlg(M).MainNumble = 1 Or NumUseFlg(M).MainNumble = 0) Then NumbleAll = NumbleAll + 1
        If NumUseFlg(M).Numble2Use = True And NumUseFlg(M).MainNumble = 2 Then NumbleAll = NumbleAll + 1
        If NumUseFlg(M).DanUse = True Then NumbleAll = NumbleAll + 1
        Try

            Line.Matome_NumbleNo1 = ""
            Line.Matome_NumbleNo2 = ""
            Line.Matome_DanNo = ""
            Line.Matome_NumbleUse = ""
            Line.Matome_SakuinDelete = ""
            Line.Matome_MainFlg = ""
            Line.Matome_id_File = ""
            Line.Matome_id_Auto = ""

            ' For every row, DBNull fields are first written back into the table as empty strings
            ' and then copied into SupData. Every row is copied, not only those of group M+1, so
            ' SupData(i-1) is always the preceding row in table order.
            For Each rowTmp In NumTable.Rows
                i = i + 1

                '2014/2/7 DEBUG システムID　→　id_File へ変更
                If IsDBNull(rowTmp.Item("SUP_NumbleNo1")) Then rowTmp.Item("SUP_NumbleNo1") = ""
                If IsDBNull(rowTmp.Item("SUP_NumbleNo2")) Then rowTmp.Item("SUP_NumbleNo2") = ""
                If IsDBNull(rowTmp.Item("SUP_DanNo")) Then rowTmp.Item("SUP_DanNo") = ""
                If IsDBNull(rowTmp.Item("SUP_NumbleUse")) Then rowTmp.Item("SUP_NumbleUse") = ""
                If IsDBNull(rowTmp.Item("SUP_SakuinDelete")) Then rowTmp.Item("SUP_SakuinDelete") = ""
                If IsDBNull(rowTmp.Item("SUP_MainFlg")) Then rowTmp.Item("SUP_MainFlg") = ""
                If IsDBNull(rowTmp.Item("SUP_id_File")) Then rowTmp.Item("SUP_id_File") = ""
                If IsDBNull(rowTmp.Item("SUP_id_Auto")) Then rowTmp.Item("SUP_id_Auto") = ""

                SupData(i).SUP_NumbleNo1 = rowTmp.Item("SUP_NumbleNo1")
                SupData(i).SUP_NumbleNo2 = rowTmp.Item("SUP_NumbleNo2")
                SupData(i).SUP_DanNo = rowTmp.Item("SUP_DanNo")
                SupData(i).SUP_NumbleUse = rowTmp.Item("SUP_NumbleUse")
                SupData(i).SUP_SakuinDelete = rowTmp.Item("SUP_SakuinDelete")
                SupData(i).SUP_MainFlg = rowTmp.Item("SUP_MainFlg")
                SupData(i).SUP_id_file = rowTmp.Item("SUP_id_File")   '2014/2/7 DEBUG システムID　→　id_File へ変更
                SupData(i).SUP_id_auto = rowTmp.Item("SUP_id_Auto")

                ' Only rows of group M+1 add to Line; the text comparison means "2" matches but
                ' "02" does not.
                If CStr(M + 1) = rowTmp.Item("SUP_id_File") Then        '2014/2/7 DEBUG システムID　→　id_File へ変更
                    j = j + 1
                    NumbleCount = 0

                    If j = 0 Then
                        '最初のデータのみ設定
                        Line.Matome_NumbleNo1 = SupData(i).SUP_NumbleNo1
                        Line.Matome_NumbleNo2 = SupData(i).SUP_NumbleNo2
                        Line.Matome_DanNo = SupData(i).SUP_DanNo
                        Line.Matome_NumbleUse = SupData(i).SUP_NumbleUse
                        Line.Matome_SakuinDelete = SupData(i).SUP_SakuinDelete
                        Line.Matome_MainFlg = SupData(i).SUP_MainFlg
                        Line.Matome_id_File = SupData(i).SUP_id_file
                        Line.Matome_id_Auto = SupData(i).SUP_id_auto
                    Else
                        'データが2件目以上で、前回のデータと

                        If NumUseFlg(M).Numble1Use = True And NumUseFlg(M).MainNumble = 1 Then
                            ' As in the other merge function, each row is compared with the
                            ' preceding table row, not with the preceding row of the same group.
                            If SupData(i - 1).SUP_NumbleNo1 = SupData(i).SUP_NumbleNo1 Then
                                NumbleCount = NumbleCount + 1
                            End If
                        End If
                        If NumUseFlg(M).Numble2Use = True And NumUseFlg(M).MainNumble = 2 Then
                            If SupData(i - 1).SUP_NumbleNo2 = SupData(i).SUP_NumbleNo2 Then
                                NumbleCount = NumbleCount + 1
                            End If
                        End If
                        If NumUseFlg(M).DanUse = True Then
                            If SupData(i - 1).SUP_DanNo = SupData(i).SUP_DanNo Then
                                '段番号が前の行と同じ場合は加算
                                NumbleCount = NumbleCount + 1
                            End If
                        End If
                        If NumbleAll <> NumbleCount Then
                            '6個共に異なる場合は加算
                            Line.Matome_NumbleNo1 = Line.Matome_NumbleNo1 & vbTab & SupData(i).SUP_NumbleNo1
                            Line.Matome_NumbleNo2 = Line.Matome_NumbleNo2 & vbTab & SupData(i).SUP_NumbleNo2
                            Line.Matome_DanNo = Line.Matome_DanNo & vbTab & SupData(i).SUP_DanNo
                            Line.Matome_NumbleUse = Line.Matome_NumbleUse & vbTab & SupData(i).SUP_NumbleUse
                            Line.Matome_SakuinDelete = Line.Matome_SakuinDelete & vbTab & SupData(i).SUP_SakuinDelete
                            Line.Matome_MainFlg = Line.Matome_MainFlg & vbTab & SupData(i).SUP_MainFlg
                            Line.Matome_id_File = Line.Matome_id_File & vbTab & SupData(i).SUP_id_file

                            Line.Matome_id_Auto = Line.Matome_id_Auto & vbTab & SupData(i).SUP_id_auto
                        Else
                            'メイン範囲でまとめ（段番号は最初の番号のみ設定）
                            Dim ChangeMainFlg As String = "False"
                            ' The main flag follows the same upgrade-only rule as in
                            ' F_NumbleKako_NumMatomeFileNo, but it is applied to Line.
                            If LCase(SupData(i - 1).SUP_MainFlg) = LCase("True") Or
                                    LCase(SupData(i).SUP_MainFlg) = LCase("True") Then ChangeMainFlg = "True"

                            If LCase(Right(Line.Matome_MainFlg, 5)) = LCase("False") And LCase(ChangeMainFlg) = LCase("True") Then
                                Line.Matome_MainFlg = Mid(Line.Matome_MainFlg, 1, Len(Line.Matome_MainFlg) - 5)
                                Line.Matome_MainFlg = Line.Matome_MainFlg & ChangeMainFlg
                            End If
                        End If

                    End If

                End If
            Next rowTmp
            ' An empty Line means this group contributed no rows, so Row is left as it is.
            If Line.Matome_NumbleNo1 <> "" Then
                If Row.Item("Matome_NumbleNo1") = "" Then
                    Row.Item("Matome_NumbleNo1") = Line.Matome_NumbleNo1
                    Row.Item("Matome_NumbleNo2") = Line.Matome_NumbleNo2
                    Row.Item("Matome_DanNo") = Line.Matome_DanNo
                    Row.Item("Matome_NumbleUse") = Line.Matome_NumbleUse
                    Row.Item("Matome_SakuinDelete") = Line.Matome_SakuinDelete
                    Row.Item("Matome_MainFlg") = Line.Matome_MainFlg
                    Row.Item("Matome_id_File") = Line.Matome_id_File
                    Row.Item("Matome_id_Auto") = Line.Matome_id_Auto

                Else
                    ' Groups after the first are appended after a tab, which keeps all eight
                    ' columns aligned entry by entry.
                    Row.Item("Matome_NumbleNo1") = Row.Item("Matome_NumbleNo1") & vbTab & Line.Matome_NumbleNo1
                    Row.Item("Matome_NumbleNo2") = Row.Item("Matome_NumbleNo2") & vbTab & Line.Matome_NumbleNo2
                    Row.Item("Matome_DanNo") = Row.Item("Matome_DanNo") & vbTab & Line.Matome_DanNo
                    Row.Item("Matome_NumbleUse") = Row.Item("Matome_NumbleUse") & vbTab & Line.Matome_NumbleUse
                    Row.Item("Matome_SakuinDelete") = Row.Item("Matome_SakuinDelete") & vbTab & Line.Matome_SakuinDelete
                    Row.Item("Matome_MainFlg") = Row.Item("Matome_MainFlg") & vbTab & Line.Matome_MainFlg
                    Row.Item("Matome_id_File") = Row.Item("Matome_id_File") & vbTab & Line.Matome_id_File
                    Row.Item("Matome_id_Auto") = Row.Item("Matome_id_Auto") & vbTab & Line.Matome_id_Auto
                End If
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Entry point of the merge. For each row of MatomeDataTable with entries, it explodes them
    ''' into a scratch table and clears the row's Matome_ columns. Then, for each sort definition i,
    ''' it sorts the scratch table with FileNoSortList(i) and folds group i+1 back into the row.
    ''' Sorting has to come before each merge, because the merge compares neighbouring rows. With
    ''' RenmabUse, the merged strings are then compressed into ranges and stored in the renban_
    ''' columns, leaving the Matome_ columns intact. ErrMessage carries the reason for a known
    ''' failure, but an exception returns False with ErrMessage still empty.
    ''' </summary>
    Public Function F_NumbleKako_MatomeRenban(ByRef MatomeDataTable As DataTable, ByVal NumbleFormatUse As Boolean, ByVal NumbleFormat As List(Of String), ByVal NumbleCharaKIND As List(Of String), ByVal RenmabUse As Boolean, ByRef ErrMessage As String, Optional ByVal TabkugiriUse As Boolean = False) As Boolean
        Dim FileNoSortList As New List(Of T_SORTList)


        Dim i As Integer
        '同一ノンブルまとめの場合
        Dim tmpMatomeDataTable As DataTable
        Dim NumOneFormat As New List(Of String)
        Dim NumUseFlg As New List(Of T_NumbleKako_NumUseFlg)
        Dim Row As DataRow
        Dim FileNoSortItem As New T_SORTList
        Dim KeyItem As New T_SORTKeyItem

        ErrMessage = ""
        If NumbleFormatUse = True Then
            ' Formats and character kinds are parallel lists indexed by file number minus one;
            ' when their lengths differ, the function stops before any row is changed.
            If NumbleFormat.Count <> NumbleCharaKIND.Count Then
                ErrMessage = "ノンブルに付加する文字列とノンブル文字種類の設定数が異なるため、ノンブルのまとめ処理が行えませんでした。"
                Return False
            End If
        End If

        'ノンブル全ファイル上で、まとめる必要のある順にソートできるように、順に必要なデータを生成
        If F_NumbleKako_MakeNumSortKey(FileNoSortList, NumbleFormatUse, NumbleFormat, NumbleCharaKIND, NumOneFormat, NumUseFlg, TabkugiriUse) = False Then
            ErrMessage = "ノンブルに付加する文字列からノンブルソートキー作成時にエラーが発生しました。"
            Return False
        End If
        '2014/2/7 DEBUG このテーブルもid_File基準に変更
        tmpMatomeDataTable = New DataTable
        ' The three number columns are Long, so every NumbleNo1, NumbleNo2 and DanNo value put
        ' into this table must be numeric. F_NumbleKako_MakeOneLineSortData writes 0 for empty
        ' entries so that this holds.
        With tmpMatomeDataTable.Columns
            .Add("SUP_DanNo", GetType(Long))
            .Add("SUP_NumbleNo1", GetType(Long))
            .Add("SUP_NumbleNo2", GetType(Long))
            .Add("SUP_NumbleUse", System.Type.GetType("System.String"))
            .Add("SUP_SakuinDelete", System.Type.GetType("System.String"))
            .Add("SUP_MainFlg", System.Type.GetType("System.String"))
            .Add("SUP_id_File", System.Type.GetType("System.String"))
            .Add("SUP_id_Auto", System.Type.GetType("System.String"))
        End With
        Try
            '一段目を全てまとめる
            For Each Row In MatomeDataTable.Rows
                ' Rows with an empty NumbleNo1 string are neither exploded nor merged, and they
                ' keep their Matome_ values.
                If Row.Item("Matome_NumbleNo1") <> "" Then
                    If F_NumbleKako_MakeOneLineSortData(tmpMatomeDataTable, Row, NumOneFormat) = False Then
                        ErrMessage = "同一ノンブルまとめ時のノンブルソート用のテーブル作成でエラーが発生しました。"
                        Return False
                    End If
                    ' The Matome_ columns are cleared before the passes because
                    ' F_NumbleKako_NumMatomeFileNo2 sets them when Matome_NumbleNo1 is empty and
                    ' appends to them otherwise.
                    Row.Item("Matome_NumbleNo1") = ""
                    Row.Item("Matome_NumbleNo2") = ""
                    Row.Item("Matome_DanNo") = ""
                    Row.Item("Matome_NumbleUse") = ""

                    Row.Item("Matome_SakuinDelete") = ""
                    Row.Item("Matome_MainFlg") = ""

                    Row.Item("Matome_id_File") = ""     '2014/2/7 DEBUG システムID　→　id_File へ変更
                    Row.Item("Matome_id_Auto") = ""

                    ' Pass i handles group i+1 (M = i). Example: with NumOneFormat "1", "1", "3",
                    ' pass 0 collects files 1 and 2, pass 1 finds no rows of group 2, and pass 2
                    ' collects file 3. The row ends with group 1's entries, a tab, then group 3's
                    ' entries.
                    For i = 0 To FileNoSortList.Count - 1
                        If F_SelectSortDataTable(FileNoSortList(i), tmpMatomeDataTable) = False Then
                            ErrMessage = "同一ノンブルまとめ時のノンブル番号のソートでエラーが発生しました。"
                            Return False
                        End If
                        If F_NumbleKako_NumMatomeFileNo2(tmpMatomeDataTable, Row, i, NumUseFlg) = False Then
                            ErrMessage = "同一ノンブルのまとめでエラーが発生しました。"
                            Return False
                        End If
                    Next i

                End If

            Next

            ' Range compression reads the merged Matome_ strings; rows whose NumbleNo1 is empty
            ' get no renban_ values.
            If RenmabUse = True Then
                '2013/02/21

                Dim T As T_IndexParaSUP
                ' T only holds the five strings passed ByRef to F_NumbleKako_NumRenban and is
                ' refilled for each row.
                T = Nothing
                For Each Row In MatomeDataTable.Rows
                    If IsDBNull(Row.Item("Matome_NumbleNo1")) Then Row.Item("Matome_NumbleNo1") = ""
                    If IsDBNull(Row.Item("Matome_NumbleNo2")) Then Row.Item("Matome_NumbleNo2") = ""
                    If IsDBNull(Row.Item("Matome_DanNo")) Then Row.Item("Matome_DanNo") = ""
                    If IsDBNull(Row.Item("Matome_MainFlg")) Then Row.Item("Matome_MainFlg") = ""
                    If IsDBNull(Row.Item("Matome_id_File")) Then Row.Item("Matome_id_File") = ""

                    If Row.Item("Matome_NumbleNo1") <> "" Then
                        T.renban_NumbleNo1 = Row.Item("Matome_NumbleNo1")
                        T.renban_NumbleNo2 = Row.Item("Matome_NumbleNo2")
                        T.renban_DanNo = Row.Item("Matome_DanNo")
                        T.renban_MainFlg = Row.Item("Matome_MainFlg")
                        T.renban_id_File = Row.Item("Matome_id_File")
                        If F_NumbleKako_NumRenban(T.renban_NumbleNo1, T.renban_NumbleNo2, T.renban_DanNo, T.renban_MainFlg, T.renban_id_File, NumUseFlg) = False Then
                            ErrMessage = "ノンブルの連番処理でエラーが発生しました。"
                            Return False
                        End If
                        Row.Item("renban_NumbleNo1") = T.renban_NumbleNo1
                        Row.Item("renban_NumbleNo2") = T.renban_NumbleNo2
                        Row.Item("renban_DanNo") = T.renban_DanNo
                        Row.Item("renban_MainFlg") = T.renban_MainFlg
                        Row.Item("renban_id_File") = T.renban_id_File
                    End If

                Next


            End If


            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Compresses runs in the tab-joined lists. Walking the entries in order, an entry continues a
    ''' run when it has the same file number and main flag as the entry before and its main numble
    ''' is one higher. When DanUse is set for that file, it must instead have the same main numble
    ''' and a dan number one higher. Runs of three or more entries are written as first／last in
    ''' every column; shorter runs are written entry by entry. The five ByRef strings are replaced
    ''' with the result. A non-numeric file or number entry raises an exception and returns False.
    ''' </summary>
    Public Function F_NumbleKako_NumRenban(ByRef NumbleNo1 As String, ByRef NumbleNo2 As String, ByRef DanNo As String, ByRef MainFlg As String, ByRef id_File As String, ByRef NumUseFlg As List(Of T_NumbleKako_NumUseFlg)) As Boolean
        Dim DanfRenbanUse As Boolean = False

        Dim i As Integer
        Dim nb1(), nb2(), d(), m(), f() As String
        Dim SRenbanList As ArrayList
        Dim SRenbanList2 As ArrayList
        Dim SRenbanList3 As ArrayList
        Dim SRenbanList4 As ArrayList
        Dim SRenbanList5 As ArrayList
        Dim Count As Integer = -1
        Dim Count2 As Integer = -1
        Dim FLG As Boolean
        Dim k As Integer
        Dim RenbanDM As String
        Dim RenbanDL As String
        Dim RenbanD As String
        Dim RenbanM As String
        Dim RenbanF As String
        ' Every column is split on tabs and indexed by the same entry position. With fewer than
        ' three entries (UBound below 2) no run can form, so the strings are returned unchanged.
        nb1 = Split(NumbleNo1, vbTab)
        nb2 = Split(NumbleNo2, vbTab)
        d = Split(DanNo, vbTab)
        m = Split(MainFlg, vbTab)
        f = Split(id_File, vbTab)
        '2014/2/7 DEBUG ここもシステムID→id_File へ
        If UBound(nb1) < 2 Then Return True
        SRenbanList = New ArrayList
        SRenbanList2 = New ArrayList
        SRenbanList3 = New ArrayList
        SRenbanList4 = New ArrayList
        SRenbanList5 = New ArrayList
        Count = -1
        Count2 = -1
        FLG = False
        RenbanDM = ""
        RenbanDL = ""
        RenbanD = ""
        RenbanM = ""
        RenbanF = ""
        Try

            ' The five SRenbanList lists hold the current run, one list per column, and are seeded
            ' with the first entry.
            SRenbanList.Add(nb1(0))
            SRenbanList2.Add(nb2(0))
            SRenbanList3.Add(d(0))
            SRenbanList4.Add(m(0))
            SRenbanList5.Add(f(0))
            For k = 1 To UBound(nb1)
                '段連番を設定している場合
                FLG = True

                ' Entries from different files or with different main flags always break a run.
                If (CInt(f(k - 1)) <> CInt(f(k)) Or m(k - 1) <> m(k)) Then

                    FLG = False
                Else
                    ' The entry's file number selects its flags: file k uses NumUseFlg(k-1).
                    ' MainNumble 1 or 0 compares NumbleNo1; any other value compares NumbleNo2.
                    DanfRenbanUse = NumUseFlg(CInt(f(k)) - 1).DanUse
                    If NumUseFlg(CInt(f(k)) - 1).MainNumble = 1 Or NumUseFlg(CInt(f(k)) - 1).MainNumble = 0 Then
                        Count = CInt(nb1(k)) - CInt(nb1(k - 1))
                    Else
                        Count = CInt(nb2(k)) - CInt(nb2(k - 1))
                    End If

                    Count2 = CInt(d(k)) - CInt(d(k - 1))
                    ' Example with DanUse: entries (4, dan 1), (4, dan 2), (4, dan 3) form one
                    ' run, written "4／4" in NumbleNo1 and "1／3" in DanNo.
                    If DanfRenbanUse = True Then
                        If Count2 = 1 And Count = 0 Then
                            SRenbanList.Add(nb1(k))
                            SRenbanList2.Add(nb2(k))
                            SRenbanList3.Add(d(k))

                            SRenbanList4.Add(m(k))
                            SRenbanList5.Add(f(k))
                        Else
                            FLG = False
                        End If
                    Else
                        ' Example without DanUse: NumbleNo1 3, 4, 5, 9 gives the run 3 to 5,
                        ' broken by 9, and the result "3／5\t9". The values 3, 4, 9 give "3\t4\t9",
                        ' because a run of two is not compressed.
                        If Count = 1 Then
                            SRenbanList.Add(nb1(k))
                            SRenbanList2.Add(nb2(k))
                            SRenbanList3.Add(d(k))

                            SRenbanList4.Add(m(k))
                            SRenbanList5.Add(f(k))
                        Else
                            FLG = False
                        End If
                    End If
                End If

                ' A run is flushed when it breaks or at the final entry. At the final entry a run
                ' that is still continuing already includes entry k.
                If FLG = False Or k = UBound(nb1) Then
                    If SRenbanList.Count >= 3 Then
                        '連番１　〜　連番3のように整理する
                        If RenbanDM <> "" Then
                            RenbanDM = RenbanDM & vbTab
                            RenbanDL = RenbanDL & vbTab
                            RenbanD = RenbanD & vbTab
                            RenbanM = RenbanM & vbTab
                            RenbanF = RenbanF & vbTab
                        End If

                        RenbanDM = RenbanDM & SRenbanList(0) & "／" & SRenbanList(SRenbanList.Count - 1)
                        RenbanDL = RenbanDL & SRenbanList2(0) & "／" & SRenbanList2(SRenbanList.Count - 1)
                        RenbanD = RenbanD & SRenbanList3(0) & "／" & SRenbanList3(SRenbanList.Count - 1)

                        RenbanM = RenbanM & SRenbanList4(0) & "／" & SRenbanList4(SRenbanList.Count - 1)
                        RenbanF = RenbanF & SRenbanList5(0) & "／" & SRenbanList5(SRenbanList.Count - 1)

                    Else
                        For i = 0 To SRenbanList.Count - 1
                            If RenbanDM <> "" Then
                                RenbanDM = RenbanDM & vbTab
                                RenbanDL = RenbanDL & vbTab
                                RenbanD = RenbanD & vbTab
                                RenbanM = RenbanM & vbTab
                                RenbanF = RenbanF & vbTab
                            End If
                            RenbanDM = RenbanDM & SRenbanList.Item(i)
                            RenbanDL = RenbanDL & SRenbanList2.Item(i)
                            RenbanD = RenbanD & SRenbanList3.Item(i)
                            RenbanM = RenbanM & SRenbanList4.Item(i)
                            RenbanF = RenbanF & SRenbanList5.Item(i)
                        Next i
                    End If
                    ' When the final entry breaks the run, the flush above wrote only the earlier
                    ' run, so entry k is appended on its own and the loop ends.
                    If FLG = False And k = UBound(nb1) Then
                        '最後が連番で無い場合
                        If RenbanDM <> "" Then
                            RenbanDM = RenbanDM & vbTab
                            RenbanDL = RenbanDL & vbTab
                            RenbanD = RenbanD & vbTab
                            RenbanM = RenbanM & vbTab

                            RenbanF = RenbanF & vbTab
                        End If
                        RenbanDM = RenbanDM & nb1(k)
                        RenbanDL = RenbanDL & nb2(k)
                        RenbanD = RenbanD & d(k)

                        RenbanM = RenbanM & m(k)
                        RenbanF = RenbanF & f(k)
                        Exit For
                    End If
                    ' After a flush, the entry that broke the run starts the next run.
                    SRenbanList.Clear()
                    SRenbanList2.Clear()
                    SRenbanList3.Clear()
                    SRenbanList4.Clear()
                    SRenbanList5.Clear()
                    SRenbanList.Add(nb1(k))
                    SRenbanList2.Add(nb2(k))
                    SRenbanList3.Add(d(k))

                    SRenbanList4.Add(m(k))
                    SRenbanList5.Add(f(k))

                End If
            Next
            ' The ByRef arguments receive the rebuilt strings only after the whole walk succeeds;
            ' on an exception they keep their input values.
            NumbleNo1 = RenbanDM
            NumbleNo2 = RenbanDL
            DanNo = RenbanD
            MainFlg = RenbanM
            id_File = RenbanF

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '***************************************************************************
    '機能  : ノンブルを付加する場合の、出力フィールドを生成する関数
    '因数  : KakoDataTable as DataTable,RenbanUse as bool,NumbleKugiri as string,RenbanDash as string,MainStart as string,MainEnd as string,MainFlg as bool
    '         AddStringUse As Boolean, AddStringList As List(Of String),NumCharaKIND As List(Of String)
    '        AddStrBeforeSame  ,UseNom_NotView
    '返値  : true/false
    '備考  : 
    '***************************************************************************
    Public Function F_NumbleKako_MakeOutFieldDataTable(ByRef KakoDataTable As DataTable, ByVal RenbanUse As Boolean, ByVal NumbleKugiri As String, ByVal RenbanDash As String, ByVal MainStart As String, ByVal MainEnd As String, ByVal MainFlg As Boolean, ByVal AddStringUse As Boolean, ByVal AddStringList As List(Of String), ByVal NumCharaKIND As List(Of String), ByVal AddStrBeforeSame As Boolean, ByVal UseNom_NotView As Boolean, Optional ByVal SetDataFlg As Boolean = True, Optional ByVal FieldDataMatome As Boolean = False) As Boolean
        ' Fills the Out_ columns of each row. With SetDataFlg, the values come from the merged
        ' Matome_ columns, or from the range-compressed renban_ columns when RenbanUse is set;
        ' otherwise they come straight from the SUP_ columns of unmerged data. The number fields
        ' are then rendered through F_NumbleKako_MakeOutFieldeOneLine. Out_ノンブル1 and Out_メイン列
        ' receive the full text and the main-only text. Out_ノンブル2 and Out_メイン列2 repeat them when
        ' AddStringUse is set, and otherwise hold the NumbleNo2-only text. Returns False on the
        ' first failing step.
        Dim Row As DataRow
        Dim temp As String = ""
        Dim tmp2 As String = ""
        Dim tmp3 As String = ""
        Dim tmp4 As String = ""
        Dim OUT_id_FileNo As String = ""

        Try
            For Each Row In KakoDataTable.Rows
                'FieldDataMatomeフラグが設定されているときは、データはまとめられていると判断してまとめ処理を行う
                If SetDataFlg = True Then
                    '■まとめ連番実施後
                    Row.Item("Out_索引ID") = Row.Item("Matome_SakuinID")
                    Row.Item("Out_よみ") = Row.Item("Matome_Yomi")
                    Row.Item("Out_よみ頭文字") = Row.Item("Matome_Yomi_Kashira")
                    Row.Item("Out_キー") = Row.Item("Matome_Key")
                    Row.Item("Out_印刷") = Row.Item("Matome_Print")
                    Row.Item("Out_関係") = Row.Item("Matome_Kankei")
                    Row.Item("Out_ノンブル不使用") = Row.Item("Matome_NumbleUse")

                    Row.Item("Out_分類") = Row.Item("Matome_Bunrui")
                    Row.Item("Out_id") = Row.Item("Matome_id")
                    Row.Item("Out_索引対象") = Row.Item("Matome_SakuinTaisho")
                    Row.Item("Out_索引削除") = Row.Item("Matome_SakuinDelete")
                    Row.Item("Out_メイン列") = ""
                    Row.Item("Out_メイン列2") = ""

                    If IsDBNull(Row.Item("Out_索引ID")) Then Row.Item("Out_索引ID") = ""
                    If IsDBNull(Row.Item("Out_よみ")) Then Row.Item("Out_よみ") = ""
                    If IsDBNull(Row.Item("Out_よみ頭文字")) Then Row.Item("Out_よみ頭文字") = ""
                    If IsDBNull(Row.Item("Out_キー")) Then Row.Item("Out_キー") = ""
                    If IsDBNull(Row.Item("Out_印刷")) Then Row.Item("Out_印刷") = ""
                    If IsDBNull(Row.Item("Out_関係")) Then Row.Item("Out_関係") = ""
                    If IsDBNull(Row.Item("Out_ノンブル不使用")) Then Row.Item("Out_ノンブル不使用") = ""


                    If IsDBNull(Row.Item("Out_分類")) Then Row.Item("Out_分類") = ""
                    If IsDBNull(Row.Item("Out_id")) Then Row.Item("Out_id") = ""
                    If IsDBNull(Row.Item("Out_索引対象")) Then Row.Item("Out_索引対象") = ""
                    If IsDBNull(Row.Item("Out_索引削除")) Then Row.Item("Out_索引削除") = ""

                    If IsDBNull(Row.Item("Out_段番号")) Then Row.Item("Out_段番号") = ""

                    If IsDBNull(Row.Item("Out_ノンブル1")) Then Row.Item("Out_ノンブル1") = ""
                    If IsDBNull(Row.Item("Out_ノンブル2")) Then Row.Item("Out_ノンブル2") = ""

                    If IsDBNull(Row.Item("Out_メイン")) Then Row.Item("Out_メイン") = ""

                    ' With FieldDataMatome, each text field that still holds several tab-joined
                    ' values is passed to F_MatomeField. A False from any of these calls ends the
                    ' whole function with False.
                    If FieldDataMatome = True Then
                        'データソートをしていないと、このタイミングでデータをまとめるのは危険！！
                        If InStr(Row.Item("Out_索引ID"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_索引ID")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_よみ"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_よみ")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_よみ頭文字"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_よみ頭文字")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_キー"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_キー")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_印刷"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_印刷")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_関係"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_関係")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_ノンブル不使用"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_ノンブル不使用")) = False Then Return False
                        End If
                        If InStr(Row.Item("Out_分類"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_分類")) = False Then Return False
                        End If

                        If InStr(Row.Item("Out_索引対象"), vbTab) > 0 Then
                            If F_MatomeField(Row.Item("Out_索引対象")) = False Then Return False
                        End If
                    End If

                    ' RenbanUse selects the source: the plain merged Matome_ strings or the
                    ' range-compressed renban_ ones. Both are tab-joined lists whose entries may
                    ' hold "／" ranges.
                    If RenbanUse = False Then
                        '連番処理を行わない場合
                        If IsDBNull(Row.Item("Matome_NumbleNo1")) Then Row.Item("Matome_NumbleNo1") = ""
                        If IsDBNull(Row.Item("Matome_NumbleNo2")) Then Row.Item("Matome_NumbleNo2") = ""
                        If IsDBNull(Row.Item("Matome_DanNo")) Then Row.Item("Matome_DanNo") = ""
                        If IsDBNull(Row.Item("Matome_MainFlg")) Then Row.Item("Matome_MainFlg") = ""
                        If IsDBNull(Row.Item("Matome_id_File")) Then Row.Item("Matome_id_File") = ""

                        Row.Item("Out_ノンブル1") = Row.Item("Matome_NumbleNo1")
                        Row.Item("Out_ノンブル2") = Row.Item("Matome_NumbleNo2")

                        Row.Item("Out_段番号") = Row.Item("Matome_DanNo")
                        Row.Item("Out_メイン") = Row.Item("Matome_MainFlg")
                        ' The file numbers are kept in OUT_id_FileNo rather than in an Out_ column
                        ' and are passed on, so each entry can take its own file's template and
                        ' character kind.
                        OUT_id_FileNo = Row.Item("Matome_id_File")
                    Else
                        If IsDBNull(Row.Item("renban_NumbleNo1")) Then Row.Item("renban_NumbleNo1") = ""
                        If IsDBNull(Row.Item("renban_NumbleNo2")) Then Row.Item("renban_NumbleNo2") = ""
                        If IsDBNull(Row.Item("renban_DanNo")) Then Row.Item("renban_DanNo") = ""
                        If IsDBNull(Row.Item("renban_MainFlg")) Then Row.Item("renban_MainFlg") = ""
                        If IsDBNull(Row.Item("renban_id_File")) Then Row.Item("renban_id_File") = ""

                        Row.Item("Out_ノンブル1") = Row.Item("renban_NumbleNo1")
                        Row.Item("Out_ノンブル2") = Row.Item("renban_NumbleNo2")

                        Row.Item("Out_段番号") = Row.Item("renban_DanNo")
                        Row.Item("Out_メイン") = Row.Item("renban_MainFlg")
                        OUT_id_FileNo = Row.Item("renban_id_File")
                    End If
                Else
                    ' Without SetDataFlg the row has not been merged, and its SUP_ columns are
                    ' copied as they are.
                    Row.Item("Out_索引ID") = Row.Item("索引ID")
                    Row.Item("Out_よみ") = Row.Item("SUP_Yomi")
                    Row.Item("Out_よみ頭文字") = Row.Item("SUP_Yomi_Kashira")
                    Row.Item("Out_キー") = Row.Item("SUP_Key")
                    Row.Item("Out_印刷") = Row.Item("SUP_Print")
                    Row.Item("Out_関係") = Row.Item("SUP_Kankei")
                    Row.Item("Out_ノンブル不使用") = Row.Item("SUP_NumbleUse")
                    Row.Item("Out_分類") = Row.Item("SUP_Bunrui")
                    Row.Item("Out_id") = Row.Item("SUP_id")
                    Row.Item("Out_索引対象") = Row.Item("SUP_SakuinTaisho")

                    Row.Item("Out_ノンブル1") = Row.Item("SUP_NumbleNo1")
                    Row.Item("Out_ノンブル2") = Row.Item("SUP_NumbleNo2")
                    Row.Item("Out_段番号") = Row.Item("SUP_DanNo")
                    Row.Item("Out_索引削除") = Row.Item("SUP_SakuinDelete")

                    Row.Item("Out_メイン") = Row.Item("SUP_MainFlg")
                    Row.Item("Out_メイン列") = ""
                    Row.Item("Out_メイン列2") = ""

                    OUT_id_FileNo = Row.Item("SUP_id_File")
                    ' With UseNom_NotView, a row whose ノンブル不使用 value is "True" or "Y", in any
                    ' case, gets no numbers and a False main flag.
                    If UseNom_NotView = True Then
                        If LCase(Row.Item("Out_ノンブル不使用")) = LCase("True") Or LCase(Row.Item("Out_ノンブル不使用")) = LCase("Y") Then
                            Row.Item("Out_ノンブル1") = ""
                            Row.Item("Out_ノンブル2") = ""
                            Row.Item("Out_段番号") = ""
                            Row.Item("Out_メイン") = "False"
                            Row.Item("Out_メイン列") = ""
                            Row.Item("Out_メイン列2") = ""
                        End If
                    End If

                End If
                temp = ""
                tmp2 = ""
                'DEBUG ノンブルが結果として更新されていない場合に、一行分を空白文字に設定
                If Row.Item("Out_id") = "" Then
                    ' A row without Out_id skips rendering through L1 and keeps blank number
                    ' fields with a False main flag.
                    Row.Item("Out_ノンブル1") = ""
                    Row.Item("Out_ノンブル2") = ""
                    Row.Item("Out_段番号") = ""
                    Row.Item("Out_メイン") = "False"
                    Row.Item("Out_メイン列") = ""
                    Row.Item("Out_メイン列2") = ""
                    GoTo L1
                End If

                ' Out_段番号 is passed ByRef as a property, so the row receives the dan text joined
                ' with the same separators as the numbers.
                If F_NumbleKako_MakeOutFieldeOneLine(Row.Item("Out_ノンブル1"), Row.Item("Out_ノンブル2"), Row.Item("Out_段番号"), Row.Item("Out_メイン"), OUT_id_FileNo, NumbleKugiri, RenbanDash, MainStart, MainEnd, MainFlg, AddStringUse, AddStrBeforeSame, AddStringList, NumCharaKIND, temp, tmp2, tmp3, tmp4) = False Then
                    Return False
                End If
                Row.Item("Out_ノンブル1") = temp
                Row.Item("Out_メイン列") = tmp2

                ' With AddStringUse, the second columns repeat the full text; otherwise they take
                ' the rendering that holds only the NumbleNo2 values.
                If AddStringUse = True Then
                    Row.Item("Out_ノンブル2") = temp
                    Row.Item("Out_メイン列2") = tmp2
                Else
                    Row.Item("Out_ノンブル2") = tmp3
                    Row.Item("Out_メイン列2") = tmp4
                End If
                ' Any "／" range marker still left in the dan text is replaced by RenbanDash.
                Row.Item("Out_段番号") = Replace(Row.Item("Out_段番号"), "／", RenbanDash)
L1:
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '***************************************************************************
    '機能  : ノンブルを付加する場合の、出力フィールドをDataTable対応で生成する関数
    '返値  : true/false
    '備考  : 
    Public Function F_NumbleKako_MakeOutFieldDataTable2(ByRef KakoDataTable As DataTable, ByVal RenbanUse As Boolean, ByVal NumbleKugiri As String, ByVal RenbanDash As String, ByVal MainStart As String, ByVal MainEnd As String, ByVal MainFlg As Boolean, ByVal AddStringUse As Boolean, ByVal AddStringList As List(Of String), ByVal NumCharaKIND As List(Of String), ByVal AddStrBeforeSame As Boolean, ByVal UseNom_NotView As Boolean, Optional ByVal SetDataFlg As Boolean = True, Optional ByVal FieldDataMatome As Boolean = False) As Boolean
        ' Produces the same output as F_NumbleKako_MakeOutFieldDataTable, but gathers every field
        ' in the b2iLine record and writes all Out_ columns in one place at the end. Each source
        ' column is turned from DBNull into an empty string before it is read. Numbers are also
        ' blanked when both NumbleNo1 and NumbleNo2 are empty, not only when the id is. b2iLine is
        ' reused across rows, and each branch sets every field that is later written back.
        Dim Row As DataRow
        Dim temp As String = ""
        Dim tmp2 As String = ""
        Dim tmp3 As String = ""
        Dim tmp4 As String = ""
        Dim OUT_id_FileNo As String = ""


        Dim b2iLine As T_IndexParaOUT = Nothing


        Try


            ' The Out_ number columns are normalised first because the SetDataFlg branch seeds
            ' b2iLine from them before the chosen source replaces those values.
            For Each Row In KakoDataTable.Rows

                'DEBUG V2.4.0.1 事前にヌルだったときは空白にする
                If IsDBNull(Row.Item("Out_ノンブル1")) Then Row.Item("Out_ノンブル1") = ""
                If IsDBNull(Row.Item("Out_ノンブル2")) Then Row.Item("Out_ノンブル2") = ""
                If IsDBNull(Row.Item("Out_段番号")) Then Row.Item("Out_段番号") = ""
                If IsDBNull(Row.Item("Out_メイン")) Then Row.Item("Out_メイン") = ""


                'FieldDataMatomeフラグが設定されているときは、データはまとめられていると判断してまとめ処理を行う
                If SetDataFlg = True Then
                    '■まとめ連番実施後
                    If IsDBNull(Row.Item("Matome_SakuinID")) Then Row.Item("Matome_SakuinID") = ""
                    If IsDBNull(Row.Item("Matome_Yomi")) Then Row.Item("Matome_Yomi") = ""
                    If IsDBNull(Row.Item("Matome_Yomi_Kashira")) Then Row.Item("Matome_Yomi_Kashira") = ""
                    If IsDBNull(Row.Item("Matome_Key")) Then Row.Item("Matome_Key") = ""
                    If IsDBNull(Row.Item("Matome_Print")) Then Row.Item("Matome_Print") = ""
                    If IsDBNull(Row.Item("Matome_Kankei")) Then Row.Item("Matome_Kankei") = ""
                    If IsDBNull(Row.Item("Matome_NumbleUse")) Then Row.Item("Matome_NumbleUse") = ""

                    If IsDBNull(Row.Item("Matome_Bunrui")) Then Row.Item("Matome_Bunrui") = ""
                    If IsDBNull(Row.Item("Matome_id")) Then Row.Item("Matome_id") = ""
                    If IsDBNull(Row.Item("Matome_SakuinTaisho")) Then Row.Item("Matome_SakuinTaisho") = ""
                    If IsDBNull(Row.Item("Matome_SakuinDelete")) Then Row.Item("Matome_SakuinDelete") = ""

                    'B2iLineを処理のパターンで統一する為にまとめる。
                    b2iLine.OUT_SakuinID = Row.Item("Matome_SakuinID")
                    b2iLine.OUT_Yomi = Row.Item("Matome_Yomi")
                    b2iLine.OUT_Yomi_Kashira = Row.Item("Matome_Yomi_Kashira")
                    b2iLine.OUT_Key = Row.Item("Matome_Key")
                    b2iLine.OUT_Print = Row.Item("Matome_Print")
                    b2iLine.OUT_Kankei = Row.Item("Matome_Kankei")
                    b2iLine.OUT_NumbleUse = Row.Item("Matome_NumbleUse")

                    b2iLine.OUT_Bunrui = Row.Item("Matome_Bunrui")
                    b2iLine.OUT_id = Row.Item("Matome_id")
                    b2iLine.OUT_SakuinTaisho = Row.Item("Matome_SakuinTaisho")
                    b2iLine.OUT_SakuinDelete = Row.Item("Matome_SakuinDelete")
                    b2iLine.OUT_Main1 = ""
                    b2iLine.OUT_Main2 = ""


                    b2iLine.OUT_NumbleNo1 = Row.Item("Out_ノンブル1")
                    b2iLine.OUT_NumbleNo2 = Row.Item("Out_ノンブル2")
                    b2iLine.OUT_DanNo = Row.Item("Out_段番号")

                    b2iLine.OUT_MainFlg = Row.Item("Out_メイン")

                    If FieldDataMatome = True Then
                        'データソートをしていないと、このタイミングでデータをまとめるのは危険！！

                        If InStr(b2iLine.OUT_SakuinID, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_SakuinID) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_Yomi, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Yomi) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_Yomi_Kashira, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Yomi_Kashira) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_Key, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Key) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_Print, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Print) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_Kankei, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Kankei) = False Then Return False
                        End If
                        If InStr(b2iLine.OUT_NumbleUse, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_NumbleUse) = False Then Return False
                        End If

                        If InStr(b2iLine.OUT_Bunrui, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_Bunrui) = False Then Return False
                        End If

                        If InStr(b2iLine.OUT_SakuinTaisho, vbTab) > 0 Then
                            If F_MatomeField(b2iLine.OUT_SakuinTaisho) = False Then Return False
                        End If
                    End If


                    ' Whichever source is chosen overwrites the number fields seeded from the Out_
                    ' columns above.
                    If RenbanUse = False Then
                        '連番処理を行わない場合
                        If IsDBNull(Row.Item("Matome_NumbleNo1")) Then Row.Item("Matome_NumbleNo1") = ""
                        If IsDBNull(Row.Item("Matome_NumbleNo2")) Then Row.Item("Matome_NumbleNo2") = ""
                        If IsDBNull(Row.Item("Matome_DanNo")) Then Row.Item("Matome_DanNo") = ""
                        If IsDBNull(Row.Item("Matome_MainFlg")) Then Row.Item("Matome_MainFlg") = ""
                        If IsDBNull(Row.Item("Matome_id_File")) Then Row.Item("Matome_id_File") = ""

                        b2iLine.OUT_NumbleNo1 = Row.Item("Matome_NumbleNo1")
                        b2iLine.OUT_NumbleNo2 = Row.Item("Matome_NumbleNo2")

                        b2iLine.OUT_DanNo = Row.Item("Matome_DanNo")
                        b2iLine.OUT_MainFlg = Row.Item("Matome_MainFlg")
                        OUT_id_FileNo = Row.Item("Matome_id_File")
                    Else
                        If IsDBNull(Row.Item("renban_NumbleNo1")) Then Row.Item("renban_NumbleNo1") = ""
                        If IsDBNull(Row.Item("renban_NumbleNo2")) Then Row.Item("renban_NumbleNo2") = ""
                        If IsDBNull(Row.Item("renban_DanNo")) Then Row.Item("renban_DanNo") = ""
                        If IsDBNull(Row.Item("renban_MainFlg")) Then Row.Item("renban_MainFlg") = ""
                        If IsDBNull(Row.Item("renban_id_File")) Then Row.Item("renban_id_File") = ""

                        b2iLine.OUT_NumbleNo1 = Row.Item("renban_NumbleNo1")
                        b2iLine.OUT_NumbleNo2 = Row.Item("renban_NumbleNo2")

                        b2iLine.OUT_DanNo = Row.Item("renban_DanNo")
                        b2iLine.OUT_MainFlg = Row.Item("renban_MainFlg")
                        OUT_id_FileNo = Row.Item("renban_id_File")
                    End If
                Else
                    If IsDBNull(Row.Item("索引ID")) Then Row.Item("索引ID") = ""
                    If IsDBNull(Row.Item("SUP_Yomi")) Then Row.Item("SUP_Yomi") = ""
                    If IsDBNull(Row.Item("SUP_Yomi_Kashira")) Then Row.Item("SUP_Yomi_Kashira") = ""
                    If IsDBNull(Row.Item("SUP_Key")) Then Row.Item("SUP_Key") = ""
                    If IsDBNull(Row.Item("SUP_Print")) Then Row.Item("SUP_Print") = ""
                    If IsDBNull(Row.Item("SUP_Kankei")) Then Row.Item("SUP_Kankei") = ""
                    If IsDBNull(Row.Item("SUP_NumbleUse")) Then Row.Item("SUP_NumbleUse") = ""
                    If IsDBNull(Row.Item("SUP_Bunrui")) Then Row.Item("SUP_Bunrui") = ""
                    If IsDBNull(Row.Item("SUP_id")) Then Row.Item("SUP_id") = ""
                    If IsDBNull(Row.Item("SUP_SakuinTaisho")) Then Row.Item("SUP_SakuinTaisho") = ""

                    If IsDBNull(Row.Item("SUP_NumbleNo1")) Then Row.Item("SUP_NumbleNo1") = ""
                    If IsDBNull(Row.Item("SUP_NumbleNo2")) Then Row.Item("SUP_NumbleNo2") = ""
                    If IsDBNull(Row.Item("SUP_DanNo")) Then Row.Item("SUP_DanNo") = ""
                    If IsDBNull(Row.Item("SUP_SakuinDelete")) Then Row.Item("SUP_SakuinDelete") = ""

                    If IsDBNull(Row.Item("SUP_MainFlg")) Then Row.Item("SUP_MainFlg") = ""

                    If IsDBNull(Row.Item("SUP_id_File")) Then Row.Item("SUP_id_File") = ""
                    'B2iLineを処理のパターンで統一する為にまとめる。
                    b2iLine.OUT_SakuinID = Row.Item("索引ID")
                    b2iLine.OUT_Yomi = Row.Item("SUP_Yomi")
                    b2iLine.OUT_Yomi_Kashira = Row.Item("SUP_Yomi_Kashira")
                    b2iLine.OUT_Key = Row.Item("SUP_Key")
                    b2iLine.OUT_Print = Row.Item("SUP_Print")
                    b2iLine.OUT_Kankei = Row.Item("SUP_Kankei")
                    b2iLine.OUT_NumbleUse = Row.Item("SUP_NumbleUse")
                    b2iLine.OUT_Bunrui = Row.Item("SUP_Bunrui")
                    b2iLine.OUT_id = Row.Item("SUP_id")
                    b2iLine.OUT_SakuinTaisho = Row.Item("SUP_SakuinTaisho")

                    b2iLine.OUT_NumbleNo1 = Row.Item("SUP_NumbleNo1")
                    b2iLine.OUT_NumbleNo2 = Row.Item("SUP_NumbleNo2")
                    b2iLine.OUT_DanNo = Row.Item("SUP_DanNo")
                    b2iLine.OUT_SakuinDelete = Row.Item("SUP_SakuinDelete")

                    b2iLine.OUT_MainFlg = Row.Item("SUP_MainFlg")
                    b2iLine.OUT_Main1 = ""
                    b2iLine.OUT_Main2 = ""

                    OUT_id_FileNo = Row.Item("SUP_id_File")
                    '2015/10/14
                    If UseNom_NotView = True Then
                        If LCase(b2iLine.OUT_NumbleUse) = LCase("True") Or LCase(b2iLine.OUT_NumbleUse) = LCase("Y") Then

                            b2iLine.OUT_NumbleNo1 = ""
                            b2iLine.OUT_NumbleNo2 = ""
                            b2iLine.OUT_DanNo = ""
                            b2iLine.OUT_MainFlg = "False"
                            b2iLine.OUT_Main1 = ""
                            b2iLine.OUT_Main2 = ""
                        End If
                    End If
                End If
                temp = ""
                tmp2 = ""
                'DEBUG ノンブルが結果として更新されていない場合に、一行分を空白文字に設定

                'OUT_idが空白の場合は、リセットする
                If b2iLine.OUT_id = "" Or
                    (b2iLine.OUT_NumbleNo1 = "" And b2iLine.OUT_NumbleNo2 = "") Then

                    ' This reset also runs when both numble strings are empty, so
                    ' F_NumbleKako_MakeOutFieldeOneLine only ever sees rows that have something to
                    ' render.
                    b2iLine.OUT_NumbleNo1 = ""
                    b2iLine.OUT_NumbleNo2 = ""
                    b2iLine.OUT_DanNo = ""
                    b2iLine.OUT_MainFlg = "False"
                    b2iLine.OUT_Main1 = ""
                    b2iLine.OUT_Main2 = ""
                Else


                    ' b2iLine.OUT_DanNo is passed ByRef and comes back as the dan text joined with
                    ' the numbers' separators.
                    If F_NumbleKako_MakeOutFieldeOneLine(b2iLine.OUT_NumbleNo1, b2iLine.OUT_NumbleNo2, b2iLine.OUT_DanNo, b2iLine.OUT_MainFlg, OUT_id_FileNo, NumbleKugiri, RenbanDash, MainStart, MainEnd, MainFlg, AddStringUse, AddStrBeforeSame, AddStringList, NumCharaKIND, temp, tmp2, tmp3, tmp4) = False Then
                        Return False
                    End If
                    'ノンブル１、ノンブル２の設定はノンブル未使用関係なく設定する。（表示の制御は後続のメイン列まとめ処理の中で行うため）

                    b2iLine.OUT_NumbleNo1 = temp
                    b2iLine.OUT_Main1 = tmp2

                    If AddStringUse = True Then
                        b2iLine.OUT_NumbleNo2 = temp
                        b2iLine.OUT_Main2 = tmp2
                    Else
                        b2iLine.OUT_NumbleNo2 = tmp3
                        b2iLine.OUT_Main2 = tmp4
                    End If
                    b2iLine.OUT_DanNo = Replace(b2iLine.OUT_DanNo, "／", RenbanDash)
                End If
                ' All Out_ columns are written from b2iLine here, whichever branch filled the
                ' record.
                Row.Item("Out_索引ID") = b2iLine.OUT_SakuinID
                Row.Item("Out_よみ") = b2iLine.OUT_Yomi
                Row.Item("Out_よみ頭文字") = b2iLine.OUT_Yomi_Kashira

                Row.Item("Out_キー") = b2iLine.OUT_Key
                Row.Item("Out_印刷") = b2iLine.OUT_Print
                Row.Item("Out_関係") = b2iLine.OUT_Kankei

                Row.Item("Out_ノンブル不使用") = b2iLine.OUT_NumbleUse
                Row.Item("Out_分類") = b2iLine.OUT_Bunrui
                Row.Item("Out_id") = b2iLine.OUT_id

                Row.Item("Out_索引対象") = b2iLine.OUT_SakuinTaisho


                Row.Item("Out_ノンブル1") = b2iLine.OUT_NumbleNo1
                Row.Item("Out_ノンブル2") = b2iLine.OUT_NumbleNo2
                Row.Item("Out_段番号") = b2iLine.OUT_DanNo

                Row.Item("Out_索引削除") = b2iLine.OUT_SakuinDelete

                Row.Item("Out_メイン") = b2iLine.OUT_MainFlg
                Row.Item("Out_メイン列") = b2iLine.OUT_Main1
                Row.Item("Out_メイン列2") = b2iLine.OUT_Main2
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '***************************************************************************
    '機能  : ノンブルを付加する場合の、出力フィールドを生成する関数
    '因数  : NumbleNo1 as string,NumbleNo2 As String,ByRef DanNo As String,ByRef MainFlg As String,id_FileNo As String
    '        NumbleKugiri As String,RenbanDash As String,MainStart As String,MainEnd As String,MainUseFlg As Boolean
    '    AddStringUse ,AddStringList(),NumCharaKIND(),ResoultNumble
    '返値  : true/false
    '結果  : NumbleNo1 as string,NumbleNo2 As String,DanNo As String,MainFlg As String,ResoultNumble As String,ResoultMainRetsu As String
    '備考  : 
    Public Function F_NumbleKako_MakeOutFieldeOneLine(ByVal NumbleNo1 As String, ByVal NumbleNo2 As String, ByRef DanNo As String,
                                                      ByRef MainFlg As String, ByVal id_FileNo As String,
                                                      ByVal NumbleKugiri As String, ByVal RenbanDash As String, ByVal MainStart As String,
                                                      ByVal MainEnd As String, ByVal MainUseFlg As Boolean,
                                                      ByVal AddStringUse As Boolean, ByVal AddStrBeforeSame As Boolean,
                                                       ByRef AddStringList As List(Of String), ByRef NumCharaKIND As List(Of String),
                                                       ByRef ResoultNumble As String, ByRef ResoultMainRetsu As String,
                                                       ByRef ResoultNumble2 As String, ByRef ResoultMainRetsu2 As String) As Boolean
        ' Renders one row's tab-joined numbers as display text. Each entry's file number selects a
        ' template from AddStringList, in which "@ノンブル1", "@ノンブル2" and "@段" are replaced by the
        ' entry's NumbleNo1, NumbleNo2 (both styled by that file's NumCharaKIND) and dan number.
        ' Entries are joined with NumbleKugiri and the two ends of a "／" range with RenbanDash,
        ' and main entries can be wrapped in MainStart and MainEnd. ResoultNumble gets the full
        ' text, ResoultNumble2 the NumbleNo2 values alone, the ResoultMainRetsu outputs only the
        ' main entries, and DanNo the dan numbers joined the same way.
        Dim NumCaption() As String

        Dim temp1, tmp4 As String
        Dim i As Integer
        Dim j As Integer
        Dim temp, temp2, temp3 As String 'DEBUG V2.4.0.8 E
        Dim temp4 As String
        Dim d1(), d2(), dan(), m1(), fNo(), fNo2() As String
        Dim tmpNumCaption As List(Of String)
        Dim d3() As String
        Dim FileParts() As String
        Dim NumParts1(), NumParts2(), DanParts(), MainParts() As String
        '2015/3/7 段がないときのエラー処理設定
        dan = Split(DanNo, vbTab)

        m1 = Split(MainFlg, vbTab)
        fNo = Split(id_FileNo, vbTab)
        ' fNo is rewritten below into templates, so fNo2 keeps the original file numbers for
        ' looking up NumCharaKIND.
        fNo2 = Split(id_FileNo, vbTab)
        d1 = Split(NumbleNo1, vbTab)
        d2 = Split(NumbleNo2, vbTab)


        tmpNumCaption = New List(Of String)

        temp2 = ""
        temp3 = ""
        temp = ""
        tmp4 = ""
        temp4 = ""

        temp1 = ""
        ResoultMainRetsu = ""
        ResoultNumble = ""
        ResoultMainRetsu2 = ""
        ResoultNumble2 = ""

        Try
            ' tmpNumCaption holds, for each file, its template reduced to the placeholders in
            ' their order. It is used wherever the literal text of a template has to be left out.
            If AddStringList.Count = 0 Then
                tmpNumCaption.Add("@ノンブル1")
            Else
                For i = 0 To AddStringList.Count - 1
                    If AddStringUse = True And AddStringList.Count > 0 Then
                        tmpNumCaption.Add("")
                        ' Each entry is built from the tokens of AddStringList(i) in their order.
                        ' Example: "p.@ノンブル1-@段" yields "@ノンブル1@段".
                        NumCaption = Split(AddStringList(i), "@")
                        For j = 1 To UBound(NumCaption)
                            If LCase(Left(NumCaption(j), 5)) = LCase("ノンブル1") Then
                                tmpNumCaption(i) = tmpNumCaption(i) & "@" & "ノンブル1"
                            ElseIf LCase(Left(NumCaption(j), 5)) = LCase("ノンブル2") Then
                                tmpNumCaption(i) = tmpNumCaption(i) & "@ノンブル2"
                            ElseIf LCase(Left(NumCaption(j), 1)) = LCase("段") Then
                                tmpNumCaption(i) = tmpNumCaption(i) & "@段"
                            End If
                        Next j
                    Else
                        ' Without AddStringUse, every file uses only "@ノンブル1".
                        tmpNumCaption.Add("@ノンブル1")
                    End If
                Next
            End If


            ' Each tab entry of file numbers becomes a "／"-joined list of templates, one per range
            ' end, with the same shape as the number entries.
            For i = 0 To UBound(fNo)
                temp3 = ""
                temp2 = ""
                If fNo(i) <> "" Then
                    d3 = Split(fNo(i), "／")
                    FileParts = Split(fNo(i), "／")
                    temp2 = d3(UBound(d3))
                    For j = 0 To UBound(d3)
                        temp3 = FileParts(j)
                        If AddStringUse = True Then
                            ' The full template is used only when AddStringList has an entry for
                            ' this file number. If indexing still fails, the placeholder-only
                            ' caption is used instead.
                            If AddStringList.Count >= FileParts(j) Then
                                Try
                                    d3(j) = AddStringList(FileParts(j) - 1)
                                Catch ex As Exception
                                    d3(j) = tmpNumCaption(FileParts(j) - 1)
                                End Try
                            End If
                            ' AddStrBeforeSame drops the literal text when the file is the same as
                            ' the one just before. For the first range end that means the last
                            ' file of the previous entry; for the second end it means the first
                            ' end of the same range. Example: AddStringList "p@ノンブル1", files
                            ' "1\t1" and numbers 3 and 7, with a kind that leaves digits
                            ' unchanged, render as "p3" and "7", joined by NumbleKugiri.
                            If AddStrBeforeSame = True Then


                                If j = 0 Then
                                    If temp = temp3 Then
                                        d3(j) = tmpNumCaption(FileParts(j) - 1)

                                    End If

                                Else
                                    If FileParts(j - 1) = FileParts(j) Then
                                        '前段と同じ段番号の場合には、直前の段と異なる場合にのみ段数字を付加する
                                        d3(j) = tmpNumCaption(FileParts(j) - 1)
                                    End If
                                End If

                            End If
                        Else
                            d3(j) = "@ノンブル1"
                        End If
                        ' temp carries this entry's last file number into the next entry's
                        ' comparison. It starts empty, so the first entry always keeps its literal
                        ' text.
                        temp = temp2
                    Next j
                    fNo(i) = Join(d3, "／")
                End If
            Next i

            ' Only entries with a non-empty NumbleNo1 are rendered. Every other list is indexed by
            ' the same entry i and range end j, so a shorter list raises an exception and the
            ' function returns False.
            For i = 0 To UBound(d1)
                If d1(i) <> "" Then
                    '2011/7/5 DEBUG
                    NumParts1 = Split(d1(i), "／")
                    NumParts2 = Split(d2(i), "／")
                    DanParts = Split(dan(i), "／")
                    MainParts = Split(m1(i), "／")
                    d3 = Split(fNo(i), "／")
                    FileParts = Split(fNo2(i), "／")
                    ' NumbleKugiri goes before each non-empty entry when text already precedes it,
                    ' so the text never ends with the separator.
                    If ResoultNumble <> "" Then
                        ResoultNumble = ResoultNumble & NumbleKugiri
                    End If
                    If ResoultNumble2 <> "" Then
                        ResoultNumble2 = ResoultNumble2 & NumbleKugiri
                    End If
                    If temp4 <> "" Then
                        temp4 = temp4 & NumbleKugiri
                    End If
                    For j = 0 To UBound(NumParts1)
                        temp1 = d3(j)      'フィールド
                        tmp4 = "@ノンブル2"
                        If AddStringUse = True Then
                            ' NumCharaKIND is indexed by the original file number minus one; an
                            ' unknown kind name leaves the number unchanged.
                            temp = F_ChangeNUMBLE_MOJISYU(NumParts1(j), NumCharaKIND(FileParts(j) - 1))      'ノンブル１
                        Else
                            temp = NumParts1(j)
                        End If

                        temp1 = Replace(temp1, "@ノンブル1", temp)

                        If AddStringUse = True Then
                            temp = F_ChangeNUMBLE_MOJISYU(NumParts2(j), NumCharaKIND(FileParts(j) - 1))    'ノンブル2
                        Else
                            temp = NumParts2(j)
                        End If

                        ' tmp4 starts as the single placeholder "@ノンブル2", so it always ends up as
                        ' the styled NumbleNo2 value alone.
                        temp1 = Replace(temp1, "@ノンブル2", temp)
                        tmp4 = Replace(tmp4, "@ノンブル2", temp)
                        temp1 = Replace(temp1, "@段", DanParts(j))
                        tmp4 = Replace(tmp4, "@段", DanParts(j))
                        temp1 = Replace(temp1, "@ノンブル1", "")
                        temp1 = Replace(temp1, "@ノンブル2", "")
                        tmp4 = Replace(tmp4, "@ノンブル2", "")

                        ' A main entry ("True" or "Y", in any case) is added to the main-column
                        ' outputs, tab-separated, before any MainStart or MainEnd is applied.
                        If LCase(MainParts(j)) = LCase("True") Or LCase(MainParts(j)) = LCase("Y") Then
                            If ResoultMainRetsu <> "" Then
                                ResoultMainRetsu = ResoultMainRetsu & vbTab
                                ResoultMainRetsu2 = ResoultMainRetsu2 & vbTab
                            End If
                            ResoultMainRetsu = ResoultMainRetsu & temp1
                            ResoultMainRetsu2 = ResoultMainRetsu2 & tmp4
                            If MainUseFlg = True Then
                                ' For a range with two ends, MainStart goes before the first end
                                ' and MainEnd after the second, so with "[" and "]" the text "3-5"
                                ' becomes "[3-5]". A single value is wrapped on both sides.
                                If UBound(NumParts1) = 1 Then
                                    If j = 0 Then
                                        temp1 = MainStart & temp1
                                        tmp4 = MainStart & tmp4
                                    Else
                                        temp1 = temp1 & MainEnd
                                        tmp4 = tmp4 & MainEnd
                                    End If
                                Else
                                    temp1 = MainStart & temp1 & MainEnd
                                    tmp4 = MainStart & tmp4 & MainEnd
                                End If
                            End If
                        End If

                        ' The second end of a range follows RenbanDash, so "3" and "5" with "-"
                        ' give "3-5".
                        If j > 0 Then
                            ResoultNumble = ResoultNumble & RenbanDash
                            ResoultNumble2 = ResoultNumble2 & RenbanDash
                            temp4 = temp4 & RenbanDash
                        End If
                        ResoultNumble = ResoultNumble & temp1
                        ResoultNumble2 = ResoultNumble2 & tmp4
                        temp4 = temp4 & DanParts(j)
                    Next
                End If
            Next i
            ' DanNo returns the dan numbers with the same separators as the numbers; entries "1／2"
            ' and "4" with "-" and "," give "1-2,4".
            DanNo = temp4

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    'フォームに行くに連れて関数からインデックスパラメータへ変更 2015/09/18
    Public Function F_CheckFileNoAndFileFormat(ByRef datatable As DataTable, ByVal Numble_AddUse As Boolean, ByVal NumbleFormat As List(Of String), ByVal IDAdd_Consecutive As Boolean, ByVal InFileList As List(Of T_FileList), ByRef ErrMessage As String) As Boolean
        ' Checks that each row's id has the form file_sequence. The id must be non-empty and
        ' contain "_". The part before the first "_" must be "1" when IDAdd_Consecutive is set.
        ' Otherwise it must be a number of at least 1 that exceeds neither the NumbleFormat count
        ' (when Numble_AddUse is set) nor the InFileList count. The check stops at the first bad
        ' row and sets a message; an exception returns False with an empty message.
        Dim row As DataRow
        ErrMessage = ""
        Try
            Dim id As String = ""
            Dim idAdd() As String
            For Each row In datatable.Rows
                id = row.Item("id")
                If id = "" Then
                    ErrMessage = "索引情報一覧のidの書式に問題があります。"
                    Return False
                End If
                If InStr(id, "_") = 0 Then
                    ErrMessage = "索引情報一覧のidの書式に問題があります。"
                    Return False
                End If
                idAdd = Split(id, "_")
                If IDAdd_Consecutive = True Then
                    '↑乱数をノンブルに付加する場合にはチェックしない。乱数で付加する場合は、常に"1_"になるため。
                    If idAdd(0) <> "1" Then
                        ErrMessage = "「ID番号を通し番号で付加する」がチェックONのため索引情報一覧のidのファイルNoは、1 である必要があります。"
                        Return False
                    End If
                Else
                    ' The file number must be numeric and start with a digit, so CInt below does
                    ' not throw.
                    If IsNumeric(idAdd(0)) = False OrElse Char.IsDigit(idAdd(0), 0) = False Then
                        ErrMessage = "索引情報一覧のidのファイルNoは、半角数字である必要があります。"
                        Return False
                    End If
                    ' Example with three formats: "4_10" fails here, while "0_5" passes this test
                    ' and fails the next one.
                    If Numble_AddUse = True And NumbleFormat.Count < CInt(idAdd(0)) Then
                        ErrMessage = "索引情報一覧のidのファイルNoが、ノンブル処理で指定されているファイル数を超えています。"
                        Return False
                    End If
                    If CInt(idAdd(0)) < 1 Then
                        ErrMessage = "索引情報一覧のidのファイルNoは、1 以上である必要があります。"
                        Return False
                    End If
                    If InFileList.Count < CInt(idAdd(0)) Then
                        ErrMessage = "索引情報一覧のidのファイルNoが、入力ファイルの数を超えています。"
                        Return False
                    End If
                End If

            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Validates the index data row by row and appends its findings to LogFileName in UTF-16 under
    ''' a timestamped header. Unlike F_CheckFileNoAndFileFormat, it logs every problem, keeps
    ''' checking, and returns False at the end if any check failed. The first table row is not
    ''' checked. In CommandMode the file-number limits use the counts passed in. The log block is
    ''' closed in Finally, even after an exception.
    ''' </summary>
    Public Function F_CheckDataFormat(ByRef datatable As DataTable, ByVal LogFileName As String, ByRef ErrMessage As String, Optional ByVal IDAdd_Consecutive As Boolean = False, Optional ByVal Numble_AddUse As Boolean = False, Optional ByVal NumbleFormatCount As Integer = 0, Optional ByVal InFileListCount As Integer = 0, Optional CommandMode As Boolean = False) As Boolean
        ErrMessage = ""

        Dim p As New mdlSORT.T_IndexPara
        Dim CheckOK As Boolean = True
        Dim i As Integer
        Dim Count As Long = 0
        Dim row As DataRow
        Dim nowDate As DateTime
        Dim nowString As String
        Dim idList As List(Of String)
        Dim idAdd() As String
        Dim tableFlg As Boolean
        idList = New List(Of String)
        ' The timestamp heads this call's block in the log file, which is opened for appending.
        nowDate = New DateTime(DateTime.Now.Ticks)
        nowString = nowDate.ToString("yyyy-MM-dd HH:mm:ss")

        Dim streamW As System.IO.StreamWriter
        Try
            ' If the log cannot be opened, the function returns before the Try/Finally below, so
            ' Finally only ever closes a writer that was opened.
            streamW = New System.IO.StreamWriter(LogFileName, True, System.Text.Encoding.Unicode)
        Catch ex As Exception
            ErrMessage = "エラーチェックできませんでした。"
            Return False
        End Try
        Dim logMessage As String
        Try
            ' Each call appends a block: the timestamp line, a legend of the "position=message"
            ' format, a separator, then the settings name.
            streamW.WriteLine("■" & nowString & " のチェック結果")
            streamW.WriteLine("[設定ファイル名]")
            streamW.WriteLine("エラー位置=エラー内容")
            streamW.WriteLine("-------------------------------------")
            ' A non-empty name taken from g_B2iFilename labels the block; otherwise a new-settings
            ' label is written.
            If F_GetFileName(g_B2iFilename) = "" Then
                streamW.WriteLine("[新規設定]")
            Else
                streamW.WriteLine("[" & F_GetFileName(g_B2iFilename) & "]")
            End If

            For Each row In datatable.Rows
                Count = Count + 1
                ' Count is the 1-based row number used in messages. Row 1 is skipped, so checks
                ' and messages start at row 2.
                If Count > 1 Then
                    p.SakuinID = row.Item("索引ID")
                    p.Kankei = row.Item("関係")
                    p.id = row.Item("id")
                    p.NumbleNo1 = row.Item("ノンブル1")
                    p.NumbleNo2 = row.Item("ノンブル2")
                    p.DanNo = row.Item("段番号")

                    '索引IDチェック
                    If p.SakuinID = "" Then
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「索引ID」=データがありません。"
                        streamW.WriteLine(logMessage)
                    Else
                        If p.SakuinID <> "" Then
                            tableFlg = False
                            ' The SakuinID must equal one of the BeforeString values loaded into
                            ' TableSAKUIDData; the search stops at the first match.
                            For i = 0 To g_B2iPARAData.Para_KANKYO.TableSAKUIDData.Count - 1
                                If p.SakuinID = g_B2iPARAData.Para_KANKYO.TableSAKUIDData(i).BeforeString Then
                                    tableFlg = True
                                    Exit For
                                End If
                            Next
                            If tableFlg = False Then
                                CheckOK = False
                                logMessage = Count.ToString & "行目の「索引ID」=「" & g_B2iPARAData.Para_KANKYO.TableFolder & "\索引IDテーブル.txt」にない文字「" & p.SakuinID & "」が使用されています。"
                                streamW.WriteLine(logMessage)
                            End If
                        End If
                    End If

                    '関係はNULL可能
                    If p.Kankei <> "" Then
                        If Not IsNumeric(p.Kankei) Then
                            CheckOK = False
                            logMessage = Count.ToString & "行目の「関係」=半角数字0～9以外のデータ「" & p.Kankei & "」が使用されています。"
                            streamW.WriteLine(logMessage)
                        Else
                            ' The relation must be a single character from 0 to 9, so "05", "-1"
                            ' and "10" all fail on length.
                            If p.Kankei.Length > 1 Or CInt(p.Kankei) < 0 Or 9 < CInt(p.Kankei) Then
                                CheckOK = False
                                logMessage = Count.ToString & "行目の「関係」=半角数字0～9以外のデータ「" & p.Kankei & "」が使用されています。"
                                streamW.WriteLine(logMessage)
                            End If
                        End If
                    End If

                    'id基本チェック
                    If p.id = "" Then
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「id」=データがありません。"
                        streamW.WriteLine(logMessage)
                    Else
                        If p.id <> "" Then
                            idAdd = Split(p.id, "_")
                            ' UBound 0 means the id has no "_", as in "12". An id such as "1_2_3"
                            ' is checked only on its first two parts.
                            If UBound(idAdd) = 0 Then
                                CheckOK = False
                                logMessage = Count.ToString & "行目の「id」=id書式（半角数字_半角数字）と異なるデータ「" & p.id & "」が使用されています。"
                                streamW.WriteLine(logMessage)
                            Else
                                If IsNumeric(idAdd(0)) = False Or IsNumeric(idAdd(1)) = False Then
                                    CheckOK = False
                                    logMessage = Count.ToString & "行目の「id」=id書式（半角数字_半角数字）と異なるデータ「" & p.id & "」が使用されています。"
                                    streamW.WriteLine(logMessage)
                                Else
                                    ' The parts are still strings here and are compared with 1
                                    ' numerically, so "0_5" and "1_0" fail.
                                    If idAdd(0) < 1 Or idAdd(1) < 1 Then
                                        CheckOK = False
                                        logMessage = Count.ToString & "行目の「id」=半角数字が 1 以上でないid書式（半角数字_半角数字）「" & p.id & "」が使用されています。"
                                        streamW.WriteLine(logMessage)
                                    End If
                                End If
                            End If
                            ' In Consecutive mode only the file number "1" is required and the two
                            ' count limits are skipped; otherwise the limits are checked in turn,
                            ' and only the first one exceeded is logged.
                            If CommandMode = True Then
                                If IDAdd_Consecutive = True Then
                                    If idAdd(0) <> "1" Then
                                        CheckOK = False
                                        logMessage = Count.ToString & "行目の「id」=「ID番号を通し番号で付加する」の場合はid書式が""1_○""以外の「" & p.id & "」が使用されています。"
                                        streamW.WriteLine(logMessage)
                                    End If
                                ElseIf Numble_AddUse = True AndAlso IsNumeric(idAdd(0)) AndAlso NumbleFormatCount < CInt(idAdd(0)) Then
                                    '★ノンブル処理で指定されているファイル数を超えていないか
                                    CheckOK = False
                                    logMessage = Count.ToString & "行目の「id」=id番号がノンブル処理で指定されているファイル数（" & CStr(NumbleFormatCount) & "）を超えています。「" & p.id & "」が使用されています。"
                                    streamW.WriteLine(logMessage)
                                ElseIf IsNumeric(idAdd(0)) AndAlso InFileListCount < CInt(idAdd(0)) Then
                                    '★入力ファイル数を超えていないか
                                    CheckOK = False
                                    logMessage = Count.ToString & "行目の「id」=id番号のファイルNoが入力ファイルの数（" & CStr(InFileListCount) & "）を超えています。「" & p.id & "」が使用されています。"
                                    streamW.WriteLine(logMessage)
                                End If
                            End If
                            ' idList holds every earlier id in row order starting with row 2,
                            ' including empty ones, so index i always refers to row i+2 in the
                            ' duplicate message.
                            For i = 0 To idList.Count - 1
                                If p.id = idList(i) Then
                                    CheckOK = False
                                    logMessage = Count.ToString & "行目の「id」=" & CStr(i + 2) & "行目 と重複している「" & p.id & "」が使用されています。"
                                    streamW.WriteLine(logMessage)
                                    Exit For
                                End If
                            Next i
                        End If
                    End If
                    idList.Add(p.id)

                    'ノンブル１はNULL不可
                    If p.NumbleNo1 = "" Then
                        ' NumbleNo1 and NumbleNo2 are both required and must pass IsNumeric; each
                        ' failure is logged separately.
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「ノンブル1」=データがありません。"
                        streamW.WriteLine(logMessage)
                    ElseIf IsNumeric(p.NumbleNo1) = False Then
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「ノンブル1」=半角数字以外のデータ「" & p.NumbleNo1 & "」が使用されています。"
                        streamW.WriteLine(logMessage)

                    End If
                    'ノンブル２はNULL不可
                    If p.NumbleNo2 = "" Then
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「ノンブル2」=データがありません。"
                        streamW.WriteLine(logMessage)
                    ElseIf IsNumeric(p.NumbleNo2) = False Then
                        CheckOK = False
                        logMessage = Count.ToString & "行目の「ノンブル2」=半角数字以外のデータ「" & p.NumbleNo2 & "」が使用されています。"
                        streamW.WriteLine(logMessage)
                    End If

                    '段番号はNULL可能
                    If p.DanNo <> "" Then
                        ' The dan number may be empty but must be numeric when present.
                        If IsNumeric(p.DanNo) = False Then
                            CheckOK = False
                            logMessage = Count.ToString & "行目の「段番号」=半角数字以外のデータ「" & p.DanNo & "」が使用されています。"
                            streamW.WriteLine(logMessage)
                        End If
                    End If
                End If
            Next row
            ' The result is False if any check on any row failed; the message only points to the
            ' log for the details.
            If CheckOK = False Then
                ErrMessage = "索引情報データの書式に問題がある可能性があります。"
            End If

            Return CheckOK
        Catch ex As Exception
            ErrMessage = ""
            Return False
        Finally
            ' Runs on every exit, including the Return inside the Try, so each block ends with the
            ' closing line and the file is closed.
            streamW.WriteLine(vbNewLine & "以上")
            streamW.Close()
        End Try
    End Function
End Module
