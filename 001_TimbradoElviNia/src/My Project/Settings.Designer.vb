Option Strict On
Option Explicit On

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
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/dev33/WSForcogsa")>  _
        Public ReadOnly Property TimbradoElviNia_mx_facturacfdi_dev33_WSForcogsaService() As String
            Get
                Return CType(Me("TimbradoElviNia_mx_facturacfdi_dev33_WSForcogsaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/v33/WSForcogsa")>  _
        Public ReadOnly Property TimbradoElviNia_ServiceProduccion_WSForcogsaService() As String
            Get
                Return CType(Me("TimbradoElviNia_ServiceProduccion_WSForcogsaService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/dev33/WSCancelacion")>  _
        Public ReadOnly Property TimbradoElviNia_mx_cancelacfdi_dev33_WSCancelacionService() As String
            Get
                Return CType(Me("TimbradoElviNia_mx_cancelacfdi_dev33_WSCancelacionService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/v33/WSCancelacion")>  _
        Public ReadOnly Property TimbradoElviNia_mx_cancelacfdi_v33_WSCancelacionService() As String
            Get
                Return CType(Me("TimbradoElviNia_mx_cancelacfdi_v33_WSCancelacionService"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/dev40/WSCancelacion40")>  _
        Public ReadOnly Property TimbradoElviNia_mx_cancelacfdi_dev40_WSCancelacion40Service() As String
            Get
                Return CType(Me("TimbradoElviNia_mx_cancelacfdi_dev40_WSCancelacion40Service"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8733/v40/WSCancelacion40")>  _
        Public ReadOnly Property TimbradoElviNia_mx_cancelacfdi_v40_WSCancelacion40Service() As String
            Get
                Return CType(Me("TimbradoElviNia_mx_cancelacfdi_v40_WSCancelacion40Service"),String)
            End Get
        End Property
    End Class
End Namespace
