Option Strict Off
Option Explicit On

Partial Module mdlSORT

    ''' <summary>
    ''' デフォルトソートキー加工関数
    ''' ソート名の各キー名から加工フラグを立て、F_KakoDefSortKey2 で ST_ 列を作る。
    ''' </summary>
    ''' <param name="SORTList">[in]F_GetSortTable で取得したソート内容</param>
    ''' <param name="dtSORTTable">[in/out]ソート用テーブル</param>
    ''' <returns>成否</returns>
    Public Function F_SetDefSORTKey(ByRef SORTList As T_SORTList, ByRef dtSORTTable As DataTable) As Boolean

        ' Each flag is set only when a sort key has exactly that name. Keys with any other name
        ' set nothing, and a name that appears twice sets the same flag again, so the order of the
        ' keys never changes which flags are on.
        Dim KakoFlg As T_SORTKAKOFLG = Nothing

        Try
            '使用済みフラグクリア
            Call F_ClearSORTKakoFlg(KakoFlg)

            'キー名から加工する項目を決める
            For i As Integer = 0 To SORTList.SORTKeyList.Count - 1
                ' Select Case compares the whole key name as a string, so a name with extra spaces
                ' or other characters matches no case.
                Select Case SORTList.SORTKeyList(i).Keyname
                    Case "索引ID"
                        KakoFlg.SakuinID = True
                    Case "よみ"
                        KakoFlg.Yomi = True
                    Case "キー"
                        KakoFlg.Key = True
                    Case "印刷"
                        KakoFlg.Print = True
                    Case "関係"
                        KakoFlg.Kankei = True
                    Case "分類"
                        KakoFlg.Bunrui = True
                    Case "索引対象"
                        KakoFlg.SakuinTaisho = True
                    Case "画数順の索引対象"
                        KakoFlg.Kakusu_SakuinTaisho = True
                    Case "画数順の印刷"
                        KakoFlg.Kakusu_Print = True
                End Select
            Next

            'ソートキーの加工
            Return F_KakoDefSortKey2(KakoFlg, dtSORTTable)

        Catch ex As Exception
            ' Any exception, whether from the flag loop or from F_KakoDefSortKey2, is turned into
            ' False. No message is shown.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ソートテーブルファイル読み込み関数
    ''' テーブルフォルダのテーブルと同じ「検索文字＜タブ＞置換文字」の形式で TableList に読む。
    ''' </summary>
    ''' <param name="SORTTable">[in/out]FileName を指定したソートテーブル</param>
    ''' <returns>成否</returns>
    Public Function F_GetSORTTableList(ByRef SORTTable As T_SORTTableData) As Boolean

        ' Rows are appended to whatever TableList already holds. A file that does not exist
        ' returns True and adds nothing, because F_ReadTableFile treats a missing file as success.
        Return F_ReadTableFile(SORTTable.FileName, SORTTable.TableList)

    End Function

    ''' <summary>
    ''' ソートテーブル置換関数（キーの値をテーブルの順に置き換える）
    ''' </summary>
    ''' <param name="KeyData">[in/out]ソートキーの値</param>
    ''' <param name="SORTTable">[in]ソートテーブル</param>
    ''' <returns>成否</returns>
    Public Function F_ReplaceSORTTable(ByRef KeyData As String, ByRef SORTTable As T_SORTTableData) As Boolean

        Try
            ' Rows are applied in table order, each to the output of the one before. A later row
            ' can therefore rewrite text an earlier row produced: with rows "a→b" then "b→c", the
            ' key "a" ends as "c".
            For i As Integer = 0 To SORTTable.TableList.Count - 1
                ' Rows with empty search text are skipped. Once KeyData becomes empty, no further
                ' row applies.
                If KeyData <> "" And SORTTable.TableList(i).BeforeString <> "" Then
                    ' The Binary comparison is case- and width-sensitive, so "A" and "ａ" are
                    ' different characters here. Every occurrence in the key is replaced.
                    KeyData = Replace(KeyData, SORTTable.TableList(i).BeforeString, SORTTable.TableList(i).AfterString, , , CompareMethod.Binary)
                End If
            Next
        Catch ex As Exception
            ' KeyData is ByRef and is reassigned row by row. After a failure it keeps the
            ' replacements already made.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' ２段目SORT用ソートテーブル置換関数
    ''' テーブルの項目がコード変換後の値（ConvData）にあるとき、キーの値のその文字を置き換える。
    ''' </summary>
    ''' <param name="KeyData">[in/out]ソートキーの値（元の列の値）</param>
    ''' <param name="ConvData">[in]同じ項目のコード変換後の値</param>
    ''' <param name="SORTTable">[in]ソートテーブル</param>
    ''' <returns>成否</returns>
    Public Function F_ReplaceSORTTable2(ByRef KeyData As String, ByVal ConvData As String, ByRef SORTTable As T_SORTTableData) As Boolean

        Try
            For i As Integer = 0 To SORTTable.TableList.Count - 1
                ' The search text is looked for in ConvData, not in KeyData, but the replacement
                ' is made in KeyData. ConvData itself never changes between rows. For example,
                ' with ConvData "かX", KeyData "かな" and row "か→1", the key becomes "1な"; with
                ' ConvData "X", the same row is skipped.
                If KeyData <> "" AndAlso SORTTable.TableList(i).BeforeString <> "" AndAlso InStr(1, ConvData, SORTTable.TableList(i).BeforeString, CompareMethod.Binary) > 0 Then
                    KeyData = Replace(KeyData, SORTTable.TableList(i).BeforeString, SORTTable.TableList(i).AfterString, , , CompareMethod.Binary)
                End If
            Next
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

End Module
