' Rewrites the tab-separated list columns of each DataTable row so that positions whose
' Matome_NumbleUse entry is True lose their numbers and extra data, and all eight lists line up
' with the item count of Matome_NumbleNo1. Each row is split on tabs into a temporary DataTable
' with one scratch row per position, and those scratch rows are then joined back with tabs into
' the same row. F_NumbleKako_NumbleUse writes into the row as it joins. F_NumbleKako_NumbleUse2
' first turns DBNull fields into empty text, gathers the joined text in a T_IndexParaSUP value,
' writes the row once, and fills empty flag positions with "False". Both act only for flag 1 or 2,
' and both return False when an exception stops them, leaving earlier rows already rewritten.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Partial Module mdlAddCom

    ''' <summary>
    ''' Works in place on the rows of OrgDataTable and needs all eight Matome_ columns. A missing
    ''' column, or a DBNull in one of them, makes the String conversion below throw inside the Try,
    ''' so the result is False. True is returned both when every row was rewritten and when nothing
    ''' was done because of the flag.
    ''' </summary>
    Public Function F_NumbleKako_NumbleUse(ByRef OrgDataTable As DataTable, ByVal NumbleUseFlg As Integer) As Boolean
        'データセット内の番号の先頭が同じならばトップでデータセットする
        'Matome_NumbleNo1、Matome_NumbleNo2、Matome_DanNo
        'の各テーブルの内容を順に送る

        'データグリッドビュー表示用
        'Matome_NumbleNo1
        Dim Drw As DataRow
        Dim SUP_cnt As Long
        Dim SUP_max As Long
        Dim SUP_Flg As Boolean
        Dim cnt As Integer
        Dim dtb As System.Data.DataTable
        Dim DrwSUP As System.Data.DataRow

        Dim SUP_Matome_NumbleNo1() As String
        Dim SUP_Matome_NumbleNo2() As String
        Dim SUP_Matome_DanNo() As String
        Dim SUP_Matome_NumbleUse() As String
        Dim SUP_Matome_SakuinDelete() As String
        Dim SUP_Matome_MainFlg() As String
        Dim SUP_Matome_id_File() As String
        Dim SUP_Matome_id_Auto() As String

        ' Any flag other than 1 or 2 is not an error: the table is left unchanged and True is
        ' returned.
        If NumbleUseFlg <> 1 And NumbleUseFlg <> 2 Then
            Return True
        End If

        ' Scratch table with one row per tab-separated position of the row being processed. It is
        ' cleared and refilled for each row of OrgDataTable, so nothing carries over between rows.
        dtb = New System.Data.DataTable
        dtb.Columns.Add("SUP_DanNo", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleNo1", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleNo2", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleUse", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_SakuinDelete", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_MainFlg", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_id_File", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_id_Auto", Type.GetType("System.String"))

        SUP_cnt = 0
        cnt = 0
        cnt = cnt + 1
        Try
            For Each Drw In OrgDataTable.Rows
                If (NumbleUseFlg = 2) Then
                    ' With flag 2, a row whose NumbleUse text contains True is lowercased and each
                    ' false is turned into True, written straight back into the row. Every former
                    ' False entry then compares equal to True below. Example: "True" tab "False"
                    ' becomes "true" tab "True", and both positions are cleared.
                    If (InStr(Drw("Matome_NumbleUse"), "True") > 0) Then
                        Drw("Matome_NumbleUse") = Replace(LCase(Drw("Matome_NumbleUse")), LCase("False"), "True")
                    End If
                End If
                ' Split of an empty string gives one empty item, so a row with empty NumbleNo1
                ' still yields one position, and it is a blank one.
                SUP_Matome_NumbleNo1 = Split(Drw("Matome_NumbleNo1"), vbTab)
                SUP_Matome_NumbleNo2 = Split(Drw("Matome_NumbleNo2"), vbTab)
                SUP_Matome_DanNo = Split(Drw("Matome_DanNo"), vbTab)
                SUP_Matome_NumbleUse = Split(Drw("Matome_NumbleUse"), vbTab)
                SUP_Matome_SakuinDelete = Split(Drw("Matome_SakuinDelete"), vbTab)
                SUP_Matome_MainFlg = Split(Drw("Matome_MainFlg"), vbTab)
                SUP_Matome_id_File = Split(Drw("Matome_id_File"), vbTab)
                SUP_Matome_id_Auto = Split(Drw("Matome_id_Auto"), vbTab)

                dtb.Rows.Clear()
                ' Only NumbleNo1 sets the number of positions. Longer lists lose their extra items
                ' and shorter ones are padded with empty items, because only this many positions
                ' are joined back.
                For SUP_cnt = 0 To UBound(SUP_Matome_NumbleNo1)
                    DrwSUP = dtb.NewRow

                    ' A position keeps its numbers only when it has a NumbleNo1 value and its
                    ' NumbleUse entry is not True in any letter case. NumbleUse is indexed here
                    ' without a length check, so it needs at least as many items as NumbleNo1, or
                    ' the exception ends the call with False.
                    If (SUP_Matome_NumbleNo1(SUP_cnt) = "" Or LCase(SUP_Matome_NumbleUse(SUP_cnt)) = LCase("True")) Then
                        '普通タグが出現した位置は空白にする
                        DrwSUP("SUP_NumbleNo1") = ""
                        DrwSUP("SUP_NumbleNo2") = ""
                        DrwSUP("SUP_DanNo") = ""
                    Else
                        '普通タグが出現した場合
                        DrwSUP("SUP_NumbleNo1") = SUP_Matome_NumbleNo1(SUP_cnt)
                        ' NumbleNo2 and DanNo may be shorter than NumbleNo1; a missing item
                        ' becomes empty text instead of an index error.
                        If (UBound(SUP_Matome_NumbleNo2) >= SUP_cnt) Then
                            DrwSUP("SUP_NumbleNo2") = SUP_Matome_NumbleNo2(SUP_cnt)
                        Else
                            DrwSUP("SUP_NumbleNo2") = ""
                        End If
                        If (UBound(SUP_Matome_DanNo) >= SUP_cnt) Then
                            DrwSUP("SUP_DanNo") = SUP_Matome_DanNo(SUP_cnt)
                        Else
                            DrwSUP("SUP_DanNo") = ""
                        End If

                    End If
                    ' The other five columns default to empty and are filled only for positions
                    ' whose NumbleUse entry is False. A True position loses every value, while a
                    ' position whose NumbleUse is empty or other text keeps its numbers but loses
                    ' its flags and ids.
                    DrwSUP("SUP_NumbleUse") = ""
                    DrwSUP("SUP_SakuinDelete") = ""
                    DrwSUP("SUP_MainFlg") = ""
                    DrwSUP("SUP_id_File") = ""
                    DrwSUP("SUP_id_Auto") = ""

                    If (LCase(SUP_Matome_NumbleUse(SUP_cnt)) = LCase("False")) Then

                        If (UBound(SUP_Matome_NumbleUse) >= SUP_cnt) Then
                            DrwSUP("SUP_NumbleUse") = SUP_Matome_NumbleUse(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_SakuinDelete) >= SUP_cnt) Then
                            DrwSUP("SUP_SakuinDelete") = SUP_Matome_SakuinDelete(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_MainFlg) >= SUP_cnt) Then
                            DrwSUP("SUP_MainFlg") = SUP_Matome_MainFlg(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_id_File) >= SUP_cnt) Then
                            DrwSUP("SUP_id_File") = SUP_Matome_id_File(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_id_Auto) >= SUP_cnt) Then
                            DrwSUP("SUP_id_Auto") = SUP_Matome_id_Auto(SUP_cnt)
                        End If

                    End If

                    dtb.Rows.Add(DrwSUP)
                Next

                ' Worked example of the join: NumbleNo1 "1" tab "2", NumbleUse "False" tab "True"
                ' and id_File "7" tab "9" give NumbleNo1 "1" tab "", NumbleUse "False" tab "" and
                ' id_File "7" tab "", because position 2 is True.
                SUP_cnt = -1
                For Each DrwSUP In dtb.Rows
                    SUP_cnt = SUP_cnt + 1
                    If (SUP_cnt = 0) Then
                        ' The first scratch row can overwrite the column text, because the
                        ' original values are already held in the split arrays.
                        Drw("Matome_NumbleNo1") = DrwSUP("SUP_NumbleNo1")
                        Drw("Matome_NumbleNo2") = DrwSUP("SUP_NumbleNo2")
                        Drw("Matome_DanNo") = DrwSUP("SUP_DanNo")
                        Drw("Matome_NumbleUse") = DrwSUP("SUP_NumbleUse")
                        Drw("Matome_SakuinDelete") = DrwSUP("SUP_SakuinDelete")
                        Drw("Matome_MainFlg") = DrwSUP("SUP_MainFlg")
                        Drw("Matome_id_File") = DrwSUP("SUP_id_File")
                        Drw("Matome_id_Auto") = DrwSUP("SUP_id_Auto")
                    Else
                        ' A tab is written before every item after the first, so the lists stay
                        ' lined up by position. Example: item 1 blanked (id ""), item 2 id "9" gives
                        ' id_File "" tab "9" and NumbleNo1 "" tab item 2's number. With ids "7", blank,
                        ' "9" the result is "7" tab "" tab "9".
                        If (SUP_cnt > 0) Then
                            Drw("Matome_NumbleNo1") &= vbTab
                            Drw("Matome_NumbleNo2") &= vbTab
                            Drw("Matome_DanNo") &= vbTab
                            Drw("Matome_NumbleUse") &= vbTab
                            Drw("Matome_SakuinDelete") &= vbTab
                            Drw("Matome_MainFlg") &= vbTab
                            Drw("Matome_id_File") &= vbTab
                            Drw("Matome_id_Auto") &= vbTab
                        End If
                        Drw("Matome_NumbleNo1") &= DrwSUP("SUP_NumbleNo1")
                        Drw("Matome_NumbleNo2") &= DrwSUP("SUP_NumbleNo2")
                        Drw("Matome_DanNo") &= DrwSUP("SUP_DanNo")
                        Drw("Matome_NumbleUse") &= DrwSUP("SUP_NumbleUse")
                        Drw("Matome_SakuinDelete") &= DrwSUP("SUP_SakuinDelete")
                        Drw("Matome_MainFlg") &= DrwSUP("SUP_MainFlg")
                        Drw("Matome_id_File") &= DrwSUP("SUP_id_File")
                        Drw("Matome_id_Auto") &= DrwSUP("SUP_id_Auto")
                    End If
                Next
            Next
            Return True
        Catch ex As Exception
            ' An exception stops at the current row. Earlier rows keep their new text, and with
            ' flag 2 the current row may already have its NumbleUse text changed.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does the same rewrite as F_NumbleKako_NumbleUse, with these differences: DBNull fields are
    ''' first replaced by empty text, the flag 2 test for True ignores letter case, and empty
    ''' NumbleUse, SakuinDelete and MainFlg positions come out as "False". The row itself is written
    ''' only after all of its positions have been joined.
    ''' </summary>
    Public Function F_NumbleKako_NumbleUse2(ByRef OrgDataTable As DataTable, ByVal NumbleUseFlg As Integer) As Boolean
        'F_NumbleKako_NumbleUseと同じ機能を持ちますが、
        'F_NumbleKako_NumbleUseでは最上行は常に必要という仮定
        'に基づき作られている、しかし、kakouderhaゴミが存在
        'しうるので、より、徹底した仕様が必要、よって、F_NumbleKako_NumbleUse2は
        'それに基づき再作成した関数である。
        '
        'データセット内の番号の先頭が同じならばトップでデータセットする
        'Matome_NumbleNo1、Matome_NumbleNo2、Matome_DanNo
        'の各テーブルの内容を順に送る

        'データグリッドビュー表示用
        'Matome_NumbleNo1
        Dim Drw As DataRow
        Dim SUP_cnt As Long
        Dim SUP_max As Long
        Dim SUP_Flg As Boolean
        Dim cnt As Integer
        Dim dtb As System.Data.DataTable
        Dim DrwSUP As System.Data.DataRow

        ' DrwSUP_Org carries the eight texts of the current row through every step and receives
        ' the joined result. DrwSUP_sub holds the values of one position after defaults are
        ' applied.
        Dim DrwSUP_sub As mdlSORT.T_IndexParaSUP
        Dim DrwSUP_Org As mdlSORT.T_IndexParaSUP

        '=====================================================================================
        'デバッグ用追加
        'リークチェック区間
        '-------------------------------------------------------------------------------------
        Dim SUP_Matome_NumbleNo1() As String
        Dim SUP_Matome_NumbleNo2() As String
        Dim SUP_Matome_DanNo() As String
        Dim SUP_Matome_NumbleUse() As String
        Dim SUP_Matome_SakuinDelete() As String
        Dim SUP_Matome_MainFlg() As String
        Dim SUP_Matome_id_File() As String
        Dim SUP_Matome_id_Auto() As String
        '-------------------------------------------------------------------------------------

        If NumbleUseFlg <> 1 And NumbleUseFlg <> 2 Then
            ' Other flag values leave the table unchanged and still return True.
            Return True
        End If

        dtb = New System.Data.DataTable
        dtb.Columns.Add("SUP_DanNo", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleNo1", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleNo2", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_NumbleUse", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_SakuinDelete", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_MainFlg", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_id_File", Type.GetType("System.String"))
        dtb.Columns.Add("SUP_id_Auto", Type.GetType("System.String"))

        SUP_cnt = 0
        cnt = 0
        cnt = cnt + 1
        Try
            For Each Drw In OrgDataTable.Rows
                ' For each DBNull field, empty text is written back into the row itself, so a row
                ' that fails later keeps these replacements. This lets the String conversions
                ' below succeed where the first function would return False.
                If (IsDBNull(Drw("Matome_NumbleNo1"))) Then
                    Drw("Matome_NumbleNo1") = ""
                End If
                If (IsDBNull(Drw("Matome_NumbleNo2"))) Then
                    Drw("Matome_NumbleNo2") = ""
                End If
                If (IsDBNull(Drw("Matome_DanNo"))) Then
                    Drw("Matome_DanNo") = ""
                End If
                If (IsDBNull(Drw("Matome_NumbleUse"))) Then
                    Drw("Matome_NumbleUse") = ""
                End If
                If (IsDBNull(Drw("Matome_SakuinDelete"))) Then
                    Drw("Matome_SakuinDelete") = ""
                End If
                If (IsDBNull(Drw("Matome_MainFlg"))) Then
                    Drw("Matome_MainFlg") = ""
                End If
                If (IsDBNull(Drw("Matome_id_File"))) Then
                    Drw("Matome_id_File") = ""
                End If
                If (IsDBNull(Drw("Matome_id_Auto"))) Then
                    Drw("Matome_id_Auto") = ""
                End If

                ' All later steps use this copy, so the row's own columns stay as they are until
                ' the final write.
                DrwSUP_Org.Matome_NumbleNo1 = Drw("Matome_NumbleNo1")
                DrwSUP_Org.Matome_NumbleNo2 = Drw("Matome_NumbleNo2")
                DrwSUP_Org.Matome_DanNo = Drw("Matome_DanNo")
                DrwSUP_Org.Matome_NumbleUse = Drw("Matome_NumbleUse")
                DrwSUP_Org.Matome_SakuinDelete = Drw("Matome_SakuinDelete")
                DrwSUP_Org.Matome_MainFlg = Drw("Matome_MainFlg")
                DrwSUP_Org.Matome_id_File = Drw("Matome_id_File")
                DrwSUP_Org.Matome_id_Auto = Drw("Matome_id_Auto")

                If (NumbleUseFlg = 2) Then
                    ' With flag 2, a row whose NumbleUse contains True in any case has every false
                    ' entry turned into True, in the copy only. Example: "True" tab "False"
                    ' becomes "true" tab "True"; both positions are cleared and, through the
                    ' defaults below, NumbleUse comes out as "False" tab "False" with empty
                    ' numbers.
                    If (InStr(LCase(DrwSUP_Org.Matome_NumbleUse), LCase("True")) > 0) Then
                        DrwSUP_Org.Matome_NumbleUse = Replace(LCase(DrwSUP_Org.Matome_NumbleUse), LCase("False"), "True")
                    End If
                End If
                ' As in the first function, NumbleNo1 sets the position count, and the other lists
                ' are padded or cut to match it.
                SUP_Matome_NumbleNo1 = Split(DrwSUP_Org.Matome_NumbleNo1, vbTab)
                SUP_Matome_NumbleNo2 = Split(DrwSUP_Org.Matome_NumbleNo2, vbTab)
                SUP_Matome_DanNo = Split(DrwSUP_Org.Matome_DanNo, vbTab)
                SUP_Matome_NumbleUse = Split(DrwSUP_Org.Matome_NumbleUse, vbTab)
                SUP_Matome_SakuinDelete = Split(DrwSUP_Org.Matome_SakuinDelete, vbTab)
                SUP_Matome_MainFlg = Split(DrwSUP_Org.Matome_MainFlg, vbTab)
                SUP_Matome_id_File = Split(DrwSUP_Org.Matome_id_File, vbTab)
                SUP_Matome_id_Auto = Split(DrwSUP_Org.Matome_id_Auto, vbTab)
                'datagridviewへの表示列数が基準になっている配列ここまで

                dtb.Rows.Clear()
                ' Each position is built by the same rules as before, so NumbleUse again needs at
                ' least as many items as NumbleNo1.
                For SUP_cnt = 0 To UBound(SUP_Matome_NumbleNo1)
                    DrwSUP = dtb.NewRow

                    If (SUP_Matome_NumbleNo1(SUP_cnt) = "" Or LCase(SUP_Matome_NumbleUse(SUP_cnt)) = LCase("True")) Then
                        '普通タグが出現した位置は空白にする
                        DrwSUP("SUP_NumbleNo1") = ""
                        DrwSUP("SUP_NumbleNo2") = ""
                        DrwSUP("SUP_DanNo") = ""
                    Else
                        '普通タグが出現した場合
                        DrwSUP("SUP_NumbleNo1") = SUP_Matome_NumbleNo1(SUP_cnt)
                        If (UBound(SUP_Matome_NumbleNo2) >= SUP_cnt) Then
                            DrwSUP("SUP_NumbleNo2") = SUP_Matome_NumbleNo2(SUP_cnt)
                        Else
                            DrwSUP("SUP_NumbleNo2") = ""
                        End If
                        If (UBound(SUP_Matome_DanNo) >= SUP_cnt) Then
                            DrwSUP("SUP_DanNo") = SUP_Matome_DanNo(SUP_cnt)
                        Else
                            DrwSUP("SUP_DanNo") = ""
                        End If

                    End If
                    DrwSUP("SUP_NumbleUse") = ""
                    DrwSUP("SUP_SakuinDelete") = ""
                    DrwSUP("SUP_MainFlg") = ""
                    DrwSUP("SUP_id_File") = ""
                    DrwSUP("SUP_id_Auto") = ""

                    If (LCase(SUP_Matome_NumbleUse(SUP_cnt)) = LCase("False")) Then

                        If (UBound(SUP_Matome_NumbleUse) >= SUP_cnt) Then
                            DrwSUP("SUP_NumbleUse") = SUP_Matome_NumbleUse(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_SakuinDelete) >= SUP_cnt) Then
                            DrwSUP("SUP_SakuinDelete") = SUP_Matome_SakuinDelete(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_MainFlg) >= SUP_cnt) Then
                            DrwSUP("SUP_MainFlg") = SUP_Matome_MainFlg(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_id_File) >= SUP_cnt) Then
                            DrwSUP("SUP_id_File") = SUP_Matome_id_File(SUP_cnt)
                        End If
                        If (UBound(SUP_Matome_id_Auto) >= SUP_cnt) Then
                            DrwSUP("SUP_id_Auto") = SUP_Matome_id_Auto(SUP_cnt)
                        End If

                    End If

                    dtb.Rows.Add(DrwSUP)
                Next

                ' Join step: each scratch row becomes DrwSUP_sub with defaults applied and is then
                ' appended to the texts in DrwSUP_Org.
                SUP_cnt = -1
                For Each DrwSUP In dtb.Rows
                    SUP_cnt = SUP_cnt + 1
                    If (IsDBNull(DrwSUP("SUP_NumbleNo1"))) Then
                        DrwSUP("SUP_NumbleNo1") = ""
                    End If
                    If (IsDBNull(DrwSUP("SUP_NumbleNo2"))) Then
                        DrwSUP("SUP_NumbleNo2") = ""
                    End If
                    If (IsDBNull(DrwSUP("SUP_DanNo"))) Then
                        DrwSUP("SUP_DanNo") = ""
                    End If
                    If (IsDBNull(DrwSUP("SUP_NumbleUse"))) Then
                        DrwSUP("SUP_NumbleUse") = False
                    End If
                    If (IsDBNull(DrwSUP("SUP_SakuinDelete"))) Then
                        DrwSUP("SUP_SakuinDelete") = False
                    End If
                    If (IsDBNull(DrwSUP("SUP_MainFlg"))) Then
                        DrwSUP("SUP_MainFlg") = False
                    End If

                    DrwSUP_sub.SUP_NumbleNo1 = DrwSUP("SUP_NumbleNo1")
                    DrwSUP_sub.SUP_NumbleNo2 = DrwSUP("SUP_NumbleNo2")
                    DrwSUP_sub.SUP_DanNo = DrwSUP("SUP_DanNo")
                    ' Flag columns default to "False" and ids default to empty, and each takes the
                    ' scratch value only when that value is not empty. Example: NumbleNo1 "1" tab
                    ' "2", NumbleUse "False" tab "True" and SakuinDelete "True" tab "True" give
                    ' SakuinDelete "True" tab "False", because the cleared second position falls
                    ' back to the default.
                    DrwSUP_sub.SUP_NumbleUse = "False"
                    DrwSUP_sub.SUP_SakuinDelete = "False"
                    DrwSUP_sub.SUP_MainFlg = "False"
                    DrwSUP_sub.SUP_id_file = ""
                    DrwSUP_sub.SUP_id_auto = ""

                    If (DrwSUP("SUP_NumbleUse") <> "") Then
                        DrwSUP_sub.SUP_NumbleUse = DrwSUP("SUP_NumbleUse")
                    End If
                    If (DrwSUP("SUP_SakuinDelete") <> "") Then
                        DrwSUP_sub.SUP_SakuinDelete = DrwSUP("SUP_SakuinDelete")
                    End If
                    If (DrwSUP("SUP_MainFlg") <> "") Then
                        DrwSUP_sub.SUP_MainFlg = DrwSUP("SUP_MainFlg")
                    End If
                    If (DrwSUP("SUP_id_File") <> "") Then
                        DrwSUP_sub.SUP_id_file = DrwSUP("SUP_id_File")
                    End If
                    If (DrwSUP("SUP_id_Auto") <> "") Then
                        DrwSUP_sub.SUP_id_auto = DrwSUP("SUP_id_Auto")
                    End If


                    ' The first position may replace the texts copied from the row, since those
                    ' texts were already split.
                    If (SUP_cnt = 0) Then
                        DrwSUP_Org.Matome_NumbleNo1 = DrwSUP_sub.SUP_NumbleNo1
                        DrwSUP_Org.Matome_NumbleNo2 = DrwSUP_sub.SUP_NumbleNo2
                        DrwSUP_Org.Matome_DanNo = DrwSUP_sub.SUP_DanNo
                        DrwSUP_Org.Matome_NumbleUse = DrwSUP_sub.SUP_NumbleUse
                        DrwSUP_Org.Matome_SakuinDelete = DrwSUP_sub.SUP_SakuinDelete
                        DrwSUP_Org.Matome_MainFlg = DrwSUP_sub.SUP_MainFlg
                        DrwSUP_Org.Matome_id_File = DrwSUP_sub.SUP_id_file
                        DrwSUP_Org.Matome_id_Auto = DrwSUP_sub.SUP_id_auto
                    Else
                        ' Same separator rule as the first function: a tab is written before every
                        ' item after the first.
                        If (SUP_cnt > 0) Then
                            DrwSUP_Org.Matome_NumbleNo1 = DrwSUP_Org.Matome_NumbleNo1 + vbTab
                            DrwSUP_Org.Matome_NumbleNo2 = DrwSUP_Org.Matome_NumbleNo2 + vbTab
                            DrwSUP_Org.Matome_DanNo = DrwSUP_Org.Matome_DanNo + vbTab
                            DrwSUP_Org.Matome_NumbleUse = DrwSUP_Org.Matome_NumbleUse + vbTab
                            DrwSUP_Org.Matome_SakuinDelete = DrwSUP_Org.Matome_SakuinDelete + vbTab
                            DrwSUP_Org.Matome_MainFlg = DrwSUP_Org.Matome_MainFlg + vbTab
                            DrwSUP_Org.Matome_id_File = DrwSUP_Org.Matome_id_File + vbTab
                            DrwSUP_Org.Matome_id_Auto = DrwSUP_Org.Matome_id_Auto + vbTab
                        End If
                        DrwSUP_Org.Matome_NumbleNo1 = DrwSUP_Org.Matome_NumbleNo1 + DrwSUP_sub.SUP_NumbleNo1
                        DrwSUP_Org.Matome_NumbleNo2 = DrwSUP_Org.Matome_NumbleNo2 + DrwSUP_sub.SUP_NumbleNo2
                        DrwSUP_Org.Matome_DanNo = DrwSUP_Org.Matome_DanNo + DrwSUP_sub.SUP_DanNo
                        DrwSUP_Org.Matome_NumbleUse = DrwSUP_Org.Matome_NumbleUse + DrwSUP_sub.SUP_NumbleUse
                        DrwSUP_Org.Matome_SakuinDelete = DrwSUP_Org.Matome_SakuinDelete + DrwSUP_sub.SUP_SakuinDelete
                        DrwSUP_Org.Matome_MainFlg = DrwSUP_Org.Matome_MainFlg + DrwSUP_sub.SUP_MainFlg
                        DrwSUP_Org.Matome_id_File = DrwSUP_Org.Matome_id_File + DrwSUP_sub.SUP_id_file
                        DrwSUP_Org.Matome_id_Auto = DrwSUP_Org.Matome_id_Auto + DrwSUP_sub.SUP_id_auto
                    End If
                Next
                ' The row is written only here. An exception earlier in this row leaves its
                ' columns unchanged, apart from the DBNull replacement.
                Drw("Matome_NumbleNo1") = DrwSUP_Org.Matome_NumbleNo1
                Drw("Matome_NumbleNo2") = DrwSUP_Org.Matome_NumbleNo2
                Drw("Matome_DanNo") = DrwSUP_Org.Matome_DanNo
                Drw("Matome_NumbleUse") = DrwSUP_Org.Matome_NumbleUse
                Drw("Matome_SakuinDelete") = DrwSUP_Org.Matome_SakuinDelete
                Drw("Matome_MainFlg") = DrwSUP_Org.Matome_MainFlg
                Drw("Matome_id_File") = DrwSUP_Org.Matome_id_File
                Drw("Matome_id_Auto") = DrwSUP_Org.Matome_id_Auto
            Next
            Return True
        Catch ex As Exception
            ' As in the first function, a failure stops at the current row, and earlier rows keep
            ' their rewritten text.
            Return False
        End Try
    End Function

End Module
