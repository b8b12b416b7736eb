Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_ConfigFileName() As String
            Get
                Return CType(Me("HMapVerkDB_ConfigFileName"),String)
            End Get
            Set
                Me("HMapVerkDB_ConfigFileName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_UserSpecVZ() As String
            Get
                Return CType(Me("HMapVerkDB_UserSpecVZ"),String)
            End Get
            Set
                Me("HMapVerkDB_UserSpecVZ") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerk_ScaleBef() As Double
            Get
                Return CType(Me("HMapVerk_ScaleBef"),Double)
            End Get
            Set
                Me("HMapVerk_ScaleBef") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerk_ScaleBetr() As Double
            Get
                Return CType(Me("HMapVerk_ScaleBetr"),Double)
            End Get
            Set
                Me("HMapVerk_ScaleBetr") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerk_ScaleVZ() As Double
            Get
                Return CType(Me("HMapVerk_ScaleVZ"),Double)
            End Get
            Set
                Me("HMapVerk_ScaleVZ") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property HMapVerk_VZDistAddOnBetrY() As Double
            Get
                Return CType(Me("HMapVerk_VZDistAddOnBetrY"),Double)
            End Get
            Set
                Me("HMapVerk_VZDistAddOnBetrY") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerk_VZDistScaleOnBetrX() As Double
            Get
                Return CType(Me("HMapVerk_VZDistScaleOnBetrX"),Double)
            End Get
            Set
                Me("HMapVerk_VZDistScaleOnBetrX") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property HMapVerk_VZDistScaleOnBetrY() As Double
            Get
                Return CType(Me("HMapVerk_VZDistScaleOnBetrY"),Double)
            End Get
            Set
                Me("HMapVerk_VZDistScaleOnBetrY") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property HMapVerkDB_OutputMessages() As Boolean
            Get
                Return CType(Me("HMapVerkDB_OutputMessages"),Boolean)
            End Get
            Set
                Me("HMapVerkDB_OutputMessages") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TORTERIOAcadAppsPath() As String
            Get
                Return CType(Me("TORTERIOAcadAppsPath"),String)
            End Get
            Set
                Me("TORTERIOAcadAppsPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_UserName() As String
            Get
                Return CType(Me("HMapVerkDB_UserName"),String)
            End Get
            Set
                Me("HMapVerkDB_UserName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_UserName2() As String
            Get
                Return CType(Me("HMapVerkDB_UserName2"),String)
            End Get
            Set
                Me("HMapVerkDB_UserName2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_ODBCDbName() As String
            Get
                Return CType(Me("HMapVerkDB_ODBCDbName"),String)
            End Get
            Set
                Me("HMapVerkDB_ODBCDbName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property HMapVerkDB_LogLevelStr() As String
            Get
                Return CType(Me("HMapVerkDB_LogLevelStr"),String)
            End Get
            Set
                Me("HMapVerkDB_LogLevelStr") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.TORTERIO.HMap.HMapVerkDB.My.MySettings
            Get
                Return Global.TORTERIO.HMap.HMapVerkDB.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
