Option Strict On
Option Explicit On


Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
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

        ' The file each drive letter opens; {0} is the letter. Windows opens the volume device.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("\\.\{0}:")> _
        Public ReadOnly Property VolumePathFormat() As String
            Get
                Return CType(Me("VolumePathFormat"), String)
            End Get
        End Property

        ' The Features On Demand server, the product and its feature set. Features keeps the set and
        ' this installation's instance in the user-scoped values, so they survive a restart.
        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://evlarel.example")> _
        Public ReadOnly Property FeaturesBaseURL() As String
            Get
                Return CType(Me("FeaturesBaseURL"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1691614a-14a3-468d-be26-d014af13d3e1")> _
        Public ReadOnly Property FeaturesProductGUID() As String
            Get
                Return CType(Me("FeaturesProductGUID"), String)
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property FeaturesInstanceGUID() As String
            Get
                Return CType(Me("FeaturesInstanceGUID"), String)
            End Get
            Set(ByVal value As String)
                Me("FeaturesInstanceGUID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property FeaturesInstanceRevoked() As Boolean
            Get
                Return CType(Me("FeaturesInstanceRevoked"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("FeaturesInstanceRevoked") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("e9c80037-9c31-47fb-bc11-0cca24a3ab50|63ca4540-681b-45b0-a7a1-e020c566259a|b4646d30-3bd6-423d-b899-78de01ea0016|Recover deleted files|Not Activated||||0|" & Global.Microsoft.VisualBasic.vbCrLf & _
            "42edd398-5275-46d3-8519-8180065b3bc5|c42c9cf0-c42f-471b-9ac2-fda382bbdae1||Wipe portions of a NTFS volume|Not Activated||||0|")> _
        Public Property FeaturesCollection() As String
            Get
                Return CType(Me("FeaturesCollection"), String)
            End Get
            Set(ByVal value As String)
                Me("FeaturesCollection") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
