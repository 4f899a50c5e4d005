' Rewrites tab-separated lists of past-log entries, either collapsing runs of consecutive entries
' into "first／last" ranges or dropping entries flagged for deletion. F_NumbleKako_Renban walks a
' DataTable, copies each row's Matome columns into renban columns, and passes two sets of them to
' F_NumbleKako_RenbanOneLine, which collapses runs in four parallel lists. F_NumbleUseDelete works
' on its own on six parallel lists. Position i of each tab-separated string describes the same
' entry, and failures are reported by a False result.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb

Module mdlAddCom
    '=== 過去ログデータの通し番号（連番対応）
    Public Function F_NumbleKako_Renban(ByRef KakoDataTable As DataTable, ByVal NumbleUse As Boolean, ByVal NumbleAllUse As Boolean, ByVal DanMode As Boolean) As Boolean

        ' Rewrites the renban columns of every row in place; the two flags NumbleUse and
        ' NumbleAllUse do not affect the result.
        Dim dr As DataRow

        Try

            '=== 過去ログテーブルのレコード分、処理を繰り返す
            For Each dr In KakoDataTable.Rows

                '=== renban列にMatome列の情報をコピー
                dr("renban_NumbleNo1") = dr("Matome_NumbleNo1")
                dr("renban_NumbleNo2") = dr("Matome_NumbleNo2")
                dr("renban_DanNo") = dr("Matome_DanNo")
                dr("renban_MainFlg") = dr("Matome_MainFlg")
                dr("renban_id_File") = dr("Matome_id_File")

                ' The calls below take their arguments ByRef and can rewrite the columns they
                ' receive, so the first call may replace renban_DanNo, renban_MainFlg and
                ' renban_id_File; copying them first gives the second call, for NumbleNo2, its own
                ' untouched copies.
                dr("renban_DanNo2") = dr("renban_DanNo")
                dr("renban_MainFlg2") = dr("renban_MainFlg")
                dr("renban_id_File2") = dr("renban_id_File")

                '=== １行ずつ処理
                If F_NumbleKako_RenbanOneLine(dr("renban_NumbleNo1"), _
                                              dr("renban_danNo"), _
                                              dr("renban_MainFlg"), _
                                              dr("renban_id_File"), _
                                              DanMode) = False Then
                    ' Rows handled before the failing one keep their rewritten columns; nothing is
                    ' rolled back.
                    Return False
                End If

                If F_NumbleKako_RenbanOneLine(dr("renban_NumbleNo2"), _
                                              dr("renban_DanNo2"), _
                                              dr("renban_MainFlg2"), _
                                              dr("renban_id_File2"), _
                                              DanMode) = False Then
                    Return False
                End If

            Next

            Return True

        Catch ex As System.Exception

            Return False

        End Try

    End Function

    '=== ナンバー対応（ナンバー削除）
    Public Function F_NumbleUseDelete(ByVal NumbleAllUse As Boolean, _
                                    ByRef NumbleNo1 As String, _
                                    ByRef NumbleNo2 As String, _
                                    ByRef DanNo As String, _
                                    ByRef NumbleUse As String, _
                                    ByRef MainFlg As String, _
                                    ByRef id_File As String) As Boolean

        ' Removes entries from the parallel lists: every entry when NumbleAllUse is True,
        ' otherwise only positions whose NumbleUse value is "true" in any case. NumbleUse itself
        ' is returned unchanged.
        Dim intI As Integer
        Dim NumbleNo1Y() As String
        Dim NumbleNo2Y() As String
        Dim DanNoY() As String
        Dim NumbleUseY() As String
        Dim MainFlgY() As String
        Dim id_FileY() As String

        '=== 配列に入れる

        NumbleNo1Y = Split(NumbleNo1, vbTab)
        NumbleNo2Y = Split(NumbleNo2, vbTab)
        DanNoY = Split(DanNo, vbTab)
        NumbleUseY = Split(NumbleUse, vbTab)
        MainFlgY = Split(MainFlg, vbTab)
        id_FileY = Split(id_File, vbTab)

        '=== 配列数チェック
        If (UBound(NumbleNo1Y) = UBound(NumbleNo2Y)) = False Or (UBound(NumbleNo1Y) = UBound(DanNoY)) = False _
            Or (UBound(NumbleNo1Y) = UBound(NumbleUseY)) = False Or (UBound(NumbleNo1Y) = UBound(MainFlgY)) = False _
            Or (UBound(NumbleNo1Y) = UBound(id_FileY)) = False Then
            ' The lists must all have the same number of entries, or nothing is changed and the
            ' result is False.
            Return False

        Else
            ' This is a substring test on the whole string, so when no position says "true" the
            ' lists come back untouched even if NumbleAllUse is True.
            If InStr(LCase(NumbleUse), LCase("True")) = 0 Then
                Return True
            End If
        End If

        Try

            '=== ナンバー削除
            For intI = 0 To UBound(NumbleNo1Y)

                If NumbleAllUse = True Then
                    NumbleNo1Y(intI) = ""
                    NumbleNo2Y(intI) = ""
                    DanNoY(intI) = ""
                    MainFlgY(intI) = ""
                    id_FileY(intI) = ""
                Else
                    If LCase(NumbleUseY(intI)) = LCase("True") Then
                        NumbleNo1Y(intI) = ""
                        NumbleNo2Y(intI) = ""
                        DanNoY(intI) = ""
                        MainFlgY(intI) = ""
                        id_FileY(intI) = ""
                    End If
                End If
            Next

            ' The outputs are rebuilt from the arrays, so any position left blank is dropped.
            NumbleNo1 = ""
            NumbleNo2 = ""
            DanNo = ""
            MainFlg = ""
            id_File = ""

            '=== つなげる
            For intI = 0 To UBound(NumbleNo1Y)
                ' Whether a position survives depends only on NumbleNo1. For example, NumbleNo1
                ' "5\t6\t7" with NumbleUse "False\tTrue\tFalse" gives "5\t7", and the other lists
                ' lose their middle entry too.
                If NumbleNo1Y(intI) <> "" Then
                    If NumbleNo1 <> "" Then
                        NumbleNo1 = NumbleNo1 & vbTab
                        NumbleNo2 = NumbleNo2 & vbTab
                        DanNo = DanNo & vbTab
                        MainFlg = MainFlg & vbTab
                        id_File = id_File & vbTab
                    End If
                    NumbleNo1 = NumbleNo1 & NumbleNo1Y(intI)
                    NumbleNo2 = NumbleNo2 & NumbleNo2Y(intI)
                    DanNo = DanNo & DanNoY(intI)
                    MainFlg = MainFlg & MainFlgY(intI)
                    id_File = id_File & id_FileY(intI)
                End If
            Next

            Return True

        Catch ex As System.Exception

            Return False

        End Try

    End Function

    '=== ナンバーの通し番号（連番対応）
    Public Function F_NumbleKako_RenbanOneLine(ByRef NumbleNo As String, ByRef DanNo As String, ByRef MainFlg As String, _
                                                ByRef id_File As String, ByRef DanMode As Boolean) As Boolean

        ' Finds runs of neighbouring entries that share id_File and MainFlg and step by one.
        ' Without DanMode the step is in NumbleNo. With DanMode, NumbleNo must stay equal while
        ' DanNo rises by one. A run of three or more becomes one "first／last" entry in each of the
        ' four lists.
        Dim intI As Integer
        Dim intK, sa, saD As Integer
        Dim saOK As Boolean
        Dim NumbleTmpA, DanTmpA, MainFlgTmpA, id_fileTmpA As ArrayList
        Dim newNumbleTmp, newDanTmp, newMainFlgTmp, newid_FileTmp As String
        Dim NumbleNoY() As String
        Dim DanNoY() As String
        Dim MainFlgY() As String
        Dim id_FileY() As String

        '=== 配列に入れる
        NumbleNoY = Split(NumbleNo, vbTab)
        DanNoY = Split(DanNo, vbTab)
        MainFlgY = Split(MainFlg, vbTab)
        id_FileY = Split(id_File, vbTab)

        '=== 配列数チェック
        If UBound(NumbleNoY) < 2 Then
            ' Fewer than three entries can never form a collapsible run, so the input is returned
            ' unchanged.
            Return True
        End If

        '== 一時領域作成
        NumbleTmpA = New ArrayList
        DanTmpA = New ArrayList
        MainFlgTmpA = New ArrayList
        id_fileTmpA = New ArrayList

        saD = -1
        sa = -1
        saOK = False

        newDanTmp = ""
        newNumbleTmp = ""
        newMainFlgTmp = ""
        newid_FileTmp = ""

        Try

            '=== 単注、ファイルif.・セミナーNo.ファイル、で通し番号
            NumbleTmpA.Add(NumbleNoY(0))
            DanTmpA.Add(DanNoY(0))
            MainFlgTmpA.Add(MainFlgY(0))
            id_fileTmpA.Add(id_FileY(0))

            For intI = 1 To UBound(NumbleNoY)
                saOK = True
                ' id_File is compared as a number, so "01" and "1" count as the same file; a
                ' non-numeric value throws and ends in a False result.
                If CInt(id_FileY(intI - 1)) <> CInt(id_FileY(intI)) Or MainFlgY(intI - 1) <> MainFlgY(intI) Then
                    saOK = False
                Else
                    sa = CInt(NumbleNoY(intI)) - CInt(NumbleNoY(intI - 1))
                    saD = CInt(DanNoY(intI)) - CInt(DanNoY(intI - 1))
                    If DanMode = True Then
                        If saD = 1 And sa = 0 Then
                            NumbleTmpA.Add(NumbleNoY(intI))
                            DanTmpA.Add(DanNoY(intI))
                            MainFlgTmpA.Add(MainFlgY(intI))
                            id_fileTmpA.Add(id_FileY(intI))
                        Else
                            saOK = False
                        End If
                    Else
                        If sa = 1 Then
                            NumbleTmpA.Add(NumbleNoY(intI))
                            DanTmpA.Add(DanNoY(intI))
                            MainFlgTmpA.Add(MainFlgY(intI))
                            id_fileTmpA.Add(id_FileY(intI))
                        Else
                            saOK = False
                        End If
                    End If
                End If
                ' The current run is flushed when the chain breaks or at the last entry. When the
                ' last entry extends the run, it is already inside the run being flushed.
                If saOK = False Or intI = UBound(NumbleNoY) Then
                    If NumbleTmpA.Count >= 3 Then
                        If newNumbleTmp <> "" Then
                            newNumbleTmp = newNumbleTmp & vbTab
                            newDanTmp = newDanTmp & vbTab
                            newMainFlgTmp = newMainFlgTmp & vbTab
                            newid_FileTmp = newid_FileTmp & vbTab
                        End If
                        ' Only the first and last members are kept. For example, NumbleNo
                        ' "1\t2\t3\t5" without DanMode gives "1／3\t5", and the DanNo list becomes
                        ' its first and third values joined by "／", followed by its fourth value.
                        newNumbleTmp = newNumbleTmp & NumbleTmpA(0) & "／" & NumbleTmpA(NumbleTmpA.Count - 1)
                        newDanTmp = newDanTmp & DanTmpA(0) & "／" & DanTmpA(NumbleTmpA.Count - 1)
                        newMainFlgTmp = newMainFlgTmp & MainFlgTmpA(0) & "／" & MainFlgTmpA(NumbleTmpA.Count - 1)
                        newid_FileTmp = newid_FileTmp & id_fileTmpA(0) & "／" & id_fileTmpA(NumbleTmpA.Count - 1)
                    Else
                        ' A run of one or two entries is written out entry by entry, unchanged.
                        For intK = 0 To NumbleTmpA.Count - 1
                            If newNumbleTmp <> "" Then
                                newNumbleTmp = newNumbleTmp & vbTab
                                newDanTmp = newDanTmp & vbTab
                                newMainFlgTmp = newMainFlgTmp & vbTab
                                newid_FileTmp = newid_FileTmp & vbTab
                            End If
                            newNumbleTmp = newNumbleTmp & NumbleTmpA(intK)
                            newDanTmp = newDanTmp & DanTmpA(intK)
                            newMainFlgTmp = newMainFlgTmp & MainFlgTmpA(intK)
                            newid_FileTmp = newid_FileTmp & id_fileTmpA(intK)
                        Next
                    End If
                    ' When the last entry breaks the chain, it is never placed in a run, so it is
                    ' appended here on its own before the loop stops.
                    If saOK = False And intI = UBound(NumbleNoY) Then
                        If newNumbleTmp <> "" Then
                            newNumbleTmp = newNumbleTmp & vbTab
                            newDanTmp = newDanTmp & vbTab
                            newMainFlgTmp = newMainFlgTmp & vbTab
                            newid_FileTmp = newid_FileTmp & vbTab
                        End If
                        newNumbleTmp = newNumbleTmp & NumbleNoY(intI)
                        newDanTmp = newDanTmp & DanNoY(intI)
                        newMainFlgTmp = newMainFlgTmp & MainFlgY(intI)
                        newid_FileTmp = newid_FileTmp & id_FileY(intI)
                        Exit For
                    Else
                        ' After a break the current entry starts the next run, so it is compared
                        ' with the entry that follows.
                        NumbleTmpA.Clear()
                        DanTmpA.Clear()
                        MainFlgTmpA.Clear()
                        id_fileTmpA.Clear()
                        NumbleTmpA.Add(NumbleNoY(intI))
                        DanTmpA.Add(DanNoY(intI))
                        MainFlgTmpA.Add(MainFlgY(intI))
                        id_fileTmpA.Add(id_FileY(intI))
                    End If
                End If
            Next
            ' The ByRef strings are only assigned here, so a failure partway through leaves the
            ' caller's values as they were.
            NumbleNo = newNumbleTmp
            DanNo = newDanTmp
            MainFlg = newMainFlgTmp
            id_File = newid_FileTmp

            Return True

        Catch ex As System.Exception

            Return False

        End Try

    End Function

End Module
