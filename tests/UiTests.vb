Imports System.Reflection
Imports TORTERIO.CBox

''' <summary>The palette: panels, module list, tree editing, property grid, ribbon, settings, about, debug output.</summary>
<Collection("CAD")>
Public Class UiTests

    Private ReadOnly ui As UC_CBoxMain
    ''' <summary>
    ''' The drawing-function tree of ui, kept for the node helpers and the drag-drop calls.
    ''' </summary>
    Private ReadOnly tree As TORTERIO.TORTERIOTreeView

    Public Sub New()
        Cad.Start("Plan.dwg")
        ui = Cad.Palette()
        tree = ui.TREE_DrawFunctions
        Cad.LoadTree()
        ' Cleared after loading, so any assertion that changes exist shows that the test's own
        ' action set them.
        ui.UnsavedChangesExist = False
    End Sub

    Private Function Node(ByVal FullPath As String) As TreeNode
        ' Backslash paths, as in RunTests: "Basics\Lines" walks from the top-level nodes.
        Return Cad.At(tree.Nodes, FullPath.Split("\"c))
    End Function

    Private Sub Click(ByVal Handler As String, Optional ByVal Sender As Object = Nothing)
        ' The handlers are private, so CallPrivate calls them by name with EventArgs.Empty.
        CallPrivate(ui, Handler, Sender, EventArgs.Empty)
    End Sub

    Private Function Modules() As String()
        ' Each entry is "group\module", e.g. "CAD\Insert Block", so the order of groups and their
        ' modules is checked at once.
        Return ui.TREE_AcScriptModulesLoaded.Nodes.Cast(Of TreeNode).SelectMany(Function(g) g.Nodes.Cast(Of TreeNode).Select(Function(n) g.Text & "\" & n.Text)).ToArray
    End Function

    Private Sub Reopen()
        ui.UnsavedChangesExist = False
        Cad.Run("CBox_UnLoad")
        ' With the flag reset, CBox_Load builds a new control, read from pCBoxMainUI, since ui
        ' belongs to the closed palette.
        CBoxLoad.isInitializedUC = False ' as at a new start of the CAD program
        Cad.Run("CBox_Load")
    End Sub

    <Fact>
    Public Sub Palette_opensWithItsCaptions_panelsAndSplitterAsLastTime()
        Assert.StartsWith("CBox-Revision: ", ui.L_CBoxRevision.Text)
        Assert.Equal("Remote", ui.CMD_AboutRemoteControl.Text)
        Click("PIC_ShowHideDetails_SHOW_Click")
        Click("PIC_ShowHideConfig_HIDE_Click")
        ' Moving the splitter stores its position as a fraction of the container width.
        ui.SPLCONT_DrawFuncMain.SplitterDistance = 120
        Dim percent As Double = My.MySettings.Default.PANMain_SplitterDistancePercent
        ' 120 pixels in a 400-pixel container store 0.3, compared to three decimals.
        Assert.Equal(120 / ui.SPLCONT_DrawFuncMain.Width, percent, 3)
        Reopen()
        Dim again As UC_CBoxMain = CBoxLoad.pCBoxMainUI
        Assert.False(again.SPLCONT_DrawFuncMain.Panel2Collapsed)
        Assert.False(again.PAN_DrawFuncSettings.Visible)
        ' After reopening, the distance is width times the stored fraction: 500 × 0.3 gives 150.
        Assert.Equal(CInt(again.SPLCONT_DrawFuncMain.Width * percent), again.SPLCONT_DrawFuncMain.SplitterDistance)
        ' Called on the new control; the old ui is no longer on the palette.
        CallPrivate(again, "PIC_ShowHideDetails_HIDE_Click", Nothing, EventArgs.Empty)
        CallPrivate(again, "PIC_ShowHideConfig_SHOW_Click", Nothing, EventArgs.Empty)
        Assert.True(again.SPLCONT_DrawFuncMain.Panel2Collapsed)
        Assert.False(My.MySettings.Default.PANMain_DetailsVisible)
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheSettingsCaption_enlargesTheCaptionIcons()
        ui.L_DrawFuncsMain.Height = 30
        Dim width As Integer = ui.PIC_ShowHideDetails_HIDE.Width
        CallPrivate(ui, "L_SettingsCaption_DoubleClick", ui.L_SettingsCaption, EventArgs.Empty)
        ' The double click grows the caption by 8 pixels, 30 to 38, and the icons by 8 pixels,
        ' switching to a 24-pixel image.
        Assert.Equal(38, ui.L_DrawFuncsMain.Height)
        Assert.Equal(width + 8, ui.PIC_ShowHideDetails_HIDE.Width)
        Assert.Equal(24, ui.PIC_ShowHideDetails_HIDE.Image.Width)
    End Sub

    <Fact>
    Public Sub ModuleList_isGroupedSorted_andLeavesOutHiddenModules()
        Dim asm As Assembly = GetType(TestModuleIf).Assembly
        Try
            ' The test assembly comes first yet CAD still sorts before Tests; Limited, Outdated
            ' and Disabled are left out, and the two Test IF entries are TestModuleIf and
            ' TestModuleNeedsBase.
            ui.setAvailFunctions(New List(Of Assembly) From {asm, CBoxLoad.pAssembliesInstalled(0)})
            Assert.Equal({"CAD\Command (extended)", "CAD\Insert Block", "Tests\Open", "Tests\Test IF", "Tests\Test IF"}, Modules())
            My.MySettings.Default.TREE_AcScriptModulesLoaded_SortByGroup = False
            ui.setAvailFunctions(New List(Of Assembly) From {asm})
            ' With group sorting off and only the test assembly, Tests is the single group left.
            Assert.Equal("Tests", ui.TREE_AcScriptModulesLoaded.Nodes(0).Text)
        Finally
            ' Restored in Finally so later tests see the installed assembly's usual list.
            My.MySettings.Default.TREE_AcScriptModulesLoaded_SortByGroup = True
            ui.setAvailFunctions(CBoxLoad.pAssembliesInstalled)
        End Try
        ' Sorted again: group 0 is CAD and its node 1 is Insert Block.
        Dim insert As TreeNode = ui.TREE_AcScriptModulesLoaded.Nodes(0).Nodes(1)
        Assert.StartsWith("Inserts a block", insert.ToolTipText)
        ' The tooltip holds the short description; the help box is filled from the long one.
        CallPrivate(ui, "TXT_AcScriptModuleLoaded_FillHelpText", insert)
        Assert.StartsWith("Inserts the block on its layer", ui.TXT_AcScriptModulesLoaded_HelpText.Text)
    End Sub

    <Fact>
    Public Sub Filter_keepsMatchingModulesAndTheirGroups()
        ' The filter ignores case, allows "*" wildcards and searches descriptions too; a group is
        ' kept only while a module in it matches, and an empty filter brings both back.
        ui.TXT_FunctionFilter.Text = "insert"
        Assert.Equal({"CAD\Insert Block"}, Modules())
        ui.TXT_FunctionFilter.Text = "*(EXT*"
        Assert.Equal({"CAD\Command (extended)"}, Modules())
        ui.TXT_FunctionFilter.Text = "TAKING ITS DEFINITION"
        Assert.Equal({"CAD\Insert Block"}, Modules())
        ui.TXT_FunctionFilter.Text = "nothing like it"
        Assert.Empty(ui.TREE_AcScriptModulesLoaded.Nodes)
        ui.TXT_FunctionFilter.Text = ""
        Assert.Equal(2, Modules.Length)
    End Sub

    <Fact>
    Public Sub ModuleDraggedIntoTheTree_isCopied_andCreatedWhenFirstSelected()
        Dim moduleNode As TreeNode = ui.TREE_AcScriptModulesLoaded.Nodes(0).Nodes(0)
        ' The tree takes drops only from controls named here, so the module tree's name is set.
        tree.allowedDropSourceControlNames = ui.TREE_AcScriptModulesLoaded.Name
        Dim basics As TreeNode = Node("Basics")
        ' DragEventArgs carry screen coordinates, so a point 2 pixels inside Basics is converted
        ' with PointToScreen.
        Dim at As Drawing.Point = tree.PointToScreen(New Drawing.Point(basics.Bounds.Left + 2, basics.Bounds.Top + 2))
        Dim data As New DataObject
        data.SetData(GetType(TreeNode), moduleNode)
        tree.GetType.GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy)})
        Dim copy As TreeNode = Node("Basics\Command (extended)")
        ' The CAD group still has its two modules, so the drop copied the module instead of moving
        ' it.
        Assert.Equal(1, ui.TREE_AcScriptModulesLoaded.Nodes(0).Nodes.Count - 1)
        ' Clearing the selection first makes setting it raise the selection change even if copy
        ' was already selected; on that first selection the node gets its function object.
        tree.SelectedNode = Nothing
        tree.SelectedNode = copy
        Assert.IsType(Of AcScriptObjects_AcadCommandExtended)(copy.Tag)
        Assert.Same(copy.Tag, ui.PG_DrawFuncDetails.SelectedObject)
        Assert.True(ui.UnsavedChangesExist)
    End Sub

    <Fact>
    Public Sub TreeEditing_newCopyRenameMoveDelete()
        Click("PIC_ShowHideDetails_HIDE_Click")
        ' Edit mode does not start while the details panel is hidden; with it shown, the same
        ' click starts it.
        Click("MenPop1_ItemStartEditMode_Click")
        Assert.False(tree.EditMode)
        Click("PIC_ShowHideDetails_SHOW_Click")
        Click("MenPop1_ItemStartEditMode_Click")
        Assert.True(tree.EditMode)
        tree.SelectedNode = Node("Basics")
        Click("MenPop2_ItemNew_Click")
        Assert.Equal("<New Group/Folder>", Node("Basics").LastNode.Text)
        Assert.True(ui.UnsavedChangesExist)
        tree.SelectedNode = Node("Basics\Lines")
        Click("MenPop2_ItemCopy_Click")
        ' The copy is inserted right after the original, at index 1.
        Dim copy As TreeNode = Node("Basics").Nodes(1)
        Assert.Equal("Lines", copy.Text)
        ' Renaming the copy changes only its own function; the original keeps Lines, so the copy
        ' has its own Tag object.
        CallPrivate(ui, "TREE_DrawFunctions_UCNodeAfterLabelEdit", tree, New NodeLabelEditEventArgs(copy, "Walls"))
        Assert.Equal("Walls", DirectCast(copy.Tag, CBoxBase).UserDef_FunctionName)
        Assert.Equal("Lines", DirectCast(Node("Basics\Lines").Tag, CBoxBase).UserDef_FunctionName)
        Dim target As TreeNode = Node("HMap Line")
        Dim at As Drawing.Point = tree.PointToScreen(New Drawing.Point(target.Bounds.Left + 2, target.Bounds.Top + 2))
        Dim data As New DataObject
        data.SetData(GetType(TreeNode), Node("Basics\Door"))
        ' A Move drop onto HMap Line makes Door its child.
        tree.GetType.GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tree, {New DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Move, DragDropEffects.Move)})
        Assert.Equal("HMap Line\Door", Node("HMap Line\Door").FullPath)
        tree.SelectedNode = copy
        Click("MenPop2_ItemDelete_Click")
        ' The deleted node is detached, so its TreeView is Nothing.
        Assert.Null(copy.TreeView)
        Click("MenPop2_ItemFinishEditMode_Click")
        Assert.False(tree.EditMode)
        Click("PIC_ShowHideDetails_HIDE_Click")
    End Sub

    <Fact>
    Public Sub EnableDisable_childrenFollowAndTheColourShowsIt()
        ' Unchecking a folder disables the functions below it and greys their nodes.
        Node("Basics").Checked = False
        Dim lines As CBoxBase = DirectCast(Node("Basics\Lines").Tag, CBoxBase)
        Assert.False(lines.UserDef_FunctionEnabled)
        Assert.Equal(Drawing.Color.LightGray, Node("Basics\Lines").BackColor)
        Assert.True(ui.UnsavedChangesExist)
        tree.SelectedNode = Node("Basics\Lines")
        ' The menu toggles the selected function back on.
        Click("MenPop1_ItemEnableDisable_Click")
        Assert.True(lines.UserDef_FunctionEnabled)
        Node("HMap Line").Checked = False
        Assert.False(Node("HMap Line").Checked)
    End Sub

    <Fact>
    Public Sub CheckBoxes_shownWithTheFlagsOfTheFunctions()
        Dim shown As Boolean = tree.CheckBoxes
        DirectCast(Node("Basics\Door").Tag, CBoxBase).UserDef_FunctionEnabled = False
        ' Hidden first if already shown, so the next click always shows the boxes.
        If shown Then ui.MenPop1_ItemShowHideCheckbox.PerformClick()
        ui.MenPop1_ItemShowHideCheckbox.PerformClick()
        Assert.True(tree.CheckBoxes)
        Assert.True(My.MySettings.Default.TREE_ShowCheckBoxes)
        ' The boxes show each function's enabled flag, and showing them does not change Door's
        ' flag.
        Assert.False(Node("Basics\Door").Checked)
        Assert.True(Node("Basics\Lines").Checked)
        Assert.True(Node("HMap Line").Checked)
        Assert.False(DirectCast(Node("Basics\Door").Tag, CBoxBase).UserDef_FunctionEnabled)
        ' hidden again: no function changes
        ui.MenPop1_ItemShowHideCheckbox.PerformClick()
        Assert.False(tree.CheckBoxes)
        Assert.True(DirectCast(Node("Basics\Lines").Tag, CBoxBase).UserDef_FunctionEnabled)
        ' Showing and hiding the boxes marks nothing as unsaved.
        Assert.False(ui.UnsavedChangesExist)
    End Sub

    Private Function GridItem(ByVal Label As String) As GridItem
        ' The walk climbs to the root, collects every item depth first and returns the first with
        ' the label; First throws if no item has it.
        Dim root As GridItem = ui.PG_DrawFuncDetails.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim all As New List(Of GridItem)
        Dim walk As Action(Of GridItem) = Sub(g)
                                              all.Add(g)
                                              For Each c As GridItem In g.GridItems
                                                  walk(c)
                                              Next
                                          End Sub
        walk(root)
        Return all.First(Function(g) g.Label = Label)
    End Function

    Private Sub Change(ByVal Label As String, ByVal Value As Object)
        Dim item As GridItem = GridItem(Label)
        Dim old As Object = item.Value
        ' Setting through the descriptor raises no grid event, so the handler is called by hand
        ' with a fresh item and the old value.
        item.PropertyDescriptor.SetValue(ui.PG_DrawFuncDetails.SelectedObject, Value)
        CallPrivate(ui, "PG_DrawFuncDetails_PropertyValueChanged", ui.PG_DrawFuncDetails, New PropertyValueChangedEventArgs(GridItem(Label), old))
    End Sub

    <Fact>
    Public Sub PropertyGrid_showsTheFunction_andItsChangesReachTheNode()
        Dim lines As TreeNode = Node("Basics\Lines")
        tree.SelectedNode = lines
        ' Selecting a node expands the Function category and leaves Global collapsed.
        Assert.True(GridItem("Function").Expanded)
        Assert.False(GridItem("Global").Expanded)
        Change("01 Function Name", "Walls")
        Assert.Equal("Walls", lines.Text)
        Dim before As Integer = lines.ImageIndex
        Change("01 Command", "_.CIRCLE")
        ' A new command changes the node's icon.
        Assert.NotEqual(before, lines.ImageIndex)
        Change("02 Active", False)
        ' Deactivating the function unchecks and greys its node.
        Assert.False(lines.Checked)
        Assert.Equal(Drawing.Color.LightGray, lines.BackColor)
        Assert.True(ui.UnsavedChangesExist)
    End Sub

    <Fact>
    Public Sub Pickers_appendWhatIsPickedToTheSelectedProperty()
        Dim lines As AcScriptObjects_AcadCommandExtended = DirectCast(Node("Basics\Lines").Tag, AcScriptObjects_AcadCommandExtended)
        tree.SelectedNode = Node("Basics\Lines")
        ' The picker replaces the "*" instead of adding to it; each picker reads answers queued by
        ' TypeAhead.
        lines.LayerName = "*"
        ui.PG_DrawFuncDetails.SelectedGridItem = GridItem("02 Layer")
        CadHost.TypeAhead("A1", "A3", "A2", "")
        Click("bSelectLayerName_Click")
        Assert.Equal("Walls;Axes", lines.LayerName)
        CadHost.TypeAhead("50")
        Click("bSelectDetailLayerName_Click")
        ' The detail picker appends to the existing value, giving ";0" at the end.
        Assert.Equal("Walls;Axes;0", lines.LayerName)
        lines.TextStyleName = ""
        ui.PG_DrawFuncDetails.SelectedGridItem = GridItem("06 Text Style")
        CadHost.TypeAhead("A8")
        ' Each picker writes into the property selected in the grid, so block, attribute and
        ' entity-type picks all land in TextStyleName.
        Click("bSelectBlockName_Click")
        CadHost.TypeAhead("A7")
        Click("bSelectAttributName_Click")
        CadHost.TypeAhead("A4")
        Click("bSelectEntTypeName_Click")
        Assert.Equal("TableNUMBER;TEXT", lines.TextStyleName)
    End Sub

    <Fact>
    Public Sub AddToRibbon_addsARibbonFunction_andItsButtonRunsTheNode()
        Node("Basics\Lines").Text = "Wall line"
        tree.SelectedNode = Node("Basics\Wall line")
        Click("MenPop1_ItemAddToRibbon_Click")
        Dim button As TreeNode = Node("RIBBON\Panel 1\Wall line")
        ' The ribbon copy is a command function that runs the original node by its path.
        Assert.Equal("CBOX_COMMAND;Basics\Wall line;", DirectCast(button.Tag, AcScriptObjects_AcadCommandExtended).CommandStr)
        ' The handler is a private nested type, so it is created by reflection.
        Dim handlerType As Type = GetType(CBox_CadUserInterface).GetNestedType("CBoxRibbonCommandhandler", BindingFlags.NonPublic)
        Dim handler As Windows.Input.ICommand = DirectCast(Activator.CreateInstance(handlerType), Windows.Input.ICommand)
        ' the ribbon's button runs the ribbon function, which runs the node by its path
        Dim ribbonButton As New Bricscad.Windows.RibbonButton With {.CommandParameter = "CBox_COMMANDX ""RIBBON/Panel 1/Wall line"";"}
        ' CanExecute accepts a button whose parameter is a CBox_COMMANDX command with a quoted,
        ' slash-separated path.
        Assert.True(handler.CanExecute(ribbonButton))
        Assert.Contains("Executed: _.LINE\r", Cad.Capture(Sub()
                                                             handler.Execute(ribbonButton)
                                                             CadHost.RunCommand("")
                                                         End Sub))
        ' Tab and panel IDs take the TORTERIO_CBOX_ prefix and an upper-case name: Panel 1 becomes
        ' TORTERIO_CBOX_PANEL 1.
        Assert.Contains(Bricscad.Windows.ComponentManager.Ribbon.Tabs, Function(t) t.Id = "TORTERIO_CBOX_CBOX" AndAlso t.FindPanel("TORTERIO_CBOX_PANEL 1") IsNot Nothing)
        ' the ribbon can't be built here (its images need WPF): no rebuild stays pending
        CBox_CadUserInterface.RibbonIsOutdated = False
        ' An empty command run lets idle work pass now that no rebuild is pending.
        Cad.Run("")
    End Sub

    <Fact>
    Public Sub Settings_templateDrawingAndBlockPaths_reachTheCadTools()
        Dim template As String = Path.Combine(Cad.DataFolder, "Template.dwg")
        ui.TXT_TemplateDrawing.Text = Path.Combine(Cad.DataFolder, "Plan.dwg")
        ' The selection dialog is answered with the template path, which then reaches
        ' CBoxToolsCAD.
        Cad.Answering(Sub() ui.CMD_TemplateDrawing_Select.PerformClick(), template)
        Assert.Equal(template, CBoxToolsCAD.Settings_TemplateDrawing)
        ui.TXT_TemplateDrawing.Text = Path.Combine(Cad.DataFolder, "Start.DRF")
        ' A path that is not a drawing does not replace the stored template.
        Assert.Equal(template, My.MySettings.Default.TemplateDrawing)
        Dim blocks As String = Path.Combine(Cad.DataFolder, "Blocks")
        ' Block paths pass straight through to CBoxToolsCAD.
        ui.TXT_PathsToBlocks.Text = blocks
        Assert.Equal(blocks, CBoxToolsCAD.Settings_PathsToBlocks)
    End Sub

    <Fact>
    Public Sub About_supportRemoteAndActivation()
        Dim shown As List(Of String) = Cad.Answering(Sub() Click("CMD_AboutRemoteControl_Click"), "OK")
        ' Starting remote support fails here and shows an error message, answered with OK.
        Assert.Contains(shown, Function(t) t.Contains("Error starting remote support"))
        For i As Integer = 1 To 4
            Click("CMD_AboutActivate_Click")
        Next
        ' After four Activate clicks the button is disabled.
        Assert.False(ui.CMD_AboutActivate.Enabled)
        Click("CMD_AboutActivateAdvanced_Click")
        ' Advanced activation disables its own button and the auto-start box.
        Assert.False(ui.CMD_AboutActivateAdvanced.Enabled)
        Assert.False(ui.CHK_AutoStart.Enabled)
    End Sub

    <Fact>
    Public Sub DebugOutput_listsTheRunNewestFirst()
        ui.CHK_DebugOut.Checked = True
        Try
            Cad.Run("CBox_Command", "Basics\Lines")
            ' Single also checks that exactly one debug window is open.
            Dim window As F_DebugMessage = Application.OpenForms.OfType(Of F_DebugMessage).Single
            Dim text As String = window.TXT_Debug.Text
            ' Newest first: the disable entry, written later, stands above the handler start.
            Assert.True(text.IndexOf("QuiescentStateHandlerDisable") < text.IndexOf("QuiescentHandler Start (1)"))
            ' The oldest entry, "Start: ", is the last line.
            Assert.StartsWith("Start: ", text.Split({vbNewLine}, StringSplitOptions.None).Last)
        Finally
            ' Switched off in Finally so later runs write no debug output.
            ui.CHK_DebugOut.Checked = False
        End Try
    End Sub
End Class
