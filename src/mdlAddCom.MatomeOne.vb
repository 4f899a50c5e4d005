' Regroups parallel tab-separated lists held in DataTable rows, and prunes a past-data table by
' two flag columns. F_NumbleKako_MatomeOne unpacks each row's lists into a scratch table and
' passes it to F_SelectSortDataTable with a key list. It then writes the entries back into the
' same row, merging entries whose compared keys all match. F_DelNumbleUseDelete and
' F_DelRowSakuinDelete each walk one table: the first blanks three number columns on flagged rows,
' and the second removes flagged rows. All three return True on success and turn any exception
' into False, keeping whatever changes were made before it.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic

Partial Module mdlAddCom

    '-------------------------------------------------------------------------------
    '　機能：テーブルデータをノンブル単位にまとめる
    '　引数：(INP)MatomeDataTable    =DataTable
    '　　　：(INP)Num1Mode           =ノンブル1 優先との関係を考慮するか?
    '　　　：(INP)Num2Mode           =ノンブル2 優先との関係を考慮するか?
    '　　　：(INP)DanMode            =段 優先との関係を考慮するか?
    '　戻値：TRUE=正常終了, False=異常終了
    '-------------------------------------------------------------------------------
    Public Function F_NumbleKako_MatomeOne( _
                    ByRef MatomeDataTable As DataTable, _
                    ByVal Num1Mode As Boolean, ByVal Num2Mode As Boolean, ByVal DanMode As Boolean) As Boolean

        ' Scratch table reused for every input row; it is cleared before each row's lists are
        ' unpacked into it, so it only ever holds one row's entries.
        Dim SortDataTable As DataTable                  'データテーブル
        Dim DataRow As DataRow                          'データ行
        Dim CountMode As Integer
        Dim CommMode As Integer
        Dim id_File() As String
        Dim id_Auto() As String
        Dim DanNo() As String
        Dim NumbleNo1() As String
        Dim NumbleNo2() As String
        Dim MainFlg() As String
        Dim NumbleCount As Long
        Dim SUP_NumbleUse() As String
        Dim SUP_SakuinDelete() As String
        Dim SORTData As T_SORTList
        Dim SORTItem As T_SORTKeyItem
        Dim iRow As Long
        Dim Row As DataRow
        Dim MainFlag As String

        SortDataTable = New DataTable

        ' The three number columns are Int64, so the sort and the equality checks below compare
        ' numbers, not text. Text assigned to them is converted, and a non-numeric entry throws,
        ' which ends in the Catch with a False result.
        SortDataTable.Columns.Add("SUP_DanNo", GetType(System.Int64))
        SortDataTable.Columns.Add("SUP_NumbleNo1", GetType(System.Int64))
        SortDataTable.Columns.Add("SUP_NumbleNo2", GetType(System.Int64))
        SortDataTable.Columns.Add("SUP_NumbleUse", System.Type.GetType("System.String"))
        SortDataTable.Columns.Add("SUP_SakuinDelete", System.Type.GetType("System.String"))
        SortDataTable.Columns.Add("SUP_MainFlg", System.Type.GetType("System.String"))
        SortDataTable.Columns.Add("SUP_id_File", System.Type.GetType("System.String"))
        SortDataTable.Columns.Add("SUP_id_Auto", System.Type.GetType("System.String"))


        CountMode = 0
        ' CommMode is how many comparisons must succeed for two sorted entries to count as
        ' duplicates. CountMode is reset per entry and counts the comparisons that did succeed.
        CommMode = 0

        'ソート順を設定(1)
        SORTData = New T_SORTList
        SORTItem = New T_SORTKeyItem
        SORTData.SORTName = "ノンブルソート"
        SORTData.SORTKeyList = New List(Of T_SORTKeyItem)

        'KEY:1
        SORTItem = New T_SORTKeyItem
        SORTItem.TableList = New List(Of String)
        SORTItem.No = 1
        ' id_File is always the first sort key, whatever the flags, and is always compared below,
        ' so entries from different files are never merged.
        SORTItem.SortKey = "SUP_id_File" & " ASC"   'ファイル単位（デフォルト）
        SORTData.SORTKeyList.Add(SORTItem)

        'ノンブル1
        If (Num1Mode = True) Then
            CommMode = CommMode + 1

            'KEY:2
            SORTItem = New T_SORTKeyItem
            SORTItem.TableList = New List(Of String)
            SORTItem.No = 2
            SORTItem.SortKey = "SUP_NumbleNo1" & " ASC"
            SORTData.SORTKeyList.Add(SORTItem)
        End If

        'ノンブル2
        If (Num2Mode = True) Then
            CommMode = CommMode + 1

            'KEY:3
            SORTItem = New T_SORTKeyItem
            SORTItem.TableList = New List(Of String)
            SORTItem.No = 3
            SORTItem.SortKey = "SUP_NumbleNo2" & " ASC"
            SORTData.SORTKeyList.Add(SORTItem)
        End If

        '段
        If (DanMode = True) Then
            CommMode = CommMode + 1

            'KEY:4
            SORTItem = New T_SORTKeyItem
            SORTItem.TableList = New List(Of String)
            SORTItem.No = 4
            SORTItem.SortKey = "SUP_DanNo" & " ASC"
            SORTData.SORTKeyList.Add(SORTItem)
        End If

        'ファイルIDの分
        CommMode = CommMode + 1

        Try

            'テーブルデータを分解してデータテーブルに格納
            For Each Row In MatomeDataTable.Rows

                ' Rows with an empty Matome_NumbleNo1 are left exactly as they were.
                If (Row("Matome_NumbleNo1") <> "") Then

                    ' The eight columns are parallel lists split on tabs. The length of NumbleNo1
                    ' sets how many entries are built, and any shorter list is padded with 0 or ""
                    ' at missing positions.
                    NumbleNo1 = Split(Row("Matome_NumbleNo1"), vbTab)
                    NumbleNo2 = Split(Row("Matome_NumbleNo2"), vbTab)
                    DanNo = Split(Row("Matome_DanNo"), vbTab)
                    SUP_NumbleUse = Split(Row("Matome_NumbleUse"), vbTab)
                    SUP_SakuinDelete = Split(Row("Matome_SakuinDelete"), vbTab)
                    MainFlg = Split(Row("Matome_MainFlg"), vbTab)
                    id_File = Split(Row("Matome_id_File"), vbTab)
                    id_Auto = Split(Row("Matome_id_Auto"), vbTab)

                    SortDataTable.Rows.Clear()
                    For NumbleCount = 0 To UBound(NumbleNo1)
                        DataRow = SortDataTable.NewRow
                        ' An empty NumbleNo1 entry zeroes all three number keys, even when the
                        ' NumbleNo2 or DanNo lists have a value at that position.
                        If (NumbleNo1(NumbleCount) = "") Then
                            DataRow("SUP_NumbleNo1") = 0
                            DataRow("SUP_NumbleNo2") = 0
                            DataRow("SUP_DanNo") = 0
                        Else
                            DataRow("SUP_NumbleNo1") = NumbleNo1(NumbleCount)
                            If (UBound(NumbleNo2) >= NumbleCount) Then
                                DataRow("SUP_NumbleNo2") = NumbleNo2(NumbleCount)
                            Else
                                DataRow("SUP_NumbleNo2") = 0
                            End If
                            If (UBound(DanNo) >= NumbleCount) Then
                                DataRow("SUP_DanNo") = DanNo(NumbleCount)
                            Else
                                DataRow("SUP_DanNo") = 0
                            End If
                        End If

                        If (UBound(SUP_NumbleUse) >= NumbleCount) Then
                            DataRow("SUP_NumbleUse") = SUP_NumbleUse(NumbleCount)
                        Else
                            DataRow("SUP_NumbleUse") = ""
                        End If
                        If (UBound(SUP_SakuinDelete) >= NumbleCount) Then
                            DataRow("SUP_SakuinDelete") = SUP_SakuinDelete(NumbleCount)
                        Else
                            DataRow("SUP_SakuinDelete") = ""
                        End If
                        If (UBound(MainFlg) >= NumbleCount) Then
                            DataRow("SUP_MainFlg") = MainFlg(NumbleCount)
                        Else
                            DataRow("SUP_MainFlg") = ""
                        End If
                        If (UBound(id_File) >= NumbleCount) Then
                            DataRow("SUP_id_File") = id_File(NumbleCount)
                        Else
                            DataRow("SUP_id_File") = ""
                        End If

                        If (UBound(id_Auto) >= NumbleCount) Then
                            DataRow("SUP_id_Auto") = id_Auto(NumbleCount)
                        Else
                            DataRow("SUP_id_Auto") = ""
                        End If

                        SortDataTable.Rows.Add(DataRow)
                    Next

                    'データテーブルのソート
                    If (F_SelectSortDataTable(SORTData, SortDataTable) = False) Then
                        F_NumbleKako_MatomeOne = False
                        Exit Function
                    End If

                    iRow = -1

                    'データテーブルの段をカウント
                    For Each DataRow In SortDataTable.Rows
                        iRow = iRow + 1

                        CountMode = 0               'カウントモードの初期化
                        ' The first entry overwrites the row's columns, so their original tab
                        ' strings are discarded. The later appends rebuild them in sorted order.
                        If (iRow = 0) Then          '初回はデータ保存のみ
                            Row("Matome_NumbleNo1") = DataRow("SUP_NumbleNo1")
                            Row("Matome_NumbleNo2") = DataRow("SUP_NumbleNo2")
                            Row("Matome_DanNo") = DataRow("SUP_DanNo")
                            Row("Matome_NumbleUse") = DataRow("SUP_NumbleUse")
                            Row("Matome_SakuinDelete") = DataRow("SUP_SakuinDelete")
                            Row("Matome_MainFlg") = DataRow("SUP_MainFlg")
                            Row("Matome_id_File") = DataRow("SUP_id_File")
                            Row("Matome_id_Auto") = DataRow("SUP_id_Auto")

                            GoTo Jump_Sort
                        End If

                        'ノンブル1 優先との関係を考慮するか?
                        If (Num1Mode = True) Then
                            ' Each entry is compared only with the entry just before it in sorted
                            ' order. Duplicates are therefore found only when the sort has placed
                            ' equal keys side by side.
                            If (SortDataTable.Rows(iRow - 1)("SUP_NumbleNo1") = DataRow("SUP_NumbleNo1")) Then
                                CountMode = CountMode + 1
                            End If
                        End If

                        'ノンブル2 優先との関係を考慮するか?
                        If (Num2Mode = True) Then
                            If (SortDataTable.Rows(iRow - 1)("SUP_NumbleNo2") = DataRow("SUP_NumbleNo2")) Then
                                CountMode = CountMode + 1
                            End If
                        End If

                        '段 優先との関係を考慮するか?
                        If (DanMode = True) Then
                            If (SortDataTable.Rows(iRow - 1)("SUP_DanNo") = DataRow("SUP_DanNo")) Then
                                CountMode = CountMode + 1
                            End If
                        End If

                        'IDの一致を調べる
                        If (SortDataTable.Rows(iRow - 1)("SUP_id_File") = DataRow("SUP_id_File")) Then
                            CountMode = CountMode + 1
                        End If

                        ' Any failed comparison appends the entry to all eight lists. When every
                        ' enabled key matches, the entry is not added, and only its MainFlg can
                        ' change the last value already written.
                        If (CommMode <> CountMode) Then
                            Row("Matome_NumbleNo1") &= vbTab & DataRow("SUP_NumbleNo1")
                            Row("Matome_NumbleNo2") &= vbTab & DataRow("SUP_NumbleNo2")
                            Row("Matome_DanNo") &= vbTab & DataRow("SUP_DanNo")
                            Row("Matome_NumbleUse") &= vbTab & DataRow("SUP_NumbleUse")
                            Row("Matome_SakuinDelete") &= vbTab & DataRow("SUP_SakuinDelete")
                            Row("Matome_MainFlg") &= vbTab & DataRow("SUP_MainFlg")
                            Row("Matome_id_File") &= vbTab & DataRow("SUP_id_File")
                            Row("Matome_id_Auto") &= vbTab & DataRow("SUP_id_Auto")
                        Else
                            MainFlag = "False"
                            ' The merged flag is "True" when either the previous entry or this one
                            ' has a MainFlg of "true", ignoring case.
                            If (LCase(SortDataTable.Rows(iRow - 1)("SUP_MainFlg")) = LCase("True") Or LCase(DataRow("SUP_MainFlg")) = LCase("True")) Then
                                MainFlag = "True"
                            End If
                            ' The last list value is rewritten only if it ends in "false". The
                            ' last five characters are cut and "True" is appended, so
                            ' "False<Tab>False" becomes "False<Tab>True". A last value that is
                            ' already true is left alone.
                            If (LCase(Right(Row("Matome_MainFlg"), 5)) = LCase("False") And LCase(MainFlag) = LCase("True")) Then
                                Row("Matome_MainFlg") = Mid(Row("Matome_MainFlg"), 1, Len(Row("Matome_MainFlg")) - 5)
                                Row("Matome_MainFlg") &= MainFlag
                            End If
                        End If
' The first entry jumps here so it skips the comparisons.
Jump_Sort:      'Sort対象外
                    Next

                End If
Jump_Kehi:      'テーブルにデータ無し
            Next

            F_NumbleKako_MatomeOne = True

        Catch ex As Exception
            F_NumbleKako_MatomeOne = False
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：過去データのテーブルのでノンブル不使用によりデータを削除
    '　引数：KakoDataTable    =DataTable
    '　戻値：TRUE=正常終了, False=異常終了
    '-------------------------------------------------------------------------------
    Public Function F_DelNumbleUseDelete(ByRef KakoDataTable As DataTable) As Boolean


        Dim iRow As Long

        Try

            ' Rows are kept. Only the three number columns are blanked on rows whose ノンブル不使用 value
            ' equals the lowercase text "true".
            For iRow = 0 To KakoDataTable.Rows.Count - 1
                'ノンブル不使用なし
                If (KakoDataTable.Rows(iRow)("ノンブル不使用") = LCase("True")) Then
                    KakoDataTable.Rows(iRow)("SUP_NumbleNo1") = ""
                    KakoDataTable.Rows(iRow)("SUP_NumbleNo2") = ""
                    KakoDataTable.Rows(iRow)("SUP_DanNo") = ""
                End If
            Next iRow

            F_DelNumbleUseDelete = True

        Catch ex As Exception
            F_DelNumbleUseDelete = False
        End Try

    End Function

    '-------------------------------------------------------------------------------
    '　機能：過去データのテーブルの索引削除を削除
    '　引数：KakoDataTable    =DataTable
    '　戻値：TRUE=正常終了, False=異常終了
    '-------------------------------------------------------------------------------
    Public Function F_DelRowSakuinDelete(ByRef KakoDataTable As DataTable) As Boolean


        Dim iRow As Long

        Try
            iRow = -1

            ' Walks from the last row down, so RemoveAt shifts only rows already visited and no
            ' row is skipped.
            For iRow = KakoDataTable.Rows.Count - 1 To 0 Step -1
                ' Removes rows whose 索引削除 value equals the lowercase text "true". Other rows keep
                ' their order.
                If (KakoDataTable.Rows(iRow)("索引削除") = LCase("True")) Then
                    KakoDataTable.Rows.RemoveAt(iRow)
                End If
            Next iRow

            F_DelRowSakuinDelete = True

        Catch ex As Exception
            F_DelRowSakuinDelete = False
        End Try

    End Function
End Module
