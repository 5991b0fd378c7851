Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up the licence status texts.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module LicenseResources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CASCADeLmAdministrator.LicenseResources", GetType(LicenseResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to License installed.
        '''</summary>
        Friend ReadOnly Property LicenseInstalledTxt() As String
            Get
                Return ResourceManager.GetString("LicenseInstalledTxt")
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No license installed.
        '''</summary>
        Friend ReadOnly Property NoLicenseInstalledTxt() As String
            Get
                Return ResourceManager.GetString("NoLicenseInstalledTxt")
            End Get
        End Property
    End Module
End Namespace
