Imports System.Configuration
Namespace My
    ''' <summary>
    ''' The user's saved settings: whether each Quick Access Toolbar button is shown. All four
    ''' start True, as the XAML shows every button.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase
        Private Shared ReadOnly defaultInstance As New MySettings()
        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        <UserScopedSetting(), DefaultSettingValue("True")>
        Public Property AppCmdNewQAT_Visible As Boolean
            Get
                Return CBool(Me("AppCmdNewQAT_Visible"))
            End Get
            Set(value As Boolean)
                Me("AppCmdNewQAT_Visible") = value
            End Set
        End Property
        <UserScopedSetting(), DefaultSettingValue("True")>
        Public Property AppCmdOpenQAT_Visible As Boolean
            Get
                Return CBool(Me("AppCmdOpenQAT_Visible"))
            End Get
            Set(value As Boolean)
                Me("AppCmdOpenQAT_Visible") = value
            End Set
        End Property
        <UserScopedSetting(), DefaultSettingValue("True")>
        Public Property AppCmdSaveAsQAT_Visible As Boolean
            Get
                Return CBool(Me("AppCmdSaveAsQAT_Visible"))
            End Get
            Set(value As Boolean)
                Me("AppCmdSaveAsQAT_Visible") = value
            End Set
        End Property
        <UserScopedSetting(), DefaultSettingValue("True")>
        Public Property AppCmdCloseQAT_Visible As Boolean
            Get
                Return CBool(Me("AppCmdCloseQAT_Visible"))
            End Get
            Set(value As Boolean)
                Me("AppCmdCloseQAT_Visible") = value
            End Set
        End Property
    End Class
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
