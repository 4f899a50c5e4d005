' Builds a wide working table from index records and puts its rows in order in several stages.
' F_RunSortDataTable drives the run. It looks up the key definitions for a sort name, adds columns
' with F_SetTableFieldName and copies the rows in. It then orders the rows by file id and auto id,
' and runs either the omitted-part supplement step or its alternative preprocessing, as a global
' parameter decides. Next it adds default or arbitrary key values and does the final ordering
' through F_SelectSortDataTable. Each stage is logged and advances the progress bar, and any stage
' failure leaves the function returning False with Errmessage set here or by the callee.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.data

Partial Module mdlSORT

    '---------------------------------------------------------------------
    ' STモジュール
    ' 機能      : ソート関数モジュール
    ' 機能説明  : ソート処理を行う
    '---------------------------------------------------------------------

    ''' <summary>
    ''' 使用済みフラグクリア関数
    ''' </summary>
    ''' <param name="KakoFlg">[in/out]過去の保持情報</param>
    Sub F_ClearSORTKakoFlg(ByRef KakoFlg As T_SORTKAKOFLG)

        ' Each of these nine flags goes back to False, so the next pass starts with none marked as
        ' used; because the structure is passed ByRef, the caller's copy is the one changed.
        KakoFlg.SakuinID = False            '索引ID-カウントアップ時
        KakoFlg.Yomi = False                'よみ
        KakoFlg.Key = False                 'キー
        KakoFlg.Print = False               '印刷
        KakoFlg.Kankei = False              '関係-カウントアップ時
        KakoFlg.Bunrui = False              '分類
        KakoFlg.SakuinTaisho = False        '索引対象
        KakoFlg.Kakusu_SakuinTaisho = False '索引対象
        KakoFlg.Kakusu_Print = False        '印刷

    End Sub

    ''' <summary>
    ''' ソート用DataTable作成関数(列名付加)
    ''' </summary>
    ''' <param name="dtTable">[in/out]作成されたデータテーブル</param>
    ''' <param name="KeyMax">[in]最大キー数</param>
    ''' <param name="ErrMessage">[out]エラーが発生した場合の内容</param>
    ''' <returns>成否</returns>
    Function F_SetTableFieldName(ByRef dtTable As DataTable, ByVal KeyMax As Integer, ByRef ErrMessage As String) As Boolean

        ' Columns.Add throws when a column name already exists, so this must run on a table that
        ' does not yet have these columns; F_RunSortDataTable passes a freshly created table. A
        ' failure part way leaves the earlier columns in place.
        Try
            '2008/07/28 追加 id_file
            dtTable.Columns.Add("索引ID", Type.GetType("System.String"))
            ' The columns fall into groups: unprefixed, ST_, SUP_, Matome_, renban_ and Out_. The
            ' same field can have a different type in each group, which changes how a sort on it
            ' compares values.
            dtTable.Columns.Add("よみ", Type.GetType("System.String"))
            dtTable.Columns.Add("キー", Type.GetType("System.String"))
            dtTable.Columns.Add("印刷", Type.GetType("System.String"))
            dtTable.Columns.Add("関係", Type.GetType("System.String"))
            '---add start(2010/03/18)
            dtTable.Columns.Add("ノンブル不使用", GetType(Boolean))
            '---add end

            dtTable.Columns.Add("分類", Type.GetType("System.String"))
            dtTable.Columns.Add("id", Type.GetType("System.String"))
            dtTable.Columns.Add("索引対象", Type.GetType("System.String"))
            dtTable.Columns.Add("ノンブル1", Type.GetType("System.String"))

            dtTable.Columns.Add("ノンブル2", Type.GetType("System.String"))
            '---add start(2015/08/10)
            dtTable.Columns.Add("段番号", Type.GetType("System.String"))
            '---add end
            dtTable.Columns.Add("索引削除", GetType(Boolean))
            dtTable.Columns.Add("メイン", GetType(Boolean))
            '2008/07/28 追加 id_file
            dtTable.Columns.Add("ST_id_File", GetType(System.Int64))
            dtTable.Columns.Add("ST_id_Auto", GetType(System.Int64))
            dtTable.Columns.Add("ST_Kakusu_SakuinTaisho", Type.GetType("System.String"))   '2008/07/30 Add Start.
            dtTable.Columns.Add("ST_Kakusu_Print", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_Yomi_Kashira", Type.GetType("System.String"))
            ' ST_SakuinID is Integer; F_SelectSortDataTable relies on it comparing numerically
            ' against -1.
            dtTable.Columns.Add("ST_SakuinID", GetType(Integer))
            dtTable.Columns.Add("ST_Yomi", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_Key", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_Print", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_Kankei", GetType(Integer))
            '---add start(2010/03/18)
            dtTable.Columns.Add("ST_NumbleUse", GetType(Boolean))    'ノンブル不使用
            '---add end
            dtTable.Columns.Add("ST_Bunrui", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_id", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_SakuinTaisho", Type.GetType("System.String"))
            dtTable.Columns.Add("ST_NumbleNo1", GetType(System.Int64))
            dtTable.Columns.Add("ST_NumbleNo2", GetType(System.Int64))
            '---add start(2015/08/10)
            dtTable.Columns.Add("ST_DanNo", GetType(System.Int64))
            '---add end
            dtTable.Columns.Add("ST_SakuinDelete", GetType(Boolean))
            dtTable.Columns.Add("ST_MainFlg", GetType(Boolean))
            '2008/07/28 追加 id_file
            dtTable.Columns.Add("SUP_id_File", GetType(System.Int64))
            dtTable.Columns.Add("SUP_id_Auto", GetType(System.Int64))
            dtTable.Columns.Add("SUP_Kakusu_SakuinTaisho", Type.GetType("System.String"))  '2008/07/30 Add Start.
            dtTable.Columns.Add("SUP_Kakusu_Print", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_Yomi_Kashira", Type.GetType("System.String"))
            ' SUP_SakuinID is a String column, so sorting on it compares text: "10" comes before
            ' "9". F_SelectSortDataTable switches to this column in place of ST_SakuinID in one
            ' case.
            dtTable.Columns.Add("SUP_SakuinID", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_Yomi", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_Key", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_Print", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_Kankei", GetType(Integer))
            '---add start(2010/03/18)
            dtTable.Columns.Add("SUP_NumbleUse", GetType(Boolean))    'ノンブル不使用
            '---add end
            dtTable.Columns.Add("SUP_Bunrui", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_id", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_SakuinTaisho", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_NumbleNo1", Type.GetType("System.String"))
            dtTable.Columns.Add("SUP_NumbleNo2", Type.GetType("System.String"))
            '---add start(2015/08/10)
            dtTable.Columns.Add("SUP_DanNo", Type.GetType("System.String"))
            '---add end
            dtTable.Columns.Add("SUP_SakuinDelete", GetType(Boolean))
            dtTable.Columns.Add("SUP_MainFlg", GetType(Boolean))

            dtTable.Columns.Add("FirstSakuinTaisyo", Type.GetType("System.String"))
            dtTable.Columns.Add("FirstPrint", Type.GetType("System.String"))

            '---2016/01/15 add start(2016/01/15)
            dtTable.Columns.Add("Matome_SakuinID", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Yomi", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Key", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Print", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Kankei", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_NumbleUse", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Bunrui", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_id", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_SakuinTaisho", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_NumbleNo1", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_NumbleNo2", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_DanNo", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_SakuinDelete", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_MainFlg", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_id_File", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_id_Auto", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_Yomi_Kashira", Type.GetType("System.String"))
            dtTable.Columns.Add("Matome_SakuinTaisyoLength", GetType(Integer))
            '--- 2016/01/15 add end


            'まとめた時に使用するテスト列
            dtTable.Columns.Add("renban_NumbleNo1", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_NumbleNo2", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_DanNo", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_DanNo2", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_MainFlg", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_MainFlg2", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_id_File", Type.GetType("System.String"))
            dtTable.Columns.Add("renban_id_File2", Type.GetType("System.String"))

            dtTable.Columns.Add("Out_索引ID", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_よみ", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_よみ頭文字", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_キー", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_印刷", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_関係", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_ノンブル不使用", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_分類", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_id", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_索引対象", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_ノンブル1", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_ノンブル2", Type.GetType("System.String"))
            '---add start(2015/08/10)
            dtTable.Columns.Add("Out_段番号", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_段番号2", Type.GetType("System.String"))
            '---add end
            dtTable.Columns.Add("Out_索引削除", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_メイン", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_メイン2", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_メイン列", Type.GetType("System.String"))
            dtTable.Columns.Add("Out_メイン列2", Type.GetType("System.String"))

            'キーの可変部分の列のセット
            Dim i As Integer
            ' Adds one column per sort key, ST_1 through ST_KeyMax; with KeyMax 3 this gives ST_1,
            ' ST_2 and ST_3, and with KeyMax 0 none is added. The numeric suffixes cannot collide
            ' with the fixed ST_ columns above, which all have alphabetic suffixes.
            For i = 1 To KeyMax
                '2008/08/04 Update Start.
                dtTable.Columns.Add("ST_" & i.ToString, Type.GetType("System.String"))
                '2008/08/04 Update End.
            Next
        Catch ex As Exception
            ' The exception detail is dropped; the caller only receives this fixed text.
            ErrMessage = "テーブル作成に失敗しました。"
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' SORT実行関数
    ''' </summary>
    ''' <param name="MotoDataTable">[in]DB格納用テーブル</param>
    ''' <param name="SORTName">[in]ソート名</param>
    ''' <param name="dtSORTTable">[out]ソート後内容格納用テーブル</param>
    ''' <param name="Errmessage">[out]エラーが発生した場合の内容</param>
    ''' <returns>成否</returns>
    Public Function F_RunSortDataTable(ByRef MotoDataTable As DataTable, ByVal SORTName As String, ByRef dtSORTTable As DataTable, ByRef Errmessage As String, _
                                       Optional ByVal YomiInputFlg As Boolean = False, Optional ByVal SORTONLY As Boolean = False) As Boolean



        Dim strLogFilePath As String = ""
        'ログファイル作成
        Call F_GetTempFile(g_DefaultTempPath & "TempFile.txt", strLogFilePath)
        strLogFilePath = F_ChangeFileNameAddString("", strLogFilePath, "_ソート処理", "log", False, True, "")

        Dim dtbuf, dtBuf2 As System.DateTime
        ' StartTick keeps the starting tick count for the two overall "終了" log lines, while the
        ' per-step log calls are given IndexStTick.
        Dim IndexStTick, StartTick As Long
        dtbuf = System.DateTime.Now
        IndexStTick = dtbuf.Ticks
        StartTick = IndexStTick

        Call F_WriteLog2("ソート処理：開始" _
             & "（ソート順：" & SORTName _
               & "、索引情報のレコード数：" & MotoDataTable.Rows.Count & "）", _
           strLogFilePath, IndexStTick, False)

        ' The caller's table reference is replaced at once, so whatever was passed in is discarded
        ' even if a later step fails.
        dtSORTTable = New DataTable                   'ソート結果をコピーして格納するテーブル
        ' The return value defaults to False, so every Exit Function below reports failure.
        F_RunSortDataTable = False
        Dim KeyMax As Integer = 0                           '最大キー数
        Errmessage = ""
        Dim itemList As T_SORTList = Nothing
        Dim DefSortFlg As Boolean = False
        g_frmProgressBar.PROGRESSset()

        'ソートキーの個数を設定
        Call F_WriteLog2("ソート処理：［ソートキーの個数取得］開始", strLogFilePath, IndexStTick, False)
        ' F_GetSortTable fills itemList and DefSortFlg from the sort name. The number of entries
        ' in itemList.SORTKeyList becomes KeyMax, which decides how many ST_n columns are created.
        If F_GetSortTable(SORTName, itemList, DefSortFlg) = False Then
            Errmessage = "ソート名からソートキーの設定内容を取得できませんでした。"
            Call F_WriteLog2("ソート処理：［ソートキーの個数取得］終了" _
                 & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
            Exit Function
        End If
        Call F_WriteLog2("ソート処理：［ソートキーの個数取得］終了", strLogFilePath, IndexStTick, True)
        KeyMax = itemList.SORTKeyList.Count

        g_frmProgressBar.PROGRESSset()
        'ソート用テーブルにフィールド(列)を追加
        Call F_WriteLog2("ソート処理：［ソートテーブルの列名セット］開始", strLogFilePath, IndexStTick, False)
        If F_SetTableFieldName(dtSORTTable, KeyMax, Errmessage) = False Then
            Call F_WriteLog2("ソート処理：［ソートテーブルの列名セット］終了" _
                & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
            ' The detailed message from F_SetTableFieldName is logged first and only then
            ' overwritten with the general text the caller receives. Swapping these steps would
            ' lose the detail from the log.
            Errmessage = "ソートテーブルの設定時にエラーが発生しました。"
            Exit Function
        End If
        Call F_WriteLog2("ソート処理：［ソートテーブルの列名セット］終了", strLogFilePath, IndexStTick, True)
        g_frmProgressBar.PROGRESSset()

        'ソート用テーブルの内容をセット
        Call F_WriteLog2("ソート処理：［ソートテーブル作成］開始", strLogFilePath, IndexStTick, False)
        ' Fills the prepared table from MotoDataTable according to itemList; the columns must
        ' already exist, so this has to follow the column setup.
        If F_CopySortData(MotoDataTable, itemList, dtSORTTable) = False Then
            Errmessage = "ソートテーブルの作成時にエラーが発生しました。"
            Call F_WriteLog2("ソート処理：［ソートテーブル作成］終了" _
                & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
            Exit Function
        End If
        Call F_WriteLog2("ソート処理：［ソートテーブル作成］終了", strLogFilePath, IndexStTick, True)
        g_frmProgressBar.PROGRESSset()

        ' Builds a temporary two-key sort list (ST_id_File ASC, then ST_id_Auto ASC). It puts the
        ' rows in file and auto-id order before the supplement and key steps run.
        Dim defSort As T_SORTList = Nothing
        Dim defKey As T_SORTKeyItem = Nothing

        defSort.SORTName = "取込順　(8：id)"
        defSort.SORTKeyList = New List(Of T_SORTKeyItem)

        defKey.TableList = New List(Of String)
        defKey.No = 1
        defKey.SortKey = "ST_id_File ASC"
        defSort.SORTKeyList.Add(defKey)

        ' defKey is a structure, which is why its members can be set right after assigning
        ' Nothing. Add stores a copy, and resetting it with a new List keeps the second key from
        ' sharing the first key's TableList.
        defKey = Nothing
        defKey.TableList = New List(Of String)
        defKey.No = 2
        defKey.SortKey = "ST_id_Auto ASC"
        defSort.SORTKeyList.Add(defKey)
        Call F_WriteLog2("ソート処理：［id順にソート］開始", strLogFilePath, IndexStTick, False)
        If F_SelectSortDataTable(defSort, dtSORTTable) = False Then
            Errmessage = "ソートの前処理時にエラーが発生しました。"
            Call F_WriteLog2("ソート処理：［id順にソート］終了" _
                & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
            Exit Function
        End If
        Call F_WriteLog2("ソート処理：［id順にソート］終了", strLogFilePath, IndexStTick, True)

        ' When the sort name equals g_DefSortName(5) and SORTONLY is set, the table is returned in
        ' file/auto-id order. Supplementing, key processing and the final sort are all skipped.
        If SORTName = g_DefSortName(5) And SORTONLY = True Then
            Call F_WriteLog2("ソート処理：終了", strLogFilePath, StartTick, True)
            Return True
        End If
        'ソートの実行
        '省略箇所を自動で補う
        If g_B2iPARAData.Para_Op_Whole.Supple_Auto = True Then
            Call F_WriteLog2("ソート処理：［省略箇所を補う処理］開始", strLogFilePath, IndexStTick, False)
            ' Errmessage is filled by F_SupplementAutoData itself; nothing here overwrites it
            ' before exiting.
            If F_SupplementAutoData(dtSORTTable, YomiInputFlg, Errmessage, SORTName) = False Then
                Call F_WriteLog2("ソート処理：［省略箇所を補う処理］終了" _
                    & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
                Exit Function
            End If
            Call F_WriteLog2("ソート処理：［省略箇所を補う処理］終了", strLogFilePath, IndexStTick, True)
        Else

            Call F_WriteLog2("ソート処理：［省略箇所処理をしない代わりの前処理］開始", strLogFilePath, IndexStTick, False)
            If F_NonSupplementDataSet(dtSORTTable, Errmessage) = False Then
                Call F_WriteLog2("ソート処理：［省略箇所処理をしない代わりの前処理］終了" _
                    & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
                Exit Function
            End If
            Call F_WriteLog2("ソート処理：［省略箇所処理をしない代わりの前処理］終了", strLogFilePath, IndexStTick, True)
        End If

        g_frmProgressBar.PROGRESSset()

        'アルゴリズム整理No10 デフォルトソートキーの場合の処理 2016/02/17　start 
        If DefSortFlg = True Then
            'デフォルトのキーをテーブルに追加
            Call F_WriteLog2("ソート処理：［デフォルトのソートキー加工］開始", strLogFilePath, IndexStTick, False)
            ' DefSortFlg, set by F_GetSortTable, decides whether the key columns are filled by the
            ' default-key routine or by F_SetNiniSORTKey2.
            If F_SetDefSORTKey(itemList, dtSORTTable) = False Then
                Errmessage = "ソートテーブルの作成時にエラーが発生しました。"
                Call F_WriteLog2("ソート処理：［デフォルトのソートキー加工］終了" _
                    & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
                Exit Function
            End If
            Call F_WriteLog2("ソート処理：［デフォルトのソートキー加工］終了", strLogFilePath, IndexStTick, True)
            'アルゴリズム整理No10 デフォルトソートキーの場合の処理 2016/02/17　end
        Else

            'アルゴリズム整理No12 デフォルトソートキー以外をパラメータにセットする処理 2016/06/07　start
            Call F_WriteLog2("ソート処理：［任意のソートキー加工］開始", strLogFilePath, IndexStTick, False)
            '任意のキーをテーブルに追加
            If F_SetNiniSORTKey2(itemList, dtSORTTable) = False Then
                ' This branch reports the same message as the default-key branch and the table
                ' build, so only the log text tells these failures apart.
                Errmessage = "ソートテーブルの作成時にエラーが発生しました。"
                Call F_WriteLog2("ソート処理：［任意のソートキー加工］終了" _
                    & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
                Exit Function
            End If
            Call F_WriteLog2("ソート処理：［任意のソートキー加工］終了", strLogFilePath, IndexStTick, True)
        End If

        g_frmProgressBar.PROGRESSset()
        'ソート実行
        Call F_WriteLog2("ソート処理：［ソート実行］開始", strLogFilePath, IndexStTick, False)
        ' The final ordering uses the sort name's own keys. On success dtSORTTable refers to a
        ' new, sorted table rather than the one filled above.
        If F_SelectSortDataTable(itemList, dtSORTTable) = False Then
            Errmessage = "ソート実行時にエラーが発生しました。"
            Call F_WriteLog2("ソート処理：［ソート実行］終了" _
                & "（" & Errmessage & "）", strLogFilePath, IndexStTick, True)
            Exit Function
        End If
        Call F_WriteLog2("ソート処理：［ソート実行］終了", strLogFilePath, IndexStTick, True)

        g_frmProgressBar.PROGRESSset()

        ' Logged against StartTick, so this line reflects the whole run rather than the last step.
        Call F_WriteLog2("ソート処理：終了", strLogFilePath, StartTick, True)
        Return True


    End Function

    '---------------------------------------------------------------------
    ' 関数名称  : F_SelectSortDataTable
    ' 機能概要  : ソートされた内容を元のテーブルに格納
    ' 返値　　　: 成否
    ' 機能詳細　: SQLのORDER BYにソートキーを指定してテーブルに内容を再格納
    '---------------------------------------------------------------------
    'ソート実行
    Public Function F_SelectSortDataTable(ByVal SORTList As T_SORTList, ByRef dtTable As DataTable) As Boolean

        ' The counters are Long but are narrowed with CInt for row and list indexing, so counts
        ' beyond the Integer range would fail in the conversion.
        Dim i As Long
        Dim strBuf As String = ""
        Dim Key As New T_SORTKeyItem
        Key.TableList = New List(Of String)
        Dim ArrDataRow() As DataRow
        Dim j As Long

        Dim sorttable As DataTable

        Try

            Dim rtn As Boolean = False

            ' For the first two default sort names, rtn ends True only when no row has a non-null
            ' ST_SakuinID above -1. For example, values {-1, null} give True, a single 0 gives
            ' False, and an empty table gives True. For any other name rtn stays False.
            If SORTList.SORTName = g_DefSortName(0) Or SORTList.SORTName = g_DefSortName(1) Then
                rtn = True
                For i = 0 To dtTable.Rows.Count - 1
                    If Not IsDBNull(dtTable.Rows(CInt(i)).Item("ST_SakuinID")) Then
                        ' Option Strict Off lets the Object value from the row be compared to -1
                        ' through late binding.
                        If dtTable.Rows(CInt(i)).Item("ST_SakuinID") > -1 Then
                            rtn = False
                            Exit For
                        End If
                    End If
                Next
            End If

            'ソートキーをSQLのORDER BYに渡す文字列の作成
            For i = 0 To SORTList.SORTKeyList.Count - 1
                'ソートキーの連結（カンマで繋ぐ）
                If strBuf <> "" Then
                    ' Keys are joined with ", " into one ORDER BY-style string, e.g. "ST_id_File
                    ' ASC" and "ST_id_Auto ASC" become "ST_id_File ASC, ST_id_Auto ASC".
                    strBuf = strBuf & ", "
                End If

                ' The swap only happens when the key text is exactly "ST_SakuinID ASC";
                ' "ST_SakuinID DESC" or different spacing is passed through unchanged. The
                ' replacement column holds strings, so it orders as text.
                If rtn = True And SORTList.SORTKeyList(CInt(i)).SortKey = "ST_SakuinID ASC" Then
                    strBuf = strBuf & "SUP_SakuinID ASC"
                Else
                    strBuf = strBuf & SORTList.SORTKeyList(CInt(i)).SortKey
                End If
            Next

            'ソートを行う
            '前の内容をコピー（テーブル構造のみ）して
            'その後、ソートされた内容を追加
            sorttable = dtTable.Clone()

            ' An empty filter selects every row, ordered by strBuf. A key naming a column the
            ' table lacks makes Select throw, which the Catch turns into False. The Clone above
            ' copies only the schema, so sorttable starts empty.
            ArrDataRow = dtTable.Select("", strBuf)
            ' UBound of an empty result is -1, so for zero rows the loop does nothing and an empty
            ' table with the same columns is returned.
            For j = 0 To UBound(ArrDataRow)
                ' ImportRow copies each row's values and row state into sorttable in the selected
                ' order.
                sorttable.ImportRow(ArrDataRow(CInt(j)))
            Next j

            'スワップ
            dtTable = sorttable

        Catch ex As Exception
            ' The swap is the last step inside Try, so on any exception dtTable still refers to
            ' the original, unsorted table.
            Return False
        End Try

        ' At this point the caller's variable refers to sorttable; any other reference to the old
        ' table still sees the rows in their previous order.
        Return True

    End Function

End Module
