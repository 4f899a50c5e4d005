Imports System.Text

''' <summary>
''' ３．本文書き戻し（Run4_Compile）と、１→２→３の一括実行。
''' </summary>
<Collection("serial")>
Public Class Tab3Tests

    ''' <summary>索引抽出の結果（_ID ファイルと索引情報ファイル）を tab 3 の設定にする。</summary>
    Private Shared Function Extracted(ByVal d As String) As IndexDialogPara
        Dim p As IndexDialogPara = Tab1Tests.NewPara(d, True, False)
        Dim msg As String = ""
        g_gblnCancelFlag = False
        Assert.True(Tab1Tests.Run1(p, d, msg, 1), msg)
        p.P3_IDFileList = New ArrayList(p.P1_IDFileList)
        p.P3_BackFileList = New ArrayList
        For Each f As String In p.P1_IDFileList
            p.P3_BackFileList.Add(F_SetFileNameAdd(f, "_書戻"))
        Next
        p.P3_infoFileNameText = p.P1_outFileNameText
        Return p
    End Function

    Private Shared Function Run4(ByRef p As IndexDialogPara, ByVal d As String, ByRef msg As String) As Boolean
        Using prog As New frmProgress
            Return Run4_Compile(p, msg, prog, Path.Combine(d, "run4.log"), d & Path.DirectorySeparatorChar, 1)
        End Using
    End Function

    <Fact>
    Public Sub Run4_WritesTheEditedValuesBack_DropsDeletedTags_KeepsPageTagsOnlyWhenAsked()
        Dim d As String = Tab1Tests.NewDir()
        Dim p As IndexDialogPara = Extracted(d)
        ' 索引情報ファイルを編集：1_1 のよみ・印刷、2_1 の関係、1_2 は索引削除 Y
        Dim rows() As String = File.ReadAllLines(p.P3_infoFileNameText, Encoding.Default)
        Dim edits As New Dictionary(Of String, String()) From {
            {"1_1", {"1", "おうとう", "3", "桜桃"}}, {"1_2", {"11", "Y"}}, {"2_1", {"4", "3"}}}
        For r As Integer = 0 To rows.Length - 1
            Dim cols() As String = rows(r).Split(ChrW(9))
            Dim e As String() = edits(cols(7))
            For k As Integer = 0 To e.Length - 1 Step 2
                cols(CInt(e(k))) = e(k + 1)
            Next
            rows(r) = String.Join(ChrW(9), cols)
        Next
        File.WriteAllLines(p.P3_infoFileNameText, rows, Encoding.Default)
        Dim msg As String = ""

        p.P3_PageTagLeaveCheck = False
        Assert.True(Run4(p, d, msg), msg)

        Dim backA As String = File.ReadAllText(p.P3_BackFileList(0))
        Assert.Contains("<C 索引=""大"" よみ=""おうとう"" 印刷=""桜桃"">桜<C /索引>は春に咲く。", backA)
        Assert.Contains("梅は早春に咲く。", backA)
        Assert.DoesNotContain("<C POSI", backA)
        Assert.DoesNotContain(" id=", backA)
        Assert.Equal(1, backA.Split({"<C /索引>"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("<C 索引=""大"" よみ=""はな"" キー=""花"" 関係=3 分類=""植物"" m=Y>花<C /索引>", File.ReadAllText(p.P3_BackFileList(1)))

        ' ページ情報を残す
        p.P3_BackFileList = New ArrayList From {Path.Combine(d, "a_keep.txt"), Path.Combine(d, "b_keep.txt")}
        p.P3_PageTagLeaveCheck = True
        Assert.True(Run4(p, d, msg), msg)
        Dim keepA As String = File.ReadAllText(p.P3_BackFileList(0))
        Assert.Contains("<C POSI s=本文 p=13,13 b=2>梅は早春に咲く。", keepA)
        Assert.Contains("よみ=""おうとう""", keepA)
    End Sub

    <Fact>
    Public Sub Run4_MissingIDFile_FailsWithItsMessage()
        Dim d As String = Tab1Tests.NewDir()
        Dim p As IndexDialogPara = Extracted(d)
        File.Delete(p.P3_IDFileList(1))
        Dim msg As String = ""

        Assert.False(Run4(p, d, msg))
        Assert.Contains(p.P3_IDFileList(1), msg)
        Assert.False(File.Exists(p.P3_BackFileList(0)))
        Assert.Contains("▲", File.ReadAllText(Path.Combine(d, "run4.log")))
    End Sub

    ''' <summary>
    ''' 一括実行（mbatrun）：３タブとも印を付けると、tab 1 の入力だけから３タブの出力が全てできる。
    ''' frmMain の初期化（InitializeComponent, resx）、設定の読み込み（F_SetArrayList）、tab 2 の
    ''' Run2/Run3 とテーブル読み込み（F_FNAMESet, F_LoadTable）はほかの作業分なので、マージ後に通る。
    ''' </summary>
    <Fact>
    Public Sub Batch_AllThreeTabs_MakeEveryOutputFromTheTab1InputsAlone()
        Dim d As String = Tab1Tests.NewDir()
        Dim p As IndexDialogPara = Tab1Tests.NewPara(d, True, True)
        Dim saveBase As String = g_MYBasePath
        ' 終了時などのメッセージを閉じる
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler closer.Tick,
            Sub()
                Dim open As New List(Of System.Windows.Forms.Form)
                For Each frm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                    open.Add(frm)
                Next
                For Each frm As System.Windows.Forms.Form In open
                    If frm.GetType().FullName.Contains("MessageBox") Then
                        frm.DialogResult = System.Windows.Forms.DialogResult.OK
                        frm.Close()
                    End If
                Next
            End Sub
        Try
            g_MYBasePath = d & Path.DirectorySeparatorChar
            Dim table As String = Path.Combine(d, g_TABLEfolderName)
            Directory.CreateDirectory(table)
            F_FNAMESet()
            g_SAKUIDTable = Path.Combine(table, "索引IDテーブル.txt")
            g_KASHIRATable = Path.Combine(table, "頭文字テーブル.txt")
            g_SAKULAYOUTTable = Path.Combine(table, "索引ID書式テーブル.txt")
            g_NUMBERTable = Path.Combine(table, "画数順テーブル.txt")
            g_GAIJITable = Path.Combine(table, "外字ソートテーブル.txt")
            File.WriteAllText(g_SAKUIDTable, "大" & vbTab & "1" & vbCrLf & "中" & vbTab & "2" & vbCrLf, Encoding.Default)
            File.WriteAllText(g_KASHIRATable, "さ" & vbTab & "さ" & vbCrLf & "う" & vbTab & "う" & vbCrLf & "は" & vbTab & "は" & vbCrLf, Encoding.Default)
            File.WriteAllText(g_SAKULAYOUTTable, "【索引ID】" & vbCrLf & "【頭文字】" & vbCrLf & "【印刷】【ノンブル】" & vbCrLf, Encoding.Default)
            File.WriteAllText(g_NUMBERTable, "", Encoding.Default)
            File.WriteAllText(g_GAIJITable, "", Encoding.Default)
            F_LoadTable()

            Using f As New frmMain
                f.F_DefaultSet()
                For i As Integer = 0 To 1
                    f.P1_InFileList.Items.Add(p.P1_InFileList(i))
                    f.P1_IDFileList.Items.Add(p.P1_IDFileList(i))
                    f.P1_MarkerFileList.Items.Add(p.P1_MarkerFileList(i))
                    f.P3_IDFileList.Items.Add(p.P1_IDFileList(i))
                    f.P3_BackFileList.Items.Add(F_SetFileNameAdd(p.P1_IDFileList(i), "_書戻"))
                Next
                f.P1_IDUSECheck.Checked = True
                f.P1_MarkerUSECheck.Checked = True
                f.P1_outFileNameText.Text = p.P1_outFileNameText
                f.P2_inFileNameText.Text = p.P1_outFileNameText
                f.P2_outFileNameText.Text = Path.Combine(d, "索引データ.txt")
                f.P3_infoFileNameText.Text = p.P1_outFileNameText
                f.mtab1.Checked = True
                f.mtab2.Checked = True
                f.mtab3.Checked = True

                closer.Start()
                f.mbatrun_Click(f, EventArgs.Empty)
                closer.Stop()

                For Each made As String In {p.P1_outFileNameText, p.P1_IDFileList(0), p.P1_IDFileList(1), p.P1_MarkerFileList(0),
                                            p.P1_MarkerFileList(1), f.P2_outFileNameText.Text, f.P3_BackFileList.Items(0), f.P3_BackFileList.Items(1)}
                    Assert.True(F_ExistFile(made, True), made)
                Next
                ' 編集なしの書戻しは元の索引タグ（id なし）
                Assert.Contains("<C 索引=""中"" よみ=""うめ"" 関係=1 ノンブル=Y>早春<C /索引>", File.ReadAllText(f.P3_BackFileList.Items(0)))
            End Using
        Finally
            closer.Dispose()
            g_MYBasePath = saveBase
        End Try
    End Sub

End Class
