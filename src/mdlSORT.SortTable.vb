' Builds the ordered sort-key list for a named sort setting, where each key carries a running
' number, a direction word, a display name and a "column ASC" or "column DESC" string. Names equal
' to one of six entries of g_DefSortName, or to the literal tool name, get a hard-coded list and
' set DefSortFlg. Any other name is looked up in g_B2iPARAData.Para_SORTList, and each stored key
' is translated into a column key. Both globals must be filled before the call, and the Boolean
' result says whether a list was produced.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Linq


Partial Module mdlSORT


    ' ========================================================================================================================
    '   機能      : ソートテーブルリストからソートテーブルを取得する
    '   返り値    : True  - 取得成功、 False - 取得失敗
    '   機能説明  : 
    '   備考      : 
    ' ========================================================================================================================
    Public Function F_GetSortTable(ByVal SORTName As String, _
                                  ByRef SORTList As T_SORTList, _
                                  ByRef DefSortFlg As Boolean) As Boolean

        ' SORTList is replaced on entry, so the caller's previous contents are discarded even when
        ' the function returns False; on failure the result is a fresh, unfilled T_SORTList.
        SORTList = New T_SORTList

        Dim ii As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sKeyItem As New T_SORTKeyItem
        sKeyItem.TableList = New List(Of String)

        ' DefSortFlg is True only when one of the hard-coded lists is returned; a user-defined
        ' list from Para_SORTList leaves it False.
        DefSortFlg = False

        Try
            ' Built-in names are tested before the user-defined table, so a user setting whose
            ' name equals a built-in name is never reached; the built-in list always wins.
            Select Case SORTName
                ' Built-in list 0 has eight ascending keys: index ID, reading, relation, key, file
                ' id, page number 1, column number and auto id, with auto id as the final
                ' tie-breaker.
                Case g_DefSortName(0)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    ' Every key gets its own new T_SORTKeyItem with an empty TableList, so no two
                    ' entries in the list share an item or a table list.
                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "索引ID"
                    sKeyItem.SortKey = "ST_SakuinID ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "よみ"
                    sKeyItem.SortKey = "ST_Yomi ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "関係"
                    sKeyItem.SortKey = "ST_Kankei ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 4
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "キー"
                    sKeyItem.SortKey = "ST_Key ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 5
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 6
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "ノンブル1"
                    sKeyItem.SortKey = "ST_NumbleNo1 ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 7
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "段番号"
                    sKeyItem.SortKey = "ST_DanNo ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 8
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

                ' Built-in list 1 has the same eight keys as list 0, but the key ("ST_Key") is
                ' third and the relation ("ST_Kankei") is fourth; those two positions are the only
                ' difference.
                Case g_DefSortName(1)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "索引ID"
                    sKeyItem.SortKey = "ST_SakuinID ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "よみ"
                    sKeyItem.SortKey = "ST_Yomi ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "キー"
                    sKeyItem.SortKey = "ST_Key ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 4
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "関係"
                    sKeyItem.SortKey = "ST_Kankei ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 5
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 6
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "ノンブル1"
                    sKeyItem.SortKey = "ST_NumbleNo1 ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 7
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "段番号"
                    sKeyItem.SortKey = "ST_DanNo ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 8
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

                ' Built-in list 2 sorts first by classification ("ST_Bunrui"), then by reading,
                ' and then by the file, page, column and auto-id chain shared with the other
                ' lists.
                Case g_DefSortName(2)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "分類"
                    sKeyItem.SortKey = "ST_Bunrui ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "よみ"
                    sKeyItem.SortKey = "ST_Yomi ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 4
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "ノンブル1"
                    sKeyItem.SortKey = "ST_NumbleNo1 ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 5
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "段番号"
                    sKeyItem.SortKey = "ST_DanNo ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 6
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

                ' Built-in list 3 leads with the stroke-count index target column and then falls
                ' back to file id, page number 1, column number and auto id.
                Case g_DefSortName(3)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "画数順の索引対象"
                    sKeyItem.SortKey = "ST_Kakusu_SakuinTaisho ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "ノンブル1"
                    sKeyItem.SortKey = "ST_NumbleNo1 ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 4
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "段番号"
                    sKeyItem.SortKey = "ST_DanNo ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 5
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

                ' Built-in list 4 matches list 3 except that the first key is the stroke-count
                ' print column ("ST_Kakusu_Print").
                Case g_DefSortName(4)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "画数順の印刷"
                    sKeyItem.SortKey = "ST_Kakusu_Print ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "ノンブル1"
                    sKeyItem.SortKey = "ST_NumbleNo1 ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 4
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "段番号"
                    sKeyItem.SortKey = "ST_DanNo ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 5
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True
                ' Built-in list 5 has only two keys: file id, then auto id within each file.
                Case g_DefSortName(5)
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idファイルNo"
                    sKeyItem.SortKey = "ST_id_File ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "idオートNo"
                    sKeyItem.SortKey = "ST_id_Auto ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

                ' This name is matched as a fixed literal rather than through g_DefSortName, yet
                ' it still counts as a built-in list and sets DefSortFlg.
                Case "索引タグ自動付加ツール用"
                    DefSortFlg = True

                    SORTList.SORTName = SORTName
                    SORTList.SORTKeyList = New List(Of T_SORTKeyItem)

                    ' The tool list sorts by index-target length descending first, so longer
                    ' targets come before any shorter target they might contain. Ties are broken
                    ' by the target text descending and then by index ID ascending.
                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 1
                    sKeyItem.AscDsc = "降順"
                    sKeyItem.Keyname = "索引対象の文字数"
                    sKeyItem.SortKey = "Matome_SakuinTaisyoLength DESC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 2
                    sKeyItem.AscDsc = "降順"
                    sKeyItem.Keyname = "索引対象"
                    sKeyItem.SortKey = "ST_SakuinTaisho DESC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)
                    sKeyItem.No = 3
                    sKeyItem.AscDsc = "昇順"
                    sKeyItem.Keyname = "索引ID"
                    sKeyItem.SortKey = "ST_SakuinID ASC"
                    SORTList.SORTKeyList.Add(sKeyItem)

                    Return True

            End Select

        Catch ex As Exception
            '例外が発生した時の処理

        End Try

8888:
        ' j counts the keys already written to the output list. It supplies the running No and the
        ' position-based column name, so it must start at 0 for each lookup.
        j = 0
        ' The search is linear over every stored sort setting; the first entry whose SORTName
        ' equals the requested name exactly is used, and any later duplicates are ignored.
        For i = 0 To g_B2iPARAData.Para_SORTList.Count - 1
            If SORTName = g_B2iPARAData.Para_SORTList(i).SORTName Then
                SORTList.SORTName = SORTName
                SORTList.SORTKeyList = New List(Of T_SORTKeyItem)
                ' Stored keys are translated in their stored order, so the output keeps the user's
                ' priority order. The "id" key expands into two output keys, so the output can be
                ' longer than the input.
                For ii = 0 To g_B2iPARAData.Para_SORTList(i).SORTKeyList.Count - 1

                    ' A fresh item is created for each stored key, so the stored settings in
                    ' g_B2iPARAData are read but never modified.
                    sKeyItem = New T_SORTKeyItem
                    sKeyItem.TableList = New List(Of String)

                    ' A known key name maps to a fixed table column only when its TableList is
                    ' empty; the same name with tables attached falls through to the generic
                    ' branch. VB's And evaluates both sides, so TableList.Count is read even when
                    ' Keyname does not match, and every stored TableList must therefore be
                    ' non-Nothing.
                    If g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "id" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        ' For example, if "id" is the first stored key, it becomes No 1
                        ' "ST_id_File" and then No 2 "ST_id_Auto", and j ends at 2, so the next
                        ' stored key is numbered 3.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_id_File"
                        sKeyItem.SortKey = "ST_id_File"
                        ' Only the exact word "降順" gives DESC; any other direction value,
                        ' including an empty one, gives ASC.
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If

                        ' This branch is only entered when the stored TableList is empty, so this
                        ' copy adds nothing and the output TableList stays empty.
                        For k = 0 To g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count - 1
                            sKeyItem.TableList.Add(g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList(k))
                        Next
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1


                        ' The second half of the "id" expansion reuses the same direction as the
                        ' first, so file id and auto id always sort the same way.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_id_Auto"
                        sKeyItem.SortKey = "ST_id_Auto"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If

                        For k = 0 To g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count - 1
                            sKeyItem.TableList.Add(g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList(k))
                        Next
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1

                    ElseIf g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "索引ID" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        ' A stored "索引ID" key with no tables maps to the index ID column and takes
                        ' the next running number.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_SakuinID"
                        sKeyItem.SortKey = "ST_SakuinID"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If

                        For k = 0 To g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count - 1
                            sKeyItem.TableList.Add(g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList(k))
                        Next
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1
                    ElseIf g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "関係" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        ' A relation key maps to "ST_Kankei". Unlike the id and index-ID branches,
                        ' no tables are copied here, which makes no difference because the stored
                        ' table list is empty.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_Kankei"
                        sKeyItem.SortKey = "ST_Kankei"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If

                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1
                    ElseIf g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "ノンブル1" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        ' Page number 1 and page number 2 map to separate columns, "ST_NumbleNo1"
                        ' and "ST_NumbleNo2", and each keeps its own stored direction.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_NumbleNo1"
                        sKeyItem.SortKey = "ST_NumbleNo1"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1

                    ElseIf g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "ノンブル2" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_NumbleNo2"
                        sKeyItem.SortKey = "ST_NumbleNo2"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1
                    ElseIf g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname = "段番号" And _
                        g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count = 0 Then
                        ' Column number maps to "ST_DanNo"; like the other fixed keys, it is
                        ' numbered by its output position, not by its stored No.
                        sKeyItem.No = j + 1
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = "ST_DanNo"
                        sKeyItem.SortKey = "ST_DanNo"
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1
                    Else
                        ' In this generic branch, No is copied from the stored key rather than
                        ' taken from j, and Keyname keeps the user's display name. As a result,
                        ' output numbering can differ from output position once an "id" key has
                        ' added an extra entry.
                        sKeyItem.No = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).No
                        sKeyItem.AscDsc = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).AscDsc
                        sKeyItem.Keyname = g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).Keyname
                        ' The column name is chosen by output position: with stored keys [索引ID,
                        ' custom key with tables], the custom key is written as "ST_2 ASC",
                        ' because j is 1 after the index-ID key. A preceding "id" key shifts this
                        ' to ST_3.
                        sKeyItem.SortKey = "ST_" & CStr(j + 1)
                        If sKeyItem.AscDsc = "降順" Then
                            sKeyItem.SortKey = sKeyItem.SortKey & " DESC"
                        Else
                            sKeyItem.SortKey = sKeyItem.SortKey & " ASC"
                        End If

                        ' Only the generic branch carries the stored table names over. A copy is
                        ' made element by element, so the returned list does not share its
                        ' TableList with the stored settings.
                        For k = 0 To g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList.Count - 1
                            sKeyItem.TableList.Add(g_B2iPARAData.Para_SORTList(i).SORTKeyList(ii).TableList(k))
                        Next
                        SORTList.SORTKeyList.Add(sKeyItem)
                        j = j + 1
                    End If

                Next
                ' A match returns True as soon as its keys are translated, even if the stored key
                ' list was empty; in that case the result is a named list with no keys.
                Return True
            End If
        Next
        ' False means no built-in or stored setting has this name. SORTList is then left as the
        ' empty T_SORTList created on entry, and DefSortFlg stays False.
        Return False
    End Function

End Module
