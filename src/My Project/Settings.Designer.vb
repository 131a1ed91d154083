Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property Alert_TopMost() As Boolean
            Get
                Return CType(Me("Alert_TopMost"), Boolean)
            End Get
            Set
                Me("Alert_TopMost") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property Alert_Sound() As Boolean
            Get
                Return CType(Me("Alert_Sound"), Boolean)
            End Get
            Set
                Me("Alert_Sound") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property Alert_CenterScreen_Dialog() As Boolean
            Get
                Return CType(Me("Alert_CenterScreen_Dialog"), Boolean)
            End Get
            Set
                Me("Alert_CenterScreen_Dialog") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0001-01-01")>
        Public Property LastAutoUpdateDate() As Date
            Get
                Return CType(Me("LastAutoUpdateDate"), Date)
            End Get
            Set
                Me("LastAutoUpdateDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0001-01-01")>
        Public Property NextAutoUpdateDate() As Date
            Get
                Return CType(Me("NextAutoUpdateDate"), Date)
            End Get
            Set
                Me("NextAutoUpdateDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property UpdateHoldTimes() As Integer
            Get
                Return CType(Me("UpdateHoldTimes"), Integer)
            End Get
            Set
                Me("UpdateHoldTimes") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property SetUpdateTime() As Boolean
            Get
                Return CType(Me("SetUpdateTime"), Boolean)
            End Get
            Set
                Me("SetUpdateTime") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property UpdateTime() As String
            Get
                Return CType(Me("UpdateTime"), String)
            End Get
            Set
                Me("UpdateTime") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SuClient_UpLoadYmd() As String
            Get
                Return CType(Me("SuClient_UpLoadYmd"), String)
            End Get
            Set
                Me("SuClient_UpLoadYmd") = value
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
        Friend ReadOnly Property Settings() As Global.galvaVo.My.MySettings
            Get
                Return Global.galvaVo.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
