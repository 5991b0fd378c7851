<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class SettingsCASCADeLM
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As SettingsCASCADeLM = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New SettingsCASCADeLM()),SettingsCASCADeLM)
    
    Public Shared ReadOnly Property [Default]() As SettingsCASCADeLM
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property TcpAddress() As String
        Get
            Return CType(Me("TcpAddress"),String)
        End Get
        Set
            Me("TcpAddress") = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("")>  _
    Public Property PortAddress() As String
        Get
            Return CType(Me("PortAddress"),String)
        End Get
        Set
            Me("PortAddress") = value
        End Set
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("CASCADeLM.lic")>  _
    Public ReadOnly Property licf() As String
        Get
            Return CType(Me("licf"),String)
        End Get
    End Property
End Class
