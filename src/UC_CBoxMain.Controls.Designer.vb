Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents PAN_DistTop As System.Windows.Forms.Panel
    Friend WithEvents CMD_DrawFunc_SaveTree As System.Windows.Forms.Button
    Friend WithEvents PAN_DrawFuncDetails As System.Windows.Forms.Panel
    Friend WithEvents PAN_DrawFuncsTree As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents PG_DrawFuncDetails As System.Windows.Forms.PropertyGrid
    Friend WithEvents L_DrawFuncProps As System.Windows.Forms.Label
    Friend WithEvents L_DrawFuncsMain As System.Windows.Forms.Label
    Friend WithEvents PAN_DrawFuncSettings As System.Windows.Forms.Panel
    Friend WithEvents L_SettingsCaption As System.Windows.Forms.Label
    Friend WithEvents PAN_SettingsCaption As System.Windows.Forms.Panel
    Friend WithEvents CMD_DrawFuncSettings_ConfigFileSelect As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PAN_QuickCommands As System.Windows.Forms.Panel
    Friend WithEvents TREE_DrawFunctions As TORTERIO.TORTERIOTreeView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SPLCONT_DrawFuncDetails As System.Windows.Forms.SplitContainer
    Friend WithEvents TREE_AcScriptModulesLoaded As System.Windows.Forms.TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents SPLCONT_DrawFuncMain As System.Windows.Forms.SplitContainer
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_TemplateDrawing_Select As System.Windows.Forms.Button
    Friend WithEvents TXT_TemplateDrawing As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TXT_PathsToBlocks As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CMD_QuickCommand03 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand02 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand01 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand10 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand09 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand08 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand07 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand06 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand05 As System.Windows.Forms.Button
    Friend WithEvents CMD_QuickCommand04 As System.Windows.Forms.Button
    Friend WithEvents PIC_ShowHideDetails_SHOW As System.Windows.Forms.PictureBox
    Friend WithEvents PIC_ShowHideDetails_HIDE As System.Windows.Forms.PictureBox
    Friend WithEvents PIC_ShowHideConfig_HIDE As System.Windows.Forms.PictureBox
    Friend WithEvents PIC_ShowHideConfig_SHOW As System.Windows.Forms.PictureBox
    Friend WithEvents TreeImgList2 As System.Windows.Forms.ImageList
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents CMD_SelectLayerName As System.Windows.Forms.Button
    Friend WithEvents CMD_SelectBlockName As System.Windows.Forms.Button
    Friend WithEvents CMD_SelectAttributName As System.Windows.Forms.Button
    Friend WithEvents CMD_SelectDetailLayerName As System.Windows.Forms.Button
    Friend WithEvents PAN_unused As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
End Class
End Namespace
