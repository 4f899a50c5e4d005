' Makes separate working copies of settings held in the global g_B2iPARAData and estimates how far
' a progress bar should move while those settings are loaded. The two copy functions build new
' structures with freshly created lists. They fill those lists entry by entry, walking the input
' and output file lists together by index. The progress function takes table sizes either from a
' B2i settings file or from the global data already in memory, depending on the mode. Every
' function catches all exceptions: the copy functions return whatever they had built so far, and
' the progress function returns 0.
Option Strict Off
Option Explicit On
Partial Module mdlLoadSave
    '********************************************************************************
    'Function Name  : Public Function F_CopyValue_PreInput() As mdlGlobal.T_PreInput
    'Function Summary   : 文の読み込み変換の共通データを取得する
    'Argument       : なし
    'Retrun         : 文の読み込み変換の共通データ
    'Create         : 2006/08/30
    'Update         : 
    '********************************************************************************
    Public Function F_CopyValue_PreInput() As mdlGlobal.T_PreInput
        Const CatName As String = "mdlLoadSave.F_CopyValue_PreInput"

        Dim PreInputDt As mdlGlobal.T_PreInput
        Dim i As Integer
        Dim Wk_FileList As mdlGlobal.T_FileList
        Dim Wk_FileListOut As mdlGlobal.T_FileList

        ' Starting from Nothing gives every field its default value, so any field not assigned
        ' below stays at that default, and this is also the value the Catch returns if nothing was
        ' copied yet.
        PreInputDt = Nothing

        Try

            Wk_FileList = Nothing
            Wk_FileListOut = Nothing
            'T_FileList構造体はStringのフィールドを持つので、初期化が必要
            'ファイルリトのコピー（ここから）
            PreInputDt.InFileList = New System.Collections.Generic.List(Of mdlGlobal.T_FileList)
            ' New lists are created instead of taking the global references, so the caller can
            ' change the copy without touching g_B2iPARAData.
            PreInputDt.OutFileList = New System.Collections.Generic.List(Of mdlGlobal.T_FileList)
            PreInputDt.InFileList.Clear()
            PreInputDt.OutFileList.Clear()
            ' The loop runs to InFileList.Count and reads OutFileList at the same index, so entry
            ' i of one list stays paired with entry i of the other. If OutFileList is shorter, the
            ' index error goes to the Catch and both lists stop at that entry.
            For i = 0 To mdlGlobal.g_B2iPARAData.Para_PreInput.InFileList.Count - 1
                Wk_FileList.SectionName = mdlGlobal.g_B2iPARAData.Para_PreInput.InFileList(i).SectionName
                Wk_FileListOut.SectionName = mdlGlobal.g_B2iPARAData.Para_PreInput.OutFileList(i).SectionName
                Wk_FileList.FileName = mdlGlobal.g_B2iPARAData.Para_PreInput.InFileList(i).FileName
                Wk_FileListOut.FileName = mdlGlobal.g_B2iPARAData.Para_PreInput.OutFileList(i).FileName
                ' The same two working structures are reused on each pass; both SectionName and
                ' FileName are overwritten before every Add, so nothing carries over from the
                ' previous entry.
                PreInputDt.InFileList.Add(Wk_FileList)
                PreInputDt.OutFileList.Add(Wk_FileListOut)
            Next i

            ' The remaining settings are copied one at a time; a field added to T_PreInput must
            ' also be added here, or the copy leaves it at its default.
            PreInputDt.AutoTag_NiniFolder = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoTag_NiniFolder
            PreInputDt.OutFolderName = mdlGlobal.g_B2iPARAData.Para_PreInput.OutFolderName
            PreInputDt.AutoTag_SameInFile = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoTag_SameInFile
            PreInputDt.AutoTag_InFileIndex = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoTag_InFileIndex
            PreInputDt.AutoTag_TableUse = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoTag_TableUse
            PreInputDt.AutoTag_TableFile = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoTag_TableFile
            PreInputDt.AutoAdd_ClearSetTag = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoAdd_ClearSetTag
            PreInputDt.AutoAdd_OverWrite = mdlGlobal.g_B2iPARAData.Para_PreInput.AutoAdd_OverWrite
            PreInputDt.OpenOutFile = mdlGlobal.g_B2iPARAData.Para_PreInput.OpenOutFile

            Return PreInputDt
        Catch ex As Exception  ' 例外クラスのオブジェクトを作成する
            ' Runs on any exception, including a short OutFileList; the caller gets the partly
            ' filled structure, and no error is reported or logged.
            Return PreInputDt
        End Try
    End Function

    '********************************************************************************
    'Function Name  : Public Function F_CopyValue_ConvTag() As mdlGlobal.T_ConvTag
    'Function Summary   : タグの読換の共通データを取得する
    'Argument       : なし
    'Retrun         : タグの読換の共通データ
    'Create         : 2006/08/30
    'Update         : 
    '********************************************************************************
    Public Function F_CopyValue_ConvTag() As mdlGlobal.T_ConvTag
        Const CatName As String = "mdlLoadSave.F_CopyValue_ConvTag"

        Dim TmpConvTag As mdlGlobal.T_ConvTag
        Dim Wk_ConvTagListItem As mdlGlobal.T_ConvTagListItem
        Dim i As Integer

        TmpConvTag = Nothing
        Wk_ConvTagListItem = Nothing

        Try

            'タグ変換情報（コピーここから）
            TmpConvTag.ConvTagList = Nothing '必須（クリア）
            ' The list is always replaced with a new one, so the result never shares it with the
            ' global data and holds an empty list, not Nothing, when the source list is missing.
            TmpConvTag.ConvTagList = New System.Collections.Generic.List(Of mdlGlobal.T_ConvTagListItem)
            If IsNothing(mdlGlobal.g_B2iPARAData.Para_ConvTag.ConvTagList) = False Then
                For i = 0 To mdlGlobal.g_B2iPARAData.Para_ConvTag.ConvTagList.Count - 1
                    ' Resetting to Nothing before each item clears every field, so a field not
                    ' copied here is left at its default instead of keeping the previous item's
                    ' value.
                    Wk_ConvTagListItem = Nothing
                    Wk_ConvTagListItem.n = mdlGlobal.g_B2iPARAData.Para_ConvTag.ConvTagList(i).n
                    Wk_ConvTagListItem.SakuinID = mdlGlobal.g_B2iPARAData.Para_ConvTag.ConvTagList(i).SakuinID
                    Wk_ConvTagListItem.Kankei = mdlGlobal.g_B2iPARAData.Para_ConvTag.ConvTagList(i).Kankei
                    TmpConvTag.ConvTagList.Add(Wk_ConvTagListItem)
                    Wk_ConvTagListItem = Nothing
                Next i
            End If
            'タグ変換情報ファイルリト（コピーここから）
            Dim Wk_FileList As mdlGlobal.T_FileList
            Dim Wk_FileListOut As mdlGlobal.T_FileList
            Wk_FileList = Nothing
            Wk_FileListOut = Nothing
            'T_FileList構造体はStringのフィールドを持つので、初期化が必要
            'ファイルリトのコピー（ここから）
            TmpConvTag.InFileList = New System.Collections.Generic.List(Of mdlGlobal.T_FileList)
            TmpConvTag.OutFileList = New System.Collections.Generic.List(Of mdlGlobal.T_FileList)
            TmpConvTag.InFileList.Clear()
            TmpConvTag.OutFileList.Clear()
            ' As in F_CopyValue_PreInput, in and out entries are paired by index, and OutFileList
            ' must be at least as long as InFileList or the copy ends early through the Catch.
            For i = 0 To mdlGlobal.g_B2iPARAData.Para_ConvTag.InFileList.Count - 1
                Wk_FileList.SectionName = mdlGlobal.g_B2iPARAData.Para_ConvTag.InFileList(i).SectionName
                Wk_FileListOut.SectionName = mdlGlobal.g_B2iPARAData.Para_ConvTag.OutFileList(i).SectionName
                Wk_FileList.FileName = mdlGlobal.g_B2iPARAData.Para_ConvTag.InFileList(i).FileName
                Wk_FileListOut.FileName = mdlGlobal.g_B2iPARAData.Para_ConvTag.OutFileList(i).FileName
                TmpConvTag.InFileList.Add(Wk_FileList)
                TmpConvTag.OutFileList.Add(Wk_FileListOut)
            Next i

            ' A setting added to T_ConvTag must also be copied here, or it stays at its default in
            ' the result.
            TmpConvTag.Conv_NiniFolder = mdlGlobal.g_B2iPARAData.Para_ConvTag.Conv_NiniFolder
            TmpConvTag.OutFolderName = mdlGlobal.g_B2iPARAData.Para_ConvTag.OutFolderName
            TmpConvTag.Conv_SameInFile = mdlGlobal.g_B2iPARAData.Para_ConvTag.Conv_SameInFile
            TmpConvTag.OpenOutFile = mdlGlobal.g_B2iPARAData.Para_ConvTag.OpenOutFile

            Return TmpConvTag
        Catch ex As Exception  ' 例外クラスのオブジェクトを作成する
            ' The caller receives whatever was copied before the exception, with no indication
            ' that the copy is incomplete.
            Return TmpConvTag
        End Try
    End Function

    '********************************************************************************
    'Function Name  : Public Function F_GetProBarAdd(ByVal B2iFilename As String, ByVal Mode As Integer) As Integer
    'Function Summary   : プログレスバーの增分を計算する
    'Argument       : B2iFilename:   読込先B2I Filename
    '                 Mode:          1:変術へシステム設定　 0:Ｂ２ＩＦｉｌｅシステム設定
    'Retrun         : プログレスバーの增分
    'Create         : 2006/09/19
    'Update         : 
    '********************************************************************************
    Public Function F_GetProBarAdd(ByVal B2iFilename As String, ByVal Mode As Integer) As Integer
        Const CatName As String = "mdlLoadSave.F_GetProBarAdd"
        Dim ProBarAdd As Integer

        Dim IntWk As Integer
        Dim StrWk As String


        Try
            ProBarAdd = 0
            ' Mode 0 reads the table sizes from the settings file named by B2iFilename, Mode 1
            ' takes them from the lists already loaded into g_B2iPARAData, and any other mode
            ' returns 0.
            If (Mode = 0) Then
                'バージョンチェック
                If F_CheckParaVersion(B2iFilename) = "3.22" Then
                    Return 4
                End If
                IntWk = 0
                StrWk = ""
                mdlOptionCommon.F_GetIniFileValue(B2iFilename, "KANKYO", "TableGAIJIDataMax", "0", IntWk)
                ' Integer / 10 gives a Double, and with Option Strict Off each sum is converted
                ' back to Integer using round-half-to-even, so rounding happens after every table:
                ' sizes 15 and 15 give 0 + 1.5 → 2, then 2 + 1.5 = 3.5 → 4, not 3.
                ProBarAdd = ProBarAdd + (IntWk / 10)
                '2010/08/06 add start
                mdlOptionCommon.F_GetIniFileValue(B2iFilename, "KANKYO", "TableKATADataMax", "0", IntWk)
                ProBarAdd = ProBarAdd + (IntWk / 10)
                '2010/08/06 add end
                mdlOptionCommon.F_GetIniFileValue(B2iFilename, "KANKYO", "KakusuTableSave", "True", StrWk)
                ' The NUMBER table counts only when KakusuTableSave equals False in any letter
                ' case; any other text skips it.
                If LCase(StrWk) = LCase("False") Then
                    mdlOptionCommon.F_GetIniFileValue(B2iFilename, "KANKYO", "TableNUMBERDataMAX", "0", IntWk)
                    ProBarAdd = ProBarAdd + (IntWk / 10)
                End If
                mdlOptionCommon.F_GetIniFileValue(B2iFilename, "KANKYO", "TableKASHIRADataMAX", "0", IntWk)
                ProBarAdd = ProBarAdd + (IntWk / 10)
                Return ProBarAdd
            ElseIf (Mode = 1) Then
                ' Same per-table rounding as Mode 0, applied to each Count / 10 taken from the
                ' lists in memory.
                ProBarAdd = ProBarAdd + (g_B2iPARAData.Para_KANKYO.TableGAIJIData.Count / 10)
                '2010/08/06 add start
                ProBarAdd = ProBarAdd + (g_B2iPARAData.Para_KANKYO.TableKATAData.Count / 10)
                '2010/08/06 add end
                If (Not (g_B2iPARAData.Para_KANKYO.KakusuTableSave)) Then
                    ProBarAdd = ProBarAdd + (g_B2iPARAData.Para_KANKYO.TableNUMBERData.Count / 10)
                End If
                ProBarAdd = ProBarAdd + (g_B2iPARAData.Para_KANKYO.TableKASHIRAData.Count / 10)
                Return ProBarAdd
            Else
                Return 0
            End If
        Catch ex As Exception  ' 例外クラスのオブジェクトを作成する
            ' Any exception, such as a failed read or a table list that is Nothing when its Count
            ' is read, gives an increment of 0.
            Return 0
        End Try
    End Function

End Module
