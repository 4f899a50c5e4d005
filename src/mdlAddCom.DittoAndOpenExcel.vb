' Rewrites a table of index entries so that a repeated heading segment prints as a ditto mark, and
' opens a workbook in Excel for the user. F_DittoPrint walks the source rows in order and copies
' each one into sameDataTable. It uses a start and an end delimiter to pull the marked segment out
' of SUP_Print; when that segment differs from the previous row's, it first inserts a parent row
' holding only the segment, and otherwise it swaps the marked segment for the mark. The previous
' segment and the last printed text carry over from row to row, so row order decides the output.
' F_OpenExcel drives Excel through late-bound COM calls, which Option Strict Off allows.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Module mdlAddCom

    ' 機能：同上処理
    ' 返り：True - 同上処理成功時
    '       False - 同上処理失敗
    Public Function F_DittoPrint(ByVal dtDataTable As DataTable, ByRef sameDataTable As DataTable, ByVal DojyoStart As String, ByVal DojyoEnd As String, ByVal DojyoMark As String, ByRef ErrMessage As String) As Boolean

        ' InStr returns Integer, so a match past position 32767 overflows these Short variables
        ' and is reported through the catch that sets the start/end position message.
        Dim intPt1 As Short
        Dim intPt2 As Short
        Dim strPrintDitto As String
        Dim strPrintNow As String
        Dim strPrint As String
        Dim blnDitto As Boolean
        Dim drData As DataRow
        Dim intCount As Long
        ' Segment taken from the previous row, or that row's whole text when it had no markers; a
        ' match with it means the current row is a ditto of the row above.
        Dim strOldPrint As String

        ' SUP_Print of the last row added to sameDataTable, so a row whose text equals it is not
        ' rewritten with the mark.
        Dim print As String
        Dim rowSubDitto As DataRow
        Dim rowParent As DataRow

        ErrMessage = ""
        ' The output is rebuilt from empty on every call; when a step fails and False is returned,
        ' the rows added so far stay in the table.
        sameDataTable.Rows.Clear()

        intCount = -1
        blnDitto = False
        strPrintDitto = ""
        strPrintNow = ""
        print = ""
        strOldPrint = ""
        strPrint = ""

        Try

            For Each drData In dtDataTable.Rows

                intCount += 1                   '加算件数

                intPt1 = 0
                intPt2 = 0
                strPrintNow = ""

                rowSubDitto = sameDataTable.NewRow

                rowSubDitto("索引ID") = drData("索引ID")
                rowSubDitto("よみ") = drData("よみ")
                rowSubDitto("キー") = drData("キー")
                rowSubDitto("印刷") = drData("印刷")
                rowSubDitto("関係") = drData("関係")
                rowSubDitto("ノンブル不使用") = drData("ノンブル不使用")
                rowSubDitto("分類") = drData("分類")
                rowSubDitto("id") = drData("id")
                rowSubDitto("索引対象") = drData("索引対象")
                rowSubDitto("ノンブル1") = drData("ノンブル1")
                rowSubDitto("ノンブル2") = drData("ノンブル2")
                rowSubDitto("段番号") = drData("段番号")
                rowSubDitto("索引削除") = drData("索引削除")
                rowSubDitto("メイン") = drData("メイン")
                rowSubDitto("SUP_id_File") = drData("SUP_id_File")
                rowSubDitto("SUP_id_Auto") = drData("SUP_id_Auto")

                rowSubDitto("SUP_Yomi_Kashira") = drData("SUP_Yomi_Kashira")
                rowSubDitto("SUP_SakuinID") = drData("SUP_SakuinID")
                rowSubDitto("SUP_Yomi") = drData("SUP_Yomi")
                rowSubDitto("SUP_Key") = drData("SUP_Key")

                ' The source row is modified here: a null SUP_Print is written back as an empty
                ' string before use.
                If IsDBNull(drData("SUP_Print")) Then
                    drData("SUP_Print") = ""
                End If
                strPrint = drData("SUP_Print")

                rowSubDitto("SUP_Kankei") = drData("SUP_Kankei")
                rowSubDitto("SUP_NumbleUse") = drData("SUP_NumbleUse")
                rowSubDitto("SUP_Bunrui") = drData("SUP_Bunrui")
                rowSubDitto("SUP_id") = drData("SUP_id")
                rowSubDitto("SUP_SakuinTaisho") = drData("SUP_SakuinTaisho")
                rowSubDitto("SUP_NumbleNo1") = drData("SUP_NumbleNo1")
                rowSubDitto("SUP_NumbleNo2") = drData("SUP_NumbleNo2")
                rowSubDitto("SUP_DanNo") = drData("SUP_DanNo")
                rowSubDitto("SUP_SakuinDelete") = drData("SUP_SakuinDelete")
                rowSubDitto("SUP_MainFlg") = drData("SUP_MainFlg")

                Try

                    ' The end delimiter is searched only after the start delimiter when one is
                    ' found, so an end character inside the start delimiter is not matched.
                    intPt1 = InStr(1, strPrint, DojyoStart, CompareMethod.Binary)
                    If intPt1 > 0 Then
                        intPt2 = InStr(intPt1 + Len(DojyoStart), strPrint, DojyoEnd, CompareMethod.Binary)
                    Else
                        intPt2 = InStr(1, strPrint, DojyoEnd, CompareMethod.Binary)
                    End If
                    '開始文字・終了文字が空のとき（InStr は空文字列に開始位置を返す）は、先頭から・末尾までの範囲にする
                    If DojyoEnd = "" Then intPt2 = 0
                    If DojyoStart = "" And intPt2 = 0 Then intPt1 = 0

                Catch ex As Exception
                    ErrMessage = "同上処理の開始位置と終了位置の設定でエラーが発生しました。"
                    Return (False)
                End Try

                ' Processed only when there is a start marker and no end marker, or an end marker
                ' that lies after the start; rows with no markers fall to the else branch.
                If Not intPt1 = 0 And intPt2 = 0 Or (Not intPt2 = 0 And intPt1 < intPt2) Then

                    Try
                        If intPt2 = 0 Then
                            strPrintNow = Mid(strPrint, intPt1 + Len(DojyoStart))
                        Else
                            ' Worked example with start "[" and end "]": for "[東京]区部", intPt1 = 1
                            ' and intPt2 = 4, so Mid(s, 2, 4 - 2) gives "東京".
                            strPrintNow = Mid(strPrint, intPt1 + Len(DojyoStart), intPt2 - (intPt1 + Len(DojyoStart)))
                        End If

                    Catch ex As Exception
                        ErrMessage = "同上項目の取得でエラーが発生しました。"
                        Return (False)
                    End Try

                    ' blnDitto is reset here, so the "Not blnDitto" test in the ElseIf is always
                    ' true.
                    blnDitto = False
                    ' Same segment as the row above, so no new parent row is inserted; for a text
                    ' such as "[東京]" that is only start, segment and end, the ElseIf also marks
                    ' the row as a ditto.
                    If strOldPrint = strPrintNow Then
                        blnDitto = True

                    ElseIf Not blnDitto And intPt1 = 1 And intPt2 = Len(strPrint) - Len(DojyoEnd) + 1 Then
                        blnDitto = True
                        strOldPrint = strPrintNow
                        strPrintDitto = strPrintNow
                    End If

                    Try
                        If Not blnDitto Then
                            strOldPrint = strPrintNow
                            strPrintDitto = strPrintNow


                            ' The parent row goes in ahead of the row it was taken from. It keeps
                            ' the source row's identity and reading columns, uses the segment as
                            ' both print and index target, and has its key, page numbers and flags
                            ' cleared.
                            rowParent = sameDataTable.NewRow

                            rowParent("索引ID") = drData("索引ID")
                            rowParent("よみ") = drData("よみ")
                            rowParent("キー") = drData("キー")
                            rowParent("印刷") = drData("印刷")
                            rowParent("関係") = drData("関係")
                            rowParent("ノンブル不使用") = drData("ノンブル不使用")
                            rowParent("分類") = drData("分類")
                            rowParent("id") = drData("id")
                            rowParent("索引対象") = drData("索引対象")
                            rowParent("ノンブル1") = drData("ノンブル1")
                            rowParent("ノンブル2") = drData("ノンブル2")
                            rowParent("段番号") = drData("段番号")
                            rowParent("索引削除") = drData("索引削除")
                            rowParent("メイン") = drData("メイン")
                            rowParent("SUP_id_File") = drData("SUP_id_File")
                            rowParent("SUP_id_Auto") = drData("SUP_id_Auto")

                            rowParent("SUP_Yomi_Kashira") = drData("SUP_Yomi_Kashira")
                            rowParent("SUP_SakuinID") = drData("SUP_SakuinID")
                            rowParent("SUP_Yomi") = drData("SUP_Yomi")
                            rowParent("SUP_Key") = ""
                            rowParent("SUP_Print") = strPrintNow
                            rowParent("SUP_Kankei") = 0
                            rowParent("SUP_NumbleUse") = False

                            ' SUP_Bunrui is copied only when it is non-empty; otherwise the column
                            ' keeps the new row's default.
                            If drData("SUP_Bunrui") <> "" Then
                                rowParent("SUP_Bunrui") = drData("SUP_Bunrui")
                            End If

                            rowParent("SUP_id") = ""
                            rowParent("SUP_SakuinTaisho") = strPrintNow
                            rowParent("SUP_NumbleNo1") = ""
                            rowParent("SUP_NumbleNo2") = ""
                            rowParent("SUP_DanNo") = ""
                            rowParent("SUP_SakuinDelete") = False
                            rowParent("SUP_MainFlg") = False

                            print = rowParent("SUP_Print")
                            sameDataTable.Rows.Add(rowParent)

                        End If
                    Catch ex As Exception
                        ErrMessage = "同上処理の親文字追加の処理でエラーが発生しました。"
                        Return (False)
                    End Try

                    Try

                        ' The segment is replaced with the mark only when the text holds more than
                        ' the marked segment and differs from the row just added. Example:
                        ' "[東京]区部" becomes "〃区部" when DojyoMark is "〃".
                        If strPrintDitto = strPrintNow And strPrint <> DojyoStart & strPrintNow & DojyoEnd And strPrint <> print Then

                            strPrint = Replace(strPrint, DojyoStart & strPrintNow & DojyoEnd, DojyoMark, 1, -1, CompareMethod.Binary)

                        End If
                    Catch ex As Exception
                        ErrMessage = "同上処理：同上マークに変更する処理でエラーが発生しました。"
                        Return (False)
                    End Try

                    Try

                        ' Only end delimiters are removed here, so a row left unreplaced, such as
                        ' "[東京]", is stored as "[東京".
                        strPrint = Replace(strPrint, DojyoEnd, "", 1, -1, CompareMethod.Binary)
                        strPrintDitto = strPrintNow

                    Catch ex As Exception
                        ErrMessage = "同上処理の同上マークを削除する処理でエラーが発生しました。"
                        Return (False)
                    End Try
                Else
                    ' With no usable markers, the whole text becomes the comparison value, so a
                    ' later row whose marked segment equals it counts as a ditto.
                    strOldPrint = strPrint
                    strPrintDitto = strPrint
                End If

                Try

                    ' Each source row adds exactly one row here, placed after its parent row when
                    ' one was inserted.
                    print = strPrint
                    rowSubDitto("SUP_Print") = strPrint
                    sameDataTable.Rows.Add(rowSubDitto)

                Catch ex As Exception
                    ErrMessage = "同上処理後のデータを反映させる処理でエラーが発生しました。"
                    Return (False)
                End Try

            Next

            Return (True)
        Catch ex As Exception
            ErrMessage = "同上処理でエラーが発生しました。"
            Return (False)
        End Try

    End Function

    ' 機能：Excelファイルを開く
    ' 返り：True - Excel起動成功時
    '       False - Excel起動失敗
    Public Function F_OpenExcel(ByVal ExcelFile As String) As Boolean

        Dim objXL As Object = Nothing

        Try

            ' CreateObject starts a new Excel instance; any failure here or in the calls below
            ' goes to the catch.
            objXL = VB.CreateObject("Excel.Application")
            objXL.Visible = True
            ' Alerts are turned off only while the workbook opens and are turned back on
            ' afterwards, because the user keeps working in the visible instance.
            objXL.DisplayAlerts = False
            objXL.Application.Workbooks.Open(ExcelFile)
            objXL.DisplayAlerts = True

            Call F_MRComObject(objXL)

            Return True

        Catch ex As Exception
            ' F_QuitExcel is given the Excel object as it stood at the moment of failure, which is
            ' still Nothing if CreateObject itself failed.
            Call F_QuitExcel(objXL, Nothing)
            Return False
        Finally
            ' Runs on both success and failure so that released COM wrappers are collected right
            ' away.
            GC.Collect()
        End Try

    End Function

End Module
