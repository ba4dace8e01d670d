Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ' The licensing service's address; a host's config file may point it elsewhere.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8080/Service.asmx")>
        Public ReadOnly Property SolmeMex_SelleVik_Service_Service() As String
            Get
                Return CType(Me("SolmeMex_SelleVik_Service_Service"), String)
            End Get
        End Property

        ' Where InstallUpdate downloads the installer from; a host's config file may point it elsewhere.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("https://downloads.vendor.example/Downloads/AddIns/Utils/UpgradeInstaller.exe")>
        Public ReadOnly Property UpgradeInstallerUrl() As String
            Get
                Return CType(Me("UpgradeInstallerUrl"), String)
            End Get
        End Property
    End Class
End Namespace
