Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.1.0.0"),  _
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
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PANMain_DetailsVisible() As Boolean
            Get
                Return CType(Me("PANMain_DetailsVisible"),Boolean)
            End Get
            Set
                Me("PANMain_DetailsVisible") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PANMain_SettingsVisible() As Boolean
            Get
                Return CType(Me("PANMain_SettingsVisible"),Boolean)
            End Get
            Set
                Me("PANMain_SettingsVisible") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("TXT")>  _
        Public Property CfgFileExtensionASCII() As String
            Get
                Return CType(Me("CfgFileExtensionASCII"),String)
            End Get
            Set
                Me("CfgFileExtensionASCII") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TemplateDrawing() As String
            Get
                Return CType(Me("TemplateDrawing"),String)
            End Get
            Set
                Me("TemplateDrawing") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PathsToBlocks() As String
            Get
                Return CType(Me("PathsToBlocks"),String)
            End Get
            Set
                Me("PathsToBlocks") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ConfigFilesHistorical() As String
            Get
                Return CType(Me("ConfigFilesHistorical"),String)
            End Get
            Set
                Me("ConfigFilesHistorical") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("10")>  _
        Public Property ConfigFilesHistoricalMaxCount() As Integer
            Get
                Return CType(Me("ConfigFilesHistoricalMaxCount"),Integer)
            End Get
            Set
                Me("ConfigFilesHistoricalMaxCount") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property TREE_AcScriptModulesLoaded_SortByGroup() As Boolean
            Get
                Return CType(Me("TREE_AcScriptModulesLoaded_SortByGroup"),Boolean)
            End Get
            Set
                Me("TREE_AcScriptModulesLoaded_SortByGroup") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property UCMainDocked() As Integer
            Get
                Return CType(Me("UCMainDocked"),Integer)
            End Get
            Set
                Me("UCMainDocked") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property UCMainPosition() As Global.System.Drawing.Point
            Get
                Return CType(Me("UCMainPosition"),Global.System.Drawing.Point)
            End Get
            Set
                Me("UCMainPosition") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0")>  _
        Public Property UCMainSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("UCMainSize"),Global.System.Drawing.Size)
            End Get
            Set
                Me("UCMainSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UCMainFirstStart() As Boolean
            Get
                Return CType(Me("UCMainFirstStart"),Boolean)
            End Get
            Set
                Me("UCMainFirstStart") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("-1")>  _
        Public Property PANMain_SplitterDistancePercent() As Double
            Get
                Return CType(Me("PANMain_SplitterDistancePercent"),Double)
            End Get
            Set
                Me("PANMain_SplitterDistancePercent") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property DragDropVersion_ACAD() As Integer
            Get
                Return CType(Me("DragDropVersion_ACAD"),Integer)
            End Get
            Set
                Me("DragDropVersion_ACAD") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property TREE_ShowCheckBoxes() As Boolean
            Get
                Return CType(Me("TREE_ShowCheckBoxes"),Boolean)
            End Get
            Set
                Me("TREE_ShowCheckBoxes") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property ConfigSaveRequest() As Integer
            Get
                Return CType(Me("ConfigSaveRequest"),Integer)
            End Get
            Set
                Me("ConfigSaveRequest") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property DragDropVersion_BC() As Integer
            Get
                Return CType(Me("DragDropVersion_BC"),Integer)
            End Get
            Set
                Me("DragDropVersion_BC") = value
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
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
