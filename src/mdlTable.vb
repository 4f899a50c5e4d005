Option Strict Off
Option Explicit On

''' <summary>
''' 設定テーブル（実行ファイルのフォルダの Table フォルダ）の読み込み。
''' 索引IDテーブル・頭文字テーブル・画数順テーブル・外字ソートテーブル・片仮名テーブルは
''' 1行1項目で「検索文字＜タブ＞置換文字」、索引ID書式テーブルは1行1書式
''' （1行目 索引ID命令、2行目 頭文字命令、3行目 項目命令）。
''' 文字コードは Encoding.Default（BOM があればその文字コード）で読む。
''' </summary>
Module mdlTable

    ''' <summary>
    ''' テーブルフォルダの各テーブルを環境設定に読み込む
    ''' </summary>
    ''' <param name="TableFolder">[in]g_MYBasePath からのテーブルフォルダ名</param>
    ''' <param name="KankyoData">[out]テーブルを格納する環境設定</param>
    ''' <returns>成否（無いテーブルは空のまま）</returns>
    Public Function F_LoadTableFolder(ByVal TableFolder As String, ByRef KankyoData As T_KANKYO) As Boolean

        ' This relies on g_MYBasePath already ending with a separator.
        Dim FolderName As String = g_MYBasePath & TableFolder & "\"

        ' New lists are created on every call, so reloading replaces the old tables instead of
        ' adding to them. Each list exists even when its file is missing. TableNUMBERKUGIRI is
        ' always reset to the default, because no file read here sets it.
        KankyoData.TableFolder = TableFolder
        KankyoData.TableNUMBERKUGIRI = T_PARAini_KANKYO.Def_TableNUMBERKUGIRI
        KankyoData.TableGAIJIData = New List(Of T_TableList)
        KankyoData.TableKATAData = New List(Of T_TableList)
        KankyoData.TableSAKUIDData = New List(Of T_TableList)
        KankyoData.TableNUMBERData = New List(Of T_TableList)
        KankyoData.TableKASHIRAData = New List(Of T_TableList)
        KankyoData.TableSAKULAYOUTData = New List(Of String)

        ' Tables are read in this fixed order. The first read error returns False at once, and the
        ' tables after it stay as empty lists. A missing file is not an error.
        If F_ReadTableFile(FolderName & "外字ソートテーブル.txt", KankyoData.TableGAIJIData) = False Then Return False
        If F_ReadTableFile(FolderName & "片仮名テーブル.txt", KankyoData.TableKATAData) = False Then Return False
        If F_ReadTableFile(FolderName & "索引IDテーブル.txt", KankyoData.TableSAKUIDData) = False Then Return False
        If F_ReadTableFile(FolderName & "画数順テーブル.txt", KankyoData.TableNUMBERData) = False Then Return False
        If F_ReadTableFile(FolderName & "頭文字テーブル.txt", KankyoData.TableKASHIRAData) = False Then Return False

        '索引ID書式テーブル（1行1書式。空行も1つの書式）
        If F_ExistFile(FolderName & "索引ID書式テーブル.txt", False) = True Then
            Try
                Dim sr As New System.IO.StreamReader(FolderName & "索引ID書式テーブル.txt", System.Text.Encoding.Default)
                Try
                    Dim LineData As String = sr.ReadLine()
                    Do While LineData IsNot Nothing
                        KankyoData.TableSAKULAYOUTData.Add(LineData)
                        LineData = sr.ReadLine()
                    Loop
                Finally
                    ' The Finally closes the reader even if reading throws. The Catch then returns
                    ' False, and the lines already read stay in TableSAKULAYOUTData.
                    sr.Close()
                End Try
            Catch ex As Exception
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' 「検索文字＜タブ＞置換文字」のテーブルファイルを読む（空行は飛ばす。ファイルが無いときは何も足さない）
    ''' </summary>
    Public Function F_ReadTableFile(ByVal FileName As String, ByRef TableData As List(Of T_TableList)) As Boolean

        Dim OneTable As T_TableList
        Dim Fields() As String

        ' The list is not cleared, so rows are appended to whatever TableData already holds.
        If F_ExistFile(FileName, False) = False Then
            Return True
        End If

        Try
            Dim sr As New System.IO.StreamReader(FileName, System.Text.Encoding.Default)
            Try
                Dim LineData As String = sr.ReadLine()
                Do While LineData IsNot Nothing
                    ' Only truly empty lines are skipped. A line holding only spaces becomes a row
                    ' whose search text is those spaces.
                    If LineData <> "" Then
                        ' Only the first two fields are used. For example, "あ<tab>ア<tab>x" gives
                        ' "あ"→"ア", and a line with no tab gives an empty replacement. A line that
                        ' starts with a tab gives empty search text; that row is kept here, but
                        ' the replace functions skip it.
                        Fields = Split(LineData, vbTab)
                        ' The row is reset each time so that no field carries over from the
                        ' previous line.
                        OneTable = Nothing
                        OneTable.BeforeString = Fields(0)
                        If UBound(Fields) > 0 Then
                            OneTable.AfterString = Fields(1)
                        Else
                            OneTable.AfterString = ""
                        End If
                        ' This is the length in characters of the search text, as counted by Len.
                        OneTable.BeforeStrLength = Len(OneTable.BeforeString)
                        TableData.Add(OneTable)
                    End If
                    LineData = sr.ReadLine()
                Loop
            Finally
                sr.Close()
            End Try
        Catch ex As Exception
            ' On an I/O error the result is False, and the rows added before the error stay in
            ' TableData.
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Excel用変換テーブル読み込み
    ''' g_TABLEfolderName のテーブルを環境設定（g_B2iPARAData.Para_KANKYO）に読み込み、
    ''' frmMain が使うテーブル（g_SAKUIDTableData など）にも写す。
    ''' </summary>
    Public Sub F_LoadTable()

        ' The return value is ignored. After a failed read, the copies below still take whatever
        ' tables were loaded before it.
        Call F_LoadTableFolder(g_TABLEfolderName, g_B2iPARAData.Para_KANKYO)

        With g_B2iPARAData.Para_KANKYO
            ' Each call builds new lists, so the frmMain tables are separate list objects from
            ' those in Para_KANKYO.
            g_GAIJITableData = F_SetTableOneData(.TableGAIJIData)
            g_KATATableData = F_SetTableOneData(.TableKATAData)
            g_SAKUIDTableData = F_SetTableOneData(.TableSAKUIDData)
            g_NUMBERTableData = F_SetTableOneData(.TableNUMBERData)
            g_NUMBERTableKUGIRI = .TableNUMBERKUGIRI
            g_KASHIRATableData = F_SetTableOneData(.TableKASHIRAData)
            g_SAKULAYOUTTableData = New List(Of String)(.TableSAKULAYOUTData)
        End With

    End Sub

    ''' <summary>
    ''' 環境設定のテーブルを frmMain のテーブル形式（TableOneData）にする
    ''' </summary>
    Private Function F_SetTableOneData(ByVal TableData As List(Of T_TableList)) As List(Of TableOneData)

        ' Only the search and replacement texts are copied. BeforeStrLength is not carried into
        ' TableOneData.
        Dim OneData As TableOneData
        Dim ResultData As New List(Of TableOneData)

        For i As Integer = 0 To TableData.Count - 1
            OneData.SerchText = TableData(i).BeforeString
            OneData.ReplaceText = TableData(i).AfterString
            ResultData.Add(OneData)
        Next

        Return ResultData

    End Function

End Module
