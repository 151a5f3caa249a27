Option Strict On
Option Explicit On


<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=|DataDirectory|\vellabex-data.mdb")>  _
    Public ReadOnly Property vellabex_dataConnectionString() As String
        Get
            Return CType(Me("vellabex_dataConnectionString"),String)
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("2012-05-01")>  _
    Public Property lastCheck() As Date
        Get
            Return CType(Me("lastCheck"),Date)
        End Get
        Set
            Me("lastCheck") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
    Public Property UILanguage() As Single
        Get
            Return CType(Me("UILanguage"),Single)
        End Get
        Set
            Me("UILanguage") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("unknown")>  _
    Public Property stateCheck() As String
        Get
            Return CType(Me("stateCheck"),String)
        End Get
        Set
            Me("stateCheck") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1.0.0")>  _
    Public Property usedVersion() As String
        Get
            Return CType(Me("usedVersion"),String)
        End Get
        Set
            Me("usedVersion") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property availableVersion() As String
        Get
            Return CType(Me("availableVersion"),String)
        End Get
        Set
            Me("availableVersion") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property NewVersionHint() As Boolean
        Get
            Return CType(Me("NewVersionHint"),Boolean)
        End Get
        Set
            Me("NewVersionHint") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property showNote() As Boolean
        Get
            Return CType(Me("showNote"),Boolean)
        End Get
        Set
            Me("showNote") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PrivaLor.MySettings
            Get
                Return Global.PrivaLor.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
