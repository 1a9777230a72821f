<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.8.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Friend NotInheritable Class SettingsArkaNetWpf
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As SettingsArkaNetWpf = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New SettingsArkaNetWpf()),SettingsArkaNetWpf)
    
    Public Shared ReadOnly Property [Default]() As SettingsArkaNetWpf
        Get
            Return defaultInstance
        End Get
    End Property
End Class
