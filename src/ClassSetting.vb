''' <summary>
''' Holds user settings in one shared instance and writes them to, and reads them from, a binary
''' file in the user's application data folder. Callers change properties on Instance, and
''' SaveToBinaryFile writes that instance with BinaryFormatter. LoadFromBinaryFile reads the file
''' back through SettingBinder and replaces Instance with the result. Both methods get the file
''' location from GetSettingPath, so they always use the same file. BinaryFormatter stores the
''' private fields below, so their names and types make up the file format.
''' </summary>
<Serializable()> _
Public Class ClassSetting

        ''ユーザー設定（アプリケーション設定＞ユーザー設定プロジェクトプロパティ）から多くのシリアライズ可能ではない型への設定を読み込めません。

        'デフォルトのインスタンス
        <NonSerialized()> _
        Private Shared _instance As ClassSetting
        ''' <summary>
        ''' BinaryFormatter stores these fields by name, so renaming, removing or retyping one can
        ''' make LoadFromBinaryFile throw on a file that an earlier build saved.
        ''' </summary>
        Private _UseFile1 As String
        Private _UseFile2 As String
        Private _UseFile3 As String
        Private _UseFile4 As String
        Private _UseFile5 As String
        ''' <summary>
        ''' This is a Point field, which is why SettingBinder has to accept the Point type as well
        ''' as ClassSetting.
        ''' </summary>
        Private _MainLocation As Point
        Private _MainX As Integer
        Private _MainY As Integer
        Private _WindowsStateValue As Short
        Private _Kankyo_MCB2Version As String
        Private _Kankyo_LogFile As Boolean
        Private _Kankyo_TableName As String
        Private _Kankyo_LogSuccessDel As Boolean
        Private _OutFile_Marker As String
        Private _OutFile_ID As String
        Private _OutFile_Back As String
        Private _OutFile_IndexInfo As String
        Private _OutFile_Tab As String
        Private _OutFile_ComFile As String
        Private _OutFile_TagConv As String
        Private _OutFile_PreInput As String
        Private _Kankyo_KakusuTableSave As Boolean
        Private _Kankyo_OpenFileVerCheckView As Boolean
        Private _Kankyo_SaveFileVerCheckView As Boolean

        ''' <summary>
        ''' Each property only passes its value to or from its backing field, with no checks. A
        ''' string that was never set stays Nothing until it is assigned.
        ''' </summary>
        Public Property Usefile1() As String
            Get
                Return _UseFile1
            End Get
            Set(ByVal value As String)
                _UseFile1 = value
            End Set
        End Property
        Public Property UseFile2() As String
            Get
                Return _UseFile2
            End Get
            Set(ByVal value As String)
                _UseFile2 = value
            End Set
        End Property
        Public Property UseFile3() As String
            Get
                Return _UseFile3
            End Get
            Set(ByVal value As String)
                _UseFile3 = value
            End Set
        End Property
        Public Property UseFile4() As String
            Get
                Return _UseFile4
            End Get
            Set(ByVal value As String)
                _UseFile4 = value
            End Set
        End Property
        Public Property UseFile5() As String
            Get
                Return _UseFile5
            End Get
            Set(ByVal value As String)
                _UseFile5 = value
            End Set
        End Property
        ''' <summary>
        ''' MainLocation, MainX and MainY are stored separately. Nothing here keeps them in step, so
        ''' a caller must update whichever of them it reads.
        ''' </summary>
        Public Property MainLocation() As Point
            Get
                Return _MainLocation
            End Get
            Set(ByVal value As Point)
                _MainLocation = value
            End Set
        End Property
        Public Property MainX() As Integer
            Get
                Return _MainX
            End Get
            Set(ByVal value As Integer)
                _MainX = value
            End Set
        End Property
        Public Property MainY() As Integer
            Get
                Return _MainY
            End Get
            Set(ByVal value As Integer)
                _MainY = value
            End Set
        End Property
        Public Property WindowsStateValue() As Short
            Get
                Return _WindowsStateValue
            End Get
            Set(ByVal value As Short)
                _WindowsStateValue = value
            End Set
        End Property
        Public Property Kankyo_MCB2Version() As String
            Get
                Return _Kankyo_MCB2Version
            End Get
            Set(ByVal value As String)
                _Kankyo_MCB2Version = value
            End Set
        End Property
        Public Property Kankyo_LogFile() As Boolean
            Get
                Return _Kankyo_LogFile
            End Get
            Set(ByVal value As Boolean)
                _Kankyo_LogFile = value
            End Set
        End Property
        Public Property Kankyo_TableName() As String
            Get
                Return _Kankyo_TableName
            End Get
            Set(ByVal value As String)
                _Kankyo_TableName = value
            End Set
        End Property
        Public Property Kankyo_LogSuccessDel() As Boolean
            Get
                Return _Kankyo_LogSuccessDel
            End Get
            Set(ByVal value As Boolean)
                _Kankyo_LogSuccessDel = value
            End Set
        End Property
        ''' <summary>
        ''' These properties are declared in a different order from their fields. That order has no
        ''' effect, because the serialized form depends only on the fields.
        ''' </summary>
        Public Property Kankyo_OpenFileVerCheckView() As Boolean
            Get
                Return _Kankyo_OpenFileVerCheckView
            End Get
            Set(ByVal value As Boolean)
                _Kankyo_OpenFileVerCheckView = value
            End Set
        End Property
        Public Property Kankyo_SaveFileVerCheckView() As Boolean
            Get
                Return _Kankyo_SaveFileVerCheckView
            End Get
            Set(ByVal value As Boolean)
                _Kankyo_SaveFileVerCheckView = value
            End Set
        End Property
        Public Property OutFile_Marker() As String
            Get
                Return _OutFile_Marker
            End Get
            Set(ByVal value As String)
                _OutFile_Marker = value
            End Set
        End Property
        Public Property OutFile_ID() As String
            Get
                Return _OutFile_ID
            End Get
            Set(ByVal value As String)
                _OutFile_ID = value
            End Set
        End Property
        Public Property OutFile_Back() As String
            Get
                Return _OutFile_Back
            End Get
            Set(ByVal value As String)
                _OutFile_Back = value
            End Set
        End Property
        Public Property OutFile_IndexInfo() As String
            Get
                Return _OutFile_IndexInfo
            End Get
            Set(ByVal value As String)
                _OutFile_IndexInfo = value
            End Set
        End Property
        Public Property OutFile_Tab() As String
            Get
                Return _OutFile_Tab
            End Get
            Set(ByVal value As String)
                _OutFile_Tab = value
            End Set
        End Property
        Public Property OutFile_ComFile() As String
            Get
                Return _OutFile_ComFile
            End Get
            Set(ByVal value As String)
                _OutFile_ComFile = value
            End Set
        End Property
        Public Property OutFile_TagConv() As String
            Get
                Return _OutFile_TagConv
            End Get
            Set(ByVal value As String)
                _OutFile_TagConv = value
            End Set
        End Property
        Public Property OutFile_PreInput() As String
            Get
                Return _OutFile_PreInput
            End Get
            Set(ByVal value As String)
                _OutFile_PreInput = value
            End Set
        End Property
        ''' <summary>
        ''' This property is declared last, but it is saved and loaded like every other field.
        ''' </summary>
        Public Property Kankyo_KakusuTableSave() As Boolean
            Get
                Return _Kankyo_KakusuTableSave
            End Get
            Set(ByVal value As Boolean)
                _Kankyo_KakusuTableSave = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps XML serialization from writing the shared instance as part of a settings
        ''' object.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> _
        Public Shared Property Instance() As ClassSetting
            Get
                ' The instance is created lazily. The first read before any load returns a new
                ' object whose strings are Nothing and whose numbers and flags are zero or False.
                If _instance Is Nothing Then
                    _instance = New ClassSetting()
                End If
                Return _instance
            End Get
            Set(ByVal value As ClassSetting)
                ' LoadFromBinaryFile uses this setter, so references to the earlier Instance held
                ' elsewhere go on pointing at the old object.
                _instance = value
            End Set
        End Property

    Public Shared Function GetSettingPath() As String
        'ユーザーの設定ファイルのパスを返す
        '%AppData% = C:\Documents and Settings\username\Application Data
        Dim Path As String
        ' Builds a path of the form AppData\C\P\P.config, where C is the company name and P is the
        ' product name. For example, with C = "Co" and P = "App", the result ends in
        ' Co\App\App.config.
        Path = System.IO.Path.Combine( _
                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), _
                    System.Windows.Forms.Application.CompanyName & "\" & _
                    System.Windows.Forms.Application.ProductName & "\" & _
                    System.Windows.Forms.Application.ProductName & ".config")
        Return Path
    End Function
    Public Shared Sub LoadFromBinaryFile()
        'バイナリファイルからデシリアライズする

        '読み込むファイル名
        Dim Path As String
        ' LoadFromBinaryFile uses the same path as SaveToBinaryFile, so it reads back what the
        ' last save wrote.
        Path = GetSettingPath()
        '現在の設定をデシリアライズする
        'ファイルを開く
        Dim obj As Object
        ' FileMode.Open throws if no file exists yet, for example before the first save. The
        ' exception reaches the caller, and Instance stays unchanged.
        Using stream As New System.IO.FileStream(Path, System.IO.FileMode.Open, IO.FileAccess.Read)
        'BinaryFormatterを作成
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        '設定の型だけを読み込めるようにする
        bf.Binder = New SettingBinder()
        'デシリアライズして読み込む
        obj = bf.Deserialize(stream)
        '閉じる
        stream.Close()
        End Using

        'Settingのインスタンスに読み込んだ設定をコピーする
        Instance = CType(obj, ClassSetting)
    End Sub
    Public Shared Sub SaveToBinaryFile()
        'バイナリファイルにシリアライズする

        '保存するファイル名
        Dim Path As String
        Path = GetSettingPath()
        ' FileMode.Create fails if the folder does not exist, so this call runs before the file is
        ' opened.
        Call F_MakeFolder(F_GetFolderPath(Path))
        '保存先のファイルを開く
        Dim stream As New System.IO.FileStream(Path, System.IO.FileMode.Create, IO.FileAccess.Write)
        'BinaryFormatterを作成
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        'シリアライズ
        bf.Serialize(stream, Instance)
        '閉じる
        stream.Close()
    End Sub

    ''' <summary>
    ''' During deserialization, each type named in the stream is resolved through this binder.
    ''' </summary>
    Private NotInheritable Class SettingBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Only typeName is compared and assemblyName is ignored. A ClassSetting written by another
        ''' build of this assembly therefore still resolves to the current type.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' The root object is recorded under ClassSetting's full name, so the match here uses
            ' FullName rather than the short name.
            If typeName = GetType(ClassSetting).FullName Then
                Return GetType(ClassSetting)
            End If
            If typeName = GetType(Point).FullName Then
                Return GetType(Point)
            End If
            ' Any other type name stops deserialization with a SerializationException that carries
            ' that name. LoadFromBinaryFile then throws before Instance is replaced.
            Throw New System.Runtime.Serialization.SerializationException(typeName)
        End Function
    End Class

End Class
