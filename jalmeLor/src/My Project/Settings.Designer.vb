Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The user settings the main program reads: licence and trial state, the chosen configs and
    ''' the window positions.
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
        Public Property UserLicenseCode() As String
            Get
                Return CType(Me("UserLicenseCode"), String)
            End Get
            Set
                Me("UserLicenseCode") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("01/01/0001 00:00:00")>
        Public Property TrialStartDate() As Date
            Get
                Return CType(Me("TrialStartDate"), Date)
            End Get
            Set
                Me("TrialStartDate") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property FirstRun() As Boolean
            Get
                Return CType(Me("FirstRun"), Boolean)
            End Get
            Set
                Me("FirstRun") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property HasRegistered() As Boolean
            Get
                Return CType(Me("HasRegistered"), Boolean)
            End Get
            Set
                Me("HasRegistered") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DMXConfig() As String
            Get
                Return CType(Me("DMXConfig"), String)
            End Get
            Set
                Me("DMXConfig") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ShowConfig() As String
            Get
                Return CType(Me("ShowConfig"), String)
            End Get
            Set
                Me("ShowConfig") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property FormPoint() As Global.System.Drawing.Point
            Get
                Return CType(Me("FormPoint"), Global.System.Drawing.Point)
            End Get
            Set
                Me("FormPoint") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>
        Public Property SupportPoint() As Global.System.Drawing.Point
            Get
                Return CType(Me("SupportPoint"), Global.System.Drawing.Point)
            End Get
            Set
                Me("SupportPoint") = Value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.jalmeLor.My.MySettings
            Get
                Return Global.jalmeLor.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
