Option Strict On
Option Explicit On


'''<summary>
'''  The program's user settings; SurveillanceConfig reads and writes them.
'''</summary>
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings()), Settings)

    Public Shared ReadOnly Property [Default]() As Settings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1000")> _
    Public Property MiscDisplayTime() As Integer
        Get
            Return CType(Me("MiscDisplayTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MiscDisplayTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property MiscDisplaySubjectTrackLine() As Boolean
        Get
            Return CType(Me("MiscDisplaySubjectTrackLine"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("MiscDisplaySubjectTrackLine") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("5000")> _
    Public Property MiscDisplaySubjectTrackLineTime() As Integer
        Get
            Return CType(Me("MiscDisplaySubjectTrackLineTime"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MiscDisplaySubjectTrackLineTime") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property MiscMaxTreeNodeCount() As Integer
        Get
            Return CType(Me("MiscMaxTreeNodeCount"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("MiscMaxTreeNodeCount") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property SurveillanceProperties() As String
        Get
            Return CType(Me("SurveillanceProperties"), String)
        End Get
        Set(ByVal value As String)
            Me("SurveillanceProperties") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1002")> _
    Public Property ListenPort() As Integer
        Get
            Return CType(Me("ListenPort"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ListenPort") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property Synchronize() As Boolean
        Get
            Return CType(Me("Synchronize"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("Synchronize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property Instances() As String
        Get
            Return CType(Me("Instances"), String)
        End Get
        Set(ByVal value As String)
            Me("Instances") = value
        End Set
    End Property

End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Neurotec.Samples.Settings
            Get
                Return Global.Neurotec.Samples.Settings.Default
            End Get
        End Property
    End Module
End Namespace
