Option Strict On
Option Explicit On


Namespace My

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://schemas.example/app/DMSInformationExchange/OBTAFENSchemaService.asmx")> _
    Public Property BelviRex_OBTAFENSchemaService_OBTAFENSchemaService() As String
        Get
            Return CType(Me("BelviRex_OBTAFENSchemaService_OBTAFENSchemaService"), String)
        End Get
        Set(ByVal value As String)
            Me("BelviRex_OBTAFENSchemaService_OBTAFENSchemaService") = value
        End Set
    End Property
End Class

End Namespace
