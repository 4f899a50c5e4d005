' Gates the application on its environment and licence. It checks whether the current Windows
' identity is in the Administrators role, asks a native dongle library whether given application
' numbers are registered, confirms that the required tables, executables, scripts and Perl
' interpreter exist under the base path, and probes for an Excel automation server. Each dongle
' check repeats one call order: select dongle 1 with SetHaspNo, pass the licence registry path to
' SetRegistoryKeyM2, call ChangeApplication, then test a number with ChkKeySerialHaspVB. The
' checks report failure by returning False, and the install checks also fill a message text.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Principal

''' <summary>
''' 機能：セキュリティー関連ATOK辞書関連のモジュール
''' </summary>
''' <remarks></remarks>
Module mdlProtect

    ''' <summary>
    ''' These four declarations bind by DllImport to entry points of haspapi32.dll, which is loaded
    ''' when one of them is first called; string arguments are marshalled as ANSI (LPStr) pointers
    ''' and the dongle number as a 32-bit integer.
    ''' </summary>
    <DllImport("haspapi32.dll")> Public Function ChkKeySerialHaspVB(<MarshalAs(UnmanagedType.LPStr)> ByVal aplNo As String) As Boolean
    End Function
    <DllImport("haspapi32.dll")> Public Sub SetRegistoryKeyM2(<MarshalAs(UnmanagedType.LPStr)> ByVal aplNo As String)
    End Sub
    <DllImport("haspapi32.dll")> Public Function SetHaspNo(<MarshalAs(UnmanagedType.I4)> ByVal dongleNo As Integer) As Boolean
    End Function
    <DllImport("haspapi32.dll")> Public Sub ChangeApplication()
    End Sub

    ''' <summary>
    ''' 管理者権限設定チェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_CheckKengen() As Boolean
        Dim wi As WindowsIdentity
        Dim wp As WindowsPrincipal
        ' The role test uses the token of the running process, so under UAC a non-elevated process
        ' of an administrator account yields False.
        wi = WindowsIdentity.GetCurrent()
        wp = New WindowsPrincipal(wi)

        F_CheckKengen = False
        '管理者として実行されているかどうか調べる
        If wp.IsInRole(WindowsBuiltInRole.Administrator) = True Then
            '管理者
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' セキュリティーチェック とライセンスチェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_CheckSecurity() As Boolean

        Const CH_APLNO As String = "LS44-B10033"

        Try
            ' The DLL's presence under g_MYBasePath is confirmed before any native call, so a
            ' missing library returns False instead of reaching the P/Invoke calls below.
            If F_ExistFile(g_MYBasePath & "haspapi32.dll", True) = False Then
                Return False
            End If
            Dim MessageText As String = ""
            Dim dongleNo As Integer = 1
            ' Dongle number 1 is selected first, then the registry path and the application
            ' switch, and only then is a number tested; every dongle check in this module keeps
            ' this order.
            SetHaspNo(dongleNo)
            'このアプリケーションで保護しているドングルのキーを入力する
            Dim RegistoryPath As String = "HKEY_LOCAL_MACHINE\Software\SOLDETRO\License"
            SetRegistoryKeyM2(RegistoryPath)
            ' ChangeApplication precedes each ChkKeySerialHaspVB call in this module, including
            ' between successive numbers in F_CheckInstallMCB2.
            ChangeApplication()
            'ATOK辞書追加　一般
            Dim aplNo As String = CH_APLNO
            If ChkKeySerialHaspVB(aplNo) = True Then
                Return True
            End If
            Return False

        Catch ex As Exception
            ' Any exception raised inside the Try, including one from a native call, is turned
            ' into a failed check.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' セキュリティーチェック MC-B2(MC-B2 4.0 通常用 + MC-B2 MASTER 4.0) の登録がされているか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_CheckInstallMCB2(ByRef MessageText As String) As Boolean
        MessageText = ""
        Dim CH_APLNO As String = "LS44-B10048"
        Dim CH_APLNO_PRO As String = "LS44-B10044"
        Dim CH_APLNO_B2AUTO As String = "LS44-B10027"
        Dim CH_APLNO_B2EX As String = "LS44-B10019"

        Dim dongleNo As Integer = 1
        SetHaspNo(dongleNo)
        'このアプリケーションで保護しているドングルのキーを入力する
        Dim RegistoryPath As String = "HKEY_LOCAL_MACHINE\Software\SOLDETRO\License"
        SetRegistoryKeyM2(RegistoryPath)
        ChangeApplication()
        Dim aplNo As String = CH_APLNO
        ' A pass needs either the first number alone, or both the second and third numbers, and
        ' then the fourth number in every case. Example: first absent, second present, third
        ' absent gives False with the B2-auto text; first present and fourth present gives True.
        If ChkKeySerialHaspVB(aplNo) = False Then
            'MC-B2をチェックする
            ChangeApplication()
            aplNo = CH_APLNO_PRO
            If ChkKeySerialHaspVB(aplNo) = False Then
                MessageText = "MC-B2 4、が正常にインストールされていません。"
                Return False
            End If
            'MC-B2_autoをチェックする
            ChangeApplication()
            aplNo = CH_APLNO_B2AUTO
            If ChkKeySerialHaspVB(aplNo) = False Then
                MessageText = "B2-autoが正常にインストールされていません。"
                Return False
            End If
        End If
        'B2-exをチェックする
        ChangeApplication()
        aplNo = CH_APLNO_B2EX
        If ChkKeySerialHaspVB(aplNo) = False Then
            MessageText = "B2-exが正常にインストールされていません。"
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' セキュリティーチェック B2-auto(MC-B2 4.0 頭文字・索引付き用) の登録がされているか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_CheckInstallB2auto(ByRef MessageText As String) As Boolean
        ' MessageText stays empty on success and holds the failure text otherwise.
        MessageText = ""
        Dim CH_APLNO_B2AUTO As String = "LS44-B10027"

        Dim dongleNo As Integer = 1
        SetHaspNo(dongleNo)
        'このアプリケーションで保護しているドングルのキーを入力する
        Dim RegistoryPath As String = "HKEY_LOCAL_MACHINE\Software\SOLDETRO\License"
        SetRegistoryKeyM2(RegistoryPath)
        ChangeApplication()
        'B2-autoをチェックする
        Dim aplNo As String = CH_APLNO_B2AUTO
        ' There is no Try block here, so an exception from the native library reaches the caller
        ' instead of becoming False.
        If ChkKeySerialHaspVB(aplNo) = False Then
            MessageText = "B2-autoが正常にインストールされていません。"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' フォルダ、ファイルの存在チェックを行う
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_CheckAppliFile() As Boolean

        Try
            'Table
            If F_ExistDirectory(g_MYBasePath & g_TABLEfolderName) = False Then
                Return False
            End If

            If F_ExistFile(g_MYBasePath & g_TABLEfolderName & "\" & "頭文字テーブル.txt", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & g_TABLEfolderName & "\" & "索引IDテーブル.txt", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & g_TABLEfolderName & "\" & "索引ID書式テーブル.txt", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & g_TABLEfolderName & "\" & "画数順テーブル.txt", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & g_TABLEfolderName & "\" & "外字ソートテーブル.txt", True) = False Then
                Return False
            End If


            If F_ExistFile(g_MYBasePath & "B2autoExecVersion.exe", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "B2autoShell.dll", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "CodeConvert.dll", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "CodeConvert.exe", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "haspapi32.dll", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "MorDecriptFile.exe", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "MorXmlApi.dll", True) = False Then
                Return False
            End If

            If F_ExistDirectory(g_MYBasePath & "Perlpro") = False Then
                Return False
            End If

            If F_ExistFile(g_MYBasePath & "Perlpro\IDXsortrep.pl", True) = False Then
                Return False
            End If
            If F_ExistFile(g_MYBasePath & "Perlpro\IDXreplace.pl", True) = False Then
                Return False
            End If
            If F_ExistFile(g_PerlPath, True) = False Then
                Return False
            End If

            ' g_PerlPath is rewritten through F_GetDosShortPathName only after every check has
            ' passed, so code that reads the converted path depends on this function having run
            ' and returned True.
            g_PerlPath = F_GetDosShortPathName(g_PerlPath)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Excel存在チェック
    ''' </summary>
    ''' <param name="ExcelVer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function F_ExcelCheck(ByRef ExcelVer As String) As Boolean
        ExcelVer = ""
        Dim xlApp As Object
        Try
            'Excelをオブジェクト化して起動する
            xlApp = CreateObject("Excel.Application")
            ExcelVer = xlApp.Version

            'エクセル終了
            xlApp.Quit()
            ' The instance is told to Quit and then passed to F_MRComObject, and GC.Collect in
            ' Finally runs on the success path and the failure path alike.
            F_MRComObject(xlApp)

            Return True
        Catch ex As Exception
            Return False
        Finally
            GC.Collect()
        End Try
    End Function

End Module
