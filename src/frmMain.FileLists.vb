' Manages the file-name lists and text boxes of the tabbed main form. Input files chosen on the
' first tab produce parallel ID and marker name lists, and switching tabs carries names forward
' into later tabs. Each list stays index-aligned with its partner lists, so the add, delete and
' rename handlers must touch the partners at the same position. Renames go through an input box
' with a drive check and a case-insensitive duplicate check, and double-clicks route to those
' rename handlers. Single-file selection goes through F_ButtonSelect, and the chosen input name
' drives an automatically derived output name.
Option Strict Off
Option Explicit On


Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-level dialog reused by F_ButtonSelect for Mode 0; both add handlers declare a local
    ''' variable of the same name, which shadows this field inside them.
    ''' </summary>
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog

#Region "フォームリサイズ時の作業"
    ' SST_SelectedIndexChanged 内のみで参照されるため、 Static として定義
#Disable Warning BC42105 ' 関数から値が返されない可能性があります
#Disable Warning BC42107 ' 関数からの値が返されない可能性があります
#Disable Warning BC42105 ' 関数から値が返されない可能性があります
#Disable Warning BC42107 ' 関数からの値が返されない可能性があります
    Private Sub SSTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SSTab.SelectedIndexChanged
#Enable Warning BC42107 ' 関数からの値が返されない可能性があります
#Enable Warning BC42105 ' 関数から値が返されない可能性があります
#Enable Warning BC42107 ' 関数からの値が返されない可能性があります
#Enable Warning BC42105 ' 関数から値が返されない可能性があります
        ' Runs the resize layout first, so the newly shown tab is laid out before any of its
        ' controls are filled.
        frmMain_Resize(sender, e)
        '直前のタブを格納
        Static inTab As Short = CShort(SSTab.SelectedIndex)
        Dim i As Integer

        If SSTab.SelectedIndex = 1 Then
            ' ファイル名引き継ぎ
            Try
                ' VB And does not short-circuit, so both checks are evaluated. The name is copied
                ' only while the target box is empty, so a typed name is never overwritten;
                ' setting this box raises its TextChanged handler, which derives the output name.
                If P2_inFileNameText.Text = "" And P1_outFileNameText.Text <> "" Then
                    P2_inFileNameText.Text = P1_outFileNameText.Text
                End If
            Catch ex As Exception
            End Try

        ElseIf SSTab.SelectedIndex = 2 Then
            ' ファイル名引き継ぎ
            Try
                If P3_infoFileNameText.Text = "" And P1_outFileNameText.Text <> "" Then
                    P3_infoFileNameText.Text = P1_outFileNameText.Text
                End If
            Catch ex As Exception
            End Try

            ' 書戻元ファイルリスト
            If P3_IDFileList.Items.Count = 0 And P1_IDFileList.Items.Count > 0 Then
                ' The copy runs only while the tab-3 list is empty, so it seeds that list once;
                ' later tab switches leave user additions and deletions alone unless the list has
                ' been emptied again.
                Try
                    For i = 0 To P1_IDFileList.Items.Count - 1
                        P3_IDFileList.Items.Add(P1_IDFileList.Items(i))
                        g_DialogPara.P3_IDFileList.Add(P1_IDFileList.Items(i))
                        ' Row i goes to all targets in one pass, keeping P3_IDFileList and
                        ' P3_BackFileList aligned; the back-file name is the ID name with the
                        ' "_書戻" suffix applied by F_SetFileNameAdd.
                        P3_BackFileList.Items.Add(F_SetFileNameAdd(CStr(P1_IDFileList.Items(i)), "_書戻"))
                    Next i
                Catch ex As Exception
                End Try
            End If
        End If
        inTab = CShort(SSTab.SelectedIndex)
    End Sub
#End Region
#Region "入力タブ・コントロール"
    '追加
    Private Sub _B2FileAdd_0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileAdd0.Click
        ' Local dialog, disposed in Finally; FileNames is copied into filename before disposal, so
        ' the array is still usable afterwards.
        Dim OpenFileDialog As New System.Windows.Forms.OpenFileDialog
        Dim filename() As String
        Dim i, j As Integer
        Dim ErrChk As String

        Try
            With OpenFileDialog
                .Multiselect = True 'Trueなら複数選択可
                .FileName = ""
                .Filter = "テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*"
                .Title = "ページ情報付加済みのMC-B2テキストファイルを指定してください"

                If .ShowDialog() = DialogResult.OK Then
                    filename = .FileNames
                Else
                    Exit Sub
                End If

                If .CheckFileExists = False Then Exit Sub
            End With
        Catch ex As Exception
            Exit Sub
        Finally
            OpenFileDialog.Dispose()
        End Try

        Try
            ' Each path is compared against the list as it grows, so a duplicate within the same
            ' selection is also caught. On the first duplicate the handler exits: paths before it
            ' stay added, paths after it are dropped.
            For i = 0 To UBound(filename)
                ErrChk = filename(i)

                If ErrChk = "" Then Exit Sub
                If P1_InFileList.Items.Count > 0 Then
                    For j = 0 To P1_InFileList.Items.Count - 1
                        ' LCase on both sides makes the match case-insensitive, so "A.TXT" and
                        ' "a.txt" count as the same file.
                        If LCase(ErrChk) = LCase(P1_InFileList.Items.Item(j)) Then
                            MessageBox.Show("ファイルを追加できません。" & vbCrLf & _
                                "既に同じファイルが指定されています。", g_AppliTitle, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    Next j
                End If
                ' The three lists receive one entry each at the same index; deletion relies on
                ' this alignment.
                P1_InFileList.Items.Add(ErrChk)
                P1_IDFileList.Items.Add(F_SetFileNameAdd(ErrChk, "_ID"))
                P1_MarkerFileList.Items.Add(F_SetFileNameAdd(ErrChk, "_マーカー"))
            Next i
        Catch ex As Exception
        End Try
    End Sub
    '追加
    Private Sub B2FileAdd_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileAdd2.Click
        Dim OpenFileDialog As New System.Windows.Forms.OpenFileDialog
        Dim filename() As String
        Dim i, j As Integer
        Dim ErrChk As String

        Try
            With OpenFileDialog
                .Multiselect = True 'Trueなら複数選択可
                .FileName = ""
                .Filter = "テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*"
                .Title = "ページ情報付加済みのMC-B2テキストファイルを指定"

                If .ShowDialog() = DialogResult.OK Then
                    filename = .FileNames
                Else
                    Exit Sub
                End If

                If .CheckFileExists = False Then Exit Sub
            End With
        Catch ex As Exception
            Exit Sub
        Finally
            OpenFileDialog.Dispose()
        End Try

        Try
            ' Same flow as the tab-1 add handler, but the chosen files are the ID files themselves
            ' and only their "_書戻" back-file names are derived; g_DialogPara.P3_IDFileList is not
            ' updated here, unlike in the tab-switch copy.
            For i = 0 To UBound(filename)
                ErrChk = filename(i)

                If ErrChk = "" Then Exit Sub
                If P3_IDFileList.Items.Count > 0 Then
                    For j = 0 To P3_IDFileList.Items.Count - 1
                        If LCase(ErrChk) = LCase(P3_IDFileList.Items.Item(j)) Then
                            MessageBox.Show("ファイルを追加できません。" & vbCrLf & _
                                "既に同じファイルが指定されています。", g_AppliTitle, _
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    Next j
                End If
                P3_IDFileList.Items.Add(ErrChk)

                P3_BackFileList.Items.Add(F_SetFileNameAdd(ErrChk, "_書戻"))
            Next i
        Catch ex As Exception
        End Try
    End Sub
    '削除
    Private Sub B2FileDel_0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileDel0.Click
        Dim i As Integer

        Try
            'ファイル名未選択の場合
            If P1_InFileList.SelectedIndex = -1 Then Exit Sub

            i = P1_InFileList.SelectedIndex

            ' The count guards tolerate partner lists shorter than the input list; partner entries
            ' are removed first, while i still refers to the same row in all three.
            If P1_MarkerFileList.Items.Count > i Then
                P1_MarkerFileList.Items.RemoveAt(i)
            End If
            If P1_IDFileList.Items.Count > i Then
                P1_IDFileList.Items.RemoveAt(i)
            End If
            P1_InFileList.Items.RemoveAt(i)

            ' Reselects the same position, so removing row 1 of 3 selects the former row 2. If the
            ' last row was removed, i equals the new count, the assignment throws, and the empty
            ' Catch leaves no selection.
            If P1_InFileList.Items.Count > 0 Then
                P1_InFileList.SelectedIndex = i
            End If
        Catch ex As Exception
        End Try
    End Sub
    '削除
    Private Sub B2FileDel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileDel2.Click
        Dim i As Integer

        Try
            'ファイル名未選択の場合
            If P3_IDFileList.SelectedIndex = -1 Then Exit Sub

            i = P3_IDFileList.SelectedIndex

            ' Both lists are filled in pairs by the add handler and the tab-switch copy, so the
            ' same index is removed from each without a count guard.
            P3_BackFileList.Items.RemoveAt(i)
            P3_IDFileList.Items.RemoveAt(i)

            If P3_IDFileList.Items.Count > 0 Then
                P3_IDFileList.SelectedIndex = i
            End If
        Catch ex As Exception
        End Try
    End Sub
    '変更
    Private Sub B2FileEdit2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileEdit2.Click
        Dim InputBoxVar As String
        Dim i As Short

        If P3_BackFileList.SelectedIndex = -1 Then Exit Sub

        ' The box opens with the current name; Cancel and an emptied box both return "", which the
        ' next line treats as no change.
        InputBoxVar = InputBox("ファイル名を変更してください", "ファイル名の変更", CStr(P3_BackFileList.Items.Item(P3_BackFileList.SelectedIndex)))
        If InputBoxVar = "" Then Exit Sub

        If LCase(InputBoxVar) = LCase(P3_BackFileList.Items.Item(P3_BackFileList.SelectedIndex)) Then Exit Sub

        If Not F_GetDriveExistence(InputBoxVar) Then
            'ドライブの存在
            MessageBox.Show("指定されているファイル名のドライブが存在しないため、ファイル名を変更できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The scan skips the selected row itself, so only a clash with another output name blocks
        ' the rename.
        For i = 0 To P3_BackFileList.Items.Count - 1
            If i <> P3_BackFileList.SelectedIndex Then
                If LCase(InputBoxVar) = LCase(P3_BackFileList.Items.Item(i)) Then
                    MessageBox.Show("出力ファイル名に同じファイル名が存在するため、" & vbCrLf & _
                        "ファイル名を変更できません。", g_AppliTitle, _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        Next i
        P3_BackFileList.Items.Item(P3_BackFileList.SelectedIndex) = InputBoxVar
    End Sub
    '変更
    Private Sub B2FileEdit0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B2FileEdit0.Click
        Dim InputBoxVar As String
        Dim i As Short

        If P1_IDFileList.SelectedIndex = -1 Then Exit Sub

        InputBoxVar = InputBox("ファイル名を変更してください", "ファイル名の変更", CStr(P1_IDFileList.Items.Item(P1_IDFileList.SelectedIndex)))
        If InputBoxVar = "" Then Exit Sub

        If LCase(InputBoxVar) = LCase(P1_IDFileList.Items.Item(P1_IDFileList.SelectedIndex)) Then Exit Sub

        If Not F_GetDriveExistence(InputBoxVar) Then
            'ドライブの存在
            MessageBox.Show("指定されているファイル名のドライブが存在しないため、ファイル名を変更できません。", g_AppliTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' As in the tab-3 rename, the selected row is skipped. Only P1_IDFileList changes, so the
        ' input and marker entries at this index keep their names.
        For i = 0 To P1_IDFileList.Items.Count - 1
            If i <> P1_IDFileList.SelectedIndex Then
                If LCase(InputBoxVar) = LCase(P1_IDFileList.Items.Item(i)) Then
                    MessageBox.Show("ID属性付加後のファイル名に同じファイル名が存在するため、" & vbCrLf & _
                        "ファイル名を変更できません。", g_AppliTitle, _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
        Next i

        P1_IDFileList.Items.Item(P1_IDFileList.SelectedIndex) = InputBoxVar
    End Sub
    'ダブルクリック
    Private Sub B2FileIDList0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles P1_IDFileList.DoubleClick
        ' Double-clicking an ID name opens the same rename prompt as the edit button.
        B2FileEdit0_Click(sender, e)
    End Sub
    'ダブルクリック
    Private Sub B2FileIDList2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles P3_BackFileList.DoubleClick
        B2FileEdit2_Click(sender, e)
    End Sub
    'ダブルクリック
    Private Sub B2FileList2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles P3_IDFileList.DoubleClick
        Try
            If P3_IDFileList.SelectedIndex = -1 Then Exit Sub

            ' Shows the complete stored path of the selected ID file.
            MessageBox.Show(CStr(P3_IDFileList.Items.Item(P3_IDFileList.SelectedIndex)), "ファイル名", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Catch ex As Exception
        End Try
    End Sub

    'ページ情報付加（テキストファイル指定）ボタン
    Private Sub InputBut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputBut1.Click
        Dim strFilename As String

        strFilename = F_ButtonSelect("テキストファイル（*.txt）|*.txt|全てのファイル（*.*）|*.*", CStr(Me.InputLabel1.Text & "を指定"), 0)
        If strFilename = "" Then Exit Sub

        ' Clearing first guarantees a TextChanged event even when the same file is chosen again;
        ' the handler's early exit ignores the empty value itself.
        P2_inFileNameText.Text = "" 'テキストボックスの値を空
        P2_inFileNameText.Text = strFilename
    End Sub

    '入力テキストファイル名
    Private Sub InputFile1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles P2_inFileNameText.TextChanged
        Dim strFilename, Temp1, Temp2 As String

        If P2_inFileNameText.Text = "" Then Exit Sub

        strFilename = P2_inFileNameText.Text
        Temp1 = F_SetFileNameAdd(strFilename, "_分類")
        Temp2 = F_SetFileNameAdd(strFilename, "_索引")
        ' Combo index 0 yields the "_索引" name and index 1 the "_分類" name. The output box is
        ' overwritten only when it is empty or holds the other mode's name derived from the
        ' current input, so a typed name survives. Example: combo at 0 and output equal to Temp1,
        ' so it is replaced by Temp2. Because both names come from the new input, an output
        ' derived from an earlier input no longer matches and is kept. Other combo indexes change
        ' nothing.
        If (P2_BunruiComb.SelectedIndex = 0 And (P2_outFileNameText.Text = "" Or P2_outFileNameText.Text = Temp1)) Then
            P2_outFileNameText.Text = Temp2
        ElseIf (P2_BunruiComb.SelectedIndex = 1 And (P2_outFileNameText.Text = "" Or P2_outFileNameText.Text = Temp2)) Then
            P2_outFileNameText.Text = Temp1
        End If
    End Sub
#End Region

    '-----------------------------------------------------------------------------------------------------------
    '機能：ファイル選択ダイアログ
    '   Filter        In  フィルタ
    '   Title         In  タイトル
    '   Mode          In  0:開く（OpenFileDialog） 1:保存（SaveFileDialog）
    '   戻り値        Out 選択したファイル名（キャンセル時は ""）
    '-----------------------------------------------------------------------------------------------------------
    Public Function F_ButtonSelect(ByVal Filter As String, ByVal Title As String, ByVal Mode As Integer) As String
        Dim Dialog As FileDialog
        Try
            ' Mode 0 selects the form's OpenFileDialog field, and any other value, not only 1,
            ' selects SaveFileDialog. Both are reused across calls, so FileName, Filter and Title
            ' are reset each time.
            If Mode = 0 Then
                Dialog = OpenFileDialog
            Else
                Dialog = SaveFileDialog
            End If
            Dialog.FileName = ""
            Dialog.Filter = Filter
            Dialog.Title = Title
            ' Cancel, or any exception while configuring or showing the dialog, falls through to
            ' the final return, so callers only need to test for "".
            If Dialog.ShowDialog() = DialogResult.OK Then
                Return Dialog.FileName
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

End Class
