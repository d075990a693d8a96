Imports TORTERIO.CBox

''' <summary>A module that is an IF: it answers False, so the nodes below it are skipped.</summary>
Public Class TestModuleIf
    Inherits CBoxBase
    ''' <summary>
    ''' The internal name is "TestIf"; "Test IF" is what the module list and run messages show.
    ''' </summary>
    Public Overrides ReadOnly Property AcScriptItemName As String = "TestIf"
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Test IF"
    Public Overrides ReadOnly Property AcScriptItemGroupName As String = "Tests"
    Public Overrides ReadOnly Property AcScriptItemDescription As String = "IF that is False"
    Public Overrides ReadOnly Property AcScriptItemDescriptionsLong As String = "IF that is False"
    Public Overrides ReadOnly Property DateFunctionIntroduction As String = ""
    Public Overrides ReadOnly Property DateFunctionLastUpdate As String = ""
    ''' <summary>
    ''' Marked as an IF so that a False result from executeFunction makes the run skip the nodes
    ''' below.
    ''' </summary>
    Public Overrides ReadOnly Property isDevFunction_IF As Boolean = True
    ''' <summary>
    ''' The document is not used; the result is always False.
    ''' </summary>
    Public Overrides Function executeFunction(Doc As Bricscad.ApplicationServices.Document) As Boolean
        Return False
    End Function
End Class

''' <summary>A module whose base software is missing.</summary>
Public Class TestModuleNeedsBase
    Inherits TestModuleIf
    ''' <summary>
    ''' Everything else, the display name Test IF included, comes from TestModuleIf, and that name
    ''' appears in the missing-base message.
    ''' </summary>
    Public Overrides ReadOnly Property isMissingBaseSoftware As Boolean = True
    Public Overrides ReadOnly Property missingBaseSoftwareName As String = "GIS-Base"
End Class

''' <summary>Modules for the module list's rules: limited to customers, outdated, disabled.</summary>
Public Class TestModuleLimited
    Inherits TestModuleIf
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Limited"
    ''' <summary>
    ''' The module list leaves this one out, since only "Tests\Open" and two "Tests\Test IF" remain
    ''' from this assembly.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleLimitedToCompanies As String = "ACME;B*"
End Class

Public Class TestModuleOpenToAll
    Inherits TestModuleIf
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Open"
    ''' <summary>
    ''' The "*" entry keeps this one in the list as "Tests\Open".
    ''' </summary>
    Public Overrides ReadOnly Property ModuleLimitedToCompanies As String = "ACME;*"
End Class

Public Class TestModuleOutdated
    Inherits TestModuleIf
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Outdated"
    ''' <summary>
    ''' Outdated modules are left out of the module list.
    ''' </summary>
    Public Overrides ReadOnly Property isOutdated As Boolean = True
End Class

Public Class TestModuleDisabled
    Inherits TestModuleIf
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Disabled"
    ''' <summary>
    ''' A module whose AcScriptItemEnabled is False is left out of the list as well.
    ''' </summary>
    Public Overrides ReadOnly Property AcScriptItemEnabled As Boolean = False
End Class
