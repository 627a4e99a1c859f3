Namespace My

    ' User settings: SHeightUnit 512 = cm, 1024 = feet + inch; SWeightUnit 2048 = kg, 4096 = pound;
    ' SUserID the current user's ID (empty = the first user); SUserNo the meter's user number
    ' (0 = the meter's current user); SBGUnit 1 = mg/dL, 2 = mmol/L.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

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

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("512")> _
        Public Property SHeightUnit() As Integer
            Get
                Return CType(Me("SHeightUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SHeightUnit") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("2048")> _
        Public Property SWeightUnit() As Integer
            Get
                Return CType(Me("SWeightUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SWeightUnit") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SUserID() As String
            Get
                Return CType(Me("SUserID"), String)
            End Get
            Set(ByVal value As String)
                Me("SUserID") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property SUserNo() As Integer
            Get
                Return CType(Me("SUserNo"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SUserNo") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property SBGUnit() As Integer
            Get
                Return CType(Me("SBGUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SBGUnit") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Teldalor.My.MySettings
            Get
                Return Global.Teldalor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
