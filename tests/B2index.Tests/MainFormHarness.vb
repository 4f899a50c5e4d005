Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' frmMain を起動処理の後半（F_CheckSecurity と F_CheckAppliFile より後）まで進めて表示する共通部品。
''' frmMain_Load は F_CheckSecurity で End するので外してから表示し、その後の手順を同じ順に行う。
''' frmMain_Closing も End で終わるので外す。フォームは Close せず F_CloseMain（Dispose）で片付ける。
''' 作業フォルダ（WorkDir）を g_MYBasePath にし、テスト出力フォルダの Table をそこへ写す。
''' 環境設定ファイル（g_KankyoSetFile）もそこにできる。
''' </summary>
Friend Module MainFormHarness

    ''' <summary>
    ''' Each F_StartMain replaces this, so it refers only to the most recently started form. The
    ''' tests that use it run in the "serial" collection.
    ''' </summary>
    Public WorkDir As String
    ''' <summary>起動手順の間に出たメッセージボックスの本文（OK で閉じた）。</summary>
    Public StartMessages As New List(Of String)

    ' CommandLineFile：起動時のコマンドライン引数（GetCommandLineArgs()(1)）の設定ファイル
    Public Function F_StartMain(Optional ByVal CommandLineFile As String = "") As frmMain
        ' A new GUID-named folder is made for each start and is not removed here.
        WorkDir = Path.Combine(Path.GetTempPath(), "b2i_main_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(WorkDir)
        ' If the test output has no Table folder, none is copied and F_LoadTable leaves every
        ' table empty.
        Dim tableDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Table")
        If Directory.Exists(tableDir) Then
            F_CopyDir(tableDir, Path.Combine(WorkDir, "Table"))
        End If

        Dim frm As New frmMain
        ' The handlers must be removed before frm.Show below, because that is when Load and later
        ' Closing would fire.
        F_Unhook(frm, "Load", "frmMain_Load")
        F_Unhook(frm, "Closing", "frmMain_Closing")

        ' Every message box shown during the startup steps is answered with OK, and its text is
        ' kept in StartMessages.
        StartMessages = F_AnswerMessages(
            Sub()
                ' frmMain_Load の前半のうち、後の手順が読むもの
                g_MYBasePath = WorkDir & Path.DirectorySeparatorChar
                g_TABLEfolderName = "Table"
                ' This sets g_KankyoSetFile, which F_INISet reads next. On the first start that
                ' file does not yet exist, so the folder stays "Table".
                F_FNAMESet()
                ' frmMain_Load の F_CheckAppliFile より後
                SheetNameSet()
                F_INISet()
                frm.F_DefaultSet()
                ' The module-level list lives across tests in the same process, so it is cleared
                ' before being refilled from My.Settings. Empty entries are skipped.
                g_MenuUsedFileList.Clear()
                For Each usedFile As String In {Global.B2index.My.MySettings.Default.MenuUsedFile1, Global.B2index.My.MySettings.Default.MenuUsedFile2,
                                                  Global.B2index.My.MySettings.Default.MenuUsedFile3, Global.B2index.My.MySettings.Default.MenuUsedFile4,
                                                  Global.B2index.My.MySettings.Default.MenuUsedFile5}
                    If usedFile <> "" Then g_MenuUsedFileList.Add(usedFile)
                Next
                ' F_ViewMenu is not public, so it is called through reflection.
                GetType(frmMain).GetMethod("F_ViewMenu", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
                If ExcelCheck() = False Then
                    frm.InFileEditBut.Enabled = False
                End If
                ' frmMain_Load のコマンドラインの設定ファイル読込と同じ手順
                If CommandLineFile <> "" AndAlso F_ExistFile(CommandLineFile, True) Then
                    Dim ienc As String = ""
                    g_INISetName = CommandLineFile
                    F_INIFileLoad(CommandLineFile, ienc, g_DialogPara)
                    frm.F_VariableToDialog(g_DialogPara, ienc)
                End If
                ' Order: the temp files are removed, the tables are loaded, the ini is written
                ' only if it is absent, then the temp CSV folder is deleted and recreated empty.
                F_TempFileDelete(True)
                F_LoadTable()
                If F_ExistFile(g_KankyoSetFile, True) = False Then
                    ' This creates g_KankyoSetFile in WorkDir with EXCEL SORTMODE set to True.
                    F_WriteIniFileValue(g_KankyoSetFile, "EXCEL", "SORTMODE", "True", False)
                End If
                Dim tempCsvDir As String = ""
                F_GetTempFolder(g_DefaultTempPath, tempCsvDir)
                F_DeleteDirectory(tempCsvDir)
                F_MakeFolder(tempCsvDir)
                ' DoEvents processes the pending window messages so the form is fully shown before
                ' the test clicks anything.
                frm.Show()
                Application.DoEvents()
            End Sub, DialogResult.OK)
        Return frm
    End Function

    ''' <summary>
    ''' The form is hidden and disposed rather than closed. DoEvents then processes the messages
    ''' left by disposing.
    ''' </summary>
    Public Sub F_CloseMain(ByVal frm As frmMain)
        frm.Hide()
        frm.Dispose()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Act の間に開いたモーダル画面（メッセージボックス、ダイアログ）を、開くたびに OnDialog に渡す（WinForms Timer）。
    ''' OnDialog は答えて閉じること。
    ''' </summary>
    Public Sub F_RunWithDialogs(ByVal Act As Action, ByVal OnDialog As Action(Of Form))
        ' The done set makes sure each modal form is handed to OnDialog only once, even if it is
        ' still visible at the next tick while it closes.
        Dim done As New HashSet(Of Form)
        ' A WinForms Timer ticks on the UI thread, so its ticks run while Act is blocked inside a
        ' modal loop that keeps processing messages.
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick,
            Sub()
                ' OpenForms is copied first because OnDialog closes forms, which would change the
                ' collection while it is being enumerated.
                Dim forms As New List(Of Form)
                For Each f As Form In Application.OpenForms
                    forms.Add(f)
                Next
                For Each f As Form In forms
                    If f.Modal AndAlso f.Visible AndAlso Not done.Contains(f) Then
                        done.Add(f)
                        OnDialog(f)
                    End If
                Next
            End Sub
        tm.Start()
        Try
            Act()
        Finally
            ' The timer is stopped in the Finally, even when Act throws.
            tm.Stop()
            tm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Act の間に出たメッセージボックスに Answer で答えて閉じ、その本文を返す。
    ''' </summary>
    Public Function F_AnswerMessages(ByVal Act As Action, ByVal Answer As DialogResult) As List(Of String)
        Dim texts As New List(Of String)
        F_RunWithDialogs(Act,
            Sub(f)
                If F_IsMessageBox(f) Then
                    texts.Add(F_MessageText(f))
                    f.DialogResult = Answer
                    f.Close()
                End If
            End Sub)
        Return texts
    End Function

    ''' <summary>
    ''' Act の間に開いた画面に順に答え、出た内容を返す。メッセージボックスは本文を返して OK で閉じる。
    ''' ファイルダイアログ（Mono では CommonDialog+DialogForm）はタイトルを返し、ファイル名の欄に Answers の次の値
    ''' （複数なら "a" "b"）を入れて 開く / 保存 を押す。InputBox（Mono では TextBox と OK / Cancel の画面）は
    ''' 表示された値を返し、Answers の次の値を入れて OK を押す。
    ''' </summary>
    Public Function F_AnswerDialogs(ByVal Act As Action, ByVal ParamArray Answers() As String) As List(Of String)
        Dim shown As New List(Of String)
        Dim n As Integer = 0
        F_RunWithDialogs(Act,
            Sub(f)
                ' On Mono's file dialog form, the private field "owner" holds the FileDialog. For
                ' other forms the field is missing or holds something else.
                Dim owner As FieldInfo = f.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic)
                If F_IsMessageBox(f) Then
                    shown.Add(F_MessageText(f))
                    f.DialogResult = DialogResult.OK
                    f.Close()
                ElseIf owner IsNot Nothing AndAlso TypeOf owner.GetValue(f) Is FileDialog Then
                    Dim dlg As FileDialog = DirectCast(owner.GetValue(f), FileDialog)
                    shown.Add(dlg.Title)
                    ' Answers are used in order through n, across all dialogs opened during Act.
                    F_FieldOf(dlg, "fileNameComboBox").Text = Answers(n)
                    n += 1
                    DirectCast(F_FieldOf(dlg, "openSaveButton"), Button).PerformClick()
                Else
                    ' Every TextBox on the form takes the next answer. An InputBox has one.
                    For Each c As Control In f.Controls
                        If TypeOf c Is TextBox Then
                            shown.Add(c.Text)
                            c.Text = Answers(n)
                            n += 1
                        End If
                    Next
                    DirectCast(f.AcceptButton, Button).PerformClick()
                End If
            End Sub)
        Return shown
    End Function

    Private Function F_FieldOf(ByVal dlg As FileDialog, ByVal Name As String) As Control
        Return DirectCast(GetType(FileDialog).GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dlg), Control)
    End Function

    Public Function F_IsMessageBox(ByVal f As Form) As Boolean
        ' The type name is compared as a string because the message box form type is not public.
        Return f.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm"
    End Function

    ''' <summary>Mono のメッセージボックスの本文。</summary>
    Public Function F_MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
    End Function

    Private Sub F_Unhook(ByVal frm As frmMain, ByVal EventName As String, ByVal HandlerName As String)
        Dim ev As EventInfo = GetType(Form).GetEvent(EventName)
        Dim handler As MethodInfo = GetType(frmMain).GetMethod(HandlerName, BindingFlags.Instance Or BindingFlags.NonPublic)
        ' CreateDelegate builds a delegate with the same target and method as the one the form
        ' attached. RemoveEventHandler needs that equal delegate in order to detach it.
        ev.RemoveEventHandler(frm, [Delegate].CreateDelegate(ev.EventHandlerType, frm, handler))
    End Sub

    Public Sub F_CopyDir(ByVal FromDir As String, ByVal ToDir As String)
        Directory.CreateDirectory(ToDir)
        For Each f As String In Directory.GetFiles(FromDir)
            ' Only top-level files are copied, and subfolders are ignored. Existing files are
            ' overwritten.
            File.Copy(f, Path.Combine(ToDir, Path.GetFileName(f)), True)
        Next
    End Sub

End Module
