Namespace TORTERIO.CBox
Partial Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_CBoxMain))
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_DrawFuncsTree = New System.Windows.Forms.Panel()
        Me.PIC_ShowHideDetails_HIDE = New System.Windows.Forms.PictureBox()
        Me.PIC_ShowHideDetails_SHOW = New System.Windows.Forms.PictureBox()
        Me.TREE_DrawFunctions = New TORTERIO.TORTERIOTreeView(Nothing, Nothing)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles = New System.Windows.Forms.Button()
        Me.CMD_Import_Structured_SelectObjectsFromEditor = New System.Windows.Forms.Button()
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles = New System.Windows.Forms.Button()
        Me.CMD_Import_SelectObjectsFromEditor = New System.Windows.Forms.Button()
        Me.CMD_DrawFunc_SaveTreeNewName = New System.Windows.Forms.Button()
        Me.CMD_DrawFunc_SaveTree = New System.Windows.Forms.Button()
        Me.L_DrawFuncsMain = New System.Windows.Forms.Label()
        Me.PAN_QuickCommands = New System.Windows.Forms.Panel()
        Me.CMD_QuickCommand10 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand09 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand08 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand07 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand06 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand05 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand04 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand03 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand02 = New System.Windows.Forms.Button()
        Me.CMD_QuickCommand01 = New System.Windows.Forms.Button()
        Me.PAN_DrawFuncDetails = New System.Windows.Forms.Panel()
        Me.SPLCONT_DrawFuncDetails = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TREE_AcScriptModulesLoaded = New System.Windows.Forms.TreeView()
        Me.TreeImgList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.TREE_AcScriptModulesLoaded_ORIG = New System.Windows.Forms.TreeView()
        Me.TXT_AcScriptModulesLoaded_HelpText = New System.Windows.Forms.TextBox()
        Me.PG_DrawFuncDetails = New System.Windows.Forms.PropertyGrid()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.CHK_DebugOut = New System.Windows.Forms.CheckBox()
        Me.CMD_SelectEntTypeName = New System.Windows.Forms.Button()
        Me.CMD_SelectLayerName = New System.Windows.Forms.Button()
        Me.CMD_SelectBlockName = New System.Windows.Forms.Button()
        Me.CMD_SelectAttributName = New System.Windows.Forms.Button()
        Me.CMD_SelectDetailLayerName = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.TXT_FunctionFilter = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.L_DrawFuncProps = New System.Windows.Forms.Label()
        Me.PAN_DrawFuncSettings = New System.Windows.Forms.Panel()
        Me.PAN_AboutActivate = New System.Windows.Forms.Panel()
        Me.PAN_AboutAutostart = New System.Windows.Forms.Panel()
        Me.CHK_AutoStart = New System.Windows.Forms.CheckBox()
        Me.CMD_AboutActivateAdvanced = New System.Windows.Forms.Button()
        Me.CMD_AboutActivate = New System.Windows.Forms.Button()
        Me.PAN_About = New System.Windows.Forms.Panel()
        Me.CMD_AboutRemoteControl = New System.Windows.Forms.Button()
        Me.CMD_AboutSupport = New System.Windows.Forms.Button()
        Me.L_CBoxRevision = New System.Windows.Forms.Label()
        Me.CMD_BlockFolder_Select = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.COMB_ConfigCurrentAndHistory = New System.Windows.Forms.ComboBox()
        Me.CMD_TemplateDrawing_Select = New System.Windows.Forms.Button()
        Me.CMD_DrawFuncSettings_ConfigFileSelect = New System.Windows.Forms.Button()
        Me.TXT_PathsToBlocks = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_TemplateDrawing = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PAN_SettingsCaption = New System.Windows.Forms.Panel()
        Me.PIC_ShowHideConfig_HIDE = New System.Windows.Forms.PictureBox()
        Me.PIC_ShowHideConfig_SHOW = New System.Windows.Forms.PictureBox()
        Me.L_SettingsCaption = New System.Windows.Forms.Label()
        Me.SPLCONT_DrawFuncMain = New System.Windows.Forms.SplitContainer()
        Me.PAN_unused = New System.Windows.Forms.Panel()
        Me.MenPop1_DrawFuncTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenPop1_ItemExecute = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop1_ItemAddToRibbon = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop1_ItemEnableDisable = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenPop1_ItemShowHideCheckbox = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop1_ItemStartEditMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop1_ItemSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_DrawFuncTreeEdit = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenPop2_ItemRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemAddToRibbon = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromGeom = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromGeom_byObjectType = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromGeom_byLayerAndByObjecttype = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromFileDXX = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenPop2_ItemImportFromFileXTP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenPop2_ItemFinishEditMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.PAN_DrawFuncsTree.SuspendLayout()
        CType(Me.PIC_ShowHideDetails_HIDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PIC_ShowHideDetails_SHOW, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.PAN_QuickCommands.SuspendLayout()
        Me.PAN_DrawFuncDetails.SuspendLayout()
        CType(Me.SPLCONT_DrawFuncDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPLCONT_DrawFuncDetails.Panel1.SuspendLayout()
        Me.SPLCONT_DrawFuncDetails.Panel2.SuspendLayout()
        Me.SPLCONT_DrawFuncDetails.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.PAN_DrawFuncSettings.SuspendLayout()
        Me.PAN_AboutActivate.SuspendLayout()
        Me.PAN_AboutAutostart.SuspendLayout()
        Me.PAN_About.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.PAN_SettingsCaption.SuspendLayout()
        CType(Me.PIC_ShowHideConfig_HIDE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PIC_ShowHideConfig_SHOW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SPLCONT_DrawFuncMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPLCONT_DrawFuncMain.Panel1.SuspendLayout()
        Me.SPLCONT_DrawFuncMain.Panel2.SuspendLayout()
        Me.SPLCONT_DrawFuncMain.SuspendLayout()
        Me.PAN_unused.SuspendLayout()
        Me.MenPop1_DrawFuncTree.SuspendLayout()
        Me.MenPop2_DrawFuncTreeEdit.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DistTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        Me.PAN_DistTop.Size = New System.Drawing.Size(396, 3)
        Me.PAN_DistTop.TabIndex = 5
        '
        'PAN_DrawFuncsTree
        '
        Me.PAN_DrawFuncsTree.Controls.Add(Me.PIC_ShowHideDetails_HIDE)
        Me.PAN_DrawFuncsTree.Controls.Add(Me.PIC_ShowHideDetails_SHOW)
        Me.PAN_DrawFuncsTree.Controls.Add(Me.TREE_DrawFunctions)
        Me.PAN_DrawFuncsTree.Controls.Add(Me.Panel2)
        Me.PAN_DrawFuncsTree.Controls.Add(Me.L_DrawFuncsMain)
        Me.PAN_DrawFuncsTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_DrawFuncsTree.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DrawFuncsTree.Name = "PAN_DrawFuncsTree"
        Me.PAN_DrawFuncsTree.Size = New System.Drawing.Size(193, 390)
        Me.PAN_DrawFuncsTree.TabIndex = 16
        '
        'PIC_ShowHideDetails_HIDE
        '
        Me.PIC_ShowHideDetails_HIDE.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PIC_ShowHideDetails_HIDE.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PIC_ShowHideDetails_HIDE.Image = My.Resources.Resources.CircleArrowRight_ISHC_16x16
        Me.PIC_ShowHideDetails_HIDE.Location = New System.Drawing.Point(176, 1)
        Me.PIC_ShowHideDetails_HIDE.Name = "PIC_ShowHideDetails_HIDE"
        Me.PIC_ShowHideDetails_HIDE.Size = New System.Drawing.Size(16, 16)
        Me.PIC_ShowHideDetails_HIDE.TabIndex = 36
        Me.PIC_ShowHideDetails_HIDE.TabStop = False
        '
        'PIC_ShowHideDetails_SHOW
        '
        Me.PIC_ShowHideDetails_SHOW.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PIC_ShowHideDetails_SHOW.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PIC_ShowHideDetails_SHOW.Image = My.Resources.Resources.CircleArrowLeft_ISHC_16x16
        Me.PIC_ShowHideDetails_SHOW.Location = New System.Drawing.Point(177, 1)
        Me.PIC_ShowHideDetails_SHOW.Name = "PIC_ShowHideDetails_SHOW"
        Me.PIC_ShowHideDetails_SHOW.Size = New System.Drawing.Size(16, 16)
        Me.PIC_ShowHideDetails_SHOW.TabIndex = 35
        Me.PIC_ShowHideDetails_SHOW.TabStop = False
        '
        'TREE_DrawFunctions
        '
        Me.TREE_DrawFunctions.AllowDrop = True
        Me.TREE_DrawFunctions.allowedDropSourceControlNames = ";;"
        Me.TREE_DrawFunctions.CheckBoxes = False
        Me.TREE_DrawFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_DrawFunctions.DragPreviewObjectsColor = System.Drawing.Color.DarkBlue
        Me.TREE_DrawFunctions.EditMode = True
        Me.TREE_DrawFunctions.EditModeEnable = True
        Me.TREE_DrawFunctions.LabelEditAllowed = False
        Me.TREE_DrawFunctions.Location = New System.Drawing.Point(0, 18)
        Me.TREE_DrawFunctions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TREE_DrawFunctions.Name = "TREE_DrawFunctions"
        Me.TREE_DrawFunctions.PathSeparator = "\"
        Me.TREE_DrawFunctions.SelectedNode = Nothing
        Me.TREE_DrawFunctions.ShowLines = True
        Me.TREE_DrawFunctions.ShowPlusMinus = True
        Me.TREE_DrawFunctions.ShowRootLines = True
        Me.TREE_DrawFunctions.ShowTreeIconsLarge = False
        Me.TREE_DrawFunctions.Size = New System.Drawing.Size(193, 346)
        Me.TREE_DrawFunctions.TabIndex = 33
        Me.TREE_DrawFunctions.TestMode = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.CMD_Import_Structured_SelectObjectsFromXTPFiles)
        Me.Panel2.Controls.Add(Me.CMD_Import_Structured_SelectObjectsFromEditor)
        Me.Panel2.Controls.Add(Me.CMD_Import_Structured_SelectObjectsFromDwgFiles)
        Me.Panel2.Controls.Add(Me.CMD_Import_SelectObjectsFromEditor)
        Me.Panel2.Controls.Add(Me.CMD_DrawFunc_SaveTreeNewName)
        Me.Panel2.Controls.Add(Me.CMD_DrawFunc_SaveTree)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 364)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(193, 26)
        Me.Panel2.TabIndex = 34
        '
        'CMD_Import_Structured_SelectObjectsFromXTPFiles
        '
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.Image = My.Resources.Resources.GeomImport_Structured_FromXTP_16x16
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.Location = New System.Drawing.Point(80, 1)
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.Name = "CMD_Import_Structured_SelectObjectsFromXTPFiles"
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.Size = New System.Drawing.Size(25, 22)
        Me.CMD_Import_Structured_SelectObjectsFromXTPFiles.TabIndex = 30
        Me.TTMain.SetToolTip(Me.CMD_Import_Structured_SelectObjectsFromXTPFiles, "Import XTP files from AutoCAD (ToolPalette config files)." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Importiere ToolPaletten Dateien von AutoC" & _
                "AD.")
        '
        'CMD_Import_Structured_SelectObjectsFromEditor
        '
        Me.CMD_Import_Structured_SelectObjectsFromEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_Import_Structured_SelectObjectsFromEditor.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_Import_Structured_SelectObjectsFromEditor.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Import_Structured_SelectObjectsFromEditor.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Import_Structured_SelectObjectsFromEditor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Import_Structured_SelectObjectsFromEditor.Image = My.Resources.Resources.GeomImport_Structured_FromEditor_16x16
        Me.CMD_Import_Structured_SelectObjectsFromEditor.Location = New System.Drawing.Point(28, 1)
        Me.CMD_Import_Structured_SelectObjectsFromEditor.Name = "CMD_Import_Structured_SelectObjectsFromEditor"
        Me.CMD_Import_Structured_SelectObjectsFromEditor.Size = New System.Drawing.Size(25, 22)
        Me.CMD_Import_Structured_SelectObjectsFromEditor.TabIndex = 29
        Me.TTMain.SetToolTip(Me.CMD_Import_Structured_SelectObjectsFromEditor, resources.GetString("CMD_Import_Structured_SelectObjectsFromEditor.ToolTip"))
        '
        'CMD_Import_Structured_SelectObjectsFromDwgFiles
        '
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.Image = My.Resources.Resources.GeomImport_Structured_FromDwg_16x16
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.Location = New System.Drawing.Point(54, 1)
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.Name = "CMD_Import_Structured_SelectObjectsFromDwgFiles"
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.Size = New System.Drawing.Size(25, 22)
        Me.CMD_Import_Structured_SelectObjectsFromDwgFiles.TabIndex = 28
        Me.TTMain.SetToolTip(Me.CMD_Import_Structured_SelectObjectsFromDwgFiles, resources.GetString("CMD_Import_Structured_SelectObjectsFromDwgFiles.ToolTip"))
        '
        'CMD_Import_SelectObjectsFromEditor
        '
        Me.CMD_Import_SelectObjectsFromEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CMD_Import_SelectObjectsFromEditor.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_Import_SelectObjectsFromEditor.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Import_SelectObjectsFromEditor.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Import_SelectObjectsFromEditor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Import_SelectObjectsFromEditor.Image = My.Resources.Resources.GeomImport_FromEditor_16x16
        Me.CMD_Import_SelectObjectsFromEditor.Location = New System.Drawing.Point(2, 1)
        Me.CMD_Import_SelectObjectsFromEditor.Name = "CMD_Import_SelectObjectsFromEditor"
        Me.CMD_Import_SelectObjectsFromEditor.Size = New System.Drawing.Size(25, 22)
        Me.CMD_Import_SelectObjectsFromEditor.TabIndex = 27
        Me.TTMain.SetToolTip(Me.CMD_Import_SelectObjectsFromEditor, resources.GetString("CMD_Import_SelectObjectsFromEditor.ToolTip"))
        '
        'CMD_DrawFunc_SaveTreeNewName
        '
        Me.CMD_DrawFunc_SaveTreeNewName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_SaveTreeNewName.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_SaveTreeNewName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_SaveTreeNewName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_SaveTreeNewName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_SaveTreeNewName.Image = My.Resources.Resources.SAVEAS_16x16
        Me.CMD_DrawFunc_SaveTreeNewName.Location = New System.Drawing.Point(164, 1)
        Me.CMD_DrawFunc_SaveTreeNewName.Name = "CMD_DrawFunc_SaveTreeNewName"
        Me.CMD_DrawFunc_SaveTreeNewName.Size = New System.Drawing.Size(25, 22)
        Me.CMD_DrawFunc_SaveTreeNewName.TabIndex = 26
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_SaveTreeNewName, "Saveas the CBox-Functions to a new config file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Speichert die CBox-Funktionen in eine (neue) Datei." & _
                "")
        '
        'CMD_DrawFunc_SaveTree
        '
        Me.CMD_DrawFunc_SaveTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_SaveTree.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_SaveTree.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_SaveTree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_SaveTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_SaveTree.Image = My.Resources.Resources.SAVE_16x16
        Me.CMD_DrawFunc_SaveTree.Location = New System.Drawing.Point(139, 1)
        Me.CMD_DrawFunc_SaveTree.Name = "CMD_DrawFunc_SaveTree"
        Me.CMD_DrawFunc_SaveTree.Size = New System.Drawing.Size(25, 22)
        Me.CMD_DrawFunc_SaveTree.TabIndex = 25
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_SaveTree, "Saves the CBox-Functions to current config file (overwrite without request)." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Speichert" & _
                " die aktuellen Einstellungen in die Konfig-Datei (ohne Rückfrage zum Überschreiben" & _
                ").")
        '
        'L_DrawFuncsMain
        '
        Me.L_DrawFuncsMain.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_DrawFuncsMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_DrawFuncsMain.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.L_DrawFuncsMain.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_DrawFuncsMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.L_DrawFuncsMain.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.L_DrawFuncsMain.Location = New System.Drawing.Point(0, 0)
        Me.L_DrawFuncsMain.Margin = New System.Windows.Forms.Padding(0)
        Me.L_DrawFuncsMain.Name = "L_DrawFuncsMain"
        Me.L_DrawFuncsMain.Size = New System.Drawing.Size(193, 18)
        Me.L_DrawFuncsMain.TabIndex = 29
        Me.L_DrawFuncsMain.Text = "CBox-Functions"
        Me.L_DrawFuncsMain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_QuickCommands
        '
        Me.PAN_QuickCommands.AllowDrop = True
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand10)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand09)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand08)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand07)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand06)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand05)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand04)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand03)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand02)
        Me.PAN_QuickCommands.Controls.Add(Me.CMD_QuickCommand01)
        Me.PAN_QuickCommands.Location = New System.Drawing.Point(4, 3)
        Me.PAN_QuickCommands.Name = "PAN_QuickCommands"
        Me.PAN_QuickCommands.Size = New System.Drawing.Size(225, 24)
        Me.PAN_QuickCommands.TabIndex = 32
        '
        'CMD_QuickCommand10
        '
        Me.CMD_QuickCommand10.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand10.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand10.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand10.Location = New System.Drawing.Point(200, 2)
        Me.CMD_QuickCommand10.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand10.Name = "CMD_QuickCommand10"
        Me.CMD_QuickCommand10.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand10.TabIndex = 9
        Me.CMD_QuickCommand10.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand09
        '
        Me.CMD_QuickCommand09.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand09.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand09.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand09.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand09.Location = New System.Drawing.Point(178, 2)
        Me.CMD_QuickCommand09.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand09.Name = "CMD_QuickCommand09"
        Me.CMD_QuickCommand09.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand09.TabIndex = 8
        Me.CMD_QuickCommand09.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand08
        '
        Me.CMD_QuickCommand08.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand08.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand08.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand08.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand08.Location = New System.Drawing.Point(156, 2)
        Me.CMD_QuickCommand08.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand08.Name = "CMD_QuickCommand08"
        Me.CMD_QuickCommand08.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand08.TabIndex = 7
        Me.CMD_QuickCommand08.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand07
        '
        Me.CMD_QuickCommand07.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand07.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand07.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand07.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand07.Location = New System.Drawing.Point(134, 2)
        Me.CMD_QuickCommand07.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand07.Name = "CMD_QuickCommand07"
        Me.CMD_QuickCommand07.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand07.TabIndex = 6
        Me.CMD_QuickCommand07.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand06
        '
        Me.CMD_QuickCommand06.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand06.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand06.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand06.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand06.Location = New System.Drawing.Point(112, 2)
        Me.CMD_QuickCommand06.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand06.Name = "CMD_QuickCommand06"
        Me.CMD_QuickCommand06.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand06.TabIndex = 5
        Me.CMD_QuickCommand06.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand05
        '
        Me.CMD_QuickCommand05.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand05.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand05.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand05.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand05.Location = New System.Drawing.Point(90, 2)
        Me.CMD_QuickCommand05.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand05.Name = "CMD_QuickCommand05"
        Me.CMD_QuickCommand05.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand05.TabIndex = 4
        Me.CMD_QuickCommand05.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand04
        '
        Me.CMD_QuickCommand04.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand04.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand04.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand04.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand04.Location = New System.Drawing.Point(68, 2)
        Me.CMD_QuickCommand04.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand04.Name = "CMD_QuickCommand04"
        Me.CMD_QuickCommand04.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand04.TabIndex = 3
        Me.CMD_QuickCommand04.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand03
        '
        Me.CMD_QuickCommand03.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand03.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand03.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand03.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand03.Location = New System.Drawing.Point(46, 2)
        Me.CMD_QuickCommand03.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand03.Name = "CMD_QuickCommand03"
        Me.CMD_QuickCommand03.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand03.TabIndex = 2
        Me.CMD_QuickCommand03.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand02
        '
        Me.CMD_QuickCommand02.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand02.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand02.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand02.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand02.Location = New System.Drawing.Point(24, 2)
        Me.CMD_QuickCommand02.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand02.Name = "CMD_QuickCommand02"
        Me.CMD_QuickCommand02.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand02.TabIndex = 1
        Me.CMD_QuickCommand02.UseVisualStyleBackColor = True
        '
        'CMD_QuickCommand01
        '
        Me.CMD_QuickCommand01.FlatAppearance.BorderColor = System.Drawing.SystemColors.AppWorkspace
        Me.CMD_QuickCommand01.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand01.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.CMD_QuickCommand01.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_QuickCommand01.Location = New System.Drawing.Point(2, 2)
        Me.CMD_QuickCommand01.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_QuickCommand01.Name = "CMD_QuickCommand01"
        Me.CMD_QuickCommand01.Size = New System.Drawing.Size(20, 20)
        Me.CMD_QuickCommand01.TabIndex = 0
        Me.CMD_QuickCommand01.UseVisualStyleBackColor = True
        '
        'PAN_DrawFuncDetails
        '
        Me.PAN_DrawFuncDetails.AutoScroll = True
        Me.PAN_DrawFuncDetails.AutoScrollMinSize = New System.Drawing.Size(100, 0)
        Me.PAN_DrawFuncDetails.Controls.Add(Me.SPLCONT_DrawFuncDetails)
        Me.PAN_DrawFuncDetails.Controls.Add(Me.Panel3)
        Me.PAN_DrawFuncDetails.Controls.Add(Me.L_DrawFuncProps)
        Me.PAN_DrawFuncDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_DrawFuncDetails.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DrawFuncDetails.MinimumSize = New System.Drawing.Size(100, 0)
        Me.PAN_DrawFuncDetails.Name = "PAN_DrawFuncDetails"
        Me.PAN_DrawFuncDetails.Size = New System.Drawing.Size(196, 390)
        Me.PAN_DrawFuncDetails.TabIndex = 18
        '
        'SPLCONT_DrawFuncDetails
        '
        Me.SPLCONT_DrawFuncDetails.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SPLCONT_DrawFuncDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLCONT_DrawFuncDetails.Location = New System.Drawing.Point(0, 37)
        Me.SPLCONT_DrawFuncDetails.Name = "SPLCONT_DrawFuncDetails"
        Me.SPLCONT_DrawFuncDetails.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SPLCONT_DrawFuncDetails.Panel1
        '
        Me.SPLCONT_DrawFuncDetails.Panel1.Controls.Add(Me.SplitContainer1)
        Me.SPLCONT_DrawFuncDetails.Panel1MinSize = 90
        '
        'SPLCONT_DrawFuncDetails.Panel2
        '
        Me.SPLCONT_DrawFuncDetails.Panel2.Controls.Add(Me.PG_DrawFuncDetails)
        Me.SPLCONT_DrawFuncDetails.Panel2.Controls.Add(Me.Panel4)
        Me.SPLCONT_DrawFuncDetails.Panel2.Controls.Add(Me.Label5)
        Me.SPLCONT_DrawFuncDetails.Panel2MinSize = 105
        Me.SPLCONT_DrawFuncDetails.Size = New System.Drawing.Size(196, 353)
        Me.SPLCONT_DrawFuncDetails.SplitterDistance = 163
        Me.SPLCONT_DrawFuncDetails.SplitterWidth = 1
        Me.SPLCONT_DrawFuncDetails.TabIndex = 30
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TREE_AcScriptModulesLoaded)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TREE_AcScriptModulesLoaded_ORIG)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TXT_AcScriptModulesLoaded_HelpText)
        Me.SplitContainer1.Size = New System.Drawing.Size(196, 163)
        Me.SplitContainer1.SplitterDistance = 104
        Me.SplitContainer1.SplitterWidth = 1
        Me.SplitContainer1.TabIndex = 40
        '
        'TREE_AcScriptModulesLoaded
        '
        Me.TREE_AcScriptModulesLoaded.AllowDrop = True
        Me.TREE_AcScriptModulesLoaded.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TREE_AcScriptModulesLoaded.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_AcScriptModulesLoaded.HideSelection = False
        Me.TREE_AcScriptModulesLoaded.ImageIndex = 0
        Me.TREE_AcScriptModulesLoaded.ImageList = Me.TreeImgList2
        Me.TREE_AcScriptModulesLoaded.Location = New System.Drawing.Point(0, 0)
        Me.TREE_AcScriptModulesLoaded.Name = "TREE_AcScriptModulesLoaded"
        Me.TREE_AcScriptModulesLoaded.SelectedImageIndex = 0
        Me.TREE_AcScriptModulesLoaded.Size = New System.Drawing.Size(194, 102)
        Me.TREE_AcScriptModulesLoaded.TabIndex = 30
        '
        'TreeImgList2
        '
        Me.TreeImgList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.TreeImgList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.TreeImgList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'TREE_AcScriptModulesLoaded_ORIG
        '
        Me.TREE_AcScriptModulesLoaded_ORIG.AllowDrop = True
        Me.TREE_AcScriptModulesLoaded_ORIG.BackColor = System.Drawing.Color.Red
        Me.TREE_AcScriptModulesLoaded_ORIG.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TREE_AcScriptModulesLoaded_ORIG.HideSelection = False
        Me.TREE_AcScriptModulesLoaded_ORIG.ImageIndex = 0
        Me.TREE_AcScriptModulesLoaded_ORIG.ImageList = Me.TreeImgList2
        Me.TREE_AcScriptModulesLoaded_ORIG.Location = New System.Drawing.Point(55, 3)
        Me.TREE_AcScriptModulesLoaded_ORIG.Name = "TREE_AcScriptModulesLoaded_ORIG"
        Me.TREE_AcScriptModulesLoaded_ORIG.SelectedImageIndex = 0
        Me.TREE_AcScriptModulesLoaded_ORIG.Size = New System.Drawing.Size(76, 39)
        Me.TREE_AcScriptModulesLoaded_ORIG.TabIndex = 43
        Me.TREE_AcScriptModulesLoaded_ORIG.Visible = False
        '
        'TXT_AcScriptModulesLoaded_HelpText
        '
        Me.TXT_AcScriptModulesLoaded_HelpText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_AcScriptModulesLoaded_HelpText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TXT_AcScriptModulesLoaded_HelpText.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AcScriptModulesLoaded_HelpText.Location = New System.Drawing.Point(0, 0)
        Me.TXT_AcScriptModulesLoaded_HelpText.Multiline = True
        Me.TXT_AcScriptModulesLoaded_HelpText.Name = "TXT_AcScriptModulesLoaded_HelpText"
        Me.TXT_AcScriptModulesLoaded_HelpText.ReadOnly = True
        Me.TXT_AcScriptModulesLoaded_HelpText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_AcScriptModulesLoaded_HelpText.Size = New System.Drawing.Size(194, 56)
        Me.TXT_AcScriptModulesLoaded_HelpText.TabIndex = 39
        '
        'PG_DrawFuncDetails
        '
        Me.PG_DrawFuncDetails.AllowDrop = True
        Me.PG_DrawFuncDetails.CategoryForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.PG_DrawFuncDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_DrawFuncDetails.Location = New System.Drawing.Point(0, 16)
        Me.PG_DrawFuncDetails.Name = "PG_DrawFuncDetails"
        Me.PG_DrawFuncDetails.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_DrawFuncDetails.Size = New System.Drawing.Size(194, 146)
        Me.PG_DrawFuncDetails.TabIndex = 23
        Me.PG_DrawFuncDetails.ToolbarVisible = False
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.CHK_DebugOut)
        Me.Panel4.Controls.Add(Me.CMD_SelectEntTypeName)
        Me.Panel4.Controls.Add(Me.CMD_SelectLayerName)
        Me.Panel4.Controls.Add(Me.CMD_SelectBlockName)
        Me.Panel4.Controls.Add(Me.CMD_SelectAttributName)
        Me.Panel4.Controls.Add(Me.CMD_SelectDetailLayerName)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel4.Location = New System.Drawing.Point(0, 162)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(194, 25)
        Me.Panel4.TabIndex = 31
        '
        'CHK_DebugOut
        '
        Me.CHK_DebugOut.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_DebugOut.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_DebugOut.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.CHK_DebugOut.FlatAppearance.BorderSize = 0
        Me.CHK_DebugOut.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control
        Me.CHK_DebugOut.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CHK_DebugOut.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CHK_DebugOut.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_DebugOut.Location = New System.Drawing.Point(174, 9)
        Me.CHK_DebugOut.Name = "CHK_DebugOut"
        Me.CHK_DebugOut.Size = New System.Drawing.Size(15, 14)
        Me.CHK_DebugOut.TabIndex = 35
        Me.CHK_DebugOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TTMain.SetToolTip(Me.CHK_DebugOut, "Debug Output")
        Me.CHK_DebugOut.UseVisualStyleBackColor = True
        '
        'CMD_SelectEntTypeName
        '
        Me.CMD_SelectEntTypeName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SelectEntTypeName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SelectEntTypeName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SelectEntTypeName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SelectEntTypeName.Image = CType(resources.GetObject("CMD_SelectEntTypeName.Image"), System.Drawing.Image)
        Me.CMD_SelectEntTypeName.Location = New System.Drawing.Point(106, 1)
        Me.CMD_SelectEntTypeName.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SelectEntTypeName.Name = "CMD_SelectEntTypeName"
        Me.CMD_SelectEntTypeName.Size = New System.Drawing.Size(25, 23)
        Me.CMD_SelectEntTypeName.TabIndex = 34
        Me.TTMain.SetToolTip(Me.CMD_SelectEntTypeName, resources.GetString("CMD_SelectEntTypeName.ToolTip"))
        Me.CMD_SelectEntTypeName.UseVisualStyleBackColor = True
        '
        'CMD_SelectLayerName
        '
        Me.CMD_SelectLayerName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SelectLayerName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SelectLayerName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SelectLayerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SelectLayerName.Image = CType(resources.GetObject("CMD_SelectLayerName.Image"), System.Drawing.Image)
        Me.CMD_SelectLayerName.Location = New System.Drawing.Point(2, 1)
        Me.CMD_SelectLayerName.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SelectLayerName.Name = "CMD_SelectLayerName"
        Me.CMD_SelectLayerName.Size = New System.Drawing.Size(25, 23)
        Me.CMD_SelectLayerName.TabIndex = 30
        Me.TTMain.SetToolTip(Me.CMD_SelectLayerName, "Get Layername from an object and put this name into the current field of the prop" & _
        "erties" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wähle" & _
        " einen Layername von einem Objekt und setzte diesen Layernamen im aktuellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Feld der Eigenschaften ein.")
        Me.CMD_SelectLayerName.UseVisualStyleBackColor = True
        '
        'CMD_SelectBlockName
        '
        Me.CMD_SelectBlockName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SelectBlockName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SelectBlockName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SelectBlockName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SelectBlockName.Image = CType(resources.GetObject("CMD_SelectBlockName.Image"), System.Drawing.Image)
        Me.CMD_SelectBlockName.Location = New System.Drawing.Point(54, 1)
        Me.CMD_SelectBlockName.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SelectBlockName.Name = "CMD_SelectBlockName"
        Me.CMD_SelectBlockName.Size = New System.Drawing.Size(25, 23)
        Me.CMD_SelectBlockName.TabIndex = 31
        Me.TTMain.SetToolTip(Me.CMD_SelectBlockName, "Get Blockname by selection and put this name into the current field of the proper" & _
        "ties" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wähle ein" & _
        "en Blocknamen durch Selektion und setzte diesen Namen im aktuellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Feld der Eigenschaften ein.")
        Me.CMD_SelectBlockName.UseVisualStyleBackColor = True
        '
        'CMD_SelectAttributName
        '
        Me.CMD_SelectAttributName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SelectAttributName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SelectAttributName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SelectAttributName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SelectAttributName.Image = CType(resources.GetObject("CMD_SelectAttributName.Image"), System.Drawing.Image)
        Me.CMD_SelectAttributName.Location = New System.Drawing.Point(80, 1)
        Me.CMD_SelectAttributName.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SelectAttributName.Name = "CMD_SelectAttributName"
        Me.CMD_SelectAttributName.Size = New System.Drawing.Size(25, 23)
        Me.CMD_SelectAttributName.TabIndex = 32
        Me.TTMain.SetToolTip(Me.CMD_SelectAttributName, resources.GetString("CMD_SelectAttributName.ToolTip"))
        Me.CMD_SelectAttributName.UseVisualStyleBackColor = True
        '
        'CMD_SelectDetailLayerName
        '
        Me.CMD_SelectDetailLayerName.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SelectDetailLayerName.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SelectDetailLayerName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SelectDetailLayerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SelectDetailLayerName.Image = CType(resources.GetObject("CMD_SelectDetailLayerName.Image"), System.Drawing.Image)
        Me.CMD_SelectDetailLayerName.Location = New System.Drawing.Point(28, 1)
        Me.CMD_SelectDetailLayerName.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SelectDetailLayerName.Name = "CMD_SelectDetailLayerName"
        Me.CMD_SelectDetailLayerName.Size = New System.Drawing.Size(25, 23)
        Me.CMD_SelectDetailLayerName.TabIndex = 33
        Me.TTMain.SetToolTip(Me.CMD_SelectDetailLayerName, resources.GetString("CMD_SelectDetailLayerName.ToolTip"))
        Me.CMD_SelectDetailLayerName.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(194, 16)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Properties:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 18)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(196, 19)
        Me.Panel3.TabIndex = 31
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.TXT_FunctionFilter)
        Me.Panel6.Location = New System.Drawing.Point(106, 2)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(90, 15)
        Me.Panel6.TabIndex = 44
        '
        'TXT_FunctionFilter
        '
        Me.TXT_FunctionFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_FunctionFilter.BackColor = System.Drawing.SystemColors.Info
        Me.TXT_FunctionFilter.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_FunctionFilter.Location = New System.Drawing.Point(-1, -1)
        Me.TXT_FunctionFilter.Name = "TXT_FunctionFilter"
        Me.TXT_FunctionFilter.Size = New System.Drawing.Size(91, 13)
        Me.TXT_FunctionFilter.TabIndex = 42
        Me.TXT_FunctionFilter.Text = "*"
        Me.TTMain.SetToolTip(Me.TXT_FunctionFilter, resources.GetString("TXT_FunctionFilter.ToolTip"))
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(1, -1)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 17)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "available Functions:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'L_DrawFuncProps
        '
        Me.L_DrawFuncProps.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_DrawFuncProps.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_DrawFuncProps.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.L_DrawFuncProps.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_DrawFuncProps.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.L_DrawFuncProps.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.L_DrawFuncProps.Location = New System.Drawing.Point(0, 0)
        Me.L_DrawFuncProps.Margin = New System.Windows.Forms.Padding(0)
        Me.L_DrawFuncProps.Name = "L_DrawFuncProps"
        Me.L_DrawFuncProps.Size = New System.Drawing.Size(196, 18)
        Me.L_DrawFuncProps.TabIndex = 21
        Me.L_DrawFuncProps.Text = "Details"
        Me.L_DrawFuncProps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PAN_DrawFuncSettings
        '
        Me.PAN_DrawFuncSettings.Controls.Add(Me.PAN_AboutActivate)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.PAN_About)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.CMD_BlockFolder_Select)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.Panel5)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.CMD_TemplateDrawing_Select)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.CMD_DrawFuncSettings_ConfigFileSelect)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.TXT_PathsToBlocks)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.Label2)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.TXT_TemplateDrawing)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.Label7)
        Me.PAN_DrawFuncSettings.Controls.Add(Me.Label6)
        Me.PAN_DrawFuncSettings.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DrawFuncSettings.Location = New System.Drawing.Point(0, 21)
        Me.PAN_DrawFuncSettings.Name = "PAN_DrawFuncSettings"
        Me.PAN_DrawFuncSettings.Size = New System.Drawing.Size(396, 104)
        Me.PAN_DrawFuncSettings.TabIndex = 31
        '
        'PAN_AboutActivate
        '
        Me.PAN_AboutActivate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_AboutActivate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_AboutActivate.Controls.Add(Me.PAN_AboutAutostart)
        Me.PAN_AboutActivate.Controls.Add(Me.CMD_AboutActivateAdvanced)
        Me.PAN_AboutActivate.Controls.Add(Me.CMD_AboutActivate)
        Me.PAN_AboutActivate.Location = New System.Drawing.Point(2, 65)
        Me.PAN_AboutActivate.Name = "PAN_AboutActivate"
        Me.PAN_AboutActivate.Size = New System.Drawing.Size(393, 18)
        Me.PAN_AboutActivate.TabIndex = 43
        '
        'PAN_AboutAutostart
        '
        Me.PAN_AboutAutostart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_AboutAutostart.BackColor = System.Drawing.SystemColors.Control
        Me.PAN_AboutAutostart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_AboutAutostart.Controls.Add(Me.CHK_AutoStart)
        Me.PAN_AboutAutostart.Location = New System.Drawing.Point(285, -1)
        Me.PAN_AboutAutostart.Name = "PAN_AboutAutostart"
        Me.PAN_AboutAutostart.Size = New System.Drawing.Size(108, 20)
        Me.PAN_AboutAutostart.TabIndex = 45
        '
        'CHK_AutoStart
        '
        Me.CHK_AutoStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_AutoStart.Enabled = False
        Me.CHK_AutoStart.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.CHK_AutoStart.Location = New System.Drawing.Point(42, -1)
        Me.CHK_AutoStart.Name = "CHK_AutoStart"
        Me.CHK_AutoStart.Size = New System.Drawing.Size(70, 20)
        Me.CHK_AutoStart.TabIndex = 44
        Me.CHK_AutoStart.Text = "AutoStart"
        Me.TTMain.SetToolTip(Me.CHK_AutoStart, "If activated CBox automatically starts with " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "AutoC" & _
                "AD/BricsCAD." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(only available in CBox Advance" & _
                "d)")
        Me.CHK_AutoStart.UseVisualStyleBackColor = True
        '
        'CMD_AboutActivateAdvanced
        '
        Me.CMD_AboutActivateAdvanced.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_AboutActivateAdvanced.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AboutActivateAdvanced.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AboutActivateAdvanced.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AboutActivateAdvanced.Location = New System.Drawing.Point(126, -3)
        Me.CMD_AboutActivateAdvanced.Name = "CMD_AboutActivateAdvanced"
        Me.CMD_AboutActivateAdvanced.Size = New System.Drawing.Size(158, 23)
        Me.CMD_AboutActivateAdvanced.TabIndex = 42
        Me.CMD_AboutActivateAdvanced.Text = "Activate CBox Advanced"
        Me.TTMain.SetToolTip(Me.CMD_AboutActivateAdvanced, "Activates base-software CBox manually." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(independent of modules free or fee-based)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Aktivierung der Basis-Software CBox." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Unabhängig davon, on kostenpflichtige Module geladen wären oder nicht)")
        '
        'CMD_AboutActivate
        '
        Me.CMD_AboutActivate.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_AboutActivate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AboutActivate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AboutActivate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AboutActivate.Location = New System.Drawing.Point(-1, -3)
        Me.CMD_AboutActivate.Name = "CMD_AboutActivate"
        Me.CMD_AboutActivate.Size = New System.Drawing.Size(126, 23)
        Me.CMD_AboutActivate.TabIndex = 42
        Me.CMD_AboutActivate.Text = "Activate CBox (free)"
        Me.TTMain.SetToolTip(Me.CMD_AboutActivate, "Activates base-software CBox manually." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(independent of modules free or fee-based)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Aktivierung der Basis-Software CBox." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Unabhängig davon, on kostenpflichtige Module geladen wären oder nicht)")
        '
        'PAN_About
        '
        Me.PAN_About.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_About.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_About.Controls.Add(Me.CMD_AboutRemoteControl)
        Me.PAN_About.Controls.Add(Me.CMD_AboutSupport)
        Me.PAN_About.Controls.Add(Me.L_CBoxRevision)
        Me.PAN_About.Location = New System.Drawing.Point(2, 84)
        Me.PAN_About.Name = "PAN_About"
        Me.PAN_About.Size = New System.Drawing.Size(393, 18)
        Me.PAN_About.TabIndex = 40
        '
        'CMD_AboutRemoteControl
        '
        Me.CMD_AboutRemoteControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AboutRemoteControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_AboutRemoteControl.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AboutRemoteControl.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AboutRemoteControl.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AboutRemoteControl.Location = New System.Drawing.Point(187, -3)
        Me.CMD_AboutRemoteControl.Name = "CMD_AboutRemoteControl"
        Me.CMD_AboutRemoteControl.Size = New System.Drawing.Size(102, 23)
        Me.CMD_AboutRemoteControl.TabIndex = 41
        Me.CMD_AboutRemoteControl.Text = "Remote"
        Me.TTMain.SetToolTip(Me.CMD_AboutRemoteControl, "Start remote support when you have contact to one of" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "our support employees @Contoso Design Bureau.")
        '
        'CMD_AboutSupport
        '
        Me.CMD_AboutSupport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AboutSupport.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_AboutSupport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AboutSupport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AboutSupport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AboutSupport.Location = New System.Drawing.Point(290, -4)
        Me.CMD_AboutSupport.Name = "CMD_AboutSupport"
        Me.CMD_AboutSupport.Size = New System.Drawing.Size(102, 23)
        Me.CMD_AboutSupport.TabIndex = 40
        Me.CMD_AboutSupport.Text = "Support - Mail"
        Me.TTMain.SetToolTip(Me.CMD_AboutSupport, "This button creates a mail to send a support question to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Contoso Design Bureau")
        '
        'L_CBoxRevision
        '
        Me.L_CBoxRevision.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.L_CBoxRevision.Location = New System.Drawing.Point(0, 1)
        Me.L_CBoxRevision.Name = "L_CBoxRevision"
        Me.L_CBoxRevision.Size = New System.Drawing.Size(221, 20)
        Me.L_CBoxRevision.TabIndex = 39
        Me.L_CBoxRevision.Text = "CBox revision: %1"
        Me.TTMain.SetToolTip(Me.L_CBoxRevision, "(c) 2018 by Contoso Design Bureau")
        '
        'CMD_BlockFolder_Select
        '
        Me.CMD_BlockFolder_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_BlockFolder_Select.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_BlockFolder_Select.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_BlockFolder_Select.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_BlockFolder_Select.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_BlockFolder_Select.Image = CType(resources.GetObject("CMD_BlockFolder_Select.Image"), System.Drawing.Image)
        Me.CMD_BlockFolder_Select.Location = New System.Drawing.Point(363, 23)
        Me.CMD_BlockFolder_Select.Name = "CMD_BlockFolder_Select"
        Me.CMD_BlockFolder_Select.Size = New System.Drawing.Size(32, 20)
        Me.CMD_BlockFolder_Select.TabIndex = 38
        Me.TTMain.SetToolTip(Me.CMD_BlockFolder_Select, "Select a folder to find block-defintions in case a block is not found within the " & _
        "current" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dwg-file or within the template file.")
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.COMB_ConfigCurrentAndHistory)
        Me.Panel5.Location = New System.Drawing.Point(93, 2)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(269, 20)
        Me.Panel5.TabIndex = 37
        '
        'COMB_ConfigCurrentAndHistory
        '
        Me.COMB_ConfigCurrentAndHistory.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_ConfigCurrentAndHistory.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_ConfigCurrentAndHistory.FormattingEnabled = True
        Me.COMB_ConfigCurrentAndHistory.Location = New System.Drawing.Point(0, 0)
        Me.COMB_ConfigCurrentAndHistory.Name = "COMB_ConfigCurrentAndHistory"
        Me.COMB_ConfigCurrentAndHistory.Size = New System.Drawing.Size(267, 21)
        Me.COMB_ConfigCurrentAndHistory.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_ConfigCurrentAndHistory, "Switch to another configuration file / Umschalten auf eine andere Konfiguration")
        '
        'CMD_TemplateDrawing_Select
        '
        Me.CMD_TemplateDrawing_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_TemplateDrawing_Select.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_TemplateDrawing_Select.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_TemplateDrawing_Select.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_TemplateDrawing_Select.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_TemplateDrawing_Select.Image = CType(resources.GetObject("CMD_TemplateDrawing_Select.Image"), System.Drawing.Image)
        Me.CMD_TemplateDrawing_Select.Location = New System.Drawing.Point(363, 44)
        Me.CMD_TemplateDrawing_Select.Name = "CMD_TemplateDrawing_Select"
        Me.CMD_TemplateDrawing_Select.Size = New System.Drawing.Size(32, 20)
        Me.CMD_TemplateDrawing_Select.TabIndex = 36
        Me.TTMain.SetToolTip(Me.CMD_TemplateDrawing_Select, "Select a template drawing to be used to find details like layer-settings, styles-" & _
        "details" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(like text-style, dimension-style, ...)")
        '
        'CMD_DrawFuncSettings_ConfigFileSelect
        '
        Me.CMD_DrawFuncSettings_ConfigFileSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFuncSettings_ConfigFileSelect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFuncSettings_ConfigFileSelect.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFuncSettings_ConfigFileSelect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFuncSettings_ConfigFileSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFuncSettings_ConfigFileSelect.Image = CType(resources.GetObject("CMD_DrawFuncSettings_ConfigFileSelect.Image"), System.Drawing.Image)
        Me.CMD_DrawFuncSettings_ConfigFileSelect.Location = New System.Drawing.Point(363, 2)
        Me.CMD_DrawFuncSettings_ConfigFileSelect.Name = "CMD_DrawFuncSettings_ConfigFileSelect"
        Me.CMD_DrawFuncSettings_ConfigFileSelect.Size = New System.Drawing.Size(32, 20)
        Me.CMD_DrawFuncSettings_ConfigFileSelect.TabIndex = 29
        Me.TTMain.SetToolTip(Me.CMD_DrawFuncSettings_ConfigFileSelect, "Select DRF (CBox-ConfigFile) / Auswahl einer DRF-Datei")
        '
        'TXT_PathsToBlocks
        '
        Me.TXT_PathsToBlocks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_PathsToBlocks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_PathsToBlocks.Location = New System.Drawing.Point(93, 23)
        Me.TXT_PathsToBlocks.Name = "TXT_PathsToBlocks"
        Me.TXT_PathsToBlocks.Size = New System.Drawing.Size(269, 20)
        Me.TXT_PathsToBlocks.TabIndex = 32
        Me.TTMain.SetToolTip(Me.TXT_PathsToBlocks, resources.GetString("TXT_PathsToBlocks.ToolTip"))
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 20)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Configuration:"
        '
        'TXT_TemplateDrawing
        '
        Me.TXT_TemplateDrawing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_TemplateDrawing.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_TemplateDrawing.Location = New System.Drawing.Point(93, 44)
        Me.TXT_TemplateDrawing.Name = "TXT_TemplateDrawing"
        Me.TXT_TemplateDrawing.Size = New System.Drawing.Size(269, 20)
        Me.TXT_TemplateDrawing.TabIndex = 34
        Me.TTMain.SetToolTip(Me.TXT_TemplateDrawing, resources.GetString("TXT_TemplateDrawing.ToolTip"))
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(0, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 20)
        Me.Label7.TabIndex = 35
        Me.Label7.Text = "TemplateDrawing:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(0, 26)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(112, 20)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Block-Folder(s):"
        Me.TTMain.SetToolTip(Me.Label6, resources.GetString("Label6.ToolTip"))
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 549)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(396, 1)
        Me.Panel7.TabIndex = 21
        '
        'TTMain
        '
        Me.TTMain.AutomaticDelay = 1000
        Me.TTMain.AutoPopDelay = pToolTip_maxDisplayTime
        Me.TTMain.InitialDelay = 1000
        Me.TTMain.ReshowDelay = 500
        '
        'Panel1
        '
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 125)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(396, 3)
        Me.Panel1.TabIndex = 22
        '
        'PAN_SettingsCaption
        '
        Me.PAN_SettingsCaption.Controls.Add(Me.PIC_ShowHideConfig_HIDE)
        Me.PAN_SettingsCaption.Controls.Add(Me.PIC_ShowHideConfig_SHOW)
        Me.PAN_SettingsCaption.Controls.Add(Me.L_SettingsCaption)
        Me.PAN_SettingsCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_SettingsCaption.Location = New System.Drawing.Point(0, 3)
        Me.PAN_SettingsCaption.Name = "PAN_SettingsCaption"
        Me.PAN_SettingsCaption.Size = New System.Drawing.Size(396, 18)
        Me.PAN_SettingsCaption.TabIndex = 32
        '
        'PIC_ShowHideConfig_HIDE
        '
        Me.PIC_ShowHideConfig_HIDE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PIC_ShowHideConfig_HIDE.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PIC_ShowHideConfig_HIDE.Image = My.Resources.Resources.CircleArrowUp_ISHC_16x16
        Me.PIC_ShowHideConfig_HIDE.Location = New System.Drawing.Point(379, 1)
        Me.PIC_ShowHideConfig_HIDE.Name = "PIC_ShowHideConfig_HIDE"
        Me.PIC_ShowHideConfig_HIDE.Size = New System.Drawing.Size(16, 16)
        Me.PIC_ShowHideConfig_HIDE.TabIndex = 37
        Me.PIC_ShowHideConfig_HIDE.TabStop = False
        '
        'PIC_ShowHideConfig_SHOW
        '
        Me.PIC_ShowHideConfig_SHOW.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PIC_ShowHideConfig_SHOW.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PIC_ShowHideConfig_SHOW.Image = My.Resources.Resources.CircleArrowDown_ISHC_16x16
        Me.PIC_ShowHideConfig_SHOW.Location = New System.Drawing.Point(379, 1)
        Me.PIC_ShowHideConfig_SHOW.Name = "PIC_ShowHideConfig_SHOW"
        Me.PIC_ShowHideConfig_SHOW.Size = New System.Drawing.Size(16, 16)
        Me.PIC_ShowHideConfig_SHOW.TabIndex = 36
        Me.PIC_ShowHideConfig_SHOW.TabStop = False
        '
        'L_SettingsCaption
        '
        Me.L_SettingsCaption.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.L_SettingsCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.L_SettingsCaption.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.L_SettingsCaption.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_SettingsCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.L_SettingsCaption.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.L_SettingsCaption.Location = New System.Drawing.Point(0, 0)
        Me.L_SettingsCaption.Margin = New System.Windows.Forms.Padding(0)
        Me.L_SettingsCaption.Name = "L_SettingsCaption"
        Me.L_SettingsCaption.Size = New System.Drawing.Size(396, 18)
        Me.L_SettingsCaption.TabIndex = 27
        Me.L_SettingsCaption.Text = "Settings"
        Me.L_SettingsCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SPLCONT_DrawFuncMain
        '
        Me.SPLCONT_DrawFuncMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SPLCONT_DrawFuncMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPLCONT_DrawFuncMain.Location = New System.Drawing.Point(0, 128)
        Me.SPLCONT_DrawFuncMain.Name = "SPLCONT_DrawFuncMain"
        '
        'SPLCONT_DrawFuncMain.Panel1
        '
        Me.SPLCONT_DrawFuncMain.Panel1.Controls.Add(Me.PAN_DrawFuncsTree)
        '
        'SPLCONT_DrawFuncMain.Panel2
        '
        Me.SPLCONT_DrawFuncMain.Panel2.Controls.Add(Me.PAN_DrawFuncDetails)
        Me.SPLCONT_DrawFuncMain.Size = New System.Drawing.Size(396, 392)
        Me.SPLCONT_DrawFuncMain.SplitterDistance = 195
        Me.SPLCONT_DrawFuncMain.SplitterWidth = 3
        Me.SPLCONT_DrawFuncMain.TabIndex = 20
        '
        'PAN_unused
        '
        Me.PAN_unused.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.PAN_unused.Controls.Add(Me.PAN_QuickCommands)
        Me.PAN_unused.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_unused.Location = New System.Drawing.Point(0, 520)
        Me.PAN_unused.Name = "PAN_unused"
        Me.PAN_unused.Size = New System.Drawing.Size(396, 29)
        Me.PAN_unused.TabIndex = 33
        '
        'MenPop1_DrawFuncTree
        '
        Me.MenPop1_DrawFuncTree.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenPop1_DrawFuncTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenPop1_ItemExecute, Me.MenPop1_ItemAddToRibbon, Me.MenPop1_ItemEnableDisable, Me.ToolStripSeparator1, Me.MenPop1_ItemShowHideCheckbox, Me.MenPop1_ItemStartEditMode, Me.MenPop1_ItemSaveAs})
        Me.MenPop1_DrawFuncTree.Name = "MenPop1_DrawFuncTree"
        Me.MenPop1_DrawFuncTree.Size = New System.Drawing.Size(190, 142)
        '
        'MenPop1_ItemExecute
        '
        Me.MenPop1_ItemExecute.Name = "MenPop1_ItemExecute"
        Me.MenPop1_ItemExecute.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemExecute.Text = "Execute"
        '
        'MenPop1_ItemAddToRibbon
        '
        Me.MenPop1_ItemAddToRibbon.Name = "MenPop1_ItemAddToRibbon"
        Me.MenPop1_ItemAddToRibbon.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemAddToRibbon.Text = "Add to RIBBON"
        '
        'MenPop1_ItemEnableDisable
        '
        Me.MenPop1_ItemEnableDisable.Name = "MenPop1_ItemEnableDisable"
        Me.MenPop1_ItemEnableDisable.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemEnableDisable.Text = "Disable/Enable Item"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(186, 6)
        '
        'MenPop1_ItemShowHideCheckbox
        '
        Me.MenPop1_ItemShowHideCheckbox.Name = "MenPop1_ItemShowHideCheckbox"
        Me.MenPop1_ItemShowHideCheckbox.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemShowHideCheckbox.Text = "Show/Hide Checkbox"
        '
        'MenPop1_ItemStartEditMode
        '
        Me.MenPop1_ItemStartEditMode.Name = "MenPop1_ItemStartEditMode"
        Me.MenPop1_ItemStartEditMode.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemStartEditMode.Text = "Start Edit-Mode"
        '
        'MenPop1_ItemSaveAs
        '
        Me.MenPop1_ItemSaveAs.Name = "MenPop1_ItemSaveAs"
        Me.MenPop1_ItemSaveAs.Size = New System.Drawing.Size(189, 22)
        Me.MenPop1_ItemSaveAs.Text = "Save as New Config"
        '
        'MenPop2_DrawFuncTreeEdit
        '
        Me.MenPop2_DrawFuncTreeEdit.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenPop2_DrawFuncTreeEdit.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenPop2_ItemRename, Me.MenPop2_ItemNew, Me.MenPop2_ItemCopy, Me.MenPop2_ItemDelete, Me.MenPop2_ItemAddToRibbon, Me.MenPop2_ItemImportFromGeom, Me.MenPop2_ItemImportFromFile, Me.ToolStripSeparator2, Me.MenPop2_ItemFinishEditMode})
        Me.MenPop2_DrawFuncTreeEdit.Name = "MenPop2_DrawFuncTreeEdit"
        Me.MenPop2_DrawFuncTreeEdit.Size = New System.Drawing.Size(195, 186)
        '
        'MenPop2_ItemRename
        '
        Me.MenPop2_ItemRename.Name = "MenPop2_ItemRename"
        Me.MenPop2_ItemRename.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemRename.Text = "Rename"
        '
        'MenPop2_ItemNew
        '
        Me.MenPop2_ItemNew.Name = "MenPop2_ItemNew"
        Me.MenPop2_ItemNew.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemNew.Text = "New"
        '
        'MenPop2_ItemCopy
        '
        Me.MenPop2_ItemCopy.Name = "MenPop2_ItemCopy"
        Me.MenPop2_ItemCopy.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemCopy.Text = "Copy / Duplicate"
        '
        'MenPop2_ItemDelete
        '
        Me.MenPop2_ItemDelete.Name = "MenPop2_ItemDelete"
        Me.MenPop2_ItemDelete.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemDelete.Text = "Delete"
        '
        'MenPop2_ItemAddToRibbon
        '
        Me.MenPop2_ItemAddToRibbon.Name = "MenPop2_ItemAddToRibbon"
        Me.MenPop2_ItemAddToRibbon.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemAddToRibbon.Text = "Add to Ribbon"
        '
        'MenPop2_ItemImportFromGeom
        '
        Me.MenPop2_ItemImportFromGeom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenPop2_ItemImportFromGeom_byObjectType, Me.MenPop2_ItemImportFromGeom_byLayerAndByObjecttype})
        Me.MenPop2_ItemImportFromGeom.Name = "MenPop2_ItemImportFromGeom"
        Me.MenPop2_ItemImportFromGeom.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemImportFromGeom.Text = "Import from Geometry"
        '
        'MenPop2_ItemImportFromGeom_byObjectType
        '
        Me.MenPop2_ItemImportFromGeom_byObjectType.Name = "MenPop2_ItemImportFromGeom_byObjectType"
        Me.MenPop2_ItemImportFromGeom_byObjectType.Size = New System.Drawing.Size(231, 22)
        Me.MenPop2_ItemImportFromGeom_byObjectType.Text = "Import by Objecttype"
        '
        'MenPop2_ItemImportFromGeom_byLayerAndByObjecttype
        '
        Me.MenPop2_ItemImportFromGeom_byLayerAndByObjecttype.Name = "MenPop2_ItemImportFromGeom_byLayerAndByObjecttype"
        Me.MenPop2_ItemImportFromGeom_byLayerAndByObjecttype.Size = New System.Drawing.Size(231, 22)
        Me.MenPop2_ItemImportFromGeom_byLayerAndByObjecttype.Text = "Import by Layer && Objecttype"
        '
        'MenPop2_ItemImportFromFile
        '
        Me.MenPop2_ItemImportFromFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenPop2_ItemImportFromFileDXX, Me.MenPop2_ItemImportFromFileXTP})
        Me.MenPop2_ItemImportFromFile.Name = "MenPop2_ItemImportFromFile"
        Me.MenPop2_ItemImportFromFile.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemImportFromFile.Text = "Import from File"
        '
        'MenPop2_ItemImportFromFileDXX
        '
        Me.MenPop2_ItemImportFromFileDXX.Name = "MenPop2_ItemImportFromFileDXX"
        Me.MenPop2_ItemImportFromFileDXX.Size = New System.Drawing.Size(241, 22)
        Me.MenPop2_ItemImportFromFileDXX.Text = "Import from DWG/DWT/DXF"
        '
        'MenPop2_ItemImportFromFileXTP
        '
        Me.MenPop2_ItemImportFromFileXTP.Name = "MenPop2_ItemImportFromFileXTP"
        Me.MenPop2_ItemImportFromFileXTP.Size = New System.Drawing.Size(241, 22)
        Me.MenPop2_ItemImportFromFileXTP.Text = "Import from XTP (Tool-Palettes)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(191, 6)
        '
        'MenPop2_ItemFinishEditMode
        '
        Me.MenPop2_ItemFinishEditMode.Name = "MenPop2_ItemFinishEditMode"
        Me.MenPop2_ItemFinishEditMode.Size = New System.Drawing.Size(194, 22)
        Me.MenPop2_ItemFinishEditMode.Text = "Exit Edit-Mode"
        '
        'UC_CBoxMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SPLCONT_DrawFuncMain)
        Me.Controls.Add(Me.PAN_unused)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.PAN_DrawFuncSettings)
        Me.Controls.Add(Me.PAN_SettingsCaption)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.MinimumSize = New System.Drawing.Size(150, 0)
        Me.Name = "UC_CBoxMain"
        Me.Size = New System.Drawing.Size(396, 550)
        Me.PAN_DrawFuncsTree.ResumeLayout(False)
        CType(Me.PIC_ShowHideDetails_HIDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PIC_ShowHideDetails_SHOW, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.PAN_QuickCommands.ResumeLayout(False)
        Me.PAN_DrawFuncDetails.ResumeLayout(False)
        Me.SPLCONT_DrawFuncDetails.Panel1.ResumeLayout(False)
        Me.SPLCONT_DrawFuncDetails.Panel2.ResumeLayout(False)
        CType(Me.SPLCONT_DrawFuncDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPLCONT_DrawFuncDetails.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.PAN_DrawFuncSettings.ResumeLayout(False)
        Me.PAN_DrawFuncSettings.PerformLayout()
        Me.PAN_AboutActivate.ResumeLayout(False)
        Me.PAN_AboutAutostart.ResumeLayout(False)
        Me.PAN_About.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.PAN_SettingsCaption.ResumeLayout(False)
        CType(Me.PIC_ShowHideConfig_HIDE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PIC_ShowHideConfig_SHOW, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPLCONT_DrawFuncMain.Panel1.ResumeLayout(False)
        Me.SPLCONT_DrawFuncMain.Panel2.ResumeLayout(False)
        CType(Me.SPLCONT_DrawFuncMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPLCONT_DrawFuncMain.ResumeLayout(False)
        Me.PAN_unused.ResumeLayout(False)
        Me.MenPop1_DrawFuncTree.ResumeLayout(False)
        Me.MenPop2_DrawFuncTreeEdit.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
