' Declares the designer-generated part of a Windows Forms user control: the child controls it
' hosts, plus a few constants and state fields. The controls include a combo box, tree view,
' filter text box, buttons, check boxes, panels, a split container and two context menus. Because
' the controls are declared WithEvents, Handles clauses in the other part of this partial class
' can attach event handlers to them.
Namespace TORTERIO.CBox
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents COMB_ConfigCurrentAndHistory As ComboBox
    Friend WithEvents CMD_BlockFolder_Select As Button
    Friend WithEvents CMD_DrawFunc_SaveTreeNewName As Button
    Friend WithEvents CMD_Import_SelectObjectsFromEditor As Button
    Friend WithEvents CMD_Import_Structured_SelectObjectsFromDwgFiles As Button
    Friend WithEvents CMD_Import_Structured_SelectObjectsFromEditor As Button
    Friend WithEvents CMD_Import_Structured_SelectObjectsFromXTPFiles As Button
    Friend WithEvents TXT_AcScriptModulesLoaded_HelpText As TextBox
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents L_CBoxRevision As Label
    Friend WithEvents PAN_About As Panel
    Friend WithEvents CMD_AboutRemoteControl As Button
    Friend WithEvents CMD_AboutSupport As Button
    Friend WithEvents CMD_AboutActivate As Button
    Friend WithEvents CMD_SelectEntTypeName As Button
    Friend WithEvents CHK_DebugOut As CheckBox
    Friend WithEvents TXT_FunctionFilter As TextBox
    Friend WithEvents TREE_AcScriptModulesLoaded_ORIG As TreeView
    Friend WithEvents Panel6 As Panel
    Friend WithEvents PAN_AboutActivate As Panel
    Friend WithEvents CMD_AboutActivateAdvanced As Button
    Friend WithEvents CHK_AutoStart As CheckBox
    Friend WithEvents PAN_AboutAutostart As Panel
    ''' <summary>
    ''' The first context menu's items are declared directly below it.
    ''' </summary>
    Friend WithEvents MenPop1_DrawFuncTree As ContextMenuStrip
    Friend WithEvents MenPop1_ItemExecute As ToolStripMenuItem
    Friend WithEvents MenPop1_ItemEnableDisable As ToolStripMenuItem
    Friend WithEvents MenPop1_ItemSaveAs As ToolStripMenuItem
    Friend WithEvents MenPop1_ItemStartEditMode As ToolStripMenuItem
    ''' <summary>
    ''' The second context menu has its own item set, including nested import items and separators,
    ''' so it is separate from the first menu.
    ''' </summary>
    Friend WithEvents MenPop2_DrawFuncTreeEdit As ContextMenuStrip
    Friend WithEvents MenPop2_ItemRename As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemCopy As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemDelete As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemFinishEditMode As ToolStripMenuItem
    Friend WithEvents MenPop1_ItemShowHideCheckbox As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents MenPop2_ItemImportFromGeom As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemImportFromGeom_byObjectType As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemImportFromGeom_byLayerAndByObjecttype As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemImportFromFile As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemImportFromFileDXX As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemImportFromFileXTP As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents MenPop2_ItemNew As ToolStripMenuItem
    Friend WithEvents MenPop1_ItemAddToRibbon As ToolStripMenuItem
    Friend WithEvents MenPop2_ItemAddToRibbon As ToolStripMenuItem
    Friend WithEvents Panel3 As Panel

    ''' <summary>
    ''' Compile-time constant text, so every use of it gets the same literal placeholder name.
    ''' </summary>
    Private Const emptyNodeName As String = "<New Group/Folder>"

    Private Const pResizeFormForMinimizeButtons As Boolean = False


    ''' <summary>
    ''' Each instance of the control keeps its own reference, which is Nothing until it is assigned.
    ''' </summary>
    Private tLastSelNode_AcScriptModule As TreeNode

    ''' <summary>
    ''' Because the field is Shared, every instance of the control reads and writes one value, which
    ''' starts at 0.
    ''' </summary>
    Private Shared pSysVar_DYNMODE As Integer

    ''' <summary>
    ''' These two constants are fixed at compile time and sit beside the node field that goes with
    ''' them.
    ''' </summary>
    Private Const pToolTip_initialDelay As Integer = 700
    Private Const pToolTip_maxDisplayTime As Integer = 5000
    Private pToolTipNode As TreeNode


End Class
End Namespace
