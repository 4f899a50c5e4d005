' Reads tagged text in which index entries are marked as <C 索引=...>text<C /索引> and page positions
' as <C POSI ...>, and turns them into T_SakuinElement records, tab-separated list files and
' rewritten tag text. Almost every routine first swaps the escapes \\, \< and \> for full-width
' placeholder markers, does its splitting and regex work, and then puts the escapes back, so
' escaped brackets are never read as tag delimiters. F_ReadGetIndex and F_ReadGetIndex3 gather the
' text of each index tag, together with the page position in force where it starts, into
' T_PickInfo items; F_SakuinData then parses each tag's attributes and F_NumData parses a POSI
' tag. F_MakeReplaceTable2 builds "old tag<TAB>new tag" pairs, which F_ReplaceID, F_ReplaceID2 and
' F_ReplaceID3 apply to a file. Failures are reported as a False result plus a message in a ByRef
' string.
Option Compare Binary
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The module holds no fields, so its functions share no state. Each one works on local strings and
''' files, apart from the ByRef TagNo counter of F_AddId and the lists that callers pass in.
''' </summary>
Module mdlExecution

    ''' <summary>
    ''' Holds three strings for one index tag: the opening tag text, Sakuin, and the closing tag
    ''' text.
    ''' </summary>
    Public Structure T_MakeIndexTag
        Public StartTag As String
        Public Sakuin As String
        Public EndTag As String
    End Structure

    ''' <summary>
    ''' Pairs one index tag's raw text with a page position. F_ReadGetIndex and F_ReadGetIndex3 fill
    ''' a list of these, and each item is later passed to F_SakuinData.
    ''' </summary>
    Public Structure T_PickInfo
        ''' <summary>
        ''' The page position that was current when the index tag's start tag was reached: the last
        ''' POSI tag parsed before it, or the defaults set in F_ReadGetIndex3.
        ''' </summary>
        Dim CPOSI As T_CPOSI
        ''' <summary>
        ''' The start tag with its attributes, followed by the tag's enclosed text with nested tags
        ''' removed; the readers append the end tag before parsing.
        ''' </summary>
        Dim SakuData As String

    End Structure

    ''' <summary>
    ''' メイン書き込み処理の中でコールする
    ''' </summary>
    ''' <param name="flg"></param>
    ''' <remarks></remarks>
    Sub F_MainAddKome(Optional ByVal flg As Boolean = False)

    End Sub


    ''' <summary>
    ''' Accepts the table only when every row's 関係 value is empty or a whole number from 0 to 9. For
    ''' example, "12" passes the first-character digit test but fails the range test. Any value that
    ''' CInt cannot convert, or a missing column, ends in the Catch and gives the same message.
    ''' </summary>
    Function F_CheckKankei(ByVal datatable As DataTable, ByRef Errmessage As String) As Boolean
        Dim rw As System.Data.DataRow

        Dim flg As Boolean
        ' Starts False so that a table with no rows is reported as invalid.
        flg = False
        Try
            For Each rw In datatable.Rows
                ' Reset to True for each row, so only a failing row can leave the loop with False.
                flg = True
                If rw("関係").ToString = "" Then
                Else
                    ' CChar keeps just the first character, so this test only rules out values
                    ' that do not begin with a numeric character; the whole value is range-checked
                    ' next.
                    If Not System.Char.IsNumber(CChar(rw("関係"))) Then
                        flg = False
                        Exit For
                    Else
                        If CInt(rw("関係").ToString) < 0 Or 9 < CInt(rw("関係").ToString) Then
                            flg = False
                            Exit For
                        End If
                    End If
                End If

            Next
            If flg = False Then
                Errmessage = "索引情報一覧の関係の値が正しくありません。"
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Errmessage = "索引情報一覧の関係の値が正しくありません。"
            Return False
        End Try
    End Function


    ''' <summary>
    ''' 読みの先頭文字を調べ、あ、か、さ、ア、カ、サ列なども調べる
    ''' </summary>
    ''' <param name="MOJI">読みの文字列</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_SHIIN(ByVal MOJI As String) As String

        ' InStr looks for the whole argument inside each row string, so input longer than one
        ' character only matches if it appears as a run in that string. Option Compare Binary
        ' keeps hiragana and katakana apart. Input found in no row, such as ん, gives "ー". An empty
        ' argument gives "あ", because InStr reports a match at position 1 for an empty search
        ' string.
        Dim str As String
        ' Example: "が" is in the first row, so the result is "あ"; "ヅ" is in the katakana u-row, so
        ' the result is "ウ".
        If InStr(1, "あぁかがさざただなはばぱまやゃらわ", MOJI) > 0 Then
            str = "あ"
        ElseIf InStr(1, "いぃきぎしじちぢにひびぴみり", MOJI) > 0 Then
            str = "い"
        ElseIf InStr(1, "うぅくぐすずつづっぬふぶぷむゆゅる", MOJI) > 0 Then
            str = "う"
        ElseIf InStr(1, "えぇけげせぜてでねへべぺめれ", MOJI) > 0 Then
            str = "え"
        ElseIf InStr(1, "おぉこごそぞとどのほぼぽもよょろを", MOJI) > 0 Then
            str = "お"
        ElseIf InStr(1, "アァカガサザタダナハバパマヤャラワ", MOJI) > 0 Then
            str = "ア"
        ElseIf InStr(1, "イィキギシジチヂニヒビピミリ", MOJI) > 0 Then
            str = "イ"
        ElseIf InStr(1, "ウゥヴクグスズツヅッヌフブプムユュル", MOJI) > 0 Then
            str = "ウ"
        ElseIf InStr(1, "エェケゲセゼテデネヘベペメレ", MOJI) > 0 Then
            str = "エ"
        ElseIf InStr(1, "オォコゴソゾトドノホボポモヨョロヲ", MOJI) > 0 Then
            str = "オ"
        Else
            str = "ー"
        End If

        Return str
    End Function
    ''' <summary>
    ''' 索引ID属性名が大・中・小、図表・人物、A~Jかチェック
    ''' </summary>
    ''' <param name="ID">索引ID属性名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_CheckTableID(ByVal ID As String) As Boolean

        Dim i As Integer = 0
        ' UCase is applied to the ID only, so "a" is accepted as "A". Multi-character IDs such as
        ' "図表" must match exactly.
        Dim IDArray() As String = {"大", "図表", "事項", "中", "人物", "小", "A", "B", _
            "C", "D", "E", "F", "G", "H", "I", "J"}
        For i = 0 To UBound(IDArray)
            If UCase(ID) = IDArray(i) Then
                Return True
            End If
        Next

        Return False

    End Function

#Region "２．索引対象候補をテキストファイルに出力"

    ''' <summary>
    ''' 「２．索引対象候補をテキストファイルに出力」で、入力ファイルの書式チェック
    ''' Mode-->Ｆ/Ｆ３：０、デフォルト
    '''        Ｆ２：１
    ''' </summary>
    ''' <param name="FileName">入力ファイル</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_ErrCheckTextLoad(ByVal FileName As String, ByRef ErrMessage As String, Optional ByVal Mode As Integer = 0) As Boolean

        ' Each line of the temp file is read, split on tabs, and checked column by column; the
        ' first failing rule sets ErrMessage and returns False.
        Dim line As String
        Dim outtxt As New List(Of String)
        Dim i As Integer = 0
        Dim tmpin() As String = Nothing
        Dim tmpinfilename As String = ""

        ' Only a temp file name is taken here. When Mode is 0, that file is rebuilt from FileName
        ' by F_MakeTempInfoFile; with any other Mode, the file is read as it already stands.
        F_GetTempFile(g_DefaultTempPath & "tmpinfofilecheck.tmp", tmpinfilename)
        If Mode = 0 Then
            If Not F_MakeTempInfoFile(FileName, tmpinfilename, ErrMessage, False) Then
                ErrMessage = "データ解析エラー"
                Return False
            End If
        End If

        Try
            ' The temp file is read as UTF-16, and all of its lines are loaded before any check
            ' runs.
            Dim sr As New StreamReader(tmpinfilename, System.Text.Encoding.Unicode)
            Do
                line = sr.ReadLine()
                If line Is Nothing Then
                    Exit Do
                Else
                    outtxt.Add(line)
                End If
            Loop
            sr.Close()

            For i = 0 To outtxt.Count - 1
                ' Columns checked are 0 (ID), 4 (関係), 5 (ノンブル), 8 (target text, Mode 1 only), 12
                ' (索引削除) and 13 (メイン). A line with fewer than 14 fields throws IndexOutOfRange,
                ' which lands in the Catch and gives the general format message.
                tmpin = Split(outtxt(i), vbTab)
                ' A blank line splits into a single empty field, so it fails here with the "ID not
                ' entered" message.
                If tmpin(0) = "" Then
                    ErrMessage = "索引IDが入力されていません。"
                    Return False
                End If
                If F_CheckTableID(tmpin(0)) = False Then
                    ErrMessage = "索引IDが正しくありません。"
                    Return False
                End If
                If Mode = 1 Then
                    If tmpin(8) = "" Then
                        ErrMessage = "索引対象文字列が入力されていません。"
                        Return False
                    End If
                End If
                If tmpin(4) <> "" Then
                    ' Only the first character must be a digit; the 0–9 range is enforced
                    ' separately by F_CheckKankei.
                    If Not Char.IsDigit(tmpin(4), 0) Then
                        ErrMessage = "関係の値が半角数字ではありません。"
                        Return False
                    End If
                End If
                ' These flag columns accept TRUE or FALSE in any letter case and nothing else, so
                ' an empty value is rejected.
                If UCase(tmpin(5)) = "TRUE" Or UCase(tmpin(5)) = "FALSE" Then
                Else
                    ErrMessage = "ノンブル不使用の値が正しくありません。"
                    Return False
                End If

                If UCase(tmpin(12)) = "TRUE" Or UCase(tmpin(12)) = "FALSE" Then
                Else
                    ErrMessage = "索引削除の値が正しくありません。"
                    Return False
                End If

                If UCase(tmpin(13)) = "TRUE" Or UCase(tmpin(13)) = "FALSE" Then
                Else
                    ErrMessage = "メインの値が正しくありません。"
                    Return False
                End If
            Next
        Catch ex As Exception
            ErrMessage = "索引情報の書式が正しくありません。"
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' 索引情報一覧の元ファイル全てにＩＤを付加
    ''' </summary>
    ''' <param name="InFileName">入力ファイル名</param>
    ''' <param name="PageNo">ページ番号</param>
    ''' <param name="TagNo">タグ番号</param>
    ''' <param name="OutFileName">出力ファイル名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_AddId(ByVal InFileName As String, ByVal PageNo As Integer, ByRef TagNo As Integer, ByRef OutFileName As String) As Boolean

        ' Gives every index start tag in the file an id of the form PageNo_TagNo and writes the
        ' result to OutFileName. TagNo is ByRef, so numbering carries on across calls.
        Dim sakuin() As String
        Dim byteNo As Integer
        Dim onestr As String = ""
        Dim i As Integer = 0
        Dim tmpstr As String
        If Not F_RaedToEndFile(InFileName, onestr, True) Then
            Return False
        End If
        Try
            Dim CharNo As Char

            ' A file with no index tag is copied unchanged, and TagNo is left as it was.
            If onestr.Contains("<C 索引=") Then

                ' "\\" has to be swapped first. Otherwise in "\\<" the backslash pair would be
                ' broken and "\<" taken as an escaped bracket.
                onestr = onestr.Replace("\\", "【￥】")
                onestr = onestr.Replace("\<", "【￥＜】")
                onestr = onestr.Replace("\>", "【￥＞】")

                '文字変換
                sakuin = Split(onestr, "<C 索引=")
                ' Element 0 is the text before the first index tag and is skipped. Every later
                ' element begins right after "<C 索引=", that is, with the attribute text of one
                ' tag.
                For i = 1 To UBound(sakuin)
                    '<>にはさまれている内容を「【＜】」、「【＞】」をタグの開始と終了にして囲む
                    sakuin(i) = Regex.Replace(sakuin(i), "<(.*?)>", "【＜】$1【＞】")

                    'タグの先頭の">"の場所を調べる
                    CharNo = ">"
                    ' If the piece has no plain ">", byteNo is -1, Mid throws, and the function
                    ' returns False.
                    byteNo = sakuin(i).IndexOf(CharNo)

                    'タグの文字数分の文字列を取得
                    tmpstr = Mid(sakuin(i), 1, byteNo)

                    'クリア
                    tmpstr = Regex.Replace(tmpstr, " id="".*?""", "")
                    ' Example: PageNo 3 and TagNo 7 add  id="3_7" just before the tag's closing
                    ' ">".
                    tmpstr += " id=""" & CStr(PageNo) & "_" & TagNo & """"
                    ' Puts the attributes back in front of the rest of the piece, starting at the
                    ' tag's ">".
                    sakuin(i) = tmpstr + Mid(sakuin(i), byteNo + 1)

                    '文字変換
                    sakuin(i) = Regex.Replace(sakuin(i), "【＜】(.*?)【＞】", "<$1>")
                    sakuin(i) = sakuin(i).Replace("【￥＜】", "\<")
                    sakuin(i) = sakuin(i).Replace("【￥＞】", "\>")
                    sakuin(i) = sakuin(i).Replace("【￥】", "\\")

                    TagNo += 1
                Next
                sakuin(0) = sakuin(0).Replace("【￥＜】", "\<")
                sakuin(0) = sakuin(0).Replace("【￥＞】", "\>")
                sakuin(0) = sakuin(0).Replace("【￥】", "\\")

                ' Joining on the split delimiter puts back the "<C 索引=" text that the split
                ' removed.
                onestr = Join(sakuin, "<C 索引=")
                ' The output is written as UTF-16, the same encoding the readers in this module
                ' expect.
                Dim sw As New StreamWriter(OutFileName, False, System.Text.Encoding.Unicode)
                sw.Write(onestr)
                sw.Close()
            Else
                F_CopyFile(InFileName, OutFileName, True)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' 索引情報一覧ファイルを作成し、出力。
    ''' </summary>
    ''' <param name="SakuinList">索引情報一覧</param>
    ''' <param name="OutFile">出力ファイル名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_WriteOutFileText(ByVal SakuinList As List(Of T_SakuinElement), ByRef OutFile As String) As Boolean

        ' The writer is opened before the Try, so a failure to open OutFile reaches the caller as
        ' an exception rather than a False result. The Finally closes the writer on every later
        ' path.
        Dim sw As New StreamWriter(OutFile, False, System.Text.Encoding.Unicode)
        Dim i As Integer
        Dim onestr As String

        Try
            ' The title line always comes first, followed by one line per element.
            sw.WriteLine(g_TitleLine)
            For i = 0 To SakuinList.Count - 1
                onestr = ""
                ' Column layout: 0 index ID, 1 よみ, 2 キー, 3 印刷, 4 関係, 5 ノンブル, 6 分類, 7 id, 8
                ' enclosed text, 9–10 the two page numbers, 11 段 number, 12 always empty (the
                ' doubled tab), 13 メイン.
                onestr = SakuinList(i).SakuinID + vbTab _
                         + SakuinList(i).Yomi + vbTab _
                         + SakuinList(i).Key + vbTab _
                         + SakuinList(i).Print + vbTab _
                         + SakuinList(i).Relation + vbTab _
                         + SakuinList(i).Nomble + vbTab _
                         + SakuinList(i).Bunrui + vbTab _
                         + SakuinList(i).ID + vbTab _
                         + SakuinList(i).Sakuin.ToString + vbTab _
                         + SakuinList(i).CPOSI.Nom1 + vbTab _
                         + SakuinList(i).CPOSI.Nom2 + vbTab _
                         + SakuinList(i).CPOSI.Dan_Number + vbTab + vbTab _
                         + SakuinList(i).Main
                sw.WriteLine(onestr)
            Next
        Catch ex As Exception
            Return False
        Finally
            sw.Close()
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Reads a file of index and POSI tags and adds one T_SakuinElement per index tag to
    ''' SakuinList. Nested index tags are handled: each tag receives its own text plus the text of
    ''' the tags nested inside it, and the page position current at its start tag. Tags are consumed
    ''' one at a time from the front of Readstr, and the entries of one outermost group are only
    ''' emitted once that group is fully closed.
    ''' </summary>
    Function F_ReadGetIndex(ByVal FileName As String, ByRef SakuinList As List(Of T_SakuinElement), ByRef errMessage As String) As Boolean

        Dim Readstr As String = ""
        Dim Readline As String = ""
        Dim sakustr As String = ""
        Dim nomblestr As String = ""
        Dim str1 As String = ""
        Dim nomstr1 As String = ""
        Dim nomstr2 As String = ""
        Dim sakustr2 As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim nomstr As T_CPOSI
        Dim sakuCounter As Integer = 0
        Dim sakuEndCounter As Integer = 0
        Dim nomCounter As Integer = 0
        Dim nomEndCounter As Integer = 0
        Dim SakuArray As New List(Of String)
        Dim NomArray As New List(Of T_CPOSI)
        Dim strtmp As String = ""
        Dim line As String = ""
        Dim strline As String = ""
        Dim tmpchar As String = ""
        Dim nomchar1 As String = ""
        Dim nomchar2 As String = ""
        Dim nomchar3 As String = ""
        Dim no As Integer = 0
        Dim sakuStNo As Integer = 0
        Dim sakuEndNo As Integer = 0
        Dim tmparray() As String
        Dim kekka As Integer = 0
        Dim nomnewstr As String = ""
        Dim sakunewstr As String = ""
        Dim sakusa As Integer = 0
        Dim nomsa As Integer = 0
        Dim kakunomstr As New List(Of String)
        Dim kakuNom As New List(Of T_CPOSI)
        Dim tmpstring As String = ""
        Dim tmpAddstr As String = ""
        Dim Sakucount As String = ""
        Dim Nomcount As String = ""
        Dim nomkakunom As String = ""
        Dim tmpsakustr As String = ""
        Dim PickInfoArray As New List(Of T_PickInfo)
        Dim PickData As New T_PickInfo
        Dim NomblFlg As Boolean = False
        Dim fulloneline1 As String = ""
        Dim fulloneline2 As String = ""
        Dim fullonearray As String = ""
        Dim fullonestr1 As String = ""
        Dim fullonestr2 As String = ""
        Dim sendingflg As Boolean = False
        ' Appended to a SakuArray entry when its end tag is reached while an outer tag is still
        ' open. Entries carrying this marker stop receiving text, and the marker is stripped
        ' before parsing.
        Dim nomlink As String = "【soldetro入れ子終了マーク】"

        If F_RaedToEndFile(FileName, Readstr, True) = False Then
            errMessage = "入力ファイルが読み込めませんでした。"
            Return False
        End If
        Try

            Readstr = Readstr.Replace("\\", "【￥】")
            Readstr = Readstr.Replace("\<", "【￥＜】")
            Readstr = Readstr.Replace("\>", "【￥＞】")


            ' Only the opening bracket of the index start tag is masked here, so its closing ">"
            ' stays plain. The next regex masks every other complete tag, which makes the first
            ' plain ">" after this marker the end of the start tag.
            Readstr = Regex.Replace(Readstr, "<C 索引=", "【＜】C 索引=")
            Readstr = Regex.Replace(Readstr, "<(.*?)>", "【＜】$1【＞】")
            '閉じタグ数(1)開始タグ数(2)をカウント
            sakuEndCounter = (Readstr.Length - Readstr.Replace("【＜】C /索引【＞】", "").Length) \ "【＜】C /索引【＞】".Length
            sakuCounter = (Readstr.Length - Readstr.Replace("【＜】C 索引=", "").Length) \ "【＜】C 索引=".Length
            ' Counts every C tag (POSI, start, end and others). One loop pass consumes one tag, so
            ' this bounds the main loop.
            nomEndCounter = (Readstr.Length - Readstr.Replace("【＜】C ", "").Length) \ "【＜】C ".Length

            '''ここで分割する
            Dim n1, n2, n3 As Integer

            Dim na As String
            n1 = 0
            n2 = 0
            n3 = 0
            na = ""
            na = "【＜】C 索引="
            tmparray = Split(Readstr, na)

            For i = 1 To UBound(tmparray)
                n2 = tmparray(i).IndexOf("【＜】")
                n3 = tmparray(i).IndexOf("【＞】")
                ' When a masked close appears before any masked open, the start tag's own ">" was
                ' taken into a masked tag. The swap below makes that close plain again and masks
                ' the next plain ">". Example: `"A"【＞】x>y` becomes `"A">x【＞】y`.
                If n3 < n2 Then
                    tmparray(i) = tmparray(i).Remove(n3, 3)
                    tmparray(i) = tmparray(i).Insert(n3, ">")
                    n3 = tmparray(i).IndexOf(">", n3 + 1)
                    tmparray(i) = tmparray(i).Remove(n3, 1)
                    tmparray(i) = tmparray(i).Insert(n3, "【＞】")
                End If
            Next
            na = Join(tmparray, na)
            Readstr = na

            ' The walk only runs when start and end tags are equal in number; otherwise nothing is
            ' collected and an error is returned.
            If sakuEndCounter = sakuCounter Then
                For i = 0 To nomEndCounter - 1
                    If Readstr.Contains("【＜】C ") Then
                        sakuStNo = Readstr.IndexOf("【＜】C ")
                        ' Text before the next C tag is skipped. The slice is only done when there
                        ' is such text, so Readstr always begins at a C tag.
                        tmpAddstr = Left(Readstr, sakuStNo)
                        If tmpAddstr <> "" Then
                            Readstr = Mid(Readstr, sakuStNo + 1)
                        End If
                        ' A POSI tag updates nomstr, and nomstr stays the current page position
                        ' for every start tag that follows until the next POSI tag.
                        If Left(Readstr, 9) = "【＜】C POSI" Then
                            '''ページ情報取得
                            sakuEndNo = Readstr.IndexOf("【＞】")
                            nomstr2 = Left(Readstr, sakuEndNo + 3)
                            nomstr2 = nomstr2.Replace("【￥】", "\\")
                            nomstr2 = nomstr2.Replace("【＜】", "<")
                            nomstr2 = nomstr2.Replace("【＞】", ">")
                            If Not F_NumData(nomstr2, nomstr) Then
                                errMessage = "ページ情報が取得できませんでした。"
                                Return False
                            End If
                            NomblFlg = False
                        ElseIf Left(Readstr, 8) = "【＜】C 索引=" Then
                            '''開始タグ
                            sakuEndNo = Readstr.IndexOf(">")

                            sakustr = Left(Readstr, sakuEndNo + 1)
                            sakustr2 = sakustr
                            sakustr2 = sakustr2.Replace("【￥】", "\\")
                            sakustr2 = sakustr2.Replace("【＜】", "<")
                            sakustr2 = sakustr2.Replace("【＞】", ">")

                            fulloneline1 = Readstr.Substring(sakuEndNo + 1)
                            Dim a1 As Integer = 0
                            Dim r1 As Integer = 0
                            ' The tag's direct text runs up to whichever comes first: a nested
                            ' start tag or an end tag. One of the two always exists, because the
                            ' counts matched.
                            a1 = fulloneline1.IndexOf("【＜】C 索引")
                            r1 = fulloneline1.IndexOf("【＜】C /索引【＞】")
                            If a1 = -1 Then
                                sakuStNo = r1
                            ElseIf r1 = -1 Then
                                sakuStNo = a1
                            ElseIf a1 > r1 Then
                                sakuStNo = r1
                            Else
                                sakuStNo = a1
                            End If

                            fullonestr1 = Left(fulloneline1, sakuStNo)
                            Dim d1 As Integer = 0
                            Dim d2 As Integer = 0
                            Dim d3 As String = ""
                            nomkakunom = ""
                            ' Only the first POSI tag in this span is cut out of the entry text.
                            If fullonestr1.Contains("【＜】C POSI") Then
                                d1 = fullonestr1.IndexOf("【＜】C POSI")
                                d2 = fullonestr1.IndexOf("【＞】", d1 + 1)
                                d3 = Mid(fullonestr1, d1 + 1, d2 - d1 + 3)
                                nomkakunom = d3
                                fullonestr1 = fullonestr1.Replace(d3, "")
                            End If
                            ' Line breaks are dropped so that the entry's text is a single line.
                            If fullonestr1.Contains(vbCrLf) Then
                                fullonestr1 = Replace(fullonestr1, vbCrLf, "")
                            End If
                            fullonestr1 = fullonestr1.Replace("【￥】", "\\")
                            fullonestr1 = fullonestr1.Replace("【＜】", "<")
                            fullonestr1 = fullonestr1.Replace("【＞】", ">")

                            sakustr2 = sakustr2 + fullonestr1

                            '順番に加えていく
                            '最終扱いになっている開始タグに【ネストチェック】が付いていたらサーチする。
                            If sakusa = nomsa Then
                            Else
                                '追加はここ　tmpAddstr
                                For n1 = 0 To SakuArray.Count - 1
                                    '最終扱いになっている開始タグに【ネストチェック】が付いていたらサーチする。
                                    If (Right(SakuArray(n1), nomlink.Length) <> nomlink) Then
                                        ' This runs only while an enclosing tag is still open
                                        ' (more tags opened than closed). The new tag's leading
                                        ' text also belongs to each enclosing entry not yet marked
                                        ' closed, so it is appended to each of them.
                                        SakuArray(n1) = SakuArray(n1) + fullonestr1
                                    End If
                                Next
                            End If

                            ' The entry and its page position go into parallel lists at the same
                            ' index. sakusa counts the tags opened in the current outermost group.
                            SakuArray.Add(sakustr2)
                            NomArray.Add(nomstr)
                            sakusa += 1
                            ' Makes the cut below advance past one character, because sakuEndNo
                            ' points at a plain ">".
                            NomblFlg = True
                        ElseIf Left(Readstr, 11) = "【＜】C /索引【＞】" Then
                            '''一つ終了ごとに情報を追加していく
                            '''終了索引
                            NomblFlg = False
                            ' nomsa counts the tags closed in the current group.
                            nomsa = nomsa + 1
                            sakuEndNo = Readstr.IndexOf("【＞】")

                            '終了タグ閉まで
                            fulloneline1 = Readstr.Substring(sakuEndNo + 3)
                            sakuStNo = fulloneline1.IndexOf("【＜】C ")
                            If sakuStNo <> -1 Then
                                fullonestr1 = Left(fulloneline1, sakuStNo)
                                If fullonestr1.Contains(vbCrLf) Then
                                    fullonestr1 = Replace(fullonestr1, vbCrLf, "")
                                End If
                            End If

                            ' Equal counts mean the outermost tag has just closed. Example: A
                            ' holds B. Open A (1/0), open B (2/0), close B (2/1): B is marked and
                            ' A gets the text after B. Close A (2/2): A and then B are emitted in
                            ' opening order, and the group is reset.
                            If sakusa = nomsa Then
                                '順番に結合

                                For n1 = 0 To SakuArray.Count - 1
                                    PickData.CPOSI = NomArray(n1)
                                    '最終扱いになっている開始タグに【ネストチェック】が付いていたら削除
                                    If (Right(SakuArray(n1), nomlink.Length) = nomlink) Then
                                        SakuArray(n1) = Left(SakuArray(n1), Len(SakuArray(n1)) - nomlink.Length)
                                    End If
                                    PickData.SakuData = SakuArray(n1)
                                    PickInfoArray.Add(PickData)
                                Next
                                SakuArray.Clear()
                                NomArray.Clear()
                                sakusa = 0
                                nomsa = 0
                            Else
                                '開始⇔終了の数が合わない場合。最終開始に【ネストチェック】
                                '次を終了します。残りをつなげる
                                For n1 = SakuArray.Count - 1 To 0 Step -1
                                    '最終扱いになっている開始タグに【ネストチェック】が付いていなければ付ける
                                    If (Right(SakuArray(n1), nomlink.Length) <> nomlink) Then
                                        SakuArray(n1) = SakuArray(n1) + nomlink
                                        Exit For
                                    End If
                                Next

                                '順番に加えていく
                                For n1 = 0 To SakuArray.Count - 1
                                    '最終扱いになっている開始タグに【ネストチェック】が付いていたらサーチする。
                                    If (Right(SakuArray(n1), nomlink.Length) <> nomlink) Then
                                        ' The unmarked entries are the tags still open, and they
                                        ' receive the text that follows this end tag.
                                        SakuArray(n1) = SakuArray(n1) + fullonestr1
                                    End If
                                Next
                            End If

                        Else
                            ' Any other C tag is skipped up to its masked close.
                            sakuEndNo = Readstr.IndexOf("【＞】")
                        End If
                        If NomblFlg Then
                            ' A start tag ends in a one-character ">", while POSI, end and other
                            ' tags end in the three-character masked close; the cut length follows
                            ' that.
                            Readstr = Readstr.Substring(sakuEndNo + 1)
                        Else
                            Readstr = Readstr.Substring(sakuEndNo + 3)
                        End If
                    End If
                Next
            Else
                errMessage = "索引の開始タグと終了タグの数が同じでないため索引情報を取得できませんでした。"
                Return False
            End If

            For i = 0 To PickInfoArray.Count - 1

                line = PickInfoArray(i).SakuData

                ' The end tag is added back so that the text has the full tag form that
                ' F_SakuinData parses.
                strline = "<C /索引>"
                line = line + strline
                If F_SakuinData(line, PickInfoArray(i).CPOSI, SakuinList) = False Then
                    errMessage = "索引タグの情報が取得できませんでした。"
                    Return False
                End If

            Next
        Catch ex As Exception
            errMessage = "ページ情報、索引タグの情報が取得できませんでした。"
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Collects index tags much like F_ReadGetIndex, but with a split-based walk. The text is split
    ''' at every "【＜】C ", and each start tag's content is found by scanning the following pieces
    ''' with a depth counter. With CPOSIMode False, POSI tags are ignored and every entry gets the
    ''' default page position.
    ''' </summary>
    Function F_ReadGetIndex3(ByVal FileName As String, ByRef SakuinList As List(Of T_SakuinElement), _
    ByRef errMessage As String, Optional ByVal CPOSIMode As Boolean = True) As Boolean
        Dim Readstr As String = ""
        Dim sakustr As String = ""
        Dim sakustr2 As String = ""
        Dim i As Integer = 0
        Dim Nom As T_CPOSI
        Dim Sakucount As Integer = 0
        Dim Nomcount As Integer = 0
        Dim sakuCounter As Integer = 0
        Dim sakuendCounter As Integer = 0
        Dim tmparray() As String
        Dim sakuInfo As String = ""
        Dim sakudata As String = ""
        Dim seftag As String = "【＜】C 索引="
        Dim starttag As String = "【＜】C "
        Dim sakuStNo As Integer = 0
        Dim sakuEndNo As Integer = 0
        Dim allkakko As Integer = 0
        Dim PickInfoArray As New List(Of T_PickInfo)
        Dim PickData As New T_PickInfo
        Dim kakko As Integer = 0

        ' The defaults "1", "1", "1" apply to tags met before any POSI tag, and to every tag when
        ' CPOSIMode is False.
        Nom.Nom1 = "1"
        Nom.Nom2 = "1"
        Nom.Dan_Number = "1"

        If F_RaedToEndFile(FileName, Readstr, True) = False Then
            errMessage = "入力ファイルが読み込めませんでした。"
            Return False
        End If
        Try
            ' All line breaks are removed up front, so entry texts come out as single lines
            ' without per-entry cleanup.
            Readstr = Replace(Readstr, vbCrLf, "")
            Readstr = Replace(Readstr, "\\", "【￥】")
            Readstr = Replace(Readstr, "\<", "【￥＜】")
            Readstr = Replace(Readstr, "\>", "【￥＞】")

            Readstr = Replace(Readstr, "<C 索引=", "【＜】C 索引=")
            Readstr = Regex.Replace(Readstr, "<(.*?)>", "【＜】$1【＞】")
            '閉じタグ数(1)開始タグ数(2)をカウント
            sakuendCounter = (Readstr.Length - Readstr.Replace("【＜】C /索引【＞】", "").Length) \ "【＜】C /索引【＞】".Length
            sakuCounter = (Readstr.Length - Readstr.Replace("【＜】C 索引=", "").Length) \ "【＜】C 索引=".Length
            tmparray = Split(Readstr, seftag)

            For i = 1 To UBound(tmparray)
                ' InStr is 1-based and returns 0 when there is no match, so subtracting 1 gives
                ' the same 0-based index, or -1, that IndexOf would. The swap is the same one done
                ' in F_ReadGetIndex.
                allkakko = InStr(tmparray(i), "【＜】", CompareMethod.Binary) - 1
                kakko = InStr(tmparray(i), "【＞】", CompareMethod.Binary) - 1
                If kakko < allkakko Then
                    tmparray(i) = tmparray(i).Remove(kakko, 3)
                    tmparray(i) = tmparray(i).Insert(kakko, ">")
                    kakko = tmparray(i).IndexOf(">", kakko + 1)
                    tmparray(i) = tmparray(i).Remove(kakko, 1)
                    tmparray(i) = tmparray(i).Insert(kakko, "【＞】")
                End If
            Next
            Readstr = Join(tmparray, seftag)

            If sakuendCounter = sakuCounter Then
                ' Every element after the first now begins right after "【＜】C ", so its first four
                ' characters identify the tag kind.
                tmparray = Split(Readstr, starttag)

                For i = 1 To UBound(tmparray)

                    Readstr = tmparray(i)
                    sakustr = Left(Readstr, 4)
                    '【＜】C POSI
                    If sakustr = "POSI" Then
                        If CPOSIMode Then
                            '''ページ情報取得
                            sakuInfo = starttag + Left(Readstr, InStr(Readstr, "【＞】", CompareMethod.Binary) + 2)

                            sakuInfo = Replace(sakuInfo, "【￥】", "\\")
                            sakuInfo = Replace(sakuInfo, "【＜】", "<")
                            sakuInfo = Replace(sakuInfo, "【＞】", ">")
                            If Not F_NumData(sakuInfo, Nom) Then
                                errMessage = "ページ情報が取得できませんでした。"
                                Return False
                            End If
                        End If
                        '【＜】C 索引=
                    ElseIf sakustr = "索引=""" Then
                        '開始タグ
                        sakudata = starttag + Left(Readstr, InStr(Readstr, ">", CompareMethod.Binary))
                        sakustr = Replace(starttag + Readstr, sakudata, "") '※開始タグを後で付けるので該当のデータが残ることに注意
                        ' sakuCounter counts starts and sakuEndNo counts ends from this tag
                        ' onward. The scan stops at the end tag that brings the two counts level,
                        ' which is this tag's own end tag.
                        sakuCounter = 1
                        sakuEndNo = 0
                        Dim nexttag As String
                        For j = i + 1 To UBound(tmparray)
                            nexttag = Left(tmparray(j), 4)
                            '【＜】C /索引【＞】
                            If nexttag = "/索引【" Then
                                sakuEndNo += 1
                                If sakuCounter = sakuEndNo Then '自分
                                    Exit For
                                End If
                                '【＜】C 索引
                            ElseIf nexttag = "索引=""" Then
                                sakuCounter += 1

                            End If
                            ' Each piece before that end tag is appended with its "【＜】C " prefix
                            ' restored, nested tags included. Example: A holding B collects x, B's
                            ' start, y and B's end tag; the three removals below then leave "xy".
                            sakustr = sakustr + starttag + tmparray(j)
                        Next
                        sakustr = Regex.Replace(sakustr, "【＜】C POSI(.*?)【＞】", "")
                        ' Nested start tags still end in a plain ">", so the lazy match removes
                        ' each one up to that character.
                        sakustr = Regex.Replace(sakustr, "【＜】C 索引=(.+?)>", "")
                        sakustr = Regex.Replace(sakustr, "【＜】C /索引【＞】", "")
                        sakuInfo = sakudata + sakustr

                        sakuInfo = Replace(sakuInfo, "【￥】", "\\")
                        sakuInfo = Replace(sakuInfo, "【＜】", "<")
                        sakuInfo = Replace(sakuInfo, "【＞】", ">")
                        PickData.SakuData = sakuInfo + "<C /索引>"
                        ' The entry takes the page position in force at this start tag.
                        PickData.CPOSI = Nom
                        PickInfoArray.Add(PickData)
                    End If
                Next
            Else
                errMessage = "索引の開始タグと終了タグの数が同じでないため索引情報を取得できませんでした。"
                Return False
            End If

            For i = 0 To PickInfoArray.Count - 1
                If F_SakuinData(PickInfoArray(i).SakuData, PickInfoArray(i).CPOSI, SakuinList, CPOSIMode) = False Then
                    errMessage = "索引タグの情報が取得できませんでした。"
                    Return False
                End If
            Next
        Catch ex As Exception
            errMessage = "ページ情報、索引タグの情報が取得できませんでした。"
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Parses one "&lt;C 索引=...&gt;text&lt;C /索引&gt;" string into a T_SakuinElement and appends it
    ''' to DataList. An empty string returns False. A string with no start tag returns True and adds
    ''' nothing. An empty index ID or any exception returns False.
    ''' </summary>
    Function F_SakuinData(ByVal OneLine As String, ByVal CPOSIData As T_CPOSI, ByRef DataList As List(Of T_SakuinElement), _
    Optional ByVal CPOSIMode As Boolean = True) As Boolean
        Dim strindex() As String
        Dim kakinStr As T_SakuinElement
        Dim _IndexNo As Integer
        kakinStr = Nothing
        _IndexNo = 0
        '【Ver4リリース】
        Try

            Select Case OneLine

                Case ""
                    Return False

                Case Else
                    Dim end1() As String
                    If OneLine.Contains("<C 索引=") Then
                        '初期化
                        end1 = Split(OneLine, "<C 索引=")
                        ' Only the part after the first start tag and before the first end tag is
                        ' used.
                        strindex = Split(end1(1), "<C /索引>")
                        strindex(0) = strindex(0).Replace("\\", "【￥】")
                        strindex(0) = strindex(0).Replace("\<", "【￥＜】")
                        strindex(0) = strindex(0).Replace("\>", "【￥＞】")
                        ' Inner tags are masked so that the split on ">" below stops at the start
                        ' tag's own close. Element 0 is then the attribute text and element 1 the
                        ' enclosed text.
                        strindex(0) = Regex.Replace(strindex(0), "<(.*?)>", "【＜】$1【＞】")

                        Dim strSakuin() As String
                        strSakuin = Split(strindex(0), ">")
                        strSakuin(0) = Regex.Replace(strSakuin(0), "【＜】(.*?)【＞】", "<$1>")
                        strSakuin(1) = Regex.Replace(strSakuin(1), "【＜】(.*?)【＞】", "<$1>")
                        strSakuin(0) = strSakuin(0).Replace("【￥＜】", "\<")
                        strSakuin(0) = strSakuin(0).Replace("【￥＞】", "\>")
                        strSakuin(1) = strSakuin(1).Replace("【￥＜】", "\<")
                        strSakuin(1) = strSakuin(1).Replace("【￥＞】", "\>")
                        strSakuin(0) = strSakuin(0).Replace("【￥】", "\\")
                        strSakuin(1) = strSakuin(1).Replace("【￥】", "\\")

                        Dim idstr As String
                        ' Attributes are cut off one at a time from the right end, using the last
                        ' occurrence of each name. They must therefore appear in the order index
                        ' ID, よみ, キー, 印刷, 関係, ノンブル, 分類, m, id, the order F_MakeReplaceTable2
                        ' writes. Any attribute out of that order would be carried along inside
                        ' the value parsed before it.
                        Dim idNo As Integer = strSakuin(0).LastIndexOf(" id=")
                        If idNo >= 0 Then
                            idstr = strSakuin(0).Substring(idNo)
                            ' Four characters cover " id=". Quotes are trimmed from both ends, as
                            ' they are for 分類, 印刷, キー and よみ. m, ノンブル and 関係 are taken as they
                            ' stand.
                            Dim tmp1 As String = idstr.Substring(4)
                            If Left(tmp1, 1) = """" Then
                                tmp1 = Mid(tmp1, 2)
                            End If
                            If Right(tmp1, 1) = """" Then
                                tmp1 = Left(tmp1, Len(tmp1) - 1)
                            End If
                            kakinStr.ID = tmp1
                            ' Cutting the parsed attribute off leaves the rest for the next,
                            ' earlier-named search.
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(idstr))
                        Else
                            kakinStr.ID = ""
                        End If

                        Dim mainstr As String
                        Dim mainNo As Integer = strSakuin(0).LastIndexOf(" m=")
                        If mainNo >= 0 Then
                            mainstr = strSakuin(0).Substring(mainNo)
                            kakinStr.Main = mainstr.Substring(3)
                            ' In CPOSIMode, a value of N in any letter case is stored as empty;
                            ' with CPOSIMode False it is kept. ノンブル below follows the same rule.
                            If CPOSIMode And LCase(kakinStr.Main) = LCase("N") Then
                                kakinStr.Main = ""
                            End If
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(mainstr))
                        Else
                            kakinStr.Main = ""
                        End If

                        Dim bunruistr As String
                        Dim bunruiNo As Integer = strSakuin(0).LastIndexOf(" 分類=")
                        If bunruiNo >= 0 Then
                            bunruistr = strSakuin(0).Substring(bunruiNo)
                            Dim tmp1 As String = bunruistr.Substring(4)
                            If Left(tmp1, 1) = """" Then
                                tmp1 = Mid(tmp1, 2)
                            End If
                            If Right(tmp1, 1) = """" Then
                                tmp1 = Left(tmp1, Len(tmp1) - 1)
                            End If
                            kakinStr.Bunrui = tmp1
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(bunruistr))
                        Else
                            kakinStr.Bunrui = ""
                        End If

                        Dim nonburstr As String
                        Dim nonbumNo As Integer = strSakuin(0).LastIndexOf(" ノンブル=")
                        If nonbumNo >= 0 Then
                            nonburstr = strSakuin(0).Substring(nonbumNo)
                            ' Six characters cover " ノンブル=".
                            kakinStr.Nomble = nonburstr.Substring(6)
                            If CPOSIMode And LCase(kakinStr.Nomble) = LCase("N") Then
                                kakinStr.Nomble = ""
                            End If
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(nonburstr))
                        Else
                            kakinStr.Nomble = ""
                        End If

                        Dim relationstr As String
                        Dim relationNo As Integer = strSakuin(0).LastIndexOf(" 関係=")
                        If relationNo >= 0 Then
                            relationstr = strSakuin(0).Substring(relationNo)
                            kakinStr.Relation = relationstr.Substring(4)
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(relationstr))
                        Else
                            kakinStr.Relation = ""
                        End If

                        Dim printstr As String
                        Dim printNo As Integer = strSakuin(0).LastIndexOf(" 印刷=")
                        If printNo >= 0 Then
                            printstr = strSakuin(0).Substring(printNo)
                            Dim tmp1 As String = printstr.Substring(4)
                            If Left(tmp1, 1) = """" Then
                                tmp1 = Mid(tmp1, 2)
                            End If
                            If Right(tmp1, 1) = """" Then
                                tmp1 = Left(tmp1, Len(tmp1) - 1)
                            End If
                            kakinStr.Print = tmp1
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(printstr))
                        Else
                            kakinStr.Print = ""
                        End If

                        Dim keystr As String
                        Dim keyNo As Integer = strSakuin(0).LastIndexOf(" キー=")
                        If keyNo >= 0 Then
                            keystr = strSakuin(0).Substring(keyNo)
                            Dim tmp As String = keystr.Substring(4)
                            If Left(tmp, 1) = """" Then
                                tmp = Mid(tmp, 2)
                            End If
                            If Right(tmp, 1) = """" Then
                                tmp = Left(tmp, Len(tmp) - 1)
                            End If
                            kakinStr.Key = tmp
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(keystr))
                        Else
                            kakinStr.Key = ""
                        End If

                        Dim yomistr As String
                        Dim yomiNo As Integer = strSakuin(0).LastIndexOf(" よみ=")
                        If yomiNo >= 0 Then
                            yomistr = strSakuin(0).Substring(yomiNo)
                            Dim tmp As String = yomistr.Substring(4)
                            If Left(tmp, 1) = """" Then
                                tmp = Mid(tmp, 2)
                            End If
                            If Right(tmp, 1) = """" Then
                                tmp = Left(tmp, Len(tmp) - 1)
                            End If
                            kakinStr.Yomi = tmp
                            strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - Len(yomistr))
                        Else
                            kakinStr.Yomi = ""
                        End If

                        ' Whatever is left is the index ID. Example: `"大" よみ="あ" id="3_7"` gives
                        ' id 3_7, then よみ あ, and leaves `"大"`, whose quotes are trimmed to give 大.
                        If strSakuin(0) <> "" Then
                            If Left(strSakuin(0), 1) = """" Then
                                strSakuin(0) = Mid(strSakuin(0), 2)
                            End If
                            If Right(strSakuin(0), 1) = """" Then
                                strSakuin(0) = Left(strSakuin(0), Len(strSakuin(0)) - 1)
                            End If
                            kakinStr.SakuinID = strSakuin(0)
                        Else
                            Return False
                        End If
                        kakinStr.Sakuin = strSakuin(1)
                        kakinStr.CPOSI = CPOSIData
                        DataList.Add(kakinStr)

                    End If
            End Select
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Fills CPOSIData from a POSI tag. Attributes are taken from the right in the order dir,
    ''' depth, tc, rect, b, p, and finally s. A missing attribute gives empty fields. A tc, rect or
    ''' p with too few comma parts throws and returns False.
    ''' </summary>
    Function F_NumData(ByVal OneLine As String, ByRef CPOSIData As T_CPOSI) As Boolean
        Dim dantmpno As Integer
        Dim dantmpstr As String
        Dim row_dirtmpno As Integer
        Dim row_dirtmpstr As String
        Dim row_deeptmpno As Integer
        Dim row_deeptmpstr As String
        Dim tctmpno As Integer
        Dim tcstr As String
        Dim rectmpno As Integer
        Dim recstr As String
        Try

            Dim tmp1 As String = OneLine
            ' The trailing ">" is dropped so that the last attribute value does not include it.
            If Right(tmp1, 1) = ">" Then
                tmp1 = Left(tmp1, Len(tmp1) - 1)
            End If
            Dim tmp2 As String

            row_dirtmpno = tmp1.LastIndexOf(" dir=")
            If row_dirtmpno >= 0 Then
                row_dirtmpstr = tmp1.Substring(row_dirtmpno)
                CPOSIData.Row_Dir = row_dirtmpstr.Substring(5)
                tmp1 = Left(tmp1, Len(tmp1) - Len(row_dirtmpstr))
            Else
                CPOSIData.Row_Dir = ""
            End If


            row_deeptmpno = tmp1.LastIndexOf(" depth=")
            If row_deeptmpno >= 0 Then
                row_deeptmpstr = tmp1.Substring(row_deeptmpno)
                CPOSIData.Row_Deep = row_deeptmpstr.Substring(7)
                tmp1 = Left(tmp1, Len(tmp1) - Len(row_deeptmpstr))
            Else
                CPOSIData.Row_Deep = ""
            End If

            tctmpno = tmp1.LastIndexOf(" tc=")
            If tctmpno >= 0 Then
                tcstr = tmp1.Substring(tctmpno)
                tmp2 = tcstr.Substring(4)
                ' tc must hold two comma-separated parts and rect four; extra parts are ignored.
                Dim tc() As String = Split(tmp2, ",")
                CPOSIData.Row_TCX = tc(0)
                CPOSIData.Row_TCY = tc(1)
                tmp1 = Left(tmp1, Len(tmp1) - Len(tcstr))
            Else
                CPOSIData.Row_TCX = ""
                CPOSIData.Row_TCY = ""
            End If

            rectmpno = tmp1.LastIndexOf(" rect=")
            If rectmpno >= 0 Then
                recstr = tmp1.Substring(rectmpno)
                tmp2 = recstr.Substring(6)
                Dim rec() As String = Split(tmp2, ",")
                CPOSIData.Row_RecLeft = rec(0)
                CPOSIData.Row_RecTop = rec(1)
                CPOSIData.Row_RecRight = rec(2)
                CPOSIData.Row_RecBottom = rec(3)
                tmp1 = Left(tmp1, Len(tmp1) - Len(recstr))
            Else
                CPOSIData.Row_RecLeft = ""
                CPOSIData.Row_RecTop = ""
                CPOSIData.Row_RecRight = ""
                CPOSIData.Row_RecBottom = ""
            End If

            dantmpno = tmp1.LastIndexOf(" b=")
            If dantmpno >= 0 Then
                dantmpstr = tmp1.Substring(dantmpno)
                CPOSIData.Dan_Number = dantmpstr.Substring(3)
                tmp1 = Left(tmp1, Len(tmp1) - Len(dantmpstr))
            Else
                CPOSIData.Dan_Number = ""
            End If

            Dim nomstr As String
            ' Example: "<C POSI s=sec p=1,2 b=3>" gives Dan_Number 3, then Nom1 1 and Nom2 2, and
            ' leaves "<C POSI s=sec", from which Sec_Name becomes sec.
            Dim nomNo As Integer = tmp1.LastIndexOf(" p=")
            If nomNo >= 0 Then
                nomstr = tmp1.Substring(nomNo)
                Dim tmp As String = nomstr.Substring(3)
                Dim tmp3() As String = Split(tmp, ",")
                CPOSIData.Nom1 = tmp3(0)
                CPOSIData.Nom2 = tmp3(1)
                tmp1 = Left(tmp1, Len(tmp1) - Len(nomstr))
            Else
                CPOSIData.Nom1 = ""
                CPOSIData.Nom2 = ""
            End If

            Dim secStr As String
            ' Unlike the others, s is found by its first occurrence, and its value is everything
            ' after it in what remains.
            Dim secNo As Integer = tmp1.IndexOf(" s=")
            If secNo >= 0 Then
                secStr = tmp1.Substring(secNo)
                CPOSIData.Sec_Name = secStr.Substring(3)
            Else
                CPOSIData.Sec_Name = ""
            End If

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Splits the text at every "&gt;" and counts the "&lt;" characters in each piece. A piece with
    ''' exactly one "&lt;" gives a complete tag, which is stored under the key "%" plus the piece
    ''' index and replaced in the text by that key. A piece with several "&lt;" also takes in the
    ''' following pieces, one per extra "&lt;". Only a read failure sets ErrMessage; an exception
    ''' returns False with no message.
    ''' </summary>
    Function F_AllTagPick(ByVal infilename As String, ByRef ErrMessage As String) As Boolean

        Dim stcounter As Integer = 0

        Dim allstr As String = ""
        Dim tagchacount As Integer = 0
        Dim on1 As Integer = 0
        Dim on2 As Integer = 0
        Dim objcount As Integer = 0
        Dim spilitstr() As String
        Dim hensuu As String = ""
        '(1)入力ファイルを「>」で分割
        Dim dickey As Dictionary(Of String, String)
        dickey = New Dictionary(Of String, String)

        If Not F_RaedToEndFile(infilename, allstr, True) Then
            ErrMessage = "入力ファイルが読み込めませんでした。"
            Return False
        End If
        Try

            spilitstr = allstr.Split(">")

            '(2)一行ずつに開始「<」の数をカウント
            For objcount = 0 To UBound(spilitstr)
                tagchacount = 0
                ' InStr is 1-based and returns 0 when nothing is found. on2 keeps the position of
                ' the first "<", where the tag text starts.
                on1 = InStr(1, spilitstr(objcount), "<")
                on2 = on1
                Do While (on1 <> 0)

                    tagchacount = tagchacount + 1

                    on1 = InStr(on1 + 1, spilitstr(objcount), "<")
                Loop

                If tagchacount = 1 Then
                    ' Example: the piece "text<b" gives the key "%0" for "<b>", and every "<b>" in
                    ' the text becomes "%0".
                    dickey.Add("%" & objcount, Mid(spilitstr(objcount), on2) & ">")
                    allstr = allstr.Replace(Mid(spilitstr(objcount), on2) & ">", "%" & objcount)
                Else

                    ' Each extra "<" means the tag also spans the next piece, so that piece and
                    ' its ">" are added.
                    For stcounter = 1 To tagchacount - 1

                        hensuu = hensuu & CStr(spilitstr(objcount + stcounter)) & ">"
                    Next
                    If on2 = 0 Then
                    Else
                        dickey.Add("%" & objcount, Mid(spilitstr(objcount), on2) & ">" & hensuu)

                    allstr = allstr.Replace(Mid(spilitstr(objcount), on2) & ">" & hensuu, "%" & objcount)
                    End If
                End If

            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ' --------------------------------------------------------------------------------------------------
    ' 機能 : 入力した<C MarkerC=""> を <S 索引=""> の表記に変更
    ' 引数 : ByVal Infilename As String 'Get ファイル名
    '      : ByVal OutFilename As String 'Set　ファイル名
    ' 戻値 : なし
    ' 備考 : Karapaceマーカータグ変換時に利用
    ' --------------------------------------------------------------------------------------------------
    Function F_ChangeMakerTag(ByVal Infilename As String, ByVal OutFilename As String, ByRef ErrMessage As String) As Boolean
        ' Rewrites index tags into S-tag form: end tags become "</S>" and start tags become "<S
        ' 索引=". The result is written to OutFilename as UTF-16.
        Dim TempBuff As String = ""
        Try
            'ファイル読込
            If Not F_RaedToEndFile(Infilename, TempBuff, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If
            '</Cの除外
            TempBuff = TempBuff.Replace("<C /索引>", "</S>")

            '改行と置換文字列用の特殊文字があればBreakFlg(ダミー文字代用)
            TempBuff = TempBuff.Replace("\\", "【￥】")
            ' The end tags are replaced before this escape swap, and the start-tag rewrite after
            ' it, so escaped brackets cannot be read as part of a start tag.
            TempBuff = TempBuff.Replace("\<", "【￥＜】")
            TempBuff = TempBuff.Replace("\>", "【￥＞】")

            '特定タグ文字置換-->＜C MarkerC=""＞ を ＜S ""＞へ変更
            TempBuff = TempBuff.Replace("<C 索引=", "<S 索引=")
            TempBuff = Regex.Replace(TempBuff, "<C (索引)=\""(.*?)\"".*?>", "<S $1（$2）>")

            '改行とダミー文字の復元
            TempBuff = TempBuff.Replace("【￥＜】", "\<")
            TempBuff = TempBuff.Replace("【￥＞】", "\>")
            TempBuff = TempBuff.Replace("【￥】", "\\")

            'ファイル出力
            Dim sw As New StreamWriter(OutFilename, False, System.Text.Encoding.Unicode)
            sw.Write(TempBuff)
            sw.Close()

        Catch ex As Exception
            ErrMessage = "索引タグをスタイルタグに変更できませんでした。"
            Return False
        End Try
        Return True

    End Function

    ''' -----------------------------------------------------------------------------------
    ''' <summary>
    '''   索引タグからスタイルタグに変更
    ''' </summary>
    ''' <param name="Infilename">入力ファイル名</param>
    ''' <param name="OutFilename">出力ファイル名</param>
    ''' <param name="DGV">データグリッドビュー「索引情報一覧」</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns> True = 成功 ,False = 失敗</returns>
    ''' <remarks></remarks>
    ''' -----------------------------------------------------------------------------------
    Function F_ConvertTag(ByVal Infilename As String, ByVal OutFilename As String, ByVal DGV As DataGridView, ByRef ErrMessage As String) As Boolean
        ' Rewrites each <C IDXn "reading">text<C /IDXn> pair, for n 0 to 9, as an index tag. The
        ' index ID comes from grid column 1 and the 関係 value from column 2 of row n. The grid must
        ' have at least ten rows, because all ten cells are read whether or not the tags occur;
        ' fewer rows throw and the function returns False.
        Dim onestr As String = ""
        Dim sw As System.IO.StreamWriter
        Dim TempIndex As Integer = 0
        Dim pickupfilledir As String = ""
        ' Only a temp file name is taken. For .mcd input the temp file is read as it already
        ' stands; any other input is first copied over it.
        F_GetTempFile(g_DefaultTempPath & "TempDoInFile.text", pickupfilledir)
        Try
            If LCase(F_GetFileExtension(Infilename, False)) = "mcd" Then
            Else
                '拡張子が.mcdでない場合
                F_CopyFile(Infilename, pickupfilledir, True)
            End If

            If Not F_RaedToEndFile(pickupfilledir, onestr, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If

            '改行と置換文字列用の特殊文字があればBreakFlg(ダミー文字代用)
            onestr = onestr.Replace("\\", "【￥】")
            onestr = onestr.Replace("\<", "【￥＜】")
            onestr = onestr.Replace("\>", "【￥＞】")

            ' Example: `<C IDX2 "かな">仮名<C /IDX2>`, with row 2 holding 大 and 1, becomes `<C 索引="大"
            ' よみ ="かな" 関係 =1>仮名<C /索引>`. The lazy groups do not cross line breaks, so a pair split
            ' over two lines is left alone.
            onestr = Regex.Replace(onestr, "<C IDX0 \""(.*?)\"">(.*?)<C /IDX0>", "<C 索引=""" & DGV.Item(1, 0).Value _
                                   & """ よみ =""$1"" 関係 =" & DGV.Item(2, 0).Value _
                                   & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX1 \""(.*?)\"">(.*?)<C /IDX1>", "<C 索引=""" & DGV.Item(1, 1).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 1).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX2 \""(.*?)\"">(.*?)<C /IDX2>", "<C 索引=""" & DGV.Item(1, 2).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 2).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX3 \""(.*?)\"">(.*?)<C /IDX3>", "<C 索引=""" & DGV.Item(1, 3).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 3).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX4 \""(.*?)\"">(.*?)<C /IDX4>", "<C 索引=""" & DGV.Item(1, 4).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 4).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX5 \""(.*?)\"">(.*?)<C /IDX5>", "<C 索引=""" & DGV.Item(1, 5).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 5).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX6 \""(.*?)\"">(.*?)<C /IDX6>", "<C 索引=""" & DGV.Item(1, 6).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 6).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX7 \""(.*?)\"">(.*?)<C /IDX7>", "<C 索引=""" & DGV.Item(1, 7).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 7).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX8 \""(.*?)\"">(.*?)<C /IDX8>", "<C 索引=""" & DGV.Item(1, 8).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 8).Value _
                                    & ">$2<C /索引>")
            onestr = Regex.Replace(onestr, "<C IDX9 \""(.*?)\"">(.*?)<C /IDX9>", "<C 索引=""" & DGV.Item(1, 9).Value _
                                    & """ よみ =""$1"" 関係 =" & DGV.Item(2, 9).Value _
                                    & ">$2<C /索引>")

            '改行とダミー文字の復元
            onestr = onestr.Replace("【￥＜】", "\<")
            onestr = onestr.Replace("【￥＞】", "\>")
            onestr = onestr.Replace("【￥】", "\\")

            '上記が終わったらファイルに書き出す。
            sw = New StreamWriter(OutFilename, False, System.Text.Encoding.Unicode)
            sw.Write(onestr)
            sw.Close()

        Catch ex As Exception
            ErrMessage = "索引タグをスタイルタグに変更できませんでした。"
            Return False
        End Try
        Return True
    End Function

    ''' -----------------------------------------------------------------------------------
    ''' <summary>
    '''索引ファイルＩＤ属性除外
    ''' </summary>
    ''' <param name="InFile">入力ファイル</param>
    ''' <param name="returnFile">返還ファイル</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns></returns>
    ''' <remarks>※ 索引が囲む対象のテキスト内に索引情報一覧を自動作成したファイル(ScriptType = ～_index.txt)</remarks>
    ''' -----------------------------------------------------------------------------------
    Function F_DeleteCPOSI(ByVal InFile As String, ByVal returnFile As String, ByRef ErrMessage As String) As Boolean
        ' Writes a copy of InFile with every POSI tag removed. The previous returnFile is deleted
        ' first, and a failed delete stops the function with an error.
        Dim onestr As String = "" '作業用文字列
        Try
            '前回実行ファイル削除
            If Not F_DeleteFile(returnFile, True) Then
                ErrMessage = "<C POSI～>タグの削除ができませんでした。"
                Return False
            End If

            '入力ファイルを編集用配列に読み込む
            If Not F_RaedToEndFile(InFile, onestr, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If

            '改行と置換文字列用の特殊文字があればBreakFlg(ダミー文字代用)
            onestr = onestr.Replace("\\", "【￥】")
            onestr = onestr.Replace("\<", "【￥＜】")
            onestr = onestr.Replace("\>", "【￥＞】")

            'C　POSIタグを削除　
            If onestr.Contains("<C POSI") Then
                ' Only POSI tags that contain no "<" or ">" are matched. The loop runs Replace
                ' until no match remains.
                While Regex.IsMatch(onestr, "<C POSI([^<>]*)>")
                    onestr = Regex.Replace(onestr, "<C POSI([^<>]*)>", "")
                End While
            End If

            '改行とダミー文字の復元
            onestr = onestr.Replace("【￥＜】", "\<")
            onestr = onestr.Replace("【￥＞】", "\>")
            onestr = onestr.Replace("【￥】", "\\")

            '編集内容を出力
            F_WriteFile(returnFile, onestr, False, True)

        Catch ex As Exception
            ErrMessage = "<C POSI～>タグの削除ができませんでした。"
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    '''索引情報一覧によるタグの置き換え修正
    ''' </summary>
    ''' <param name="IDFile">入力ファイル名</param>
    ''' <param name="ReturnFile">出力ファイル名</param>
    ''' <param name="TableList">置き換え対象</param>
    ''' <param name="Infile">入力ファイル</param>
    ''' <param name="PageInfo">ページ情報:＜C POSI～＞</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_ReplaceID(ByVal IDFile As String, ByRef ReturnFile As String, ByVal TableList As List(Of String), ByVal Infile As String, ByVal PageInfo As Boolean, ByRef ErrMessage As String) As Boolean

        ' Applies a table of "old start tag<TAB>new start tag" lines to the contents of IDFile. A
        ' line with an empty new tag removes that start tag and its end tag, leaving the enclosed
        ' text. POSI tags are removed when PageInfo is False, and .mcd input always forces
        ' PageInfo to False.
        Dim Readstr As String = ""
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim Beforestr As String = ""
        Dim replacestr As New List(Of String)
        Dim tmparray() As String
        Dim l As Integer = 0
        Dim n As Integer = 0
        Dim str1 As String = ""
        Dim str2 As String = ""
        Try

            If Not F_RaedToEndFile(IDFile, Readstr, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If

            '拡張子が.mcdか
            If LCase(F_GetFileExtension(Infile, False)) = LCase("mcd") Then
                PageInfo = False
            End If
            '改行と置換文字列用の特殊文字があればBreakFlg(ダミー文字代用)
            Readstr = Readstr.Replace("\\", "【￥】")
            Readstr = Readstr.Replace("\<", "【￥＜】")
            Readstr = Readstr.Replace("\>", "【￥＞】")

            'C　POSIタグを削除　ページ情報を含めない場合
            If Readstr.Contains("<C POSI") AndAlso PageInfo = False Then
                While Regex.IsMatch(Readstr, "<C POSI([^<>]*)>")
                    Readstr = Regex.Replace(Readstr, "<C POSI([^<>]*)>", "")
                End While
            End If

            '索引文字列をIDに変換し付ける
            If Readstr.Contains("<C 索引=") Then
                ' Working from the last entry back means inner tags are handled before the tags
                ' that hold them, when the table follows document order. Example: A holding B: B
                ' parks the first end tag after it, which is its own, so A's first unparked end
                ' tag is then A's own.
                For k = TableList.Count - 1 To 0 Step -1  '--- 右側の索引文字列から順に
                    tmparray = Split(TableList(k), vbTab)
                    ' The search text is escaped only when it holds \< or \>; F_ReplaceID2 always
                    ' escapes it.
                    If tmparray(0).Contains("\<") Or tmparray(0).Contains("\>") Then
                        tmparray(0) = tmparray(0).Replace("\\", "【￥】")
                        tmparray(0) = tmparray(0).Replace("\<", "【￥＜】")
                        tmparray(0) = tmparray(0).Replace("\>", "【￥＞】")
                    End If
                    ' If the old tag is not found, the entry is skipped. A line with no tab throws
                    ' at tmparray(1), and the function returns False.
                    i = Readstr.IndexOf(tmparray(0))
                    If i > -1 Then
                        '前方部品
                        str1 = Left(Readstr, i)
                        If tmparray(1) = "" Then
                            '開始タグには該当しない索引終了タグ削除
                            str2 = Replace(Readstr, "<C /索引>", "", i + 1, 1)

                        Else
                            '該当の索引終了タグは一時的に取り置き
                            str2 = Replace(Readstr, "<C /索引>", "【＜C /索引＞】", i + 1, 1)
                        End If
                        Readstr = str1 + str2
                        ' A start of 1 with the default count replaces every occurrence of the old
                        ' tag, not just the one found above.
                        Readstr = Replace(Readstr, tmparray(0), tmparray(1), 1)
                    End If
                Next
            End If
            '一時的に取り置きしてあった情報を復元
            Readstr = Readstr.Replace("【＜C /索引＞】", "<C /索引>")

            '改行とダミー文字の復元
            Readstr = Readstr.Replace("【￥＜】", "\<")
            Readstr = Readstr.Replace("【￥＞】", "\>")
            Readstr = Readstr.Replace("【￥】", "\\")

            F_WriteFile(ReturnFile, Readstr, False, True)

        Catch ex As Exception
            ErrMessage = "ID属性付加ファイルの処理が実行できませんでした。"
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    '''索引情報一覧によるタグの置き換え
    ''' </summary>
    ''' <param name="IDFile">入力ファイル名</param>
    ''' <param name="ReturnFile">出力ファイル名</param>
    ''' <param name="TableList">置き換え対象</param>
    ''' <param name="Infile">入力ファイル</param>
    ''' <param name="PageInfo">ページ情報:＜C POSI～＞</param>
    ''' <param name="ErrMessage">エラーメッセージ</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_ReplaceID2(ByVal IDFile As String, ByRef ReturnFile As String, ByVal TableList As List(Of String), ByVal Infile As String, ByVal PageInfo As Boolean, ByRef ErrMessage As String) As Boolean

        ' Works like F_ReplaceID, but always escapes the search text and locates it with InStr.
        ' InStr is 1-based and returns 0 when there is no match, so after the -1 a miss is still
        ' -1.
        Dim Readstr As String = ""
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim Beforestr As String = ""
        Dim replacestr As New List(Of String)
        Dim tmparray() As String
        Dim l As Integer = 0
        Dim n As Integer = 0
        Dim str1 As String = ""
        Dim str2 As String = ""
        Try

            If Not F_RaedToEndFile(IDFile, Readstr, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If

            '拡張子が.mcdか
            If LCase(F_GetFileExtension(Infile, False)) = LCase("mcd") Then
                PageInfo = False
            End If
            '改行と置換文字列用の特殊文字があればBreakFlg(ダミー文字代用)
            Readstr = Replace(Readstr, "\\", "【￥】")
            Readstr = Replace(Readstr, "\<", "【￥＜】")
            Readstr = Replace(Readstr, "\>", "【￥＞】")

            'C　POSIタグを削除　ページ情報を含めない場合
            If PageInfo = False AndAlso InStr(Readstr, "<C POSI") > 0 Then
                While Regex.IsMatch(Readstr, "<C POSI([^<>]*)>")
                    Readstr = Regex.Replace(Readstr, "<C POSI([^<>]*)>", "")
                End While
            End If

            '索引文字列をIDに変換し付ける
            If InStr(Readstr, "<C 索引=") > 0 Then
                For k = TableList.Count - 1 To 0 Step -1  '--- 右側の索引文字列から順に
                    tmparray = Split(TableList(k), vbTab)
                    tmparray(0) = Replace(tmparray(0), "\\", "【￥】")
                    tmparray(0) = Replace(tmparray(0), "\<", "【￥＜】")
                    tmparray(0) = Replace(tmparray(0), "\>", "【￥＞】")

                    ' As in F_ReplaceID, the Replace with a start position below returns only the
                    ' tail, so the front part is kept in str1 and put back.
                    i = InStr(Readstr, tmparray(0)) - 1
                    If i > -1 Then
                        '前方部品
                        str1 = Left(Readstr, i)
                        If tmparray(1) = "" Then
                            '開始タグには該当しない索引終了タグ削除
                            str2 = Replace(Readstr, "<C /索引>", "", i + 1, 1)
                        Else
                            '該当の索引終了タグは一時的に取り置き
                            str2 = Replace(Readstr, "<C /索引>", "【＜C /索引＞】", i + 1, 1)
                        End If
                        Readstr = str1 + str2
                        Readstr = Replace(Readstr, tmparray(0), tmparray(1), 1)
                    End If
                Next
            End If
            '一時的に取り置きしてあった情報を復元
            Readstr = Replace(Readstr, "【＜C /索引＞】", "<C /索引>")

            '改行とダミー文字の復元
            Readstr = Replace(Readstr, "【￥＜】", "\<")
            Readstr = Replace(Readstr, "【￥＞】", "\>")
            Readstr = Replace(Readstr, "【￥】", "\\")

            F_WriteFile(ReturnFile, Readstr, False, True)

        Catch ex As Exception
            ErrMessage = "ID属性付加ファイルの処理が実行できませんでした。"
            Return False
        End Try
        Return True
    End Function

    Function F_ReplaceID3(ByVal IDFile As String, ByRef ReturnFile As String, ByVal TableList As List(Of String), ByVal Infile As String, ByVal PageInfo As Boolean, ByRef ErrMessage As String) As Boolean

        ' Applies the replacement table in one forward pass. The text is split at every "<C ", and
        ' each index start tag piece is matched, by prefix, against the first table entry whose
        ' old tag it begins with. A matched entry is removed from TableList. Because List is a
        ' reference type, the caller's list shrinks too, so each entry is used at most once and
        ' identical tags take successive entries in order.
        Dim Readstr As String = ""
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim beforeStr As String = ""
        Dim tagList As New List(Of String)
        Dim tmparray() As String
        Dim l As Integer = 0
        Dim n As Integer = 0
        Dim ln As Integer = 0
        Dim idx As Integer = 0
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim partsArray() As String
        Dim delimeter As String = "<C "
        Dim saCount As Integer
        Dim saNest As Integer
        Dim saCheck As Integer
        Dim saNum As Integer
        Dim tagArray() As String

        Try
            ' ファイルを1行ずつ読み出す方法 ++++++++++++++++++

            If Not F_RaedToEndFile(IDFile, Readstr, True) Then
                ErrMessage = "入力ファイルが読み込めませんでした。"
                Return False
            End If

            ' ページ情報を含めるのは.indsファイルのみ ----------------------------
            If LCase(F_GetFileExtension(Infile, False)) = LCase("mcd") Then
                PageInfo = False
            End If

            '1. 置換文字列用の特殊文字があればBreakFlg（ダミー文字代用）
            Readstr = Replace(Readstr, "\\", "【￥】")
            Readstr = Replace(Readstr, "\<", "【￥＜】")
            Readstr = Replace(Readstr, "\>", "【￥＞】")

            '2. C　POSIタグを削除　ページ情報を含めない場合 -----------------------------
            If PageInfo = False AndAlso InStr(Readstr, "<C POSI") > 0 Then
                ' POSI tags with at least one character inside are removed in a single pass.
                Readstr = Regex.Replace(Readstr, "<C POSI([^<>]+)>", "")
            End If

            '3. 文字列をIDに変換し付ける
            If InStr(Readstr, "<C 索引=") > 0 Then
                ' StSplitを使った方法
                tmparray = Split(Readstr, delimeter)
                ' Element 0 is the text before the first C tag. Every later element began with "<C
                ' ", which is put back here so that it can be compared with the table's full start
                ' tags.
                For x = 1 To UBound(tmparray)
                    ' 索引タグのある場合のみ処理する
                    Readstr = delimeter + tmparray(x)

                    ' 開始タグが存在する場合------------------------------------------
                    If Left(Readstr, 6) = delimeter + "索引=" Then
                        ' 索引タグを配列に分割
                        For k = 0 To TableList.Count - 1
                            partsArray = Split(TableList(k), vbTab)
                            partsArray(0) = Replace(partsArray(0), "\\", "【￥】")
                            partsArray(0) = Replace(partsArray(0), "\<", "【￥＜】")
                            partsArray(0) = Replace(partsArray(0), "\>", "【￥＞】")

                            ' パーツアレイと索引タグが一致した場合
                            If Left(Readstr, Len(partsArray(0))) = partsArray(0) Then
                                ' RemoveAt inside the loop is safe because the loop is left right
                                ' after a match.
                                TableList.RemoveAt(k)

                                ' 索引に対応するIDがブランクの場合------------------------------------
                                If partsArray(1) = "" Then  '--- id = "" -------------------------------
                                    ' 対応する終了索引タグ
                                    ln = 1
                                    ' n counts the end tags met from this tag onward.
                                    n = 0
                                    For j = x + 1 To UBound(tmparray)
                                        If Left(tmparray(j), 3) = "/索引" Then
                                            n = n + 1
                                        ElseIf Left(tmparray(j), 3) = "索引=" Then
                                            ln = ln + 1
                                        End If
                                        ' ln counts this tag and the index tags opened inside it,
                                        ' so the end-tag element that closes this tag is marked.
                                        If ln = n Then
                                            ' Mid from 5 drops "/索引>", so after the join and step
                                            ' 4 only the text that followed the end tag remains.
                                            tmparray(j) = "【B2index索引削除】" + Mid(tmparray(j), 5)
                                            Exit For
                                        End If
                                    Next
                                    Readstr = Replace(Readstr, partsArray(0), partsArray(1), 1)
                                    ' The old tag text includes "<C ", so replacing it with ""
                                    ' leaves the marker followed by the enclosed text. After the
                                    ' join this reads "<C " plus the marker, which step 4 removes.
                                    tmparray(x) = "【B2index索引削除】" + Readstr

                                    ' それ以外の場合----------------------------------------------------
                                Else
                                    Readstr = Replace(Readstr, partsArray(0), partsArray(1), 1)
                                    ' The new tag also begins with "<C "; dropping those three
                                    ' characters stops the join from doubling them.
                                    tmparray(x) = Readstr.Substring(Len(delimeter))
                                End If
                                Exit For    ' 索引が 一致したらEXIT
                            End If
                        Next
                    End If
                Next
                Readstr = Join(tmparray, delimeter)
            End If

            '4. 【B2index索引削除】タグの処理
            Readstr = Replace(Readstr, delimeter + "【B2index索引削除】", "")

            '5. 改行とダミー文字の復元
            Readstr = Replace(Readstr, "【￥＜】", "\<")
            Readstr = Replace(Readstr, "【￥＞】", "\>")
            Readstr = Replace(Readstr, "【￥】", "\\")

            'ファイルに書き出す
            F_WriteFile(ReturnFile, Readstr, False, True)

        Catch ex As Exception
            ErrMessage = "ID属性付加ファイルの処理が実行できませんでした。"
            Return False
        End Try
        Return True
    End Function
    '' ------------------------------------------------------------------------------------------------------------------------

    Function F_MakeReplaceTable2(ByVal SakuParts As List(Of T_SakuinElement) _
          , ByVal idSakuParts As List(Of T_SakuinElement) _
          , ByRef Table As List(Of String), ByRef ErrMessage As String) As Boolean

        ' Builds one "old tag<TAB>new tag" line per index. Old tags are rebuilt from idSakuParts,
        ' and new tags from SakuParts, whose entries are paired with them by position. Table is
        ' appended to, not cleared, and a count mismatch returns False without adding anything.
        Dim n As Integer = 0
        Dim IDstr As String = ""
        Dim backstr As String = ""

        If SakuParts.Count <> idSakuParts.Count Then
            ErrMessage = "ID属性付加ファイル内の索引タグと索引情報一覧の項目の数が一致しません。"
            Return False
        Else
            Try
                For n = 0 To SakuParts.Count - 1
                    IDstr = "<C 索引="
                    ' Attributes are written in the order, and with the quoting, that F_SakuinData
                    ' reads back. The id is added last, so the rebuilt old tag matches the tag in
                    ' the ID file text.
                    If idSakuParts(n).SakuinID <> "" Then
                        IDstr = IDstr & """" & idSakuParts(n).SakuinID & """"
                    End If
                    If idSakuParts(n).Yomi <> "" Then
                        IDstr = IDstr & " よみ=""" & idSakuParts(n).Yomi & """"
                    End If
                    If idSakuParts(n).Key <> "" Then
                        IDstr = IDstr & " キー=""" & idSakuParts(n).Key & """"
                    End If
                    If idSakuParts(n).Print <> "" Then
                        IDstr = IDstr & " 印刷=""" & idSakuParts(n).Print & """"
                    End If
                    If idSakuParts(n).Relation <> "" Then
                        IDstr = IDstr & " 関係=" & idSakuParts(n).Relation
                    End If
                    If idSakuParts(n).Nomble <> "" Then
                        IDstr = IDstr & " ノンブル=" & idSakuParts(n).Nomble
                    End If
                    If idSakuParts(n).Bunrui <> "" Then
                        IDstr = IDstr & " 分類=""" & idSakuParts(n).Bunrui & """"
                    End If
                    If idSakuParts(n).Main <> "" Then
                        IDstr = IDstr & " m=" & idSakuParts(n).Main
                    End If

                    ' Example: index ID 大, よみ あ and id 3_7 give `<C 索引="大" よみ="あ" id="3_7">`.
                    IDstr = IDstr & " id=""" & idSakuParts(n).ID & """>"

                    ' An empty new tag is how the ReplaceID functions know to remove the tag pair
                    ' while keeping its text.
                    If LCase(SakuParts(n).SakuDel) = "true" Then
                        backstr = ""

                    Else
                        ' The new tag carries no id attribute. Example: 大, よみ あ and ノンブル TRUE give
                        ' `<C 索引="大" よみ="あ" ノンブル=Y>`.
                        backstr = "<C 索引="
                        If SakuParts(n).SakuinID <> "" Then
                            backstr = backstr & """" & SakuParts(n).SakuinID & """"
                        End If
                        If SakuParts(n).Yomi <> "" Then
                            backstr = backstr & " よみ=""" & SakuParts(n).Yomi & """"
                        End If
                        If SakuParts(n).Key <> "" Then
                            backstr = backstr & " キー=""" & SakuParts(n).Key & """"
                        End If
                        If SakuParts(n).Print <> "" Then
                            backstr = backstr & " 印刷=""" & SakuParts(n).Print & """"
                        End If
                        If SakuParts(n).Relation <> "" Then
                            backstr = backstr & " 関係=" & SakuParts(n).Relation
                        End If
                        If SakuParts(n).Nomble <> "" Then
                            ' "false" in any letter case leaves the attribute out; any other
                            ' non-empty value becomes Y. メイン follows the same rule.
                            If LCase(SakuParts(n).Nomble) = "false" Then
                                backstr += ""
                            Else
                                backstr += " ノンブル=Y"
                            End If
                        End If
                        If SakuParts(n).Bunrui <> "" Then
                            backstr = backstr & " 分類=""" & SakuParts(n).Bunrui & """"
                        End If

                        If SakuParts(n).Main <> "" Then
                            If LCase(SakuParts(n).Main) = "false" Then
                                backstr += ""
                            Else
                                backstr += " m=Y"
                            End If
                        End If

                        backstr += ">"
                    End If

                    Table.Add(IDstr & vbTab & backstr)
                Next

            Catch ex As Exception
                ErrMessage = "書き戻しテーブルが作成できませんでした。"
                Return False
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' 1文字ずつリストに格納していき
    ''' OKのものは文字列変換、NGであれば文字列からはずし、１文字ずつリストに格納。
    ''' </summary>
    ''' <param name="OneString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function F_CharCount(ByVal OneString As String) As List(Of String)

        ' Splits a string into display units and returns them in order. A recognised code sequence
        ' stays together as one entry, and everything else is split into single characters.
        Dim pickstr As New List(Of String)
        Dim tmpstr As String = ""
        tmpstr = OneString
        Dim moji As String
        ' The characters after a \ or # are read with Mid, which gives a shorter string past the
        ' end, so a \ or # with too few characters after it stays an entry of its own. Indexing is
        ' by UTF-16 code unit, so a surrogate pair becomes two entries.
        Do While tmpstr.Length <> 0
            moji = tmpstr.Substring(0, 1)

            If moji = "\" Then
                If LCase(Mid(tmpstr, 2, 1)) = "u" Then
                    If Not Regex.IsMatch(Mid(tmpstr, 3, 8), "^[a-fA-F0-9]{8}$") Then
                        pickstr.Add(moji)
                        tmpstr = tmpstr.Substring(1)
                    Else
                        pickstr.Add(tmpstr.Substring(0, 10))
                        tmpstr = tmpstr.Substring(10)
                    End If
                ElseIf Mid(tmpstr, 2, 1) = "_" Then
                    If LCase(Mid(tmpstr, 3, 1)) = "c" Then
                        ' "\_c" followed by five ASCII digits makes one 8-character entry;
                        ' anything else leaves the backslash on its own.
                        If Not Regex.IsMatch(Mid(tmpstr, 4, 5), "^[0-9]{5}$") Then
                            pickstr.Add(moji)
                            tmpstr = tmpstr.Substring(1)
                        Else
                            pickstr.Add(tmpstr.Substring(0, 8))
                            tmpstr = tmpstr.Substring(8)

                        End If
                    ElseIf LCase(Mid(tmpstr, 3, 1)) = "n" Then
                        If Not Regex.IsMatch(Mid(tmpstr, 4, 4), "^[0-9]{4}$") Then
                            pickstr.Add(moji)
                            tmpstr = tmpstr.Substring(1)
                        Else
                            If Mid(tmpstr, 8, 1) = ":" Then
                                ' "\_n" followed by four digits and ":" is kept only with a ninth
                                ' character that is not an ASCII letter or digit. Example:
                                ' "\_n1234:あ" is one 9-character entry, while "\_n1234:x" is split
                                ' up.
                                If Mid(tmpstr, 9, 1) <> "" AndAlso Not Regex.IsMatch(Mid(tmpstr, 9, 1), "^[a-zA-Z0-9]+$") Then
                                    pickstr.Add(tmpstr.Substring(0, 9))
                                    tmpstr = tmpstr.Substring(9)
                                Else
                                    pickstr.Add(moji)
                                    tmpstr = tmpstr.Substring(1)
                                End If
                            Else
                                pickstr.Add(moji)
                                tmpstr = tmpstr.Substring(1)
                            End If
                        End If
                    ElseIf LCase(Mid(tmpstr, 3, 1)) = "a" Then
                        If Not Regex.IsMatch(Mid(tmpstr, 4, 4), "^[0-9]{4}$") Then
                            pickstr.Add(moji)
                            tmpstr = tmpstr.Substring(1)
                        Else
                            If Mid(tmpstr, 8, 1) = ":" Then
                                ' The "\_a" form follows the same nine-character rule as "\_n".
                                If Mid(tmpstr, 9, 1) <> "" AndAlso Not Regex.IsMatch(Mid(tmpstr, 9, 1), "^[a-zA-Z0-9]+$") Then
                                    pickstr.Add(tmpstr.Substring(0, 9))
                                    tmpstr = tmpstr.Substring(9)
                                Else
                                    pickstr.Add(moji)
                                    tmpstr = tmpstr.Substring(1)
                                End If
                            Else
                                pickstr.Add(moji)
                                tmpstr = tmpstr.Substring(1)
                            End If

                        End If

                    Else
                        pickstr.Add(moji)
                        tmpstr = tmpstr.Substring(1)

                    End If
                Else
                    pickstr.Add(moji)
                    tmpstr = tmpstr.Substring(1)
                End If

            ElseIf moji = "#" Then
                ' "#" must be followed by seven ASCII digits. Then "#1234567;" makes a 9-character
                ' entry and "#1234567(x);" a 12-character one, where the character inside the
                ' brackets is not checked.
                If Not Regex.IsMatch(Mid(tmpstr, 2, 7), "^[0-9]{7}$") Then
                    pickstr.Add(moji)
                    tmpstr = tmpstr.Substring(1)
                Else
                    If Mid(tmpstr, 9, 1) = "(" Then
                        If Mid(tmpstr, 11, 1) = ")" Then
                            If Mid(tmpstr, 12, 1) = ";" Then
                                pickstr.Add(tmpstr.Substring(0, 12))
                                tmpstr = tmpstr.Substring(12)
                            Else
                                pickstr.Add(moji)
                                tmpstr = tmpstr.Substring(1)
                            End If
                        Else
                            pickstr.Add(moji)
                            tmpstr = tmpstr.Substring(1)
                        End If
                    ElseIf Mid(tmpstr, 9, 1) = ";" Then
                        pickstr.Add(tmpstr.Substring(0, 9))
                        tmpstr = tmpstr.Substring(9)
                    Else
                        pickstr.Add(moji)
                        tmpstr = tmpstr.Substring(1)
                    End If

                End If
            Else
                pickstr.Add(moji)
                tmpstr = tmpstr.Substring(1)
            End If
        Loop
        Return pickstr
    End Function

End Module
