Option Strict On
Option Explicit On

Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings 自動保存機能"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MenuUsedFile1() As String
            Get
                Return CType(Me("MenuUsedFile1"),String)
            End Get
            Set(ByVal value As String)
                Me("MenuUsedFile1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MenuUsedFile2() As String
            Get
                Return CType(Me("MenuUsedFile2"),String)
            End Get
            Set(ByVal value As String)
                Me("MenuUsedFile2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MenuUsedFile3() As String
            Get
                Return CType(Me("MenuUsedFile3"),String)
            End Get
            Set(ByVal value As String)
                Me("MenuUsedFile3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MenuUsedFile4() As String
            Get
                Return CType(Me("MenuUsedFile4"),String)
            End Get
            Set(ByVal value As String)
                Me("MenuUsedFile4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MenuUsedFile5() As String
            Get
                Return CType(Me("MenuUsedFile5"),String)
            End Get
            Set(ByVal value As String)
                Me("MenuUsedFile5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property MainLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("MainLocation"),Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("MainLocation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("690")>  _
        Public Property MainX() As Integer
            Get
                Return CType(Me("MainX"),Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MainX") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("694")>  _
        Public Property MainY() As Integer
            Get
                Return CType(Me("MainY"),Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MainY") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property WindowStateValue() As Short
            Get
                Return CType(Me("WindowStateValue"),Short)
            End Get
            Set(ByVal value As Short)
                Me("WindowStateValue") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Kankyo_MCB2Version() As String
            Get
                Return CType(Me("Kankyo_MCB2Version"),String)
            End Get
            Set(ByVal value As String)
                Me("Kankyo_MCB2Version") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property Kankyo_LogFile() As Boolean
            Get
                Return CType(Me("Kankyo_LogFile"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Kankyo_LogFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Kankyo_TableName() As String
            Get
                Return CType(Me("Kankyo_TableName"),String)
            End Get
            Set(ByVal value As String)
                Me("Kankyo_TableName") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Kankyo_LogSuccessDel() As Boolean
            Get
                Return CType(Me("Kankyo_LogSuccessDel"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Kankyo_LogSuccessDel") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_マーカー")>  _
        Public Property OutFile_Marker() As String
            Get
                Return CType(Me("OutFile_Marker"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_Marker") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_ID")>  _
        Public Property OutFile_ID() As String
            Get
                Return CType(Me("OutFile_ID"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_ID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_書戻")>  _
        Public Property OutFile_Back() As String
            Get
                Return CType(Me("OutFile_Back"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_Back") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_索引情報")>  _
        Public Property OutFile_IndexInfo() As String
            Get
                Return CType(Me("OutFile_IndexInfo"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_IndexInfo") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_タブ区切り索引")>  _
        Public Property OutFile_Tab() As String
            Get
                Return CType(Me("OutFile_Tab"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_Tab") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_コマンド付き索引")>  _
        Public Property OutFile_ComFile() As String
            Get
                Return CType(Me("OutFile_ComFile"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_ComFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_変換後")>  _
        Public Property OutFile_TagConv() As String
            Get
                Return CType(Me("OutFile_TagConv"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_TagConv") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("_変換後")>  _
        Public Property OutFile_PreInput() As String
            Get
                Return CType(Me("OutFile_PreInput"),String)
            End Get
            Set(ByVal value As String)
                Me("OutFile_PreInput") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property Kankyo_KakusuTableSave() As Boolean
            Get
                Return CType(Me("Kankyo_KakusuTableSave"),Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Kankyo_KakusuTableSave") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.B2index.My.MySettings
            Get
                Return Global.B2index.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
