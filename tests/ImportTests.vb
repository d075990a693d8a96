Imports TORTERIO.CBox
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

''' <summary>Importing drawing functions: from the drawing's objects, drawing files, block files, scripts, HMap files and tool palettes.</summary>
<Collection("CAD")>
Public Class ImportTests

    Private ReadOnly ui As UC_CBoxMain
    Private ReadOnly tree As TORTERIO.TORTERIOTreeView

    ''' <summary>
    ''' Every test opens Plan.dwg afresh and empties the shared tree, so assertions on top-level
    ''' nodes see only what that test imported.
    ''' </summary>
    Public Sub New()
        Cad.Start("Plan.dwg")
        ui = Cad.Palette()
        tree = ui.TREE_DrawFunctions
        tree.Nodes.Clear()
    End Sub

    ''' <summary>
    ''' The texts keep the tree's order, so the array comparisons below also check the sort order of
    ''' the nodes.
    ''' </summary>
    Private Function Texts(ByVal Nodes As TreeNodeCollection) As String()
        Return Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
    End Function

    <Fact>
    Public Sub Command_importsThePickfirstSelectionByLayerAndType()
        ' A7 is left out of the selection, and the command below imports the objects still
        ' selected when it starts.
        Cad.Run("SELECT A1 A2 A3 A4 A5 A6 A8 A9")
        Cad.Run("CBox_DrawFuncsFromEntities")
        Dim root As TreeNode = At(tree.Nodes, "CurrentDrawingEntities")
        Assert.Equal({"Axes", "Furniture", "Texts", "Walls"}, Texts(root.Nodes))
        Assert.Equal({"Chair", "Table"}, Texts(At(root.Nodes, "Furniture").Nodes))
        Assert.Equal({"Hatch", "Line"}, Texts(At(root.Nodes, "Walls").Nodes))
        Dim line As AcScriptObjects_AcadCommandExtended = DirectCast(At(root.Nodes, "Walls", "Line").Tag, AcScriptObjects_AcadCommandExtended)
        Assert.Equal("_.LINE", line.CommandStr)
        Assert.Equal("Walls", line.LayerName)
        Assert.Equal(1S, line.EntColor.ColorIndex)
        Assert.Equal(Teigha.DatabaseServices.LineWeight.LineWeight050, line.EntLineweight)
        Assert.NotNull(line.UserDef_FunctionTreeIconImageSmall)
        ' Text objects get one more level than other objects below their layer and type.
        Assert.Equal("_.TEXT", DirectCast(At(root.Nodes, "Texts", "DBText", "Notes").Tag, AcScriptObjects_AcadCommandExtended).CommandStr)
        Dim chair As AcScriptObjects_CADBLOCK_BlockInsert = DirectCast(At(root.Nodes, "Furniture", "Chair").Tag, AcScriptObjects_CADBLOCK_BlockInsert)
        ' A block insert keeps the full path of the drawing it came from, its scale and its
        ' rotation in degrees, which is compared to six decimal places.
        Assert.Equal(Path.Combine(Cad.DataFolder, "Plan.dwg"), chair.BlockSourceDwgFile)
        Assert.Equal(2.0, chair.Scale)
        Assert.Equal(90.0, chair.Rotation, 6)
        Assert.True(At(root.Nodes, "Furniture", "Chair").ImageIndex >= 0)
    End Sub

    <Fact>
    Public Sub Buttons_askForTheObjects_byTypeOrStructured()
        ' Selecting the new node makes the button's import go below Mine.
        tree.SelectedNode = tree.Nodes.Add("Mine")
        ' The typed-ahead text answers the object prompt that the button opens.
        CadHost.TypeAhead("A1 A3")
        CallPrivate(ui, "CMD_Import_SelectObjectsFromEditor_Click", ui.CMD_Import_SelectObjectsFromEditor, EventArgs.Empty)
        Assert.Equal({"Circle (Axes)", "Line (Walls)"}, Texts(At(tree.Nodes, "Mine").Nodes))
        ' its line weight 35 is saved and read back
        Dim saved As String = Path.Combine(Path.GetTempPath, "CBox_" & Guid.NewGuid.ToString("N") & ".DRF")
        Assert.True(DrawFuncNodeConfig.exportConfigToFileXML(saved, False, tree, ui.PAN_QuickCommands, ""))
        Dim back As New TORTERIO.TORTERIOTreeView(Nothing, Nothing)
        Assert.True(DrawFuncNodeConfig.importConfigFromFile(saved, back, Nothing, New TextBox))
        ' The line weight must survive both the export and the import into a detached tree.
        Assert.Equal(Teigha.DatabaseServices.LineWeight.LineWeight035, DirectCast(At(back.Nodes, "Mine", "Circle (Axes)").Tag, AcScriptObjects_AcadCommandExtended).EntLineweight)
        CadHost.TypeAhead("A3")
        ' Importing by layer and object type builds a layer node with a type node below it under
        ' Mine.
        CallPrivate(ui, "MenPop2_ItemImportFromGeom_byLayerAndByObjecttype_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Circle", At(tree.Nodes, "Mine", "Axes").Nodes(0).Text)
        ' An empty answer selects nothing, which is reported as a message and not as an error.
        CadHost.TypeAhead("")
        Assert.Contains("No objects selected", Messages(Sub() CallPrivate(ui, "MenPop2_ItemImportFromGeom_byObjectType_Click", Nothing, EventArgs.Empty)))
    End Sub

    <Fact>
    Public Sub DrawingFiles_fromTheDialog_andDraggedFromTheCadProgram()
        ' For Template.dwg the test expects no nodes at all to be added.
        Cad.Answering(Sub() CallPrivate(ui, "MenPop2_ItemImportFromFileDXX_Click", Nothing, EventArgs.Empty), Path.Combine(Cad.DataFolder, "Template.dwg"))
        Assert.Empty(tree.Nodes)
        Cad.Answering(Sub() CallPrivate(ui, "CMD_Import_SelectObjectsFromDwgFiles_Click", Nothing, EventArgs.Empty), Path.Combine(Cad.DataFolder, "Plan.dwg"))
        Assert.Contains("Walls", Texts(At(tree.Nodes, "CurrentDrawingEntities").Nodes))
        tree.Nodes.Clear()
        Dim data As New DataObject
        Dim dwg As String = Path.Combine(Cad.DataFolder, "Plan.dwg")
        ' The drag data carries the drawing path in UTF-16, padded with null characters to 260
        ' characters, under the CAD program's own data format name.
        data.SetData("AutoCAD.r22", New MemoryStream(Text.Encoding.Unicode.GetBytes(dwg.PadRight(260, ChrW(0)))))
        ' The key state and coordinates are zero, and copy is both the allowed and the chosen
        ' effect.
        CallPrivate(ui, "TREE_DrawFunctions_UCDragDrop", tree, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Contains("Axes", Texts(At(tree.Nodes, "CurrentDrawingEntities").Nodes))
    End Sub

    <Fact>
    Public Sub BlockFiles_fromAFolder_groupedByTheirFolders()
        ' The template drawing setting is shared by the whole session; it is cleared before the
        ' folder is dropped.
        CBoxToolsCAD.Settings_TemplateDrawing = ""
        Dim blocks As String = Path.Combine(Cad.DataFolder, "Blocks")
        ' With no target node, the folder's drawings go under DrawingsFromFilesystem, grouped by
        ' their subfolders, and each one keeps its full file path as the block name.
        CallPrivate(ui, "TREE_DrawFunctions_UCTreeViewDropGot_FileSystem", Nothing, {blocks})
        Dim root As TreeNode = At(tree.Nodes, "DrawingsFromFilesystem")
        Dim d90 As TreeNode = At(root.Nodes, "Blocks", "Doors", "D90")
        Assert.Equal(Path.Combine(blocks, "Doors", "D90.dwg"), DirectCast(d90.Tag, AcScriptObjects_CADBLOCK_BlockInsert).BlockName)
        Assert.True(d90.ImageIndex >= 0)
        tree.Nodes.Clear()
        ' the folder dialog starts two folders above the add-in folder: the tests' folder
        Cad.Answering(Sub() Cad.Run("CBox_DrawFuncsFromDWGFiles"), "OK")
        Dim leaf As TreeNode = At(tree.Nodes, "DrawingsFromFilesystem")
        While leaf.Nodes.Count > 0
            leaf = leaf.Nodes(0)
        End While
        ' The walk follows the first child down to a leaf; W120 has no icon, unlike D90 above.
        Assert.Equal("W120", leaf.Text)
        Assert.True(leaf.ImageIndex < 0)
    End Sub

    <Fact>
    Public Sub DroppedScriptsAndHMapFiles_addTheirFunctions()
        ' Both files are dropped in one call; a bad script line is reported, while the script's
        ' remaining lines still become functions.
        Dim output As String = Messages(Sub() CallPrivate(ui, "TREE_DrawFunctions_UCTreeViewDropGot_FileSystem", Nothing, {Path.Combine(Cad.DataFolder, "Scripts.ISHACSCR"), Path.Combine(Cad.DataFolder, "HMapFunctions.xml")}))
        Assert.Contains("Error reading Script-Line", output)
        Assert.Equal({"Command (extended)", "Insert Block"}, Texts(At(tree.Nodes, "Scripts").Nodes))
        Assert.Equal("_.CIRCLE", DirectCast(At(tree.Nodes, "Scripts").Nodes(0).Tag, AcScriptObjects_AcadCommandExtended).CommandStr)
        Dim pipe As TreeNode = At(tree.Nodes, "HMapFunctions", "Water", "Pipes", "Pipe")
        Assert.Equal("Polylinie", DirectCast(pipe.Tag, HMapDrawFunc).FunctionName)
        ' A PNG file on its own is neither a usable file nor a folder, so nothing is imported.
        Assert.Contains("No valid files/directories found", Messages(Sub() CallPrivate(ui, "TREE_DrawFunctions_UCTreeViewDropGot_FileSystem", Nothing, {Path.Combine(Cad.DataFolder, "Palette", "line.png")})))
    End Sub

    <Fact>
    Public Sub ToolPalette_becomesFunctions_leavingOutWhatItCantUse()
        Dim folder As String = Path.Combine(Path.GetTempPath, "CBoxXtp_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Palette"))
        File.Copy(Path.Combine(Cad.DataFolder, "Palette", "line.png"), Path.Combine(folder, "Palette", "line.png"))
        Dim xtp As String = Path.Combine(folder, "Palette.xtp")
        ' The palette and its icon are copied to a temporary folder, and the relative source file
        ' is made into a full path to Template.dwg.
        File.WriteAllText(xtp, File.ReadAllText(Path.Combine(Cad.DataFolder, "Palette.xtp")).Replace("<SourceFile>Template.dwg", "<SourceFile>" & Path.Combine(Cad.DataFolder, "Template.dwg")))
        Dim output As String = Messages(Sub() Cad.Answering(Sub() CallPrivate(ui, "MenPop2_ItemImportFromFileXTP_Click", Nothing, EventArgs.Empty), xtp))
        ' The text of the one palette node itself contains a backslash.
        Dim palette As TreeNode = At(tree.Nodes, "Palettes\Drafting")
        Dim line As AcScriptObjects_AcadCommandExtended = DirectCast(At(palette.Nodes, "LINE").Tag, AcScriptObjects_AcadCommandExtended)
        Assert.Equal("*_LINE", line.CommandStr)
        Assert.Equal("Walls", line.LayerName)
        Assert.Equal("Dashed", line.EntLinetypeName)
        Dim door As AcScriptObjects_CADBLOCK_BlockInsert = DirectCast(At(palette.Nodes, "Big Door").Tag, AcScriptObjects_CADBLOCK_BlockInsert)
        Assert.Equal(90.0, door.Rotation, 6)
        ' Only two tools become functions; the others are left out and each is reported in the
        ' output checked below.
        Assert.Equal(2, palette.Nodes.Count)
        Assert.Contains("Diesel-Macros", output)
        Assert.Contains("invalid filename", output)
        Assert.Contains("unidentified structure", output)
        Assert.Contains("Invalid file", Messages(Sub() DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromXTPFiles(Path.Combine(folder, "None.xtp"), tree, MsgTypes.All)))
        File.WriteAllText(Path.Combine(folder, "Bad.xtp"), "no palette")
        ' A file whose content cannot be read as a palette gives the generic error message.
        Assert.Contains("Unknown error reading/importing file", Messages(Sub() DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromXTPFiles(Path.Combine(folder, "Bad.xtp"), tree, MsgTypes.All)))
    End Sub
End Class
