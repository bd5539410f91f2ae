Namespace My

    ''' <summary>
    ''' The user's settings: the font of the grids, kept between runs.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property StyleFontType() As String
            Get
                Return CType(Me("StyleFontType"), String)
            End Get
            Set(value As String)
                Me("StyleFontType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("8.25")>
        Public Property StyleFontSize() As Single
            Get
                Return CType(Me("StyleFontSize"), Single)
            End Get
            Set(value As Single)
                Me("StyleFontSize") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Dravotix.ReNCAT.GUI.My.MySettings
            Get
                Return Global.Dravotix.ReNCAT.GUI.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
