Imports System.Text

''' <summary>
''' １．索引抽出（Run1_Compile）と、実行処理共通のログ・出力チェック・一時ファイル削除。
''' </summary>
<Collection("serial")>
Public Class Tab1Tests

    ' MC-B2 テキスト２本：ページ情報 &lt;C POSI s= p= b=&gt; と索引タグ（属性は F_SakuinData の読む並び）
    Friend Const TextA As String =
        "<C POSI s=本文 p=12,12 b=1>桜の話" & vbCrLf &
        "<C 索引=""大"" よみ=""さくら"" 印刷=""桜"">桜<C /索引>は春に咲く。" & vbCrLf &
        "<C POSI s=本文 p=13,13 b=2>梅は<C 索引=""中"" よみ=""うめ"" 関係=1 ノンブル=Y>早春<C /索引>に咲く。" & vbCrLf
    ''' <summary>
    ''' TextB has one tag carrying キー, 分類 and m=Y. It follows a POSI with p=20 b=1 on the same line,
    ''' so its row takes page 20 and column 1; the second POSI comes after the tag.
    ''' </summary>
    Friend Const TextB As String =
        "<C POSI s=本文 p=20,20 b=1><C 索引=""大"" よみ=""はな"" キー=""花"" 分類=""植物"" m=Y>花<C /索引>" & vbCrLf &
        "<C POSI s=本文 p=21,21 b=1>おわり" & vbCrLf

    ''' <summary>
    ''' This follows the same pattern as the other test classes' folder helpers with its own prefix;
    ''' being Friend Shared, other classes in the project can call it.
    ''' </summary>
    Friend Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "b2i_tab13_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>入力２本（a.txt, b.txt）と、画面で追加したときと同じ _ID / _マーカー の名前。</summary>
    Friend Shared Function NewPara(ByVal d As String, ByVal UseID As Boolean, ByVal UseMarker As Boolean) As IndexDialogPara
        Dim p As New IndexDialogPara
        p.P1_InFileList = New ArrayList
        p.P1_IDFileList = New ArrayList
        p.P1_MarkerFileList = New ArrayList
        ' Each input is written in Encoding.Default, and its ID and proofing names are built from
        ' its base name in the same folder: a.txt gives a_ID.txt and a_マーカー.txt. Entry i of all
        ' three ArrayLists belongs to input i.
        For Each pair As String() In {New String() {"a.txt", TextA}, New String() {"b.txt", TextB}}
            Dim f As String = Path.Combine(d, pair(0))
            File.WriteAllText(f, pair(1), Encoding.Default)
            p.P1_InFileList.Add(f)
            p.P1_IDFileList.Add(Path.Combine(d, Path.GetFileNameWithoutExtension(f) & "_ID.txt"))
            p.P1_MarkerFileList.Add(Path.Combine(d, Path.GetFileNameWithoutExtension(f) & "_マーカー.txt"))
        Next
        ' These flags decide whether the ID and proofing files are produced; their names are
        ' filled in either way.
        p.P1_IDUSECheck = UseID
        p.P1_MarkerUSECheck = UseMarker
        p.P1_outFileNameText = Path.Combine(d, "索引情報.txt")
        Return p
    End Function

    Friend Shared Function Run1(ByRef p As IndexDialogPara, ByVal d As String, ByRef msg As String, ByRef logNo As Integer) As Boolean
        ' Using disposes the progress form even if Run1_Compile throws. The temp folder is d with
        ' a trailing separator, the log is run.log in d, and logNo is ByRef so the caller sees the
        ' counter after the run.
        Using prog As New frmProgress
            Return Run1_Compile(p, msg, prog, Path.Combine(d, "run.log"), d & Path.DirectorySeparatorChar, logNo)
        End Using
    End Function

    <Fact>
    Public Sub Run1_TwoFiles_GiveOneRowPerTagWithPageInfo_IDAndProofingFiles_AndALog()
        Dim d As String = NewDir()
        Dim p As IndexDialogPara = NewPara(d, True, True)
        Dim msg As String = ""
        Dim logNo As Integer = 1
        ' The cancel flag is shared global state that Run1_Cancelled_StopsWithoutOutput sets, so
        ' it is cleared before running.
        g_gblnCancelFlag = False

        ' Expected rows, traced: TextA's first tag follows the POSI with p=12 b=1, giving 12 and
        ' 1. Its second tag follows p=13 b=2 on the same line; 関係=1 fills the fifth field and
        ' ノンブル=Y the sixth. TextB's m=Y sets the last field, and its id restarts as 2_1. msg
        ' becomes the failure message.
        Assert.True(Run1(p, d, msg, logNo), msg)

        ' 13項目（g_IndexInfoTitleV322）、id は ファイル番号_タグ番号、ノンブル番号と段番号は直前の POSI
        Assert.Equal({
            "大" & vbTab & "さくら" & vbTab & "" & vbTab & "桜" & vbTab & "" & vbTab & "N" & vbTab & "" & vbTab & "1_1" & vbTab & "桜" & vbTab & "12" & vbTab & "1" & vbTab & "N" & vbTab & "N",
            "中" & vbTab & "うめ" & vbTab & "" & vbTab & "" & vbTab & "1" & vbTab & "Y" & vbTab & "" & vbTab & "1_2" & vbTab & "早春" & vbTab & "13" & vbTab & "2" & vbTab & "N" & vbTab & "N",
            "大" & vbTab & "はな" & vbTab & "花" & vbTab & "" & vbTab & "" & vbTab & "N" & vbTab & "植物" & vbTab & "2_1" & vbTab & "花" & vbTab & "20" & vbTab & "1" & vbTab & "N" & vbTab & "Y"},
            File.ReadAllLines(p.P1_outFileNameText, Encoding.Default))

        ' In the ID file, each start tag gets id="file_tag" just before its closing ">", while the
        ' POSI tags and the other text stay as written.
        Dim idA As String = File.ReadAllText(p.P1_IDFileList(0))
        Assert.Contains("<C 索引=""大"" よみ=""さくら"" 印刷=""桜"" id=""1_1"">桜<C /索引>", idA)
        Assert.Contains("<C 索引=""中"" よみ=""うめ"" 関係=1 ノンブル=Y id=""1_2"">早春<C /索引>", idA)
        Assert.Contains("<C POSI s=本文 p=13,13 b=2>", idA)
        Assert.Contains("m=Y id=""2_1"">花", File.ReadAllText(p.P1_IDFileList(1)))

        ' In the proofing file, <C 索引 …> becomes <S …> with the same attributes and no id, and <C
        ' /索引> becomes </S>.
        Dim markerA As String = File.ReadAllText(p.P1_MarkerFileList(0))
        Assert.Contains("<S 索引=""大"" よみ=""さくら"" 印刷=""桜"">桜</S>は春に咲く。", markerA)
        Assert.DoesNotContain("<C 索引=", markerA)
        Assert.True(File.Exists(p.P1_MarkerFileList(1)))

        ' ログ：渡された番号の続きから１行ずつ
        Assert.True(logNo > 1)
        Dim log As String = File.ReadAllText(Path.Combine(d, "run.log"))
        ' Each log line is number, tab, process name, tab, message. The returned logNo is the
        ' number on a line whose message starts with ○, and the line numbered 2 shows that
        ' numbering went past the first line.
        Assert.Contains(CStr(logNo) & vbTab & "索引抽出処理" & vbTab & "○", log)
        Assert.Contains("2" & vbTab & "索引抽出処理", log)

        ' 索引の囲む文字列の中のページ情報タグは、属性が無くても外れ、後ろの文字は残る
        File.WriteAllText(p.P1_InFileList(1), "<C 索引=""大"" よみ=""もも"">桃<C POSI>花<C POSI s=本文 p=2,2 b=1>杏<C /索引>" & vbCrLf, Encoding.Default)
        ' p and logNo are reused, so this second run appends to the same run.log with its
        ' numbering continued.
        Assert.True(Run1(p, d, msg, logNo), msg)
        Assert.Equal("桃花杏", File.ReadAllLines(p.P1_outFileNameText, Encoding.Default)(2).Split(ChrW(9))(8))
    End Sub

    <Fact>
    Public Sub Run1_WithoutIDAndProofing_LeavesThoseOut_AndCheckOutFileSortsTheOutputs()
        Dim d As String = NewDir()
        Dim p As IndexDialogPara = NewPara(d, False, False)
        Dim msg As String = ""
        g_gblnCancelFlag = False

        Assert.True(Run1(p, d, msg, 1), msg)

        For i As Integer = 0 To 1
            ' With both flags off, neither the ID file nor the proofing file may exist for either
            ' input.
            Assert.False(File.Exists(p.P1_IDFileList(i)))
            Assert.False(File.Exists(p.P1_MarkerFileList(i)))
        Next
        ' id は ID属性付加ファイルを作らなくても付く
        Assert.Equal("2_1", File.ReadAllLines(p.P1_outFileNameText, Encoding.Default)(2).Split(ChrW(9))(7))

        Dim ok As String = "", ng As String = ""
        ' ok receives the produced output path, and ng stays empty when nothing expected is
        ' missing; True is returned in both calls, even when ng gets filled.
        Assert.True(F_CheckOutFile(1, p, ok, ng, msg))
        Assert.Equal(p.P1_outFileNameText, ok)
        Assert.Equal("", ng)
        ' 一括実行は同じ文字列で続けて受ける：作られていない ID属性付加ファイルは ng に追記
        p.P1_IDUSECheck = True
        ' ok and ng already hold text from the first call, so new entries follow a vbCrLf: ok
        ' repeats the output path, and ng lists both ID files.
        Assert.True(F_CheckOutFile(1, p, ok, ng, msg))
        Assert.Equal(p.P1_outFileNameText & vbCrLf & p.P1_outFileNameText, ok)
        Assert.Equal(p.P1_IDFileList(0) & vbCrLf & p.P1_IDFileList(1), ng)
    End Sub

    <Fact>
    Public Sub Run1_Cancelled_StopsWithoutOutput()
        Dim d As String = NewDir()
        Dim p As IndexDialogPara = NewPara(d, True, True)
        Dim msg As String = ""
        g_gblnCancelFlag = True
        Try
            ' The flag is set before the call, so the run returns False, writes no output and
            ' still records the interruption in run.log.
            Assert.False(Run1(p, d, msg, 1))
        Finally
            ' The flag is reset in Finally so a failed assertion cannot leave later tests
            ' cancelled.
            g_gblnCancelFlag = False
        End Try
        Assert.False(File.Exists(p.P1_outFileNameText))
        Assert.Contains("△処理が中断されました。", File.ReadAllText(Path.Combine(d, "run.log")))
    End Sub

    <Fact>
    Public Sub UnpairedTags_StopBeforeTheRunWithTheTagCount()
        Dim d As String = NewDir()
        Dim p As IndexDialogPara = NewPara(d, True, True)
        File.AppendAllText(p.P1_InFileList(1), "<C 索引=""小"" よみ=""み"">実", Encoding.Default)
        ' These globals point the settings check at d and are restored in Finally.
        Dim saveBase As String = g_MYBasePath, saveTable As String = g_SAKUIDTable
        Try
            ' 設定テーブルのフォルダと索引IDテーブル（F_CheckTableFolder）
            g_MYBasePath = d & Path.DirectorySeparatorChar
            Directory.CreateDirectory(Path.Combine(d, g_TABLEfolderName))
            g_SAKUIDTable = Path.Combine(d, g_TABLEfolderName, "索引IDテーブル.txt")
            File.WriteAllText(g_SAKUIDTable, "大" & vbTab & "1" & vbCrLf, Encoding.Default)
            Dim msg As String = "", tagError As Boolean, exist As New ArrayList

            ' False together with tagError = True marks a pairing failure; the message names the
            ' file and its total of 2 start tags.
            Assert.False(F_TabErrorCheck1(p, msg, tagError, Path.Combine(d, "TagCount.txt"), exist))
            Assert.True(tagError)
            Assert.Contains("開始タグ数(2個)", msg)
            Assert.Contains(p.P1_InFileList(1), msg)
            ' 詳細（F_OpenTextEditor で開く報告）：ずれた行
            Assert.Contains("3行目=開始タグ(2個) と 終了タグ(1個) の個数が異なっています。", File.ReadAllText(Path.Combine(d, "TagCount.txt")))
        Finally
            g_MYBasePath = saveBase
            g_SAKUIDTable = saveTable
        End Try
    End Sub

    ''' <summary>
    ''' 実行ボタン（RunBut0）：前の出力ファイルがあれば削除の確認に「はい」で消して抽出し、
    ''' ログ「ログファイル_1索引抽出.log」が実行を残す。
    ''' </summary>
    <Fact>
    Public Sub RunBut0_OverAnOldOutput_AsksThenExtracts_AndLogs()
        Dim frm As frmMain = F_StartMain()
        Try
            ' The form's three list boxes are filled from NewPara's lists, so they stay
            ' index-aligned, and the ID and proofing options are off.
            Dim p As IndexDialogPara = NewPara(WorkDir, False, False)
            For i As Integer = 0 To 1
                frm.P1_InFileList.Items.Add(p.P1_InFileList(i))
                frm.P1_IDFileList.Items.Add(p.P1_IDFileList(i))
                frm.P1_MarkerFileList.Items.Add(p.P1_MarkerFileList(i))
            Next
            frm.P1_IDUSECheck.Checked = False
            frm.P1_MarkerUSECheck.Checked = False
            frm.P1_outFileNameText.Text = p.P1_outFileNameText
            ' An existing output file makes the button ask before deleting it. F_AnswerMessages
            ' answers with Yes and returns the message texts it saw, in order.
            File.WriteAllText(p.P1_outFileNameText, "前の出力")

            Dim messages As List(Of String) = F_AnswerMessages(Sub() frm.RunBut0.PerformClick(), System.Windows.Forms.DialogResult.Yes)

            Assert.Contains("以下のファイルを削除してよろしいですか？", messages(0))
            Assert.Contains("処理が終了しました。", messages(messages.Count - 1))
            ' Three lines means one row per tag in TextA and TextB, and none of the old text
            ' remains.
            Assert.Equal(3, File.ReadAllLines(p.P1_outFileNameText, Encoding.Default).Length)
            Dim temp As String = ""
            ' The log is kept in the folder F_GetTempFolder gives for g_DefaultTempPath, under a
            ' fixed name, and the button's run numbers it from 1.
            F_GetTempFolder(g_DefaultTempPath, temp)
            Dim log As String = File.ReadAllText(temp & "ログファイル_1索引抽出.log")
            Assert.Contains("1" & vbTab & "索引抽出処理" & vbTab & "□処理開始", log)
            Assert.Contains("索引抽出処理" & vbTab & "□処理終了", log)
        Finally
            F_CloseMain(frm)
        End Try
    End Sub

    <Fact>
    Public Sub TempFileDelete_AfterARunKeepsTheLogs_AtStartAndExitClearsAll()
        Dim temp As String = ""
        F_GetTempFolder(g_DefaultTempPath, temp)
        Dim logFile As String = temp & "ログファイル_1索引抽出.log"
        Dim work As String = ""
        ' work receives a temp file name from F_GetTempFile, based on x.txt in the same folder as
        ' the log.
        F_GetTempFile(temp & "x.txt", work)
        F_WriteLogFile(logFile, "索引抽出処理", 1, "□処理開始")

        ' False removes the work file but keeps the log; True then clears the log as well.
        F_TempFileDelete(False)
        Assert.True(File.Exists(logFile))
        Assert.False(File.Exists(work))

        F_TempFileDelete(True)
        Assert.False(File.Exists(logFile))
    End Sub

End Class
