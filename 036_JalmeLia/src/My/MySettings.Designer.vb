Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.8.0.0"),  _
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
         Global.System.Configuration.DefaultSettingValueAttribute("13")>  _
        Public Property Parameter1() As Integer
            Get
                Return CType(Me("Parameter1"),Integer)
            End Get
            Set
                Me("Parameter1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("8")>  _
        Public Property Parameter2() As Integer
            Get
                Return CType(Me("Parameter2"),Integer)
            End Get
            Set
                Me("Parameter2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("15")>  _
        Public Property Parameter3() As Integer
            Get
                Return CType(Me("Parameter3"),Integer)
            End Get
            Set
                Me("Parameter3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property SelectedSearchOptions() As Integer
            Get
                Return CType(Me("SelectedSearchOptions"),Integer)
            End Get
            Set
                Me("SelectedSearchOptions") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property StackParameter1() As Integer
            Get
                Return CType(Me("StackParameter1"),Integer)
            End Get
            Set
                Me("StackParameter1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property StackParameter2() As Integer
            Get
                Return CType(Me("StackParameter2"),Integer)
            End Get
            Set
                Me("StackParameter2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property StackParameter3() As Integer
            Get
                Return CType(Me("StackParameter3"),Integer)
            End Get
            Set
                Me("StackParameter3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ConfigPortvisible() As Boolean
            Get
                Return CType(Me("ConfigPortvisible"),Boolean)
            End Get
            Set
                Me("ConfigPortvisible") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property IsSerchUsingLocalDatabase() As Boolean
            Get
                Return CType(Me("IsSerchUsingLocalDatabase"),Boolean)
            End Get
            Set
                Me("IsSerchUsingLocalDatabase") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property PalleteDock() As Integer
            Get
                Return CType(Me("PalleteDock"),Integer)
            End Get
            Set
                Me("PalleteDock") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("550, 340")>  _
        Public Property PalleteSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("PalleteSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("PalleteSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property rBtnPartNumberChecked() As String
            Get
                Return CType(Me("rBtnPartNumberChecked"),String)
            End Get
            Set
                Me("rBtnPartNumberChecked") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PalleteAutoHide() As Boolean
            Get
                Return CType(Me("PalleteAutoHide"),Boolean)
            End Get
            Set
                Me("PalleteAutoHide") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2, 30")>  _
        Public Property PalleteLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("PalleteLocation"),Global.System.Drawing.Point)
            End Get
            Set
                Me("PalleteLocation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Parameter4() As Integer
            Get
                Return CType(Me("Parameter4"),Integer)
            End Get
            Set
                Me("Parameter4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Parameter5() As Integer
            Get
                Return CType(Me("Parameter5"),Integer)
            End Get
            Set
                Me("Parameter5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property StackParameter4() As Integer
            Get
                Return CType(Me("StackParameter4"),Integer)
            End Get
            Set
                Me("StackParameter4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property StackParameter5() As Integer
            Get
                Return CType(Me("StackParameter5"),Integer)
            End Get
            Set
                Me("StackParameter5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property IsExplodeSubSys() As Boolean
            Get
                Return CType(Me("IsExplodeSubSys"),Boolean)
            End Get
            Set
                Me("IsExplodeSubSys") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SelectAllSubsystem() As Boolean
            Get
                Return CType(Me("SelectAllSubsystem"),Boolean)
            End Get
            Set
                Me("SelectAllSubsystem") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ConvertToSubsystem() As Boolean
            Get
                Return CType(Me("ConvertToSubsystem"),Boolean)
            End Get
            Set
                Me("ConvertToSubsystem") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property InsertionPointSubsystem() As Boolean
            Get
                Return CType(Me("InsertionPointSubsystem"),Boolean)
            End Get
            Set
                Me("InsertionPointSubsystem") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SelectAllSymbol() As Boolean
            Get
                Return CType(Me("SelectAllSymbol"),Boolean)
            End Get
            Set
                Me("SelectAllSymbol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ConvertToSymbol() As Boolean
            Get
                Return CType(Me("ConvertToSymbol"),Boolean)
            End Get
            Set
                Me("ConvertToSymbol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property InsertionPointSymbol() As Boolean
            Get
                Return CType(Me("InsertionPointSymbol"),Boolean)
            End Get
            Set
                Me("InsertionPointSymbol") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ComponentType() As String
            Get
                Return CType(Me("ComponentType"),String)
            End Get
            Set
                Me("ComponentType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SubsystemType() As String
            Get
                Return CType(Me("SubsystemType"),String)
            End Get
            Set
                Me("SubsystemType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MCSelected() As Boolean
            Get
                Return CType(Me("MCSelected"),Boolean)
            End Get
            Set
                Me("MCSelected") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Local")>  _
        Public Property IsSearchUsing() As String
            Get
                Return CType(Me("IsSearchUsing"),String)
            End Get
            Set
                Me("IsSearchUsing") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastSelectedManufacturer() As String
            Get
                Return CType(Me("LastSelectedManufacturer"),String)
            End Get
            Set
                Me("LastSelectedManufacturer") = value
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
        Friend ReadOnly Property Settings() As Global.JalmeLia.My.MySettings
            Get
                Return Global.JalmeLia.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
