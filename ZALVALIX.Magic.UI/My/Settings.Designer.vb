Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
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
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\Converted Common")>  _
        Public Property ConvertCommonFolder() As String
            Get
                Return CType(Me("ConvertCommonFolder"),String)
            End Get
            Set
                Me("ConvertCommonFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\Converted SWIFT")>  _
        Public Property ConvertSWIFTFolder() As String
            Get
                Return CType(Me("ConvertSWIFTFolder"),String)
            End Get
            Set
                Me("ConvertSWIFTFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property EnableExceptionLog() As Boolean
            Get
                Return CType(Me("EnableExceptionLog"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property GCMSHashing() As String
            Get
                Return CType(Me("GCMSHashing"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\Sample source")>  _
        Public ReadOnly Property SampleSourceFolder() As String
            Get
                Return CType(Me("SampleSourceFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\SWIFT")>  _
        Public ReadOnly Property SwiftFolder() As String
            Get
                Return CType(Me("SwiftFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\SWIFT\Draft")>  _
        Public ReadOnly Property SwiftDraftFolder() As String
            Get
                Return CType(Me("SwiftDraftFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\common excel")>  _
        Public ReadOnly Property CommonTemplateExcelFolder() As String
            Get
                Return CType(Me("CommonTemplateExcelFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\common excel\draft")>  _
        Public ReadOnly Property CommonTemplateExcelDraftFolder() As String
            Get
                Return CType(Me("CommonTemplateExcelDraftFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\master")>  _
        Public ReadOnly Property MasterTemplateViewFolder() As String
            Get
                Return CType(Me("MasterTemplateViewFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\master\draft")>  _
        Public ReadOnly Property MasterTemplateViewDraftFolder() As String
            Get
                Return CType(Me("MasterTemplateViewDraftFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\common")>  _
        Public ReadOnly Property CommonTemplateTextFolder() As String
            Get
                Return CType(Me("CommonTemplateTextFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\common\draft")>  _
        Public ReadOnly Property CommonTemplateTextDraftFolder() As String
            Get
                Return CType(Me("CommonTemplateTextDraftFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\Definition")>  _
        Public ReadOnly Property DefinitionFileFolder() As String
            Get
                Return CType(Me("DefinitionFileFolder"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\Intermediary\MDTOutput.txt")>  _
        Public ReadOnly Property IntermediateFile() As String
            Get
                Return CType(Me("IntermediateFile"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\MagicDB")>  _
        Public ReadOnly Property MagicDB() As String
            Get
                Return CType(Me("MagicDB"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GnuPGHome")>  _
        Public ReadOnly Property GnuPGHome() As String
            Get
                Return CType(Me("GnuPGHome"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GnuPG147\gpg.exe")>  _
        Public ReadOnly Property Gnu147() As String
            Get
                Return CType(Me("Gnu147"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GnuPG147\OmakaseIndia_pub.asc")>  _
        Public ReadOnly Property Gnu147PubKey() As String
            Get
                Return CType(Me("Gnu147PubKey"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GIROENGnu147\gpg.exe")>  _
        Public ReadOnly Property GIROENGnu147() As String
            Get
                Return CType(Me("GIROENGnu147"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GIROENGnu147\mygironorm-pubkey.asc")>  _
        Public ReadOnly Property GIRONormPubKey() As String
            Get
                Return CType(Me("GIRONormPubKey"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("C:\ZALVALIX\ZALVALIX-MAGIC\GIROENGnu147\mygiroconf-pubkey.asc")>  _
        Public ReadOnly Property GIROConfPubKey() As String
            Get
                Return CType(Me("GIROConfPubKey"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.ZALVALIX.Magic.UI.My.MySettings
            Get
                Return Global.ZALVALIX.Magic.UI.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
