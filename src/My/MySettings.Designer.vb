Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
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
     Global.System.Configuration.DefaultSettingValueAttribute("https://downloads.example/pg/WelveVanSetup.msi")>  _
    Public ReadOnly Property MsiUrl() As String
        Get
            Return CType(Me("MsiUrl"),String)
        End Get
    End Property
End Class

<Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module MySettingsProperty
    Friend ReadOnly Property Settings() As MySettings
        Get
            Return MySettings.Default
        End Get
    End Property
End Module
End Namespace
