''' <summary>
''' 機能：起動時の設定（frmMain_Load から呼ぶ）
''' </summary>
Module mdlStartSet

    ''' <summary>
    ''' Excel編集で使うシート名（SheetNameSet で設定）。F_MakeExcelFile に渡す形。
    ''' </summary>
    Public g_SheetNameList As New ArrayList

    '-----------------------------------------------------------------------------------------------------------
    '機能：実行ファイルパス設定
    '-----------------------------------------------------------------------------------------------------------
    Public Sub F_MYBasePathSet()
        ' Application.StartupPath has no trailing separator, so "\" is added here. Every path
        ' built from g_MYBasePath depends on this, so this must run before F_FNAMESet and
        ' F_INISet.
        g_MYBasePath = Application.StartupPath & "\"
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：外部参照ファイル名設定
    '   環境設定ファイル、Excel編集用ファイル、設定テーブル
    '-----------------------------------------------------------------------------------------------------------
    Public Sub F_FNAMESet()
        ' F_GetTempFolder fills TempPath from g_DefaultTempPath. The file names below are appended
        ' to it directly, with no separator added here.
        Dim TempPath As String = ""

        '環境設定ファイル（実行ファイルのフォルダ）
        g_KankyoSetFile = g_MYBasePath & "PropertyFile.ini"

        'Excel編集用の中間ファイルとExcelファイル（一時フォルダ）
        Call F_GetTempFolder(g_DefaultTempPath, TempPath)
        g_IMFileName = TempPath & "B2indexExcel.txt"
        g_ExcelFile = TempPath & "B2indexExcel.xls"

        '設定テーブル
        Call F_TableFNAMESet()
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：設定テーブルのファイル名設定（g_TABLEfolderName のフォルダ）
    '-----------------------------------------------------------------------------------------------------------
    Public Sub F_TableFNAMESet()
        ' This reads the current g_TABLEfolderName. It runs once from F_FNAMESet and again from
        ' F_INISet after the ini value is read, and the second call overwrites all five paths.
        Dim TablePath As String = g_MYBasePath & g_TABLEfolderName & "\"

        g_SAKUIDTable = TablePath & "索引IDテーブル.txt"
        g_KASHIRATable = TablePath & "頭文字テーブル.txt"
        g_SAKULAYOUTTable = TablePath & "索引ID書式テーブル.txt"
        g_NUMBERTable = TablePath & "画数順テーブル.txt"
        g_GAIJITable = TablePath & "外字ソートテーブル.txt"
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：Perl実行時込みパスの設定
    '   モリサワPerl（なければActivePerl 5.8.8）と ActivePerl
    '-----------------------------------------------------------------------------------------------------------
    Public Sub F_PerlPathSet()
        ' F_GetActivePerl588Path is tried only when F_GetJPerlPath returns False, and it writes
        ' into the same g_PerlPath. g_ActivePerlPath is set on every call, whichever Perl was
        ' found.
        If F_GetJPerlPath(g_PerlPath) = False Then
            Call F_GetActivePerl588Path(g_PerlPath)
        End If
        Call F_GetActivePerlPath(g_ActivePerlPath)
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：Excel編集で使うシート名設定
    '   索引情報ファイルを読み込むシート１つ
    '-----------------------------------------------------------------------------------------------------------
    Public Sub SheetNameSet()
        ' Clearing first means that calling this again still leaves exactly one sheet name instead
        ' of repeating it.
        g_SheetNameList.Clear()
        g_SheetNameList.Add("索引情報")
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：環境設定ファイル（g_KankyoSetFile）の読み込み
    '   [KANKYO] TableFolder        設定テーブルのフォルダ（実行ファイルのフォルダからの相対）
    '   [KANKYO] MakeIndexErrCheck  索引データ生成の前に索引情報ファイルの書式をチェックする
    '-----------------------------------------------------------------------------------------------------------
    Public Sub F_INISet()
        Dim TableFolder As String = ""

        ' The current folder name is passed as the default, so when the ini has no TableFolder key
        ' the folder stays as it was. g_KankyoSetFile must already be set by F_FNAMESet.
        Call F_GetIniFileValue(g_KankyoSetFile, "KANKYO", "TableFolder", g_TABLEfolderName, TableFolder)
        g_TABLEfolderName = TableFolder
        ' The table paths are rebuilt because the folder name may have just changed.
        Call F_TableFNAMESet()

        ' When the key is missing, the string "False" is stored.
        Call F_GetIniFileValue(g_KankyoSetFile, "KANKYO", "MakeIndexErrCheck", "False", g_MakeIndexErrCheck)
    End Sub

    '-----------------------------------------------------------------------------------------------------------
    '機能：Excelの有無（g_ExcleInstall, g_ExcleVersion を設定）
    '   戻り値        Out True:Excelあり
    '-----------------------------------------------------------------------------------------------------------
    Public Function ExcelCheck() As Boolean
        ' The result is kept in g_ExcleInstall so that later code can read it without checking
        ' again. F_ExcelCheck fills g_ExcleVersion.
        g_ExcleInstall = F_ExcelCheck(g_ExcleVersion)
        Return g_ExcleInstall
    End Function

End Module
