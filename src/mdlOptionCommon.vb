''' <summary>
''' Shared helpers for this application: reading INI and registry settings, manipulating files and
''' folders, converting text files between the ANSI code page (Shift_JIS) and Unicode through a
''' native converter library, finding Perl interpreters, and running Perl scripts and generated
''' batch files that reshape text. Most helpers return a Boolean for success, hand results back
''' through ByRef parameters, and turn exceptions into False. File checks go through F_ExistFile,
''' whose default treats zero-byte files as absent; this affects how temp files, copies and deletes
''' report their results. F_GetTempFile places temp files in the application temp folder.
''' F_CodeConvert calls F_GetFileEncodeNo to choose a native conversion, and the Perl wrappers
''' shorten paths with F_GetDosShortPathName before building command lines for F_ExecutePerl.
''' </summary>
Module mdlOptionCommon
    '２．外部APIで、ini系
    Public Class IniApi
        ''' <summary>
        ''' Auto together with LPTStr lets the runtime pick the ANSI or wide entry point of the
        ''' profile functions and marshal the strings to match. The StringBuilder receives the
        ''' value, and nSize limits how many characters the API writes into it.
        ''' </summary>
        Public Declare Auto Function GetPrivateProfileString Lib "kernel32" ( _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpApplicationName As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpKeyName As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpDefault As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpReturnedString As System.Text.StringBuilder, _
            ByVal nSize As UInt32, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpFileName As String) As UInt32

        ''' <summary>
        ''' Returns nonzero on success. F_WriteIniFileValue turns that result into its Boolean.
        ''' </summary>
        Public Declare Auto Function WritePrivateProfileString Lib "kernel32" ( _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpApplicationName As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpKeyName As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpString As String, _
            <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal lpFileName As String) As UInt32
    End Class
    ''INIファイルの値を読む
    Public Function F_GetIniFileValue(ByVal IniFileName As String, _
                                    ByVal SectionName As String, _
                                    ByVal KeyName As String, _
                                    ByVal DefaultValue As String, _
                                    ByRef getValue As String) As Boolean
        '返し味は、値がちゃんと読めたかどうか
        '読める場合は、getValueに値を設定する

        Dim buff As New System.Text.StringBuilder(256)
        ' The API reads into a 256-character buffer, so longer values come back cut to what fits.
        ' When the section or key is missing, the API copies DefaultValue into the buffer itself,
        ' so a True return does not mean the key exists.
        Try
            IniApi.GetPrivateProfileString(SectionName, KeyName, DefaultValue, buff, Convert.ToUInt32(buff.Capacity), IniFileName)
            getValue = buff.ToString
            Return True
        Catch ex As Exception
            ' Only an exception from the call reaches this branch. getValue then falls back to
            ' DefaultValue, and the False return tells the caller that nothing was read.
            getValue = DefaultValue
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Boolean overload: the raw text goes through CBool. "True", "False" and numbers work: "0"
    ''' gives False, and "1" or "-1" gives True. Text such as "yes" throws and drops into the Catch.
    ''' </summary>
    Public Function F_GetIniFileValue(ByVal IniFileName As String, _
                                    ByVal SectionName As String, _
                                    ByVal KeyName As String, _
                                    ByVal DefaultValue As String, _
                                    ByRef getValue As Boolean) As Boolean

        Dim buff As New System.Text.StringBuilder(256)

        Try
            IniApi.GetPrivateProfileString(SectionName, KeyName, DefaultValue, buff, Convert.ToUInt32(buff.Capacity), IniFileName)
            getValue = CBool(buff.ToString)
            Return True
        Catch ex As Exception
            ' The fallback converts DefaultValue the same way, so DefaultValue must itself be
            ' CBool-convertible or this line throws out to the caller.
            getValue = CBool(DefaultValue)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Integer overload: CInt accepts numeric text and rounds to even, so "12" gives 12 and "2.5"
    ''' gives 2. An empty value or non-numeric text throws into the Catch. With DefaultValue "", a
    ''' missing key therefore throws out of the function at the fallback.
    ''' </summary>
    Public Function F_GetIniFileValue(ByVal IniFileName As String, _
                                    ByVal SectionName As String, _
                                    ByVal KeyName As String, _
                                    ByVal DefaultValue As String, _
                                    ByRef getValue As Integer) As Boolean

        Dim buff As New System.Text.StringBuilder(256)

        Try
            IniApi.GetPrivateProfileString(SectionName, KeyName, DefaultValue, buff, Convert.ToUInt32(buff.Capacity), IniFileName)
            getValue = CInt(buff.ToString)
            Return True
        Catch ex As Exception
            ' Like the Boolean overload, this conversion is outside any Try, so DefaultValue must
            ' be numeric text.
            getValue = CInt(DefaultValue)
            Return False
        End Try

    End Function
    ''INIファイル内に値を書き込む
    Public Function F_WriteIniFileValue(ByVal IniFileName As String, _
                                        ByVal SectionName As String, _
                                        ByVal KeyName As String, _
                                        ByVal setValue As String, _
                                        Optional ByVal DQflg As Boolean = False) As Boolean
        '返し味＝書き込みに成功したか

        Try
            ' DQflg wraps the value in double quotes before writing, so abc is stored as "abc".
            If DQflg Then setValue = """" & setValue & """"
            ' A zero return from the API, or an exception, gives False. Any nonzero return counts
            ' as a successful write.
            Dim ret As UInt32 = IniApi.WritePrivateProfileString(SectionName, KeyName, setValue, IniFileName)
            Return (ret <> 0)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''ファイルのエンコード取得
    Public Declare Function GetEncodingType Lib "CodeConvert.dll" (ByVal FileName As String) As Integer
    ''' <summary>
    ''' Same lookup as GetEncodingType, but the file name is marshalled as an ANSI string.
    ''' F_GetFileEncodeNo uses this variant and reads its result with the numbered codes listed
    ''' there.
    ''' </summary>
    Public Declare Function GetEncodingType2 Lib "CodeConvert.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal FileName As String) As Integer

    '６．エンコード変換処理
    Public Function F_GetFileEncodeNo(ByVal FileName As String, ByRef EncodeNo As Integer, ByRef ErrMessage As String) As Boolean
        '返し値は、エンコード取得出来たかフラグ
        Dim EncodeTxt As String

        ' A missing file is reported without calling the native library. So is a zero-byte file,
        ' because F_ExistFile checks size by default. Either way EncodeNo is 0 and the message
        ' names the file.
        If F_ExistFile(FileName) = False Then
            ErrMessage = "「" & FileName & "」が存在しません。"
            EncodeNo = 0
            Return False
        End If
        Try
            ShareExclusive(False)
            '0.ファイルがない or ファイルのアクセスに失敗した場合0
            '1.エンコードが取得できない場合
            '2.Unicode以外の場合
            '3.Unicode（無印）の場合
            '4.Unicode（LE）の場合
            '5.Unicode（LE/BOM）の場合
            '6.Unicode（LE/BOM無）の場合
            EncodeNo = GetEncodingType2(FileName)
            ' Code 6 (little-endian Unicode without BOM) is checked again. The file is read once
            ' as UTF-8 and once in the system default code page; if both give the same text, it is
            ' treated as ANSI (2). A file made only of ASCII bytes takes this path.
            If EncodeNo = 6 Then
                Try
                    Dim EncoderTxt As String

                    ' Any read failure inside this check is swallowed, and the code stays at 6.
                    EncoderTxt = My.Computer.FileSystem.ReadAllText(FileName, System.Text.Encoding.UTF8)
                    EncodeTxt = My.Computer.FileSystem.ReadAllText(FileName, System.Text.Encoding.Default)
                    If EncoderTxt = EncodeTxt Then
                        EncodeNo = 2
                    End If
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' An exception from the native detection call lands here and is reported as code 0
            ' with a generic message.
            ErrMessage = "ファイルのエンコード取得エラー。"
            EncodeNo = 0
            Return False
        End Try
        ' Reaching this line means detection ran, but EncodeNo can still be 0 or 1. F_CodeConvert
        ' handles those values itself.
        Return True
    End Function
    Public Declare Function IsMdsCode Lib "CodeConvert.dll" (ByVal codeString As String) As Boolean
    Public Declare Sub IsEscSpecial Lib "CodeConvert.dll" (ByVal flag As Boolean)
    Public Declare Sub ShareExclusive Lib "CodeConvert.dll" (ByVal flag As Boolean)
    ''' <summary>
    ''' The file converters take both paths as ANSI strings and return True on success.
    ''' F_CodeConvert picks one of them from the detected encoding and the requested mode.
    ''' </summary>
    Public Declare Function CvtSjis2UnicodeFile Lib "CodeConvert.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sjisFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal unicodeFile As String) As Boolean
    Public Declare Function CvtUnicodeS2UnicodeGFile Lib "CodeConvert.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal unicodeFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sjisFile As String) As Boolean
    Public Declare Function CvtUnicode2SjisFile Lib "CodeConvert.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal unicodeFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal sjisFile As String) As Boolean
    Public Declare Function CvtSjis2UnicodeString Lib "CodeConvert.dll" (ByVal sjisStr As String) As IntPtr
    Public Declare Function CvtUnicode2SjisString Lib "CodeConvert.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal unicodeStr As String) As IntPtr
    Public Declare Sub FreeLastMemory Lib "CodeConvert.dll" ()
    ''' <summary>
    ''' Works through files because the native converter works on files. The text is written in
    ''' UTF-16 to one temp file, converted by F_CodeConvert mode 2 into a second temp file, and read
    ''' back in the system default code page. ANSIText starts as the input, so empty input returns
    ''' True with the text unchanged.
    ''' </summary>
    Public Function F_CodeConvertStringUniToANSI(ByVal UnicodeText As String, ByRef ANSIText As String) As Boolean
        '返し味＝変換が成功したかどうか

        Dim ErrMessage, inFileName, midFileName As String
        Dim TempFileReader As System.IO.StreamReader
        Dim TempFileWriter As System.IO.StreamWriter

        ANSIText = UnicodeText

        If UnicodeText = "" Then Return True

        Try
            inFileName = ""
            midFileName = ""
            ErrMessage = ""

            '変換前のテンポラリファイル名取得
            F_GetTempFile(g_DefaultTempPath & "TempFile.text", inFileName)
            '変換後のテンポラリファイル名取得
            F_GetTempFile(g_DefaultTempPath & "TempFile.text", midFileName)

            '変換前テンポラリファイルに書き込み
            TempFileWriter = New System.IO.StreamWriter(inFileName, True, System.Text.Encoding.Unicode)
            ' F_GetTempFile created this file empty, so the append-mode writer starts at offset
            ' zero and the file ends up holding only this text.
            TempFileWriter.Write(UnicodeText)
            TempFileWriter.Close()

            'エンコード変換
            If F_CodeConvert(inFileName, midFileName, 2, True, ErrMessage) = False Then
                ' On this path ANSIText still holds the input text assigned at the top.
                Return False
            End If

            ANSIText = ""
            TempFileReader = New System.IO.StreamReader(midFileName, System.Text.Encoding.Default)
            ' ReadToEnd consumes everything on the first pass. The loop body therefore runs once
            ' for non-empty output and not at all for an empty converted file, which leaves
            ' ANSIText as "".
            Do While TempFileReader.Peek > -1
                ANSIText = ANSIText & TempFileReader.ReadToEnd
            Loop
            TempFileReader.Close()

            ' Both temp files are removed only after a successful read.
            F_DeleteFile(inFileName)
            F_DeleteFile(midFileName)

            Return True

        Catch ex As Exception
            ' Any exception puts the input text back, so callers can still use ANSIText.
            ANSIText = UnicodeText
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Converts inFileName into outFileName with the native library according to ConvMode: 1 to
    ''' Unicode, 2 to ANSI, 3 Unicode to Unicode. The encoding detected by F_GetFileEncodeNo chooses
    ''' the call. CopyMode only matters when an ANSI file is asked for ANSI: it allows a plain copy
    ''' instead of an error.
    ''' </summary>
    Public Function F_CodeConvert(ByVal inFileName As String, ByVal outFileName As String, ByVal ConvMode As Integer, ByVal CopyMode As Boolean, ByRef ErrMessage As String) As Boolean
        '返し味＝変換が成功したかどうか

        Dim EncodeNo As Integer
        Dim midFileName As String

        ' The input must exist and be non-empty, because F_ExistFile checks size by default.
        If F_ExistFile(inFileName) = False Then
            ErrMessage = "「" & inFileName & "」が存在しません。"
            F_CodeConvert = False
            Exit Function
        End If

        ' Mode 0 gets its own message before the range check. Any other value outside 1 to 3, such
        ' as 4 or -1, is rejected next.
        Try
            '変換モードが0ならエラー
            If ConvMode = 0 Then
                ErrMessage = "変換モードを指定してください。"
                Return (False)
            End If
            '変換モードが1～3以外ならエラー
            If 1 > ConvMode Or ConvMode > 3 Then
                ErrMessage = "変換モードは、1～3で指定してください。"
                Return (False)
            End If
        Catch ex As Exception
            ErrMessage = "変換モードが正しくありません。"
            Return (False)
        End Try

        ' The two settings calls have separate Try blocks, so a failure in either one does not
        ' stop the conversion attempt.
        Try
            ShareExclusive(False)
        Catch ex As Exception
        End Try
        Try

            ' IsEscSpecial(True) is set on every call, so each conversion runs with this flag on
            ' whatever was set before.
            IsEscSpecial(True)
        Catch ex As Exception

        End Try

        'エンコードNoの取得
        EncodeNo = 0
        ' When detection fails, F_GetFileEncodeNo's ErrMessage goes straight back to the caller.
        If F_GetFileEncodeNo(inFileName, EncodeNo, ErrMessage) = False Then
            Return False
        End If

        midFileName = ""
        '変換前のテンポラリファイル名取得
        F_GetTempFile(g_DefaultTempPath & "ansitouni.tmp", midFileName)
        F_DeleteFile(midFileName)

        'エンコードの種類で分岐して変換実行
        Select Case EncodeNo
            ' Code 0 fails, 2 is ANSI, and 3 to 6 are Unicode variants. Code 1 matches no case, so
            ' execution leaves the Select and the function returns its default False with
            ' ErrMessage unchanged.
            Case 0
                ErrMessage = "ファイル検索やファイルアクセスに失敗しました。"
                Return (False)
            Case 2  'ANSIの場合
                ' ANSI input: mode 1 converts to Unicode, mode 2 copies or fails depending on
                ' CopyMode, and mode 3 fails because the file is already ANSI.
                If ConvMode = 1 Then
                    Try
                        If CvtSjis2UnicodeFile(inFileName, outFileName) = False Then
                            ErrMessage = "ANSIからUnicodeへの変換に失敗しました。"
                            Return (False)
                        End If
                        Return (True)
                    Catch ex As Exception
                        ErrMessage = "ANSIからUnicodeへの変換に失敗しました。"
                        Return (False)
                    End Try
                ElseIf ConvMode = 2 Then
                    If CopyMode Then
                        ' F_CopyFile returns True without copying when both paths are the same,
                        ' and it overwrites an existing output.
                        If F_CopyFile(inFileName, outFileName, True) = False Then
                            ErrMessage = "ファイルがコピーできませんでした。"
                            Return (False)
                        Else
                            Return (True)
                        End If
                    Else
                        ErrMessage = "ファイルがANSIです。"
                        Return (False)
                    End If
                Else
                    ErrMessage = "ファイルがANSIです。"
                    Return (False)
                End If

            Case 3, 4, 5, 6
                ' Unicode input: modes 1 and 3 both use the same Unicode-to-Unicode native call,
                ' and mode 2 converts to ANSI.
                If ConvMode = 1 Then
                    Try
                        If CvtUnicodeS2UnicodeGFile(inFileName, outFileName) = False Then
                            ErrMessage = "ANSIからUnicodeへの変換に失敗しました。"
                            Return (False)
                        End If
                        Return (True)
                    Catch ex As Exception
                        ErrMessage = "ANSIからUnicodeへの変換に失敗しました。"
                        Return (False)
                    End Try
                ElseIf ConvMode = 2 Then
                    Try
                        If CvtUnicode2SjisFile(inFileName, outFileName) = False Then
                            ErrMessage = "UnicodeからANSIへの変換に失敗しました。"
                            Return (False)
                        End If
                        Return (True)
                    Catch ex As Exception
                        ErrMessage = "UnicodeからANSIへの変換に失敗しました。"
                        Return (False)
                    End Try

                Else
                    Try
                        'Unicode to Unicode GAIZI TAI OU
                        If CvtUnicodeS2UnicodeGFile(inFileName, outFileName) = False Then
                            ErrMessage = "UnicodeからUnicodeへの変換に失敗しました。"
                            Return (False)
                        End If
                        Return (True)
                    Catch ex As Exception
                        ErrMessage = "UnicodeからUnicodeへの変換に失敗しました。"
                        Return (False)
                    End Try
                End If
        End Select
    End Function
    '７．フォルダ操作
    Public Function F_GetWindowsPath(ByVal DefFolder As String, ByRef WindowsPath As String) As Boolean
        ' GetEnvironmentVariable returns Nothing instead of throwing when windir is unset, so the
        ' fallback below only applies when the call itself throws.
        Try
            WindowsPath = Environment.GetEnvironmentVariable("windir")

            Return True
        Catch ex As Exception
            ' An empty DefFolder falls back to the usual Windows folder path.
            If DefFolder = "" Then
                WindowsPath = "C:\WINDOWS"
            Else
                WindowsPath = DefFolder
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders. A folder that already exists is
    ''' left alone and still reports True.
    ''' </summary>
    Function F_MakeFolder(ByVal FolderName As String) As Boolean
        Try

            If F_ExistDirectory(FolderName) = False Then
                IO.Directory.CreateDirectory(FolderName)
            End If

            Return (True)

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Default temp folder under the executable's folder, ending in a backslash so a file name can
    ''' be appended directly. It serves as the fallback folder and file-name prefix when temp-name
    ''' creation fails.
    ''' </summary>
    Public g_DefaultTempPath As String = Application.StartupPath + "\Temp\"

    ''' <summary>
    ''' Builds the folder from the system temp path plus the g_tmpNativeFolder name, ending in a
    ''' backslash, and creates it when missing. True only means the path was built; whether the
    ''' folder was created is not reported. On an exception, TempFolder becomes DefFolder and the
    ''' result is False.
    ''' </summary>
    Public Function F_GetTempFolder(ByVal DefFolder As String, ByRef TempFolder As String) As Boolean
        Try
            TempFolder = System.IO.Path.GetTempPath & g_tmpNativeFolder & "\"

            If F_ExistDirectory(TempFolder) = False Then
                F_MakeFolder(TempFolder)
            End If
            Return True
        Catch ex As Exception
            TempFolder = DefFolder
            Return False
        End Try
    End Function
    ''テンポラリファイル名を取得し、アプリケーション用のテンポラリフォルダに作成して返す
    Public Function F_GetTempFile(ByVal DefFile As String, ByRef TempFile As String) As Boolean
        ' GetTempFileName creates a unique zero-byte file in the system temp folder. Only its name
        ' is kept: an empty file with that name is created in the application temp folder, and the
        ' system temp file is deleted. So tmpA1.tmp in the system temp folder becomes tmpA1.tmp in
        ' the application temp folder.
        Try
            TempFile = System.IO.Path.GetTempFileName()

            Dim baseFile As String = TempFile

            Dim DefFolder As String = ""
            ' The Boolean is ignored. If F_GetTempFolder fails, DefFolder is g_DefaultTempPath, so
            ' the file still lands in a known folder.
            Call F_GetTempFolder(g_DefaultTempPath, DefFolder)
            TempFile = DefFolder & F_GetFileName(TempFile)

            ' Creating and closing the file at once reserves the name and releases the handle
            ' before callers open it.
            System.IO.File.Create(TempFile).Close()

            '一時ファイルとして作成されたファイルを削除
            F_DeleteFile(baseFile)
            Return True
        Catch ex As Exception
            TempFile = DefFile
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads a string value under HKEY_LOCAL_MACHINE. A missing key makes OpenSubKey return
    ''' Nothing; the NullReferenceException on the next line then gives DefValue and False. A
    ''' missing value under an existing key gives Nothing, which CStr turns into "" with a True
    ''' return. Only NullReferenceException is caught, so other errors reach the caller.
    ''' </summary>
    Public Function GetRegTableValue(ByVal rKeyName As String, ByVal rGetValueName As String, ByRef getValue As String, ByVal DefValue As String) As Boolean

        Try
            Dim regsubkey As Microsoft.Win32.RegistryKey
            regsubkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(rKeyName)
            getValue = CStr(regsubkey.GetValue(rGetValueName))
            regsubkey.Close()
            Return (True)
        Catch ex As System.NullReferenceException
            getValue = DefValue
            Return (False)
        End Try
    End Function
    ''ActivePerlのパスをレジストリから取得する
    Public Function F_GetActivePerlPath(ByRef ActivePerlPath As String) As Boolean
        ' Search order: the folder in the MPERL environment variable, then every PATH entry
        ' containing MSWin32-x86-object, each with the interpreter name appended. If none exists,
        ' the default path is returned with False, so callers always get a path string.
        Dim PerlArray() As String
        Dim Cnt As Integer

        Const DefaultPath As String = "C:\Soldetro\ActivePerl\BIN\MSWin32-x86-object\JPERL.EXE"

        Try
            ' Environ returns "" for an unset variable, giving "\JPERL.EXE". F_ExistFile rejects
            ' that, and the search goes on.
            ActivePerlPath = Environ("MPERL") & "\JPERL.EXE"

            If F_ExistFile(ActivePerlPath) Then Return (True)

            ActivePerlPath = ""
            PerlArray = Split(Environ("path"), ";")
            For Cnt = 0 To UBound(PerlArray)
                If InStr(PerlArray(Cnt), "MSWin32-x86-object") > 0 Then
                    ActivePerlPath = PerlArray(Cnt) & "\jperl.exe"
                    If F_ExistFile(ActivePerlPath) Then Return (True)
                End If
            Next

            ActivePerlPath = DefaultPath
            Return (False)

        Catch ex As Exception
            ActivePerlPath = DefaultPath
            Return (False)
        End Try
    End Function
    ''成形ツールで利用するperlを取得する。
    ''モリサワPerl
    Public Function F_GetJPerlPath(ByRef PerlPath As String) As Boolean
        ' Tries candidates in order and returns True at the first one that exists and is
        ' non-empty: a registry install path, the perl entry in the PATH section of an INI file in
        ' the Windows folder, Perl\bin under the application's parent folder, each PATH entry,
        ' then the fixed default. On total failure, PerlPath holds the default and the result is
        ' False.
        Dim PathString As String
        Dim WinFolder As String
        Dim PerlArray() As String
        Dim Cnt As Integer

        Const DefaultPath As String = "C:\soldetro\Perl\bin\jperl.exe"

        Try
            'レジストリよりPerlのパスを取得して試してみる
            If GetRegTableValue("SOFTWARE\SOLDETRO\Shared", "JperlFullPath", PerlPath, "") Then
                If PerlPath <> "" Then
                    PerlPath = PerlPath & "bin\JPerl.exe"
                    If F_ExistFile(PerlPath) Then Return (True)
                End If
            End If

            'Perlの場所を探す（Windows\soldetro.iniに記載された場所を確認）
            WinFolder = ""
            Call F_GetWindowsPath("", WinFolder)

            ' The ByRef String argument selects the string overload. With default "", a missing
            ' key leaves PerlPath as "" and the candidate is skipped.
            If F_GetIniFileValue(WinFolder & "\soldetro.ini", "PATH", "perl", "", PerlPath) Then
                If PerlPath <> "" Then
                    PerlPath = PerlPath & "bin\JPerl.exe"
                    If F_ExistFile(PerlPath) Then Return (True)
                End If
            End If

            'jperlがMXT上にあることを想定し、このアプリケーションがある場所から一つ上のフォルダの配下にあるかどうか確認
            PerlPath = IO.Directory.GetParent(Application.StartupPath).ToString & "\Perl\bin\Jperl.exe"
            ' GetParent of the startup folder gives its parent: C:\Apps\Tool gives C:\Apps, so the
            ' candidate is C:\Apps\Perl\bin\Jperl.exe.
            If F_ExistFile(PerlPath) Then Return (True)

            'パスの通った場所にあるかどうか確認
            PathString = Environ("path")
            PerlArray = Split(PathString, ";")
            For Cnt = 0 To UBound(PerlArray)
                ' PATH entries wrapped in double quotes are unwrapped, so a quoted C:\My Perl\bin
                ' becomes C:\My Perl\bin. Entries of three characters or fewer are left alone, and
                ' an empty entry gives the candidate \jperl.exe.
                If (Left(PerlArray(Cnt), 1) = """") And (Right(PerlArray(Cnt), 1) = """") And (Len(PerlArray(Cnt)) > 3) Then
                    PerlArray(Cnt) = Mid(PerlArray(Cnt), 2, Len(PerlArray(Cnt)) - 2)
                End If

                PerlPath = PerlArray(Cnt) & "\jperl.exe"
                If F_ExistFile(PerlPath) Then Return (True)
            Next

            '既定の場所にあるかどうか確認
            PerlPath = DefaultPath
            If F_ExistFile(PerlPath) Then Return (True)

            Return (False)

        Catch ex As Exception
            PerlPath = DefaultPath
            Return (False)
        End Try
    End Function
    ''ActivePerl5.8.8を探す
    Public Function F_GetActivePerl588Path(ByRef PerlPath As String) As Boolean
        ' Same candidate order as F_GetJPerlPath without the INI step, looking for perl5.8.8.exe:
        ' a registry install path, the application's parent folder, PATH entries, then the fixed
        ' default.
        Dim PathString As String
        Dim PerlArray() As String
        Dim Cnt As Integer

        Const DefaultPath As String = "C:\Soldetro\MXP\xt_soft\perl\bin\perl5.8.8.exe"

        Try
            'レジストリよりPerlのパスを取得して試してみる
            If GetRegTableValue("Software\SOLDETRO\WordReplacer\Settings", "PerlPath", PerlPath, "") Then
                If PerlPath <> "" Then
                    PerlPath = PerlPath & "bin\perl5.8.8.exe"
                    If F_ExistFile(PerlPath) Then Return (True)
                End If
            End If

            'perlがMXT上にあることを想定し、このアプリケーションがある場所から一つ上のフォルダの配下にあるかどうか確認
            PerlPath = IO.Directory.GetParent(Application.StartupPath).ToString & "\Perl\bin\perl5.8.8.exe"
            If F_ExistFile(PerlPath) Then Return (True)

            'パスの通った場所にあるかどうか確認
            PathString = Environ("path")
            PerlArray = Split(PathString, ";")
            For Cnt = 0 To UBound(PerlArray)
                If (Left(PerlArray(Cnt), 1) = """") And (Right(PerlArray(Cnt), 1) = """") And (Len(PerlArray(Cnt)) > 3) Then
                    PerlArray(Cnt) = Mid(PerlArray(Cnt), 2, Len(PerlArray(Cnt)) - 2)
                End If

                PerlPath = PerlArray(Cnt) & "\perl5.8.8.exe"
                If F_ExistFile(PerlPath) Then Return (True)
            Next

            '既定の場所にあるかどうか確認
            PerlPath = DefaultPath
            If F_ExistFile(PerlPath) Then Return (True)

            Return (False)

        Catch ex As Exception
            PerlPath = DefaultPath
            Return (False)
        End Try
    End Function
    ''ファイルの存在チェック
    Public Function F_ExistFile(ByVal FileName As String, Optional ByVal SizeMode As Boolean = True) As Boolean
        ' With the default SizeMode the file must also be non-empty, so an existing zero-byte file
        ' returns False; SizeMode False checks existence only. Many helpers here use the default,
        ' so to them a freshly created empty file counts as absent.
        Try
            If IO.File.Exists(FileName) = True Then
                If SizeMode = False Then
                    Return (True)
                Else
                    If F_CheckFileSize(FileName) = False Then
                        Return (False)
                    Else
                        Return (True)
                    End If
                End If
            End If
        Catch ex As Exception
            Return (False)
        End Try
        Return (False)
    End Function
    ''ファイルサイズ取得
    Public Function F_GetFileSize(ByVal FileName As String) As Long
        ' The check here is existence only, so a zero-byte file reaches FileInfo and returns 0.
        ' That is the same value returned for a missing file or an error.
        Dim ObjFile As System.IO.FileInfo

        Try
            If F_ExistFile(FileName, False) = False Then Return (0)

            ObjFile = New System.IO.FileInfo(FileName)
            Return (ObjFile.Length)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''ファイルの更新日取得
    Public Function F_GetFileDateLastModified(ByVal FileName As String) As String
        ' Reads DateLastModified through the scripting FileSystemObject by late binding and
        ' formats it as yyyy.MM.dd HH:mm:ss on a 24-hour clock. A missing file or any error gives
        ' an empty string.
        Dim StrFolder As Object

        Dim FolderItem As Object   ' Folder/FolderItem 

        Try
            If F_ExistFile(FileName, False) = False Then Return ("")

            StrFolder = CreateObject("Scripting.FileSystemObject")

            FolderItem = StrFolder.GetFile(FileName)

            Return Format(FolderItem.DateLastModified, "yyyy.MM.dd HH:mm:ss")

        Catch ex As Exception
            Return ("")
        End Try

    End Function
    ''ファイルサイズのチェック（１バイト以上であればOKとする）
    Public Function F_CheckFileSize(ByVal FullName As String) As Boolean
        ' Any error, including a missing file (FileInfo.Length throws), returns False, so this
        ' also works as an existence test for non-empty files.
        Try
            Dim FullSize As Long

            Dim FI As New System.IO.FileInfo(FullName)

            FullSize = FI.Length

            If FullSize = 0 Then
                Return False
            End If

            Return (True)

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    Public Function F_ExistDirectory(ByVal FolderName As String) As Boolean
        Try
            ' A trailing backslash is added before the check, so "C:\Data" and "C:\Data\" test the
            ' same folder. Errors are swallowed and read as absent.
            If Right(FolderName, 1) <> "\" Then FolderName = FolderName & "\"
            If IO.Directory.Exists(FolderName) = True Then
                Return (True)
            End If
        Catch ex As Exception
        End Try
        Return (False)
    End Function
    ''' <summary>
    ''' Copies a folder tree recursively, overwriting existing files. The source's attributes go to
    ''' the destination only when this call creates it. The results of nested calls are not checked,
    ''' so the return value only says whether the top destination folder exists at the end, or False
    ''' on an exception.
    ''' </summary>
    Public Function F_CopyDirectory(ByVal sourceDirName As String, ByVal destDirName As String) As Boolean
        Try
            If System.IO.Directory.Exists(destDirName) = False Then
                System.IO.Directory.CreateDirectory(destDirName)
                System.IO.File.SetAttributes(destDirName, System.IO.File.GetAttributes(sourceDirName))
            End If

            ' The separator is appended after the existence check, so file and subfolder names can
            ' be concatenated directly.
            If destDirName(destDirName.Length - 1) <> System.IO.Path.DirectorySeparatorChar Then
                destDirName = destDirName & System.IO.Path.DirectorySeparatorChar
            End If

            Dim fileName As String
            For Each fileName In System.IO.Directory.GetFiles(sourceDirName)
                System.IO.File.Copy(fileName, destDirName & System.IO.Path.GetFileName(fileName), True)
            Next
            Dim subDirName As String
            For Each subDirName In System.IO.Directory.GetDirectories(sourceDirName)
                Call F_CopyDirectory(subDirName, destDirName & System.IO.Path.GetFileName(subDirName))
            Next

            If F_ExistDirectory(destDirName) = False Then
                Return (False)
            Else
                Return (True)
            End If

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''Bindex用のフォルダ・ファイルのコピー
    Public Function F_CopyB2indexDirectory(ByVal sourceDirName As String, ByVal destDirName As String) As Boolean
        ' Copies all top-level files like F_CopyDirectory, but only the subfolders with the listed
        ' names. The first two names are compared case-insensitively and the rest as exact text. A
        ' failed nested copy stops the whole copy with False.
        Try
            If System.IO.Directory.Exists(destDirName) = False Then
                System.IO.Directory.CreateDirectory(destDirName)
                System.IO.File.SetAttributes(destDirName, System.IO.File.GetAttributes(sourceDirName))
            End If

            If destDirName(destDirName.Length - 1) <> System.IO.Path.DirectorySeparatorChar Then
                destDirName = destDirName & System.IO.Path.DirectorySeparatorChar
            End If

            Dim fileName As String
            For Each fileName In System.IO.Directory.GetFiles(sourceDirName)
                System.IO.File.Copy(fileName, destDirName & System.IO.Path.GetFileName(fileName), True)
            Next
            Dim subDirName As String
            For Each subDirName In System.IO.Directory.GetDirectories(sourceDirName)
                If LCase(System.IO.Path.GetFileName(subDirName)) = LCase("LOG") Or _
                        LCase(System.IO.Path.GetFileName(subDirName)) = LCase("入力_ID") Or _
                        System.IO.Path.GetFileName(subDirName) = LCase("入力_校正用") Or _
                        System.IO.Path.GetFileName(subDirName) = LCase("編集_書戻し") Or _
                        System.IO.Path.GetFileName(subDirName) = LCase("出力_タブ区切り") Or _
                        System.IO.Path.GetFileName(subDirName) = LCase("出力_コマンド付き") Then

                    If F_CopyDirectory(subDirName, destDirName & System.IO.Path.GetFileName(subDirName)) = False Then
                        Return (False)
                    End If
                End If
            Next

            If F_ExistDirectory(destDirName) = False Then
                Return (False)
            Else
                Return (True)
            End If

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' The source must be non-empty, so a zero-byte source returns False before any copy. Identical
    ''' paths return True without touching the file, and the copy is only accepted once it exists
    ''' and is non-empty.
    ''' </summary>
    Public Function F_CopyFile(ByVal sourceFileName As String, ByVal destFileName As String, ByVal overwrite As Boolean) As Boolean

        Try

            If F_ExistFile(sourceFileName) = False Then
                Return (False)
            End If
            If sourceFileName = destFileName Then
                Return (True)
            End If
            IO.File.Copy(sourceFileName, destFileName, overwrite)

            If F_ExistFile(destFileName) = False Then
                Return (False)
            Else
                Return (True)
            End If

        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Runs progName with the interpreter at PerlPath through Shell, hidden, and waits for it to
    ''' finish. progName is quoted but PerlPath is not, and argument is appended as given, so
    ''' callers quote their arguments and shorten paths first. No Try surrounds Shell, so an
    ''' exception from it reaches the caller.
    ''' </summary>
    Public Function F_ExecutePerl(ByVal PerlPath As String, ByVal progName As String, ByVal argument As String, ByRef ErrMessage As String) As Boolean
        '返し味＝Perl実行が成功したかどうか

        Dim cmdStr As String

        ErrMessage = ""
        If F_ExistFile(progName) = False Then
            ErrMessage = "プログラムが存在しません。"
            Return (False)
        End If

        ' PerlPath C:\Perl\bin\jperl.exe, progName C:\App\x.pl and argument "a" "b" give
        ' C:\Perl\bin\jperl.exe "C:\App\x.pl" "a" "b".
        cmdStr = PerlPath & " """ & progName & """ " & argument

        If Shell(cmdStr, AppWinStyle.Hide, True) <> 0 Then
            ErrMessage = "実行に失敗しました。"
            Return (False)
        Else
            Return (True)
        End If
    End Function
    ''' <summary>
    ''' GetShortPathName returns the number of characters written on success, the needed buffer size
    ''' when the buffer is too small, and 0 on failure. F_GetDosShortPathName handles all three
    ''' cases.
    ''' </summary>
    Private Declare Auto Function GetShortPathName Lib "kernel32.dll" (<System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal path As String, <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPTStr)> ByVal shortPath As System.Text.StringBuilder, ByVal shortPathLength As Integer) As Integer
    ''' <summary>
    ''' Returns the 8.3 short form of a path so it can go on a command line without spaces.
    ''' GetShortPathName only works for existing paths, so a missing file is created empty first and
    ''' deleted again after the lookup. F_ExistFile treats an existing zero-byte file as missing, so
    ''' such a file is also created over and then deleted. Any failure returns the long path
    ''' unchanged.
    ''' </summary>
    Public Function F_GetDosShortPathName(ByVal strLongPath As String) As String
        '全角文字や、スペースを含むフォルダ名をコマンドラインから使用できるように変換（Windows 8.3)形式にする
        '返し味＝Windows 8.3形式のパス

        Dim reName As Boolean
        Dim intResult As Integer
        Dim strShortPath As System.Text.StringBuilder

        Try
            reName = True

            If F_ExistFile(strLongPath) = False Then
                reName = False
                System.IO.File.Create(strLongPath).Close()
            End If

            strShortPath = New Text.StringBuilder(80)
            intResult = GetShortPathName(strLongPath, strShortPath, strShortPath.Capacity)
            ' A path whose short form needs 120 characters returns more than the 80-character
            ' capacity, so the buffer is rebuilt at that size and the call repeated.
            If intResult > strShortPath.Capacity Then
                strShortPath = New Text.StringBuilder(intResult)
                intResult = GetShortPathName(strLongPath, strShortPath, strShortPath.Capacity)
            End If

            If reName = False Then F_DeleteFile(strLongPath)

            ' A result of 0 means the API failed, so the long path is used instead.
            If intResult = 0 Then
                Return (strLongPath)
            Else
                Return (strShortPath.ToString)
            End If

        Catch ex As Exception
            Return (strLongPath)
        End Try

    End Function
    ''' <summary>
    ''' Deletes the folder and everything in it. True means the folder is gone afterward, which
    ''' includes the case where it never existed.
    ''' </summary>
    Public Function F_DeleteDirectory(ByVal FolderName As String) As Boolean
        Try
            If F_ExistDirectory(FolderName) Then
                My.Computer.FileSystem.DeleteDirectory(FolderName, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            If F_ExistDirectory(FolderName) = False Then Return (True)

            Return (False)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' DirectoryInfo overload: read-only flags are cleared first so they cannot block the delete.
    ''' Read-only files get Normal, which drops their other attributes too. Subfolders are removed
    ''' by recursion before the final Delete(True). Any exception gives False, possibly after part
    ''' of the tree is already gone.
    ''' </summary>
    Public Function F_DeleteDirectory(ByVal hDirectoryInfo As System.IO.DirectoryInfo) As Boolean

        Dim fInfo As System.IO.FileInfo
        Dim dInfo As System.IO.DirectoryInfo

        Try
            For Each fInfo In hDirectoryInfo.GetFiles
                If (fInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                    fInfo.Attributes = System.IO.FileAttributes.Normal
                End If
            Next

            For Each dInfo In hDirectoryInfo.GetDirectories
                F_DeleteDirectory(dInfo)
            Next

            If (hDirectoryInfo.Attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                ' Assigning Directory replaces all attributes of this folder, which clears
                ' ReadOnly.
                hDirectoryInfo.Attributes = System.IO.FileAttributes.Directory
            End If

            hDirectoryInfo.Delete(True)

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Opens the file with its associated program, found through F_GetProgName, and does not wait.
    ''' Both paths are quoted, and both the file and the program must be non-empty files.
    ''' </summary>
    Public Function F_OpenFile(ByVal FileName As String) As Boolean

        Dim ProgName, CmdStr As String

        If F_ExistFile(FileName) = False Then
            Return (False)
        End If

        Try
            ProgName = ""
            If F_GetProgName(FileName, ProgName) = False Then
                Return (False)
            End If

            If F_ExistFile(ProgName) = False Then
                Return (False)
            End If

            CmdStr = """" & ProgName & """ """ & FileName & """"

            Shell(CmdStr, AppWinStyle.NormalFocus)


            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    Public Function F_GetProgName(ByVal FileName As String, ByRef ProgName As String) As Boolean
        '返し味＝ファイルに対応した実行プログラム

        Dim sbPath As New System.Text.StringBuilder(255)
        Dim llRet As Integer

        Try
            ProgName = ""
            If F_ExistFile(FileName) = False Then
                Return (False)
            End If

            ' Shell convention: a FindExecutable return above 32 means success; smaller values are
            ' error codes and give False.
            llRet = FindExecutable(FileName, Nothing, sbPath)
            If llRet > 32 Then
                ProgName = sbPath.ToString
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' The file and directory are marshalled as ANSI strings. The result buffer comes from the
    ''' caller, which sizes it for 255 characters.
    ''' </summary>
    Declare Function FindExecutable Lib "shell32.dll" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFile As String, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDirectory As String, ByVal lpResult As System.Text.StringBuilder) As Integer
    ''' <summary>
    ''' Maps Environment.OSVersion to a display name for Windows 95, 98, Me, NT 4.0, 2000, XP,
    ''' Server 2003 and Vista. Any other platform or version, including major 6 with a minor above
    ''' 0, stays 不明 and returns False.
    ''' </summary>
    Public Function F_GetOSVersion(ByRef windowsName As String) As Boolean
        'OSのバージョン（Windows 2000, XP...etc)を取得する関数

        Dim os As OperatingSystem

        Dim bRet As Boolean = True
        Try

            os = System.Environment.OSVersion
            windowsName = "不明"

            Select Case os.Platform
                ' 9x family: 4.0 is 95, 4.10 is 98 and 4.90 is Me.
                Case PlatformID.Win32Windows
                    Select Case os.Version.Major
                        Case 4
                            Select Case os.Version.Minor
                                Case 0
                                    windowsName = "Windows 95"
                                Case 10
                                    windowsName = "Windows 98"
                                Case 90
                                    windowsName = "Windows Me"
                            End Select
                    End Select

                ' NT family: 5.0 is 2000, 5.1 is XP, 5.2 is Server 2003 and 6.0 is Vista.
                Case PlatformID.Win32NT
                    Select Case os.Version.Major
                        Case 4
                            windowsName = "Windows NT 4.0"

                        Case 5
                            Select Case os.Version.Minor
                                Case 0
                                    windowsName = "Windows 2000"
                                Case 1
                                    windowsName = "Windows XP"
                                Case 2
                                    windowsName = "Windows Server 2003"
                            End Select
                        Case 6
                            Select Case os.Version.Minor
                                Case 0
                                    windowsName = "Windows Vista"
                            End Select
                    End Select
            End Select
            If windowsName = "不明" Then
                bRet = False
            End If
            Return (bRet)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Launches Notepad on the file without waiting. True only means Shell did not throw; it does
    ''' not mean the file exists.
    ''' </summary>
    Public Function F_OpenTextEditor(ByVal FileName As String) As Boolean

        Try

            Shell("notepad.exe """ & FileName & """", AppWinStyle.NormalFocus)

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' When readunlock is True, read-only is cleared first so the delete is not refused. Success is
    ''' judged by F_ExistFile with its size check, so a file that remains but is empty counts as
    ''' deleted, and a missing file returns True.
    ''' </summary>
    Public Function F_DeleteFile(ByVal FileName As String, Optional ByVal readunlock As Boolean = True) As Boolean

        Try

            If F_ExistFile(FileName, False) Then
                If readunlock Then F_SetFileNormal(FileName, 1)
                My.Computer.FileSystem.DeleteFile(FileName)

            End If

            If F_ExistFile(FileName) = False Then Return (True)

            Return (False)

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' FLG 1 treats FileName as a file, which must be non-empty; FLG 2 treats it as a folder. Any
    ''' other FLG skips the existence checks. The ReadOnly bit is removed with Xor only when it is
    ''' set, so other attributes are kept.
    ''' </summary>
    Public Function F_SetFileNormal(ByVal FileName As String, ByVal FLG As Integer) As Boolean
        '読込み専用の属性の設定を解除する

        ' FLG:1->FileName:ファイルPATH
        ' FLG:2->FileName:フォルダPATH

        Dim bRet As Boolean

        If FileName = "" Then
            Return (False)
        End If

        If FLG = 1 And F_ExistFile(FileName) = False Then
            Return (False)
        ElseIf FLG = 2 And F_ExistDirectory(FileName) = False Then
            Return (False)
        End If

        Try
            Dim FileAttr As System.IO.FileAttributes

            FileAttr = System.IO.File.GetAttributes(FileName)

            ' For example, ReadOnly plus Archive becomes Archive alone.
            If (FileAttr And System.IO.FileAttributes.ReadOnly) > 0 Then
                System.IO.File.SetAttributes(FileName, FileAttr Xor System.IO.FileAttributes.ReadOnly)
            End If

            bRet = True
        Catch ex As Exception
            bRet = False
        End Try

        Return (bRet)
    End Function
    ''' <summary>
    ''' RenameFile takes a new name without a folder part. A full path throws, which returns False.
    ''' </summary>
    Public Function F_ReNameFile(ByVal FileName As String, ByVal NewFileName As String) As Boolean

        If FileName = "" Or NewFileName = "" Then Return False

        Try

            My.Computer.FileSystem.RenameFile(FileName, NewFileName)
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Returns the part after the last separator, so C:\a\b.txt gives b.txt. Empty input or an
    ''' invalid path gives "".
    ''' </summary>
    Public Function F_GetFileName(ByVal filename As String) As String
        'フルパスファイル名を渡しファイル名を返す関数
        '返し味＝ファイル名
        Dim ShortFileName As String

        If filename = "" Then Return ("")

        Try
            ShortFileName = IO.Path.GetFileName(filename)

            Return (ShortFileName)
        Catch ex As Exception
            Return ("")
        End Try

    End Function
    ''' <summary>
    ''' Only the last extension is removed, so C:\a\b.tar.gz gives b.tar.
    ''' </summary>
    Public Function F_GetFileNameWithOutE(ByVal FileName As String) As String

        Dim ShortFileName As String

        If FileName = "" Then Return ("")

        Try
            ShortFileName = IO.Path.GetFileNameWithoutExtension(FileName)

            Return (ShortFileName)
        Catch ex As Exception
            Return ("")
        End Try
    End Function
    ''' <summary>
    ''' Appends WriteText to OutFile, in UTF-16 when CodeFlg is True and in the system default code
    ''' page otherwise, adding CRLF when Kaigyo is True. An empty OutFile is replaced by a new temp
    ''' file name, which the caller receives through ByRef. A named file that is missing or empty is
    ''' created, with its folder, by F_MakeFile.
    ''' </summary>
    Public Function F_WriteFile(ByRef OutFile As String, ByVal WriteText As String, Optional ByVal Kaigyo As Boolean = True, Optional ByVal CodeFlg As Boolean = True) As Boolean
        'ファイルに１行追加する関数
        '返し味　= 成否

        '1.ファイル名がない場合に、テンポラリファイル名の生成
        '2.ファイルの存在チェック
        '3.存在しない場合は作成
        '4.入力文字列の追記

        Dim FileWriter As System.IO.StreamWriter

        Try
            '1.ファイル名がない場合に、テンポラリファイル名の生成
            If F_ExistFile(OutFile) = False Then
                ' A named file that already has content is appended to as it is.
                If OutFile = "" Then
                    F_GetTempFile(g_DefaultTempPath & "TempFile.text", OutFile)
                Else
                    F_MakeFile(OutFile)
                End If
            End If

            'Unicodeか、それ以外か判断して書き込み処理
            If CodeFlg Then
                ' In append mode a UTF-16 writer writes a byte order mark only when the stream
                ' starts at offset zero, so the mark appears once, at the start of a new or empty
                ' file.
                FileWriter = New System.IO.StreamWriter(OutFile, True, System.Text.Encoding.Unicode)
            Else
                FileWriter = New System.IO.StreamWriter(OutFile, True, System.Text.Encoding.Default)
            End If

            If Kaigyo Then
                FileWriter.Write(WriteText & vbCrLf)
            Else
                FileWriter.Write(WriteText)
            End If
            FileWriter.Close()

            Return (True)

        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' GetDirectoryName drops the last component, so C:\a\b.txt gives C:\a. A root such as C:\
    ''' gives Nothing.
    ''' </summary>
    Public Function F_GetFolderPath(ByVal FileName As String) As String
        Dim ShortFolderName As String

        If FileName = "" Then Return ("")

        Try

            ShortFolderName = IO.Path.GetDirectoryName(FileName)

            Return (ShortFolderName)
        Catch ex As Exception
            Return ("")
        End Try

    End Function
    ''' <summary>
    ''' Same call as F_GetFolderPath, so a folder path returns its parent: C:\a\b gives C:\a. With a
    ''' trailing backslash, C:\a\b\ gives C:\a\b.
    ''' </summary>
    Public Function F_GetFolderName(ByVal folderPath As String) As String
        Dim ShortFolderName As String

        If folderPath = "" Then Return ("")

        Try

            ShortFolderName = IO.Path.GetDirectoryName(folderPath)

            Return (ShortFolderName)
        Catch ex As Exception
            Return ("")
        End Try

    End Function
    ''' <summary>
    ''' With Pireod False the leading dot is dropped, so .txt becomes txt. A name without an
    ''' extension gives "" either way.
    ''' </summary>
    Public Function F_GetFileExtension(ByVal FileName As String, Optional ByVal Pireod As Boolean = True) As String
        Dim Extension As String
        Extension = ""

        If FileName = "" Then Return ("")

        Try
            Extension = IO.Path.GetExtension(FileName)
            If Pireod = False Then
                Extension = Mid(Extension, 2)
            End If
        Catch ex As Exception
            Return ("")
        End Try
        Return (Extension)

    End Function
    ''' <summary>
    ''' Takes the root of the path, so D:\work\a.txt gives D:\, and checks that root as a folder. A
    ''' relative path has an empty root and returns False.
    ''' </summary>
    Public Function F_GetDriveExistence(ByVal PathName As String) As Boolean
        'pathNameのディスクドライブが存在するかを調べる関数

        If PathName = "" Then Return False
        Dim drivename As String
        Dim bRet As Boolean

        Try
            drivename = IO.Path.GetPathRoot(PathName)
            If IO.Directory.Exists(drivename) Then
                bRet = True
            Else
                bRet = False
            End If
        Catch ex As Exception
            bRet = False
        End Try
        Return (bRet)

    End Function
    ''' <summary>
    ''' Adds each subfolder's full path to subFolders depth-first, each folder before its own
    ''' subfolders. EnMode appends a backslash, and recursive calls always pass EnMode True, so with
    ''' EnMode False only the first level lacks the backslash. RepeatMode False lists one level
    ''' only. An exception returns False and keeps whatever was added so far.
    ''' </summary>
    Public Function F_GetSubfolders(ByVal folderName As String, ByRef subFolders As ArrayList, Optional ByVal EnMode As Boolean = True, Optional ByVal RepeatMode As Boolean = True) As Boolean
        '指定されたフォルダ内のサブフォルダのフルパス名をすべて取得し、subFolders配列に追加する関数
        Dim bRet As Boolean

        Dim subFolderName As String

        Try

            For Each subFolderName In System.IO.Directory.GetDirectories(folderName)
                If EnMode Then subFolderName = subFolderName & "\"
                'サブフォルダが見つかった
                subFolders.Add(subFolderName)
                '見つかったフォルダからサブフォルダを探す
                If RepeatMode Then
                    If EnMode = False Then subFolderName = subFolderName & "\"
                    Call F_GetSubfolders(subFolderName, subFolders, True)
                End If
            Next

            bRet = True
        Catch ex As Exception
            bRet = False
        End Try
        Return (bRet)
    End Function
    ''' <summary>
    ''' Collects files matching each pattern in Extension, first in InFolderName and then in every
    ''' subfolder from F_GetSubfolders, without duplicates, and returns them sorted. An empty
    ''' pattern, such as the one a trailing slash creates in "*.txt/", stops the search at once and
    ''' returns the unsorted list gathered so far.
    ''' </summary>
    Public Function F_GetFolderInFile(ByVal InFolderName As String, _
                                      ByVal Extension As String, _
                                      ByRef ReturnArray As ArrayList) As Boolean
        Dim fileExts() As String
        Dim fileName As String
        Dim i, j, k As Integer
        Dim Flg As Boolean

        Dim ReturnReserve, TempArray As New ArrayList

        Try
            ' The caller's list is cleared here, and the ByRef variable is later pointed at
            ' ReturnReserve.
            ReturnArray.Clear()
            ReturnReserve.Clear()
            TempArray.Clear()

            fileExts = Extension.Split(CChar("/"))

            For i = 0 To UBound(fileExts)
                If fileExts(i) = "" Then
                    ReturnArray = ReturnReserve
                    Return (True)
                End If

                fileName = ""

                For Each fileName In System.IO.Directory.GetFiles(InFolderName, fileExts(i))
                    Flg = True
                    ' Duplicates are found by a linear scan, so the cost grows with the square of
                    ' the number of files.
                    For j = 0 To ReturnReserve.Count - 1
                        If ReturnReserve(j) = fileName Then Flg = False
                    Next

                    If Flg = True Then
                        ReturnReserve.Add(fileName)
                    End If

                Next

            Next
            Call F_GetSubfolders(InFolderName, TempArray, True, True)
            ' Every subfolder is searched with the same patterns and the same duplicate check.
            For k = 0 To TempArray.Count - 1

                For i = 0 To UBound(fileExts)
                    If fileExts(i) = "" Then
                        ReturnArray = ReturnReserve
                        Return (True)
                    End If

                    fileName = ""

                    For Each fileName In System.IO.Directory.GetFiles(CStr(TempArray(k)), fileExts(i))
                        Flg = True
                        For j = 0 To ReturnReserve.Count - 1
                            If ReturnReserve(j) = fileName Then Flg = False
                        Next

                        If Flg = True Then
                            ReturnReserve.Add(fileName)
                        End If

                    Next

                Next

            Next
            ReturnReserve.Sort()
            ReturnArray = ReturnReserve
            Return True
        Catch ex As Exception
            ' On error the caller's list is cleared, so callers see an empty list together with
            ' False.
            ReturnArray.Clear()
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites FileName with fixed sample lines of kana, full-width letters and ASCII letters in
    ''' the system default code page. The last line has no line break after it.
    ''' </summary>
    Public Function F_MakeTestInFile(ByVal FileName As String) As Boolean

        Dim FileWriter As System.IO.StreamWriter

        Try

            FileWriter = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
            FileWriter.Write("あいうえおかきくけこさしすせそたちつてとなにぬねのはひふへほまみむめもやゆよらりるれろわをん" & vbCrLf)
            FileWriter.Write("アイウエオカキクケコサシスセソタチツテトナニヌネノハヒフヘホマミムメモヤユヨラリルレロワヲン" & vbCrLf)
            FileWriter.Write("ＡＢＣＤＥＦＧＨＩＪＫＬＭＮＯＰＱＲＳＴＵＶＷＸＹＺ" & vbCrLf)
            FileWriter.Write("ａｂｃｄｅｆｇｈｉｊｋｌｍｎｏｐｑｒｓｔｕｖｗｘｙｚ" & vbCrLf)
            FileWriter.Write("ABCDEFGHIJKLMNOPQRSTUVWXYZ" & vbCrLf)
            FileWriter.Write("abcdefghijklmnopqrstuvwxyz")

            FileWriter.Close()

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' Counts lines by copying the file under the same name into the application temp folder,
    ''' clearing read-only on the copy, and opening it through the scripting FileSystemObject in
    ''' append mode (8). The Line property then reports the line number at the end of the file. The
    ''' file passed in is never opened here.
    ''' </summary>
    Public Function F_GetFileLines(ByVal FileName As String, ByRef MaxLine As Long) As Boolean
        'ファイルの行数取得

        MaxLine = 0
        Dim Lines As Long
        Dim StrFolder As Object
        Dim FolderItem As Object   ' Folder/FolderItem 

        Try
            Dim CopyFName As String
            CopyFName = ""
            Call F_GetTempFolder(g_DefaultTempPath, CopyFName)
            CopyFName = CopyFName & F_GetFileName(FileName)

            Call F_CopyFile(FileName, CopyFName, True)
            FileName = CopyFName

            ' 読み込み専用などの属性を解除する
            Call F_SetFileNormal(FileName, 1)
            Lines = 8
            StrFolder = CreateObject("Scripting.FileSystemObject")
            FolderItem = StrFolder.OpenTextFile(FileName, Lines)
            MaxLine = FolderItem.Line
            FolderItem.Close()
            StrFolder = Nothing
            FolderItem = Nothing
        Catch ex As Exception
            MaxLine = 0
            Return (False)
        End Try
        Return (True)

    End Function
    ''' <summary>
    ''' Keeps a most-recently-used list of at most five entries. An existing entry moves to the
    ''' front; a new one is inserted at the front and the sixth entry is dropped. [a,b,c,d,e] plus f
    ''' gives [f,a,b,c,d], and plus c gives [c,a,b,d,e].
    ''' </summary>
    Public Function F_UsedFile(ByVal FileName As String, ByRef UsedFileList As List(Of String)) As Boolean

        Try
            Dim i As Integer
            For i = 0 To UsedFileList.Count - 1
                If FileName = UsedFileList(i) Then
                    UsedFileList.RemoveAt(i)
                    Exit For
                End If
            Next

            UsedFileList.Insert(0, FileName)
            If UsedFileList.Count > 5 Then
                UsedFileList.RemoveAt(UsedFileList.Count - 1)
            End If

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Maps input paths to output paths by removing the InFolder text and prefixing OutFolder.
    ''' InFolder C:\in\, file C:\in\sub\a.txt and OutFolder D:\out\ give D:\out\sub\a.txt. Replace
    ''' removes every occurrence of InFolder, not only a leading one, and the trailing separators of
    ''' the two folders must match.
    ''' </summary>
    Public Function F_SetFolderOutFile(ByVal InFolder As String, ByVal inFileList As ArrayList, ByVal OutFolder As String) As ArrayList

        Dim tmpStr As String
        Dim ReturnArray As New ArrayList
        ReturnArray.Clear()

        Try
            For i As Integer = 0 To inFileList.Count - 1
                tmpStr = ""
                tmpStr = Replace(CStr(inFileList(i)), InFolder, "")
                ReturnArray.Add(OutFolder & tmpStr)
            Next

            Return (ReturnArray)
        Catch ex As Exception
            Return (ReturnArray)
        End Try
    End Function
    ''' <summary>
    ''' Accepts only text that starts with a digit and comes back unchanged after CInt. 12 passes;
    ''' 012 fails because CInt gives 12; -5 and +5 fail at the first-character test. A value beyond
    ''' the Integer range throws in CInt and is reported as a check that could not be done.
    ''' </summary>
    Public Function F_CheckHanSuuji(ByVal CheckString As String, ByRef ErrMessage As String) As Boolean

        ErrMessage = ""

        Dim base As String

        Try
            '先頭が数字なら
            If Char.IsNumber(CChar(CheckString)) Then

                'Integerに変換
                base = CInt(CheckString).ToString()

                ' This comparison is what rejects forms CInt would accept, such as 1.0 or "12 "
                ' with a trailing space, since their ToString is 1 or 12.
                If CheckString = base Then
                    Return (True)
                Else
                    ErrMessage = "正の整数の半角数字ではありませんでした。"
                    Return (False)
                End If
            Else
                ErrMessage = "数字ではありませんでした。"
                Return (False)
            End If

        Catch ex As Exception
            ErrMessage = "チェックが行えませんでした。"
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Two Perl passes: hashira3.pl reads the parameter and input files and writes a temp file,
    ''' then replace3.pl turns that temp file into the output. The parameter file is first moved to
    ''' the .hr3 extension, so the caller's file is renamed. If sub.pl exists in the application
    ''' folder after the passes, it is run and then deleted together with temp.txt. True requires a
    ''' non-empty output file.
    ''' </summary>
    Public Function F_Hashira3ExecutePerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal ParaFileName As String, ByRef ErrMessage As String) As Boolean
        '柱成形処理

        Dim i2Temp, endFileName As String
        Dim argument As String
        Dim Result As Boolean

        i2Temp = ""
        ' When no temp name can be made, a fixed reptemp.txt in the application folder is used.
        If F_GetTempFile("", i2Temp) = False Then
            i2Temp = Application.StartupPath & "\reptemp.txt"
        End If

        endFileName = ""
        ' C:\p\para.txt becomes C:\p\para.hr3. The move result is not checked, and ParaFileName
        ' takes the new name either way.
        F_ChangeExtension(ParaFileName, "hr3", endFileName)
        Call F_MoveFile(ParaFileName, endFileName)
        ParaFileName = endFileName

        'Dos短縮表記に
        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)
        ParaFileName = F_GetDosShortPathName(ParaFileName)

        ' First-pass arguments: parameter file, input file, temp output.
        argument = """" & ParaFileName & """ """ & inFileName & """ """ & i2Temp & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\hashira3.pl", argument, ErrMessage) = False Then Return (False)

        argument = """" & ParaFileName & """ """ & i2Temp & """ """ & outFileName & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\replace3.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(Application.StartupPath + "\sub.pl") Then
            Result = F_ExecutePerl(PerlPath, Application.StartupPath + "\sub.pl", "", ErrMessage)
            If Result = False Then Return (False)

            Call F_DeleteFile(Application.StartupPath + "\sub.pl")
            Call F_DeleteFile(Application.StartupPath + "\temp.txt")
        End If
        ' The temp file is deleted whether or not sub.pl ran, but not when an earlier step has
        ' already returned False.
        Call F_DeleteFile(i2Temp)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    ''' <summary>
    ''' Same two passes as F_Hashira3ExecutePerl, with a table file added as the fourth argument to
    ''' replace3.pl. Here the parameter file keeps its name, and the temp file falls back to
    ''' reptemp.txt in the application folder through F_GetTempFile's DefFile.
    ''' </summary>
    Public Function F_Hashira3ExecutePerl2(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal ParaFileName As String, ByVal TableFileName As String, ByRef ErrMessage As String) As Boolean
        '柱成形処理

        Dim i2Temp As String

        Dim argument As String
        Dim Result As Boolean

        i2Temp = ""
        Call F_GetTempFile(Application.StartupPath + "\reptemp.txt", i2Temp)

        'Dos短縮表記に
        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)
        ParaFileName = F_GetDosShortPathName(ParaFileName)
        TableFileName = F_GetDosShortPathName(TableFileName)

        argument = """" & ParaFileName & """ """ & inFileName & """ """ & i2Temp & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\hashira3.pl", argument, ErrMessage) = False Then Return (False)

        argument = """" & ParaFileName & """ """ & i2Temp & """ """ & outFileName & """ """ & TableFileName & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\replace3.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(Application.StartupPath + "\sub.pl") Then
            Result = F_ExecutePerl(PerlPath, Application.StartupPath + "\sub.pl", "", ErrMessage)
            If Result = False Then Return (False)

            Call F_DeleteFile(Application.StartupPath + "\sub.pl")
            Call F_DeleteFile(Application.StartupPath + "\temp.txt")
        End If

        Call F_DeleteFile(i2Temp)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    ''' <summary>
    ''' MIME sniffing entry point of urlmon. The buffer is passed with its length in cbSize
    ''' (SizeParamIndex 3), and the detected type comes back as a native string pointer.
    ''' </summary>
    Public Declare Function FindMimeFromData Lib "urlmon.dll" (ByVal pBC As IntPtr, _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal pwzUrl As String, _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPArray, ArraySubType:=System.Runtime.InteropServices.UnmanagedType.I1, SizeParamIndex:=3)> ByVal pBuffer As Byte(), _
        ByVal cbSize As Integer, _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal pwzMimeProposed As String, _
        ByVal dwMimeFlags As Integer, _
        ByRef ppwzMimeOut As IntPtr, _
        ByVal dwReserved As Integer) As Integer
    Public Function F_FindMimeFromData(ByVal FileName As String, ByRef ErrMessage As String, ByRef FileType As String) As Boolean

        ErrMessage = ""
        FileType = ""

        Return (True)

    End Function
    ''' <summary>
    ''' Returns True only when the name actually changes: a.txt with hr3 gives a.hr3. a.hr3 with hr3
    ''' gives the same name, so AfterName keeps the input name and the result is False.
    ''' </summary>
    Public Function F_ChangeExtension(ByVal OrgFileName As String, ByVal NewExtenstion As String, ByRef AfterName As String) As Boolean
        'ファイルの拡張変更（旧、新）

        Try
            AfterName = System.IO.Path.ChangeExtension(OrgFileName, NewExtenstion)
            If OrgFileName <> AfterName Then
                Return (True)
            End If
        Catch ex As Exception

        End Try
        AfterName = OrgFileName
        Return (False)

    End Function
    ''' <summary>
    ''' File.Move throws when the destination already exists, which returns False. A moved but empty
    ''' file also returns False because of F_ExistFile's size check.
    ''' </summary>
    Public Function F_MoveFile(ByVal sourceFileName As String, ByVal destFileName As String) As Boolean
        'ファイルの移動
        Try

            System.IO.File.Move(sourceFileName, destFileName)

            If F_ExistFile(destFileName) = False Then Return (False)

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Generates a Perl script that reads the file named by its first argument, runs a substitution
    ''' sub on each line, and prints to the file named by its second argument. Each rule line of
    ''' DataArray from StartLine to EndLine becomes one s/pattern/replacement/g statement in sub
    ''' REPSUB; lines starting with # and empty lines are skipped. Any existing script is deleted
    ''' first.
    ''' </summary>
    Public Function F_MakeTestFile(ByVal PerlFile As String, _
                                   ByVal StartLine As Long, _
                                   ByVal EndLine As Long, _
                                   ByVal DataArray As String()) As Boolean

        Dim sFind As Object
        Dim InDatas() As String
        Dim FindStr1, FindStr2 As String
        Dim ReString, Datas As String
        Dim i As Long
        Dim FileWriter As System.IO.StreamWriter

        Call F_DeleteFile(PerlFile)

        Try
            sFind = CreateObject("VBScript.RegExp")

            FindStr1 = "([^\\]*)\\[uU]([0-9a-fA-F])"
            FindStr2 = "([^\\]*)\\_([a-zA-Z])"

            FileWriter = New System.IO.StreamWriter(PerlFile, False, System.Text.Encoding.Default)

            ' Sets Perl's output record separator $\ to a newline.
            FileWriter.Write("$\ = ""\n"";" & vbCrLf)
            FileWriter.Write("$outfile = $ARGV[1];" & vbCrLf)
            FileWriter.Write("$infile = $ARGV[0];" & vbCrLf)
            FileWriter.Write("open(INFILE, ""$infile"");" & vbCrLf)
            FileWriter.Write("@InData=<INFILE>;" & vbCrLf)
            FileWriter.Write("close(INFILE);" & vbCrLf)
            FileWriter.Write("$DMax = @InData;" & vbCrLf)
            FileWriter.Write("open(OUTFILE, '>'.""$outfile"");" & vbCrLf)
            FileWriter.Write("for($i = 0; $i < $DMax; $i++){;" & vbCrLf)
            FileWriter.Write("&REPSUB;" & vbCrLf)
            FileWriter.Write("printf OUTFILE ""%s"",""$InData[$i]"";" & vbCrLf)
            FileWriter.Write("};" & vbCrLf)
            FileWriter.Write("close(OUTFILE);" & vbCrLf)
            FileWriter.Write("sub REPSUB{" & vbCrLf)

            ' EndLine is clamped to the last index of DataArray, so EndLine 100 with a 10-element
            ' array stops at 9. StartLine is not clamped.
            If UBound(DataArray) < EndLine Then
                EndLine = UBound(DataArray)
            End If

            For i = StartLine To EndLine

                Datas = DataArray(CInt(i))

                '先頭が#だったり、空だったらスキップする
                If Left(Datas, 1) <> "#" And Datas <> "" Then
                    ' The marker 【改行】 becomes \n so a rule can express a line break in Perl.
                    Datas = Replace(Datas, "【改行】", "\n")

                    With sFind
                        'パターンにマッチする文字列をすべて置換する
                        .Global = True
                        ' The two regexes rewrite a backslash-u followed by a hex digit, and a
                        ' backslash-underscore followed by a letter, into the forms given by the
                        ' replacement strings. Each keeps the captured prefix $1 and character $2,
                        ' and an uppercase U becomes u.
                        .Pattern = FindStr1
                        ReString = .Replace(Datas, "$1\\u$2")

                        .Pattern = FindStr2
                        ReString = .Replace(ReString, "$1\\_$2")
                    End With

                    Datas = ReString

                    ' A full-width slash separates pattern from replacement when present,
                    ' otherwise a tab, so abc／xyz produces $InData[$i] =~ s/abc/xyz/g;. A line
                    ' with no separator has no second part; the index then fails and the Catch
                    ' returns False with the partial script closed.
                    If InStr(Datas, "／") > 0 Then
                        InDatas = Split(Datas, "／")
                    Else
                        InDatas = Split(Datas, vbTab)
                    End If
                    FileWriter.Write("$InData[$i] =~ s/" & InDatas(0) & "/" & InDatas(1) & "/g;" & vbCrLf)
                End If

            Next

            FileWriter.Write("}" & vbCrLf)
            FileWriter.Close()

            Return (True)
        Catch ex As Exception
            ' FileWriter is Nothing when the failure happened before the writer was opened.
            If FileWriter IsNot Nothing Then FileWriter.Close()
            Return (False)
        End Try
    End Function
    ''空のファイルを作成する
    Public Function F_MakeFile(ByVal FileName As String) As Boolean
        ' Creates FileName, or truncates it, to zero bytes, creating its folder first. Because the
        ' file is empty, the final check uses SizeMode False.
        Try

            If F_ExistDirectory(F_GetFolderPath(FileName)) = False Then
                '無い場合は、フォルダ作成
                F_MakeFolder(F_GetFolderPath(FileName))
            End If

            ' File.Create truncates an existing file, so calling this on a file with content
            ' empties it.
            System.IO.File.Create(FileName).Close()

            If F_ExistFile(FileName, False) = False Then Return (False)

        Catch ex As Exception
            Return (False)
        End Try
        Return (True)
    End Function
    ''' <summary>
    ''' Runs sakuin.pl with input and output as short paths and succeeds only when the output exists
    ''' and is non-empty. The PickUp3 wrappers after it follow the same shape with their own script
    ''' and extra argument.
    ''' </summary>
    Public Function F_PickUp3SakuinPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByRef ErrMessage As String) As Boolean
        '索引成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        argument = """" & inFileName & """ """ & outFileName & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\sakuin.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)
    End Function
    Public Function F_PickUp3MokujiPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByRef ErrMessage As String) As Boolean
        '目次成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        argument = """" & inFileName & """ """ & outFileName & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\mokuji.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)
    End Function
    ''' <summary>
    ''' CInt of a Boolean is -1 for True and 0 for False, so the script's third argument is "-1" or
    ''' "0".
    ''' </summary>
    Public Function F_PickUp3HashiraPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal NumbleCheck As Boolean, ByRef ErrMessage As String) As Boolean
        '柱見出し成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        argument = """" & inFileName & """ """ & outFileName & """ """ & CInt(NumbleCheck) & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\hashira.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    ''' <summary>
    ''' DojyoMark is passed inside quotes exactly as given, not shortened.
    ''' </summary>
    Public Function F_PickUp3DojyoPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal DojyoMark As String, ByRef ErrMessage As String) As Boolean
        '同上成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        argument = """" & inFileName & """ """ & outFileName & """ """ & DojyoMark & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\dojyo.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    ''' <summary>
    ''' The table file is a path too, so it is shortened like the input and output.
    ''' </summary>
    Public Function F_PickUp3MidashiPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal MidashiTable As String, ByRef ErrMessage As String) As Boolean
        '見出し成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)
        MidashiTable = F_GetDosShortPathName(MidashiTable)

        argument = """" & inFileName & """ """ & outFileName & """ """ & MidashiTable & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\midashi.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    Public Function F_PickUp3SakuinMatomePerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal SakuinKuran As Boolean, ByRef ErrMessage As String) As Boolean
        '索引まとめ成形処理

        Dim argument As String

        ErrMessage = ""

        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        ' As in F_PickUp3HashiraPerl, SakuinKuran reaches the script as "-1" or "0".
        argument = """" & inFileName & """ """ & outFileName & """ """ & CInt(SakuinKuran) & """"

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\sakuin_matome.pl", argument, ErrMessage) = False Then Return (False)

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"
            Return (False)
        End If

        Return (True)

    End Function
    ''' <summary>
    ''' Prepares the control file before running gousei.pl. An mcd or mct document is first reduced
    ''' to its style file by the native library. A style file is converted to ANSI and turned into a
    ''' text file by style.pl. The resulting control file is then converted to ANSI as well. The
    ''' intermediate files have fixed names in the application temp folder, so each run overwrites
    ''' them.
    ''' </summary>
    Public Function F_PickUp3KomaPerl(ByVal PerlPath As String, ByVal inFileName As String, ByVal outFileName As String, ByVal KomaDelLine As Boolean, ByVal KomakanriFile As String, ByRef ErrMessage As String) As Boolean
        '組成形処理

        Dim StyleTemp, Argument, TempEncord As String

        ErrMessage = ""
        Argument = ""
        TempEncord = ""

        Dim StylePath As String
        StylePath = ""
        StyleTemp = ""

        '管理ファイルがMC-B2ファイルの場合
        Call F_GetTempFolder(g_DefaultTempPath, StylePath)
        ' The checks are case-insensitive through LCase, and F_GetFileExtension drops the dot, so
        ' DOC.MCD matches mcd.
        If LCase(F_GetFileExtension(KomakanriFile, False)) = "mcd" Or _
               LCase(F_GetFileExtension(KomakanriFile, False)) = "mct" Then
            'まずMCD,MCTファイルからスタイルファイルの取出し
            StyleTemp = StylePath & "komatemp.sty"

            If F_GetStyleFile(KomakanriFile, StyleTemp) = False Then
                ErrMessage = "MC-B2ファイルからスタイルファイルを取得できませんでした。"
                Return (False)
            End If

            KomakanriFile = StyleTemp

        End If

        If LCase(F_GetFileExtension(KomakanriFile, False)) = "sty" Then
            'スタイルファイルをANSIに変換
            StyleTemp = StylePath & "StyleANSI.sty"
            ' The conversion result is ignored. For a file already in ANSI, mode 2 with CopyMode
            ' simply copies it to StyleTemp.
            Call F_CodeConvert(KomakanriFile, StyleTemp, 2, True, TempEncord)

            KomakanriFile = StyleTemp

            'スタイルファイルからtxtファイルの取出し
            StyleTemp = StylePath & "komatemp.txt"
            Argument = """" & KomakanriFile & """ """ & StyleTemp & """"

            If F_ExecutePerl(PerlPath, Application.StartupPath + "\style.pl", Argument, ErrMessage) = False Then
                Return (False)
            End If

            KomakanriFile = StyleTemp
        End If

        '管理ファイルをANSIに変換
        StyleTemp = StylePath & "KanriANSI.txt"
        Call F_CodeConvert(KomakanriFile, StyleTemp, 2, True, TempEncord)

        KomakanriFile = StyleTemp


        'Dos短縮表記にする
        inFileName = F_GetDosShortPathName(inFileName)
        outFileName = F_GetDosShortPathName(outFileName)

        ' CStr gives True or False text for KomaDelLine, appended after a colon as in :True. The
        ' control file path is quoted but not shortened.
        Argument = """" & inFileName & """ """ & outFileName & """ """ & KomakanriFile & """ :" & CStr(KomaDelLine)

        If F_ExecutePerl(PerlPath, Application.StartupPath + "\gousei.pl", Argument, ErrMessage) = False Then
            Return (False)
        End If

        If F_ExistFile(outFileName) = False Then
            ErrMessage = "出力ファイルは作成されませんでした。"

            Return (False)

        End If

        Return (True)

    End Function
    ''' <summary>
    ''' Extracts the style file of the document at pDocPath into pStyPath, using default Declare
    ''' string marshalling.
    ''' </summary>
    Declare Function GetStyFromDocument Lib "MorXmlApi.dll" (ByVal pDocPath As String, ByVal pStyPath As String) As Boolean

    ''スタイルファイルの作成
    Public Function F_GetStyleFile(ByVal DocFileName As String, ByVal StyleFileName As String) As Boolean

        If GetStyFromDocument(DocFileName, StyleFileName) = False Then Return (False)

        If F_ExistFile(StyleFileName) = False Then Return (False)

        Return (True)

    End Function
    ''' <summary>
    ''' Inserts AddText between the name and the extension, so C:\a\b.txt with _old gives
    ''' C:\a\b_old.txt. A bare file name has an empty folder part, which becomes a lone backslash,
    ''' so b.txt turns into \b_old.txt.
    ''' </summary>
    Public Function F_SetFileNameAdd(ByVal InName As String, ByVal AddText As String) As String
        '旧ファイル名＋アドオン文字列を実装したファイル名を設定する関数（戻り値＝其のファイル名）

        Try
            '実パスを分解する
            Dim Path, Name, Extension As String
            Path = F_GetFolderPath(InName)
            Name = F_GetFileNameWithOutE(InName)
            Extension = F_GetFileExtension(InName)
            'フォルダをあきらかにする
            If Right(Path, 1) <> "\" Then Path = Path & "\"

            Return (Path & Name & AddText & Extension)
        Catch ex As Exception
            Return (InName)
        End Try

    End Function
    Public Declare Function GetTopVersion Lib "B2autoShell.dll" () As String
    ''' <summary>
    ''' Asks a helper program in the application folder for the installed version. Its exit code is
    ''' the version times 100, so 350 gives 3.5, which selects the registry key ending in "
    ''' 3.5\Settings". The InstallPath value there must end with a backslash because the editor
    ''' executable name is appended. ErrMessage tells which step failed.
    ''' </summary>
    Public Function F_GetB2EditorPath(ByRef B2EditorPath As String, ByRef ErrMessage As String) As Boolean

        Dim MyFolder, CallVersion As String
        Dim VersionNo As Double
        Dim obj As Object
        Dim RegString As String

        ErrMessage = ""
        B2EditorPath = ""

        Try

            MyFolder = ""
            Call F_GetMyFolder(MyFolder, True)

            obj = CreateObject("WScript.Shell")

            ' WScript.Shell.Run with True waits for the program and returns its exit code. Window
            ' style 1 shows it normally.
            CallVersion = CStr(obj.Run(MyFolder & "B2autoExecVersion.exe -G", 1, True))
            VersionNo = CDbl(CallVersion)

            ' An exit code of 0 or less means no version was read.
            If VersionNo <= 0 Then
                ErrMessage = "MC-B2のバージョンが取得できませんでした。"
                obj = Nothing
                Return (False)
            End If
            VersionNo = VersionNo / 100

            RegString = "SOFTWARE\SOLDETRO\MC-B2 " & CStr(VersionNo) & "\Settings"

            If GetRegTableValue(RegString, "InstallPath", B2EditorPath, "") Then
                If B2EditorPath <> "" Then
                    B2EditorPath = B2EditorPath & "Moriedit.exe"
                    If F_ExistFile(B2EditorPath, True) Then Return (True)
                End If
            End If

            ErrMessage = "レジストリからMC-B2のパスが取得できませんでした。"

            Return (False)

        Catch ex As Exception

            ErrMessage = "B2エディタのパスが取得できませんでした。"
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Returns the executable's folder, with a trailing backslash when EnFlg is True.
    ''' </summary>
    Public Function F_GetMyFolder(ByRef myFolder As String, Optional ByVal EnFlg As Boolean = True) As Boolean
        ' myFolder：自身のフォルダの取得
        'Return：成功したかどうか

        myFolder = ""

        Try
            myFolder = Application.StartupPath
            If EnFlg Then myFolder = myFolder & "\"

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern for the Program Files folder, from Environment.GetFolderPath.
    ''' </summary>
    Public Function F_GetProgramFiles(ByRef ProgramFilesPath As String, Optional ByVal EnFlg As Boolean = True) As Boolean
        ' プログラムファイル（C:\Progra~1）の取得
        'Return：成功したかどうか

        ProgramFilesPath = ""
        Try

            ProgramFilesPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)

            If EnFlg Then ProgramFilesPath = ProgramFilesPath & "\"

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Starts the Internet Explorer automation object only to read its Path property, appends the
    ''' executable name, then quits and releases it. Path is used as a folder ending in a separator.
    ''' True requires the resulting file to exist and be non-empty.
    ''' </summary>
    Public Function F_GetIEPath(ByRef IEPath As String) As Boolean
        'インターネットエクスプローラのパスを取得する

        Dim bRet As Boolean
        Dim objCom As Object
        IEPath = ""
        bRet = True
        Try

            objCom = CreateObject("InternetExplorer.application")
            IEPath = objCom.path & "iexplore.exe" 'EXEまでのパス。IEの場合だけは別扱い
            objCom.Quit()
            F_MRComObject(objCom)
            objCom = Nothing

            If F_ExistFile(IEPath) = False Then
                bRet = False
            End If
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
    'Excel を終了して（失敗しても続ける）、ブックとアプリケーションの COM ｵﾌﾞｼﾞｪｸﾄを開放する
    Public Sub F_QuitExcel(ByVal oExcel As Object, ByVal oBook As Object)
        ' oExcel and oBook are passed ByVal, so F_MRComObject clears only these local copies; the
        ' caller's variables still refer to the released objects. A failing Quit is ignored.
        If oExcel Is Nothing Then Return
        Try
            oExcel.Quit()
        Catch
        End Try
        If oBook IsNot Nothing Then F_MRComObject(oBook)
        F_MRComObject(oExcel)
    End Sub
    ''' <summary>
    ''' ReleaseComObject lowers the runtime wrapper's reference count by one. The Finally sets the
    ''' caller's variable to Nothing through ByRef even if the release threw.
    ''' </summary>
    Public Sub F_MRComObject(ByRef objCom As Object)
        ' COM ｵﾌﾞｼﾞｪｸﾄの開放

        Try

            System.Runtime.InteropServices.Marshal.ReleaseComObject(objCom)
        Catch ex As Exception
        Finally
            objCom = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Runs one conversion step through a generated batch file. RunMode 0, 1 and 2 choose the batch
    ''' name, the expected output file and a display label, and F_MakeB2xmlBatFile writes the
    ''' commands. The project .pm file is generated from its .pmb when missing. Success needs the
    ''' batch to run and no error file left in TempFolder. Any other RunMode leaves BatFileName
    ''' empty and fails at the batch existence check.
    ''' </summary>
    Public Function F_B2xmlExecuteActivePerl(ByVal ActivePerlPath As String, ByVal TempFolder As String, ByVal B2xmlPath As String, ByVal RunMode As Integer, ByVal XMLFileName As String, ByVal ProjectName As String, ByRef OutFileName As String, ByRef ErrMessage As String) As Boolean
        '返し値=エラーにならなければtrue

        ErrMessage = ""
        Dim Mode, BatFileName As String
        Mode = ""
        BatFileName = ""

        Try

            ' The error file is deleted first, so only an error from this run is reported.
            Call F_DeleteFile(TempFolder & "b2xml_err.txt")

            Select Case RunMode
                Case 0
                    BatFileName = TempFolder & "B2xmlb.bat"
                    Call F_DeleteFile(BatFileName)
                    ' OutFileName is set before any step runs, so the caller receives it even when
                    ' the function later fails.
                    OutFileName = TempFolder & "BOOK\BOOK.ot1"
                    Mode = "基本変換"
                    If F_MakeB2xmlBatFile(ActivePerlPath, BatFileName, B2xmlPath, RunMode, XMLFileName, ProjectName, ErrMessage) = False Then Return (False)
                Case 1
                    BatFileName = TempFolder & "B2xmlc.bat"
                    Call F_DeleteFile(BatFileName)
                    OutFileName = TempFolder & "BOOK\BOOK.txt"
                    Mode = "追加変換"
                    If F_MakeB2xmlBatFile(ActivePerlPath, BatFileName, B2xmlPath, RunMode, XMLFileName, ProjectName, ErrMessage) = False Then Return (False)
                Case 2
                    BatFileName = TempFolder & "B2xmlbr.bat"
                    Call F_DeleteFile(BatFileName)
                    OutFileName = TempFolder & "BOOK\BOOK.ot3"
                    Mode = "逆変換"
                    If F_MakeB2xmlBatFile(ActivePerlPath, BatFileName, B2xmlPath, RunMode, XMLFileName, ProjectName, ErrMessage) = False Then Return (False)
            End Select

            ' Both the .pm and the .pmb it is built from live at TempFolder\ProjectName\.
            If F_ExistFile(TempFolder & ProjectName & "\" & ProjectName & ".pm") = False Then
                If F_MakeB2xmlPMFile(B2xmlPath, ProjectName, TempFolder, TempFolder & ProjectName & "\" & ProjectName & ".pmb") = False Then
                    ErrMessage = "実行に必要なPMファイルを作成できませんでした。"
                    Return False
                End If
            End If

            If F_ExistFile(BatFileName) = False Then
                ErrMessage = "実行するバッチファイルが存在しません。"
                Return False
            End If

            ' Shell runs the batch hidden and blocks until it ends. A failure replaces
            ' F_ExecuteBatFile's message with a more general one.
            If F_ExecuteBatFile(BatFileName, ErrMessage) = False Then
                ErrMessage = "バッチファイル実行時にエラーとなりました。"
                Return False
            End If

            ' A leftover error file means the scripts reported a problem even though the batch
            ' itself ran.
            If F_ExistFile(TempFolder & "b2xml_err.txt") Then
                ErrMessage = Mode & "の実行時にエラーがありました。" & vbCrLf & "エラーの詳細は以下のファイルを参照してください。" & vbCrLf & vbCrLf & _
                        TempFolder & "b2xml_err.txt"
                Return False
            End If

            Return (True)

        Catch ex As Exception
            ErrMessage = "B2-xml実行に失敗しました"
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Writes the batch lines in the system default code page. RunMode 0 converts the XML into
    ''' ProjectName\ProjectName.ot1; 1 converts .ot1 into .txt; 2 converts .txt into .ot2 and then
    ''' .ot2 into .ot3. The batch always ends with exit. The project paths are relative, so they
    ''' resolve against the folder the batch runs in.
    ''' </summary>
    Public Function F_MakeB2xmlBatFile(ByVal ActivePerlPath As String, ByVal BatFileName As String, ByVal B2xmlPath As String, ByVal RunMode As Integer, ByVal XMLFileName As String, ByVal ProjectName As String, ByRef ErrMessage As String) As Boolean
        '返し味＝成功したかどうか

        Dim txtBuf, b2xmlCMD As String

        ErrMessage = ""

        Try

            ' The interpreter and the script path are both quoted, and the script name is appended
            ' to B2xmlPath with a backslash.
            b2xmlCMD = """" & ActivePerlPath & """ """ & B2xmlPath & "\MCB2-conv.pl"" "

            txtBuf = ""

            Select Case RunMode
                Case 0  'Perl 4 Idx
                    txtBuf = """" & ProjectName & """ P1I """ & ProjectName & """ """ & XMLFileName & """ """ & ProjectName & "\" & ProjectName & ".ot1"""
                    ' F_WriteFile appends each command with CRLF. The caller deletes the batch
                    ' beforehand, so each run starts from an empty file.
                    Call F_WriteFile(BatFileName, b2xmlCMD & txtBuf, True, False)
                Case 1  'Perl 2 Txt
                    txtBuf = """" & ProjectName & """ P2I """ & ProjectName & """ """ & ProjectName & "\" & ProjectName & ".ot1"" """ & ProjectName & "\" & ProjectName & ".txt"""
                    Call F_WriteFile(BatFileName, b2xmlCMD & txtBuf, True, False)
                Case 2
                    txtBuf = """" & ProjectName & """ P2E """ & ProjectName & """ """ & ProjectName & "\" & ProjectName & ".txt"" """ & ProjectName & "\" & ProjectName & ".ot2"""
                    Call F_WriteFile(BatFileName, b2xmlCMD & txtBuf, True, False)
                    txtBuf = """" & ProjectName & """ P1E """ & ProjectName & """ """ & ProjectName & "\" & ProjectName & ".ot2"" """ & ProjectName & "\" & ProjectName & ".ot3"""
                    Call F_WriteFile(BatFileName, b2xmlCMD & txtBuf, True, False)
            End Select

            Call F_WriteFile(BatFileName, "exit", True, False)

            Return (True)

        Catch ex As Exception

            ErrMessage = "B2-xml実行のバッチファイル作成でエラーになりました"
            Return (False)

        End Try
    End Function
    ''' <summary>
    ''' Runs the batch hidden through Shell and waits for it to end. The file must exist and be
    ''' non-empty.
    ''' </summary>
    Public Function F_ExecuteBatFile(ByVal BatFileName As String, ByRef ErrMessage As String) As Boolean
        'バッチファイルの実行
        '返し味＝エラーがなければすべてtrue

        Try

            ErrMessage = ""

            If F_ExistFile(BatFileName) = False Then
                ErrMessage = "バッチファイルが存在しません。"
                Return (False)
            End If

            If Shell(BatFileName, AppWinStyle.Hide, True) <> 0 Then
                ErrMessage = "バッチファイルの実行に失敗しました。"
                Return (False)
            Else
                Return (True)
            End If

        Catch ex As Exception
            ErrMessage = "バッチファイルの実行に失敗しました。"
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Builds the project .pm from B2xmlPath\BASE\base.pm. Each line is copied with every BASE
    ''' replaced by ProjectName, except one fixed return line, which is replaced by the DTD line
    ''' found in the .pmb. Each base line shaped like "=&gt; { type =&gt; ..., etag =&gt; ...,
    ''' paratype =&gt; ... }," starts a pass over the .pmb that appends one entry per rule.
    ''' F_WriteFile runs with its defaults, so the .pm is UTF-16 with CRLF line ends.
    ''' </summary>
    Public Function F_MakeB2xmlPMFile(ByVal B2xmlPath As String, ByVal ProjectName As String, ByVal TempFolder As String, ByVal PMBFile As String) As Boolean

        Dim BaseFile, PMFile, inBuf, outBuf, StyleBuf As String
        Dim Mids() As String
        Dim StyleReader As System.IO.StreamReader
        Dim AllDTD As String
        Dim i As Integer

        Dim returnFlg As Boolean

        ' B2xmlPath must end with a separator, because BASE\base.pm is appended directly.
        BaseFile = B2xmlPath & "BASE\base.pm"

        PMFile = TempFolder & ProjectName & "\" & ProjectName & ".pm"

        AllDTD = ""
        i = 0
        Call F_DeleteFile(PMFile)

        ' No Try surrounds the readers, so a missing base.pm or .pmb throws to the caller.
        Dim BaseReader As New System.IO.StreamReader(BaseFile, System.Text.Encoding.Default)

        inBuf = BaseReader.ReadLine

        Do While inBuf IsNot Nothing

            If inBuf <> "    return ""BASE PUBLIC \""-//JEPA//DTD BASE 0.9//JA\"" \""BASE09.dtd\"""";" Then
                outBuf = Replace(inBuf, "BASE", ProjectName)
                Call F_WriteFile(PMFile, outBuf)
            End If

            ' The matching base line itself has already been written, with BASE replaced, before
            ' its rule entries are appended.
            If inBuf Like "*=> { type => *, etag => *, paratype => * }," Then


                StyleReader = New System.IO.StreamReader(PMBFile, System.Text.Encoding.Default)
                StyleBuf = StyleReader.ReadLine

                Do While StyleBuf IsNot Nothing
                    If Mid(StyleBuf, 1, 1) <> "#" And StyleBuf <> "" Then
                        ' A rule line is a name, p or c, and y or n, separated by tabs. title, p,
                        ' y becomes a tab, 'title', padding spaces, and => { type => 'para', etag
                        ' => 'yes', paratype => 'CM' },.
                        If StyleBuf Like "*" & vbTab & "[pc]" & vbTab & "[yn]" Then
                            Mids = Split(StyleBuf, vbTab)
                            ' Each Replace works on a single-letter field, and the expanded words
                            ' contain none of the other letters, so the second Replace leaves the
                            ' first one's result alone.
                            Mids(1) = Replace(Mids(1), "p", "para")
                            Mids(1) = Replace(Mids(1), "c", "char")
                            Mids(2) = Replace(Mids(2), "y", "yes")
                            Mids(2) = Replace(Mids(2), "n", "no")

                            outBuf = "" & vbTab & "'" & Mids(0) & "'         => { type => '" & Mids(1) & "', etag => '" & Mids(2) & "', paratype => 'CM' },"
                            Call F_WriteFile(PMFile, outBuf)
                        ElseIf StyleBuf Like "*.dtd*" Then
                            ' The last line containing .dtd wins. It is only captured during a
                            ' rule pass.
                            AllDTD = "    return """ & StyleBuf & """;"
                        End If
                    End If
                    StyleBuf = StyleReader.ReadLine
                Loop
                StyleReader.Close()

            ElseIf inBuf = "    return ""BASE PUBLIC \""-//JEPA//DTD BASE 0.9//JA\"" \""BASE09.dtd\"""";" Then
                ' The captured DTD line is written in place of the fixed BASE return line. If that
                ' line comes before any rule pass in base.pm, AllDTD is still empty and an empty
                ' line is written.
                Call F_WriteFile(PMFile, AllDTD)
            End If

            inBuf = BaseReader.ReadLine
        Loop

        BaseReader.Close()

        returnFlg = True
        Return returnFlg

    End Function
    '１－５．文字列置換XMLファイル内のENCODING文字列を置換する
    Public Function F_B2xmlRepEncoding(ByVal XmlFileName As String, ByVal SetFLG As Short) As Boolean

        ' Rewrites the encoding declaration in an XML file: SetFLG 2 sets Shift_JIS, 3 sets
        ' UTF-16, and any other value keeps the text. Lines are held in an array sized by
        ' F_GetFileLines, then written back in the system default code page with CRLF after the
        ' file is deleted.
        Dim sFind As Object
        Dim FileArray() As String
        Dim inString As String
        Dim i As Long
        Dim FileWriter As System.IO.StreamWriter
        Dim FileReader As System.IO.StreamReader
        Dim EndLine As Long

        Try
            sFind = CreateObject("VBScript.RegExp")

            EndLine = 0

            Call F_GetFileLines(XmlFileName, EndLine)
            ' The array has slots 0 to EndLine and lines go in from index 1, so the count must be
            ' at least the number of lines read. Otherwise the index fails before the file is
            ' deleted, and False is returned with the file untouched.
            ReDim FileArray(CInt(EndLine))
            i = 0
            With sFind
                'パターンにマッチする文字列をすべて置換する
                .Global = True
            End With

            FileReader = New System.IO.StreamReader(XmlFileName, System.Text.Encoding.Default)
            inString = FileReader.ReadLine
            Do While inString IsNot Nothing

                i = i + 1
                FileArray(CInt(i)) = inString

                ' The lowercase test finds the attribute in any casing, but the regex is
                ' case-sensitive by default, so only a lowercase encoding=" is replaced. The lazy
                ' .*? stops at the first closing quote, so encoding="UTF-8" with SetFLG 2 becomes
                ' encoding="Shift_JIS".
                If InStr(LCase(inString), "encoding=""") > 0 Then
                    With sFind
                        'パターンにマッチする文字列をすべて置換する
                        .Pattern = "encoding="".*?"""
                        If SetFLG = 2 Then
                            'Shift_JISに指定
                            inString = .Replace(inString, "encoding=""Shift_JIS""")
                        ElseIf SetFLG = 3 Then
                            'UTF-16に指定
                            inString = .Replace(inString, "encoding=""UTF-16""")
                        End If
                    End With
                    FileArray(CInt(i)) = inString
                End If

                inString = FileReader.ReadLine

            Loop
            FileReader.Close()

            sFind = Nothing

            ' The file is deleted and reopened in append mode, so the new file holds only the
            ' buffered lines.
            Call F_DeleteFile(XmlFileName)

            FileWriter = New System.IO.StreamWriter(XmlFileName, True, System.Text.Encoding.Default)

            ' Slots beyond the last line read are written as empty lines.
            For i = 1 To EndLine
                FileWriter.Write(FileArray(CInt(i)) & vbCrLf)
            Next

            FileWriter.Close()

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Splits a file at the first line containing &lt;para-rule&gt; in any casing. Lines before it
    ''' go to PMBName; that line and everything after go to P2SName. Both outputs are deleted first
    ''' and written in the system default code page with CRLF.
    ''' </summary>
    Public Function F_B2xmlB2Xsplit(ByVal B2XName As String, ByVal PMBName As String, ByVal P2SName As String) As Boolean

        Dim inBuf As String
        Dim i_flg As Short
        Dim LineCnt As Long
        Dim sReader As System.IO.StreamReader
        Dim sFind As Object
        Dim sWriter, sWriter2 As System.IO.StreamWriter

        If F_ExistFile(B2XName) = False Then
            Return (False)
        End If

        Try
            Call F_DeleteFile(PMBName)
            Call F_DeleteFile(P2SName)

            i_flg = 0
            LineCnt = 0

            sFind = CreateObject("VBScript.RegExp")

            sWriter2 = New System.IO.StreamWriter(PMBName, True, System.Text.Encoding.Default)
            sWriter = New System.IO.StreamWriter(P2SName, True, System.Text.Encoding.Default)
            sReader = New System.IO.StreamReader(B2XName, System.Text.Encoding.Default)

            inBuf = sReader.ReadLine

            Do While inBuf IsNot Nothing
                '<PARA-RULE>
                If i_flg = 0 And InStr(LCase(inBuf), LCase("<para-rule>")) > 0 Then

                    i_flg = 1
                End If
                If i_flg = 0 Then
                    sWriter2.Write(inBuf & vbCrLf)
                    LineCnt = LineCnt + 1
                ElseIf i_flg = 1 Then
                    ' When <para-rule> is on the very first line, that line is written to both
                    ' outputs after the literal text \x0D\x0A and any CR or LF character are
                    ' replaced with CRLF.
                    If LineCnt = 0 Then
                        With sFind
                            .Global = True
                            .Pattern = "\\x0D\\x0A|\x0D|\x0A"
                            inBuf = .Replace(inBuf, vbCrLf)
                        End With
                        sWriter.Write(inBuf & vbCrLf)
                        sWriter2.Write(inBuf & vbCrLf)
                    Else
                        sWriter.Write(inBuf & vbCrLf)
                    End If
                End If
                inBuf = sReader.ReadLine
            Loop

            sReader.Close()
            sWriter2.Close()
            sWriter.Close()

            sFind = Nothing

            Return (True)

        Catch ex As Exception
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds a file from all of PMBName followed by all of P2SName, each line ending in CRLF.
    ''' Both inputs must exist and be non-empty, and the target is deleted first. It reverses
    ''' F_B2xmlB2Xsplit when the split line was not the first line.
    ''' </summary>
    Public Function F_B2xmlB2XJoin(ByVal B2XName As String, ByVal PMBName As String, ByVal P2SName As String) As Boolean

        Dim inBuf As String
        Dim PMBReader As System.IO.StreamReader
        Dim sWriter As System.IO.StreamWriter
        Dim sReader As System.IO.StreamReader

        If F_ExistFile(PMBName) = False Or F_ExistFile(P2SName) = False Then
            Return (False)
        End If

        Try
            Call F_DeleteFile(B2XName)

            sWriter = New System.IO.StreamWriter(B2XName, True, System.Text.Encoding.Default)

            PMBReader = New System.IO.StreamReader(PMBName, System.Text.Encoding.Default)

            inBuf = PMBReader.ReadLine

            Do While inBuf IsNot Nothing
                sWriter.Write(inBuf & vbCrLf)
                inBuf = PMBReader.ReadLine
            Loop

            PMBReader.Close()

            '書き込んで
            sReader = New System.IO.StreamReader(P2SName, System.Text.Encoding.Default)

            inBuf = sReader.ReadLine

            Do While inBuf IsNot Nothing
                sWriter.Write(inBuf & vbCrLf)
                inBuf = sReader.ReadLine
            Loop

            sReader.Close()
            sWriter.Close()

            Return (True)

        Catch ex As Exception

            Return (False)

        End Try

    End Function

    ''' <summary>
    ''' Reads a whole file as text. The file is first converted into a temp file, to Unicode when
    ''' FileCode is True (mode 1) or to ANSI otherwise (mode 2), and the temp copy is read with the
    ''' matching encoding. If conversion fails, a plain copy is read instead.
    ''' </summary>
    Public Function F_RaedToEndFile(ByVal filename As String, ByRef ReadString As String, Optional ByVal FileCode As Boolean = False) As Boolean
        'ファイルの中身を入力してその文字列戻す
        Dim inFileName As String
        Dim FileReader As System.IO.StreamReader
        Dim ErrMessage As String

        If filename = "" Then
            Return (False)
        End If

        ' File.Exists lets an empty file through here, but F_CodeConvert and F_CopyFile both
        ' reject it, so the function still returns False.
        If System.IO.File.Exists(filename) = False Then
            Return (False)
        End If

        ErrMessage = ""

        inFileName = ""
        '変換前のテンポラリファイル名取得
        F_GetTempFile(g_DefaultTempPath & "TempFile.txt", inFileName)

        'エンコード変換

        If FileCode Then
            If F_CodeConvert(filename, inFileName, 1, True, ErrMessage) = False Then
                If F_CopyFile(filename, inFileName, True) = False Then Return (False)
            End If
        Else
            If F_CodeConvert(filename, inFileName, 2, True, ErrMessage) = False Then
                If F_CopyFile(filename, inFileName, True) = False Then Return (False)
            End If
        End If

        Try
            If FileCode Then
                FileReader = New System.IO.StreamReader(inFileName, System.Text.Encoding.Unicode)
            Else
                FileReader = New System.IO.StreamReader(inFileName, System.Text.Encoding.Default)
            End If

            ReadString = FileReader.ReadToEnd()
            FileReader.Close()

        Catch ex As Exception
            Return (False)
        End Try

        Return (True)

    End Function
    ''' <summary>
    ''' Appends the full text of BFileName to the end of AFileName in UTF-16, followed by CRLF. A
    ''' missing or empty B returns True with no change, and a missing or empty A is created first.
    ''' </summary>
    Public Function F_FileSynthesis(ByVal AFileName As String, ByVal BFileName As String) As Boolean
        'ファイルBをファイルAの最終行にくっつける
        'AFileName：結合先ファイル
        'BFileName：結合元ファイル
        Dim Codestring As String

        'Bファイルがない場合は、何もしない
        If F_ExistFile(BFileName) = False Then Return True

        ' Aファイルがない場合は、作成する
        If F_ExistFile(AFileName) = False Then

            If F_MakeFile(AFileName) = False Then Return (False)

        End If

        Codestring = ""

        'Bファイルを読みその結果をCodeStringに収める
        If F_RaedToEndFile(BFileName, Codestring, True) = False Then Return (False)

        'Aファイルの最後に書き込む
        If F_WriteFile(AFileName, Codestring, True, True) = False Then Return (False)

        Return (True)
    End Function
    ''' <summary>
    ''' Tests whether FileName can be deleted. A copy is put in the application temp folder under a
    ''' temp name, then FileName is deleted without clearing read-only. On True the file is gone,
    ''' and only the temp copy keeps its content.
    ''' </summary>
    Public Function F_CheckFileSave(ByVal FileName As String) As Boolean
        '一度開いて削除して消せるか試す
        Try
            Dim CheckFName As String
            CheckFName = ""
            Call F_GetTempFile(g_DefaultTempPath & F_GetFileName(FileName), CheckFName)

            Call F_CopyFile(FileName, CheckFName, True)

            If F_DeleteFile(FileName, False) = False Then Return False
            Return True
        Catch ex As Exception
        End Try
        Return False

    End Function
    Public Function F_ConvertUnicodeToANSI(ByVal UniString As String) As String
        Dim rslt As String
        Try
            rslt = ""
            Dim enc1 As System.Text.Encoding = _
                System.Text.Encoding.Unicode 'UnicodeでエンコードしてByte配列にする
            Dim enc2 As System.Text.Encoding = _
                     System.Text.Encoding.GetEncoding("shift_jis") 'Shift JISでエンコードする
            Dim ChageCheck As System.Globalization.TextElementEnumerator

            '文字単位で取得する
            ChageCheck = _
                System.Globalization.StringInfo.GetTextElementEnumerator(UniString)

            Dim SB As New System.Text.StringBuilder

            Dim bs1, bs2 As Byte()

            Dim i As Integer
            Dim flg As Boolean
            Dim uNum, replUnicode As String
            Dim ihex As Integer

            Do While (ChageCheck.MoveNext = True)

                bs1 = enc1.GetBytes(ChageCheck.Current)

                'Unicode 文字をShift JISでエンコードした時に
                'マルチバイト文字が"?"に置きかえられるのは、
                'Shift JISにない文字だから
                'なので、Shift JIS(ANSI)にない文字をユニコード表記に置換する
                'バイナリ中に63(?)が見つかった時は、ユニコード置換する
                'バイナリ中に63がみつからない時は、そのまま

                'UnicodeのByte配列をShift JISのByte配列に変換
                bs2 = System.Text.Encoding.Convert(enc1, enc2, bs1)
                ' Encoding.Convert puts ? in place of characters it cannot map. A ? byte produced
                ' by an element that was not itself ? therefore marks an unmappable element.
                flg = False
                For i = 0 To UBound(bs2)
                    If bs2(i) = Asc("?"c) AndAlso CStr(ChageCheck.Current) <> "?" Then
                        flg = True
                        Exit For
                    End If
                Next

                If flg = False Then
                    rslt = rslt & enc2.GetString(bs2)
                    Continue Do
                End If

                uNum = ""
                replUnicode = ""

                If Char.IsSurrogate(ChageCheck.Current.Chars(0)) Then
                    ihex = Char.ConvertToUtf32(ChageCheck.Current, 0)
                    uNum = "0000" + Hex(ihex)
                    replUnicode = "\u" + LCase(Microsoft.VisualBasic.Right(uNum, 8))
                Else
                    uNum = "0000" + Hex(AscW(Mid(CStr(ChageCheck.Current), 1, 1)))
                    replUnicode = replUnicode & "\u" + LCase(Microsoft.VisualBasic.Right(uNum, 8))
                End If

                rslt = rslt & replUnicode
            Loop

            F_ConvertUnicodeToANSI = rslt

        Catch ex As Exception
            ' Any error returns the input unchanged.
            F_ConvertUnicodeToANSI = UniString
        End Try
    End Function
End Module
