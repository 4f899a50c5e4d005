Imports System.Text

''' <summary>
''' この機械に無い Windows の部品（stubs/ の代わりのもの）を通した、ジョブの使う共通処理。
''' 代わりのものは stubs/build.sh で作り、テストの出力フォルダに置かれる。
''' </summary>
<Collection("serial")>
Public Class StubsTests

    ''' <summary>
    ''' Each call makes a new folder under the system temp path, named with a GUID in "N" form (32
    ''' hex digits, no hyphens), so no two runs share files; nothing here deletes the folder
    ''' afterwards.
    ''' </summary>
    Private Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_stubs_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    '開いたファイルの記録（opener.sh が STUB_OPEN_LOG に書き足す）の no 行目を、書かれるまで待って返す
    Private Shared Function WaitOpened(ByVal LogFile As String, ByVal no As Integer) As String
        ' A separate process appends to the log, so the file may be missing or still short when
        ' first checked; this polls up to 100 times at 100 ms, about 10 seconds in all. no is
        ' 1-based, so no = 2 returns index 1.
        For i As Integer = 1 To 100
            If File.Exists(LogFile) AndAlso File.ReadAllLines(LogFile).Length >= no Then Return File.ReadAllLines(LogFile)(no - 1)
            System.Threading.Thread.Sleep(100)
        Next
        ' On timeout an empty string is returned, so the caller's Assert.Equal fails showing ""
        ' instead of an exception being thrown here.
        Return ""
    End Function

    <Fact>
    Public Sub IniFile_JapaneseValueIsStoredInTheFile_MissingKeyGivesDefault()
        Dim d As String = NewDir()
        Dim ini As String = Path.Combine(d, "設定.b2i")
        Dim v As String = ""

        ' The same key is written twice with another section added in between, so the file check
        ' below can show the second write replaced the line in place instead of appending a new
        ' one.
        Assert.True(F_WriteIniFileValue(ini, "索引設定", "出力ファイル", "旧.txt"))
        Assert.True(F_WriteIniFileValue(ini, "EXCEL", "SORTMODE", "True"))
        Assert.True(F_WriteIniFileValue(ini, "索引設定", "出力ファイル", "索引データ（第1章）.txt"))

        '別の読み手がファイルそのものを読んでも、書いた値がそこにある（上書きで行は増えない）
        Dim lines() As String = File.ReadAllLines(ini, Encoding.UTF8)
        ' An index difference of exactly 1 means the value line sits directly under "[索引設定]". The
        ' file is read back as UTF-8, so the Japanese section, key and value have to survive that
        ' decoding.
        Assert.Equal(1, Array.IndexOf(lines, "出力ファイル=索引データ（第1章）.txt") - Array.IndexOf(lines, "[索引設定]"))
        Assert.Single(lines, Function(l) l.StartsWith("出力ファイル="))

        Assert.True(F_GetIniFileValue(ini, "索引設定", "出力ファイル", "", v))
        Assert.Equal("索引データ（第1章）.txt", v)
        ' Reading still returns True when the key is absent, and v takes the given default; the
        ' next call expects the same for a file that does not exist.
        Assert.True(F_GetIniFileValue(ini, "索引設定", "無いキー", "既定値", v))
        Assert.Equal("既定値", v)
        Assert.True(F_GetIniFileValue(Path.Combine(d, "無い.b2i"), "索引設定", "出力ファイル", "既定値", v))
        Assert.Equal("既定値", v)
    End Sub

    <Fact>
    Public Sub OpenFile_Pdf_And_OpenTextEditor_StartTheOpenerWithTheFile()
        Dim d As String = NewDir()
        ' The test output folder supplies the guide PDF copied below, and it is put first on PATH
        ' so the notepad.exe there is found before any other.
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim log As String = Path.Combine(d, "opened.log")
        Dim envPath As String = Environment.GetEnvironmentVariable("PATH")
        'notepad.exe はテストの出力フォルダにある
        Environment.SetEnvironmentVariable("STUB_OPEN_LOG", log)
        Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & envPath)
        Try
            'ヘルプの PDF はプログラムの横にある。プログラムと同じく "\" でつないだ日本語の名前に写して開く
            Dim pdf As String = d & "\利用の手引き.pdf"
            File.Copy(Path.Combine(bin, "B2-IndexUsersGuide.pdf"), pdf)
            Dim txt As String = Path.Combine(d, "索引 チェック結果.txt")
            File.WriteAllText(txt, "エラー位置=エラー内容")

            Assert.True(F_OpenFile(pdf))
            Assert.Equal(Path.Combine(d, "利用の手引き.pdf"), WaitOpened(log, 1))
            Assert.True(F_OpenTextEditor(txt))
            Assert.Equal(txt, WaitOpened(log, 2))
        Finally
            ' Both variables are process-wide, so they are restored even on failure to keep later
            ' tests in the serial collection unaffected.
            Environment.SetEnvironmentVariable("STUB_OPEN_LOG", Nothing)
            Environment.SetEnvironmentVariable("PATH", envPath)
        End Try
    End Sub

    <Fact>
    Public Sub CheckSakuinFile_SizesProgressFromLineCount_AndWritesTheIniReport()
        Dim d As String = NewDir()
        Dim info As String = Path.Combine(d, "索引情報.txt")
        Dim report As String = Path.Combine(d, "チェック結果.txt")
        ' This is four lines of 13 tab-separated fields, and the third line is empty; the second
        ' row holds "x" in its fifth field, which the report names 「関係」.
        File.WriteAllText(info,
            "あ" & vbTab & "あい" & vbTab & "" & vbTab & "" & vbTab & "1" & vbTab & "N" & vbTab & "" & vbTab & "1_1" & vbTab & "愛" & vbTab & "3" & vbTab & "" & vbTab & "N" & vbTab & "Y" & vbLf &
            "あ" & vbTab & "あう" & vbTab & "" & vbTab & "" & vbTab & "x" & vbTab & "N" & vbTab & "" & vbTab & "1_2" & vbTab & "会う" & vbTab & "4" & vbTab & "" & vbTab & "N" & vbTab & "N" & vbLf &
            vbLf &
            "あ" & vbTab & "あお" & vbTab & "" & vbTab & "" & vbTab & "" & vbTab & "N" & vbTab & "" & vbTab & "1_3" & vbTab & "青" & vbTab & "5" & vbTab & "" & vbTab & "N" & vbTab & "N" & vbLf,
            Encoding.Default)
        ' Only "あ" is in the ID table, matching every row's first field. The cancel flag is shared
        ' global state, so it is cleared before the check.
        g_SAKUIDTableData = New List(Of TableOneData) From {New TableOneData With {.SerchText = "あ"}}
        g_gblnCancelFlag = False
        Dim prog As New frmProgress
        Try
            ' False is expected for this file, whose second row holds "x" in 関係.
            Assert.False(F_CheckSakuinFile(info, report, prog))
            '4 行のファイル: 最大値は行数 + 1
            Assert.Equal(5, prog.ProBar.Maximum)
        Finally
            prog.Dispose()
        End Try
        Dim v As String = ""
        ' The report is INI-shaped: the section is the info file's name and the key names the row
        ' and field. The return value is ignored, and if v stays "" the Contains check fails.
        F_GetIniFileValue(report, "索引情報.txt", "2行目の「関係」", "", v)
        Assert.Contains("「x」", v)
    End Sub

    <Fact>
    Public Sub ExcelCheck_ReturnsTrueWithVersion()
        Dim ver As String = ""
        ' The version comes back through the ByRef argument, so an empty one fails the test even
        ' when True is returned.
        Assert.True(F_ExcelCheck(ver))
        Assert.NotEqual("", ver)
    End Sub

    <Fact>
    Public Sub RaedToEndFile_ReadsAnsiShiftJisAndUnicodeFiles_AndConvertsUnicodeToAnsi()
        Dim d As String = NewDir()
        ' The text mixes a tag, full-width letters and an escaped "\<", so any loss in decoding
        ' shows in the equality check.
        Dim text As String = "<C 索引=あい>愛<C /索引>" & vbCrLf & "第二行 ＡＢＣ \< 表示"
        Dim s As String = ""
        Dim n As Integer = 0
        ' The same text is written as UTF-8 without a BOM, as code page 932 and as UTF-16
        ' (Encoding.Unicode). n numbers the files, so "本文ファイル3.txt" is the UTF-16 file reused
        ' below.
        For Each enc As Encoding In New Encoding() {New UTF8Encoding(False), Encoding.GetEncoding(932), Encoding.Unicode}
            n += 1
            Dim f As String = Path.Combine(d, "本文ファイル" & n & ".txt")
            File.WriteAllText(f, text, enc)
            s = ""
            Assert.True(F_RaedToEndFile(f, s, True))
            Assert.Equal(text, s)
        Next
        'Unicode から ANSI（Encoding.Default で読む）へ
        s = ""
        ' With the last argument False, the UTF-16 file goes through the ANSI conversion, and the
        ' test still expects the identical string.
        Assert.True(F_RaedToEndFile(Path.Combine(d, "本文ファイル3.txt"), s, False))
        Assert.Equal(text, s)
    End Sub

End Class
