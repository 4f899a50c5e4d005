''' <summary>
''' 別バージョンの画面「文の読み込み変換」。このプログラムでは mdlSetting.F_UpdateFileName が生成し、
''' 表示せずに出力ファイルリストの更新だけに使う。
''' </summary>
Public Class frmPreInput
    Inherits System.Windows.Forms.Form

    '出力ファイルリストを入力ファイルリストから作り直す（Mode は呼び出し元が 0 を渡すだけ）
    '「タグの読換」の mdlSetting.F_UpdateOnlyFolder と同じ作り：任意フォルダ指定時はそのフォルダ、
    'それ以外は入力ファイルと同じフォルダに、Para_OutFolder.PreInput を付けた名前
    Public Sub F_UpdataOutFileList(ByVal Mode As Integer)
        Dim counter As Integer = 0
        Dim OutList As T_FileList = New T_FileList
        ' When the output list is empty, it is first filled with one entry per input file. This
        ' gives the indexed assignment at the end of the loop a slot for every input position.
        If g_B2iPARAData.Para_PreInput.OutFileList.Count = 0 Then
            For counter = 0 To g_B2iPARAData.Para_PreInput.InFileList.Count - 1
                g_B2iPARAData.Para_PreInput.OutFileList.Add(OutList)
            Next
        End If

        ' Each output entry takes its section name from the input entry at the same index, so the
        ' two lists stay aligned by position.
        For counter = 0 To g_B2iPARAData.Para_PreInput.InFileList.Count - 1
            OutList.SectionName = g_B2iPARAData.Para_PreInput.InFileList.Item(counter).SectionName
            If g_B2iPARAData.Para_PreInput.AutoTag_NiniFolder Then
                OutList.FileName = F_ChangeFileNameAddString(g_B2iPARAData.Para_PreInput.OutFolderName, g_B2iPARAData.Para_PreInput.InFileList.Item(counter).FileName, _
                                g_B2iPARAData.Para_OutFolder.PreInput, "", True, False, "")
            Else
                OutList.FileName = F_ChangeFileNameAddString("", g_B2iPARAData.Para_PreInput.InFileList.Item(counter).FileName, _
                                g_B2iPARAData.Para_OutFolder.PreInput, "", False, False, "")
            End If
            ' The output entry is written back by index, replacing the entry at that position
            ' rather than appending.
            g_B2iPARAData.Para_PreInput.OutFileList(counter) = OutList
        Next
    End Sub
End Class
