Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports TORTERIO.CBox

''' <summary>Running drawing functions: drop on the drawing, Execute, CBox_Command(X), reuse, and what the functions do.</summary>
<Collection("CAD")>
Public Class RunTests

    ''' <summary>
    ''' The palette control of the current load, taken after Cad.Palette in the constructor.
    ''' </summary>
    Private ReadOnly ui As UC_CBoxMain

    ''' <summary>
    ''' Every test reopens Plan.dwg, reloads the tree and resets the settings, so nodes a test adds
    ''' or disables and the drop mode it sets do not reach the next test.
    ''' </summary>
    Public Sub New()
        Cad.Start("Plan.dwg")
        ui = Cad.Palette()
        Cad.LoadTree()
        CBoxToolsCAD.Settings_TemplateDrawing = Path.Combine(Cad.DataFolder, "Template.dwg")
        ' With the trailing "\..." kept in the value, findBlockByName finds D90 in the Doors
        ' subfolder of Blocks.
        CBoxToolsCAD.Settings_PathsToBlocks = Path.Combine(Cad.DataFolder, "Blocks") & "\..."
        CBoxLoad.DragDrop_DropTarget.OnDropHandlingVersion = 0
    End Sub

    Private Function Node(ByVal FullPath As String) As TreeNode
        ' Paths use backslashes: "Basics\Lines" splits into {"Basics", "Lines"}, walked down from
        ' the top-level nodes.
        Return Cad.At(ui.TREE_DrawFunctions.Nodes, FullPath.Split("\"c))
    End Function

    Private Sub Mouse(ByVal Handler As String, ByVal N As TreeNode)
        Dim at As Drawing.Rectangle = N.Bounds
        ' The point sits 2 pixels right of the node's left edge at its vertical middle; bounds
        ' (10, 40, 80, 16) give (12, 48), so the handler's hit test lands on this node.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, at.Left + 2, at.Top + at.Height \ 2, 0)
        ' The handlers are private, so they are called by reflection with the tree as sender, as a
        ' real mouse event would.
        ui.GetType.GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ui, {ui.TREE_DrawFunctions, e})
    End Sub

    Private Function Drag(ByVal N As TreeNode) As String
        Return Cad.Capture(Sub()
                               ' MouseDown then MouseMove on the same node starts the drag that
                               ' runs the node on the drawing.
                               Mouse("TREE_DrawFunctions_MouseDown", N)
                               Mouse("TREE_DrawFunctions_MouseMove", N)
                               ' The empty command run happens inside the capture, so the output
                               ' of the run is caught too.
                               CadHost.RunCommand("")
                           End Sub)
    End Function

    <Fact>
    Public Sub Drop_runsTheFolderItsFunctionsOneAfterTheOther()
        Dim output As String = Drag(Node("Basics"))
        ' The pattern needs Command (extended) to finish, with its time in seconds to two
        ' decimals, before Insert Block starts: the folder's functions run one after the other in
        ' tree order.
        Assert.Matches("Starting Command \(extended\)[\s\S]*Finished: 'Command \(extended\)' \(\d+\.\d\ds\)[\s\S]*Starting Insert Block", output)
        ' VB strings have no escapes, so "\r" is a backslash and an r, just as they appear in the
        ' output.
        Assert.Contains("Executed: _.LINE\r", output)
        Assert.Contains("Executed: (command ""_.-INSERT"" ""Door"" pause ""2"" """" ""90"")", output)
    End Sub
    ''' <summary>
    ''' Node key and text are both Text and the Tag is the function; expanding the parent makes the
    ''' new node visible, so it has bounds for the mouse helpers.
    ''' </summary>
    Private Function Add(ByVal Parent As TreeNode, ByVal Text As String, ByVal Func As Object) As TreeNode
        Dim n As TreeNode = Parent.Nodes.Add(Text, Text)
        n.Tag = Func
        Parent.ExpandAll()
        Return n
    End Function

    <Fact>
    Public Sub Drop_leavesOutDisabledSubtreesAndHMapNodes()
        ' Disabling Lines leaves out its whole subtree, so the CIRCLE child added below it never
        ' runs.
        DirectCast(Node("Basics\Lines").Tag, CBoxBase).UserDef_FunctionEnabled = False
        Add(Node("Basics\Lines"), "Below", New AcScriptObjects_AcadCommandExtended With {.CommandStr = "_.CIRCLE"})
        ' An HMap node under the dropped folder is left out of the run even though nothing
        ' disables it.
        Add(Node("Basics"), "HMap", New HMapDrawFunc With {.FunctionName = "Kreis"})
        Dim output As String = Drag(Node("Basics"))
        Assert.DoesNotContain("_.LINE", output)
        Assert.DoesNotContain("CIRCLE", output)
        Assert.Contains("Starting Insert Block", output)
    End Sub

    <Fact>
    Public Sub Drop_inMode1_startsAtTheNextIdle()
        ' In mode 1 the drop only queues the run: nothing starts during the drag, and the next
        ' empty command run executes Lines.
        CBoxLoad.DragDrop_DropTarget.OnDropHandlingVersion = 1
        Dim output As String = Cad.Capture(Sub()
                                               Mouse("TREE_DrawFunctions_MouseDown", Node("Basics\Lines"))
                                               Mouse("TREE_DrawFunctions_MouseMove", Node("Basics\Lines"))
                                           End Sub)
        Assert.DoesNotContain("Starting", output)
        Assert.Contains("Executed: _.LINE\r", Cad.Run(""))
    End Sub

    <Fact>
    Public Sub Command_runsTheFunctionsOfAPath()
        ' The lookup ignores case and accepts forward slashes and surrounding quotes:
        ' "basics/LINES" reaches Basics\Lines, and only that node runs, not its sibling Insert
        ' Block.
        Dim output As String = Cad.Run("CBox_Command", """basics/LINES""")
        Assert.Contains("Executed: _.LINE\r", output)
        Assert.DoesNotContain("Insert Block", output)
        Assert.Contains("Path not found", Cad.Run("CBox_Command", "Basics\Nothing"))
        ' Empty input is rejected before any lookup.
        Assert.Contains("No (valid) path entered", Cad.Run("CBox_Command", ""))
    End Sub

    <Fact>
    Public Sub CommandX_runsAfterTheCommandEnds()
        Dim output As String = Cad.Run("CBox_CommandX", "Basics")
        ' The regex doubles the backslash to match the literal "\r", and requires LINE to run
        ' before the INSERT.
        Assert.Matches("Executed: _\.LINE\\r[\s\S]*Executed: \(command ""_\.-INSERT""", output)
    End Sub

    <Fact>
    Public Sub Execute_andReuse_runTheNodeAgain()
        ' The node is run through the context menu's Execute handler; CBox_CommandReuse then runs
        ' the same node again.
        ui.TREE_DrawFunctions.SelectedNode = Node("HMap Line")
        Dim output As String = Cad.Capture(Sub()
                                               CallPrivate(ui, "MenPop1_ItemExecute_Click", Nothing, EventArgs.Empty)
                                               CadHost.RunCommand("")
                                           End Sub)
        Assert.Contains("Executed: (command ""_.LINE"" )\r", output)
        Assert.Contains("Executed: (command ""_.LINE"" )\r", Cad.Run("CBox_CommandReuse"))
    End Sub

    <Fact>
    Public Sub CommandFunction_setsItsPropertiesCurrentFirst()
        Cad.Run("CBox_Command", "Basics\Lines")
        ' Before its command runs, Lines makes its own layer, colour and lineweight current.
        Assert.Equal("Walls", Application.GetSystemVariable("CLAYER"))
        Assert.Equal("1", Application.GetSystemVariable("CECOLOR"))
        Assert.Equal(50, Application.GetSystemVariable("CELWEIGHT"))
    End Sub

    <Fact>
    Public Sub BlockFunction_takesTheBlockFromABlockFileOrItsSourceDrawing()
        ' doc is the drawing whose database is searched for block definitions after the inserts.
        Dim doc = CadHost.OpenDocument(Nothing)
        ' a template whose model space holds more than its blocks
        CBoxToolsCAD.Settings_TemplateDrawing = Path.Combine(Path.GetTempPath, "CBox_" & Guid.NewGuid.ToString("N") & ".dwg")
        File.WriteAllText(CBoxToolsCAD.Settings_TemplateDrawing, File.ReadAllText(Path.Combine(Cad.DataFolder, "Template.dwg")) & "CIRCLE" & vbLf & "TEXT" & vbLf)
        ' Door is inserted first, so its definition exists for the checks below.
        Cad.Run("CBox_Command", "Basics\Door")
        Add(Node("Basics"), "D90", New AcScriptObjects_CADBLOCK_BlockInsert With {.BlockName = "D90", .AttDia = False})
        Add(Node("Basics"), "Chair", New AcScriptObjects_CADBLOCK_BlockInsert With {.BlockName = "Chair", .BlockSourceDwgFile = Path.Combine(Cad.DataFolder, "Plan.dwg")})
        Dim output As String = Cad.Run("CBox_Command", "Basics\D90")
        ' With AttDia False the insert uses three pauses and ATTDIA is set to 0.
        Assert.Contains("Executed: (command ""_.-INSERT"" ""D90"" pause pause """" pause)", output)
        Assert.Equal(0, Application.GetSystemVariable("ATTDIA"))
        Assert.Contains("Executed: (command ""_.-INSERT"" ""Chair""", Cad.Run("CBox_Command", "Basics\Chair"))
        Using tr = doc.Database.TransactionManager.StartTransaction
            ' a block file is the block; a drawing that defines the block gives just that block
            Assert.Equal(2, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(tr, doc.Database, "D90", Teigha.DatabaseServices.OpenMode.ForRead).Count)
            Assert.Single(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(tr, doc.Database, "Chair", Teigha.DatabaseServices.OpenMode.ForRead))
            Assert.Single(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(tr, doc.Database, "Door", Teigha.DatabaseServices.OpenMode.ForRead))
        End Using
        Add(Node("Basics"), "Nowhere", New AcScriptObjects_CADBLOCK_BlockInsert With {.BlockName = "Nowhere"})
        ' A block found nowhere gets the not-found reply instead of an insert.
        Assert.Contains("Block 'Nowhere' not found", Cad.Run("CBox_Command", "Basics\Nowhere"))
    End Sub

    <Fact>
    Public Sub HMapFunctions_sendTheirLisp()
        Add(Node("Basics"), "PL", New HMapDrawFunc With {.FunctionName = "Polylinie"})
        Add(Node("Basics"), "Win", New HMapDrawFunc With {.FunctionName = "Block einfügen", .BlockName = "Window"})
        ' The Lisp is compared with its exact spacing; the polyline gets two pauses, the insert
        ' the block name.
        Assert.Contains("Executed: (command ""_.PLINE""  pause  pause   """"  )\r", Cad.Run("CBox_Command", "Basics\PL"))
        Assert.Contains("Executed: (command ""_.INSERT"" ""Window"" )\r", Cad.Run("CBox_Command", "Basics\Win"))
    End Sub

    <Fact>
    Public Sub FalseIf_skipsTheNodesBelowIt()
        ' Checks is added at the top level, so dropping it runs only the nodes built here.
        Dim checks As TreeNode = ui.TREE_DrawFunctions.Nodes.Add("Checks", "Checks")
        ' TestModuleIf is an IF whose executeFunction returns False, so the run skips the node
        ' below it.
        Dim ifNode As TreeNode = Add(checks, "If", New TestModuleIf)
        Add(ifNode, "Skipped", New AcScriptObjects_AcadCommandExtended With {.CommandStr = "_.ARC"})
        ' a sibling whose name begins with the IF's name is not below it
        Add(checks, "If not below", New AcScriptObjects_AcadCommandExtended With {.CommandStr = "_.ELLIPSE"})
        Add(checks, "After", New AcScriptObjects_AcadCommandExtended With {.CommandStr = "_.CIRCLE"})
        Dim output As String = Drag(checks)
        Assert.DoesNotContain("_.ARC", output)
        Assert.Contains("Executed: _.ELLIPSE", output)
        Assert.Contains("Executed: _.CIRCLE", output)
    End Sub

    <Fact>
    Public Sub DisabledAndMissingBase_areReported()
        DirectCast(Node("Basics\Lines").Tag, CBoxBase).UserDef_FunctionEnabled = False
        ' TestModuleNeedsBase keeps the display name Test IF, so the message names 'Test IF' and
        ' GIS-Base.
        Add(Node("Basics"), "Gis", New TestModuleNeedsBase)
        ' Running the folder reports the disabled Lines by name instead of passing over it
        ' silently.
        Dim output As String = Cad.Run("CBox_Command", "Basics")
        Assert.Contains("Disabled: 'Lines'", output)
        Assert.Contains("GIS-Base necessary to run the module 'Test IF'", output)
    End Sub

    <Fact>
    Public Sub FindBlockByName_tellsWhereABlockIs()
        Cad.Start("Plan.dwg")
        ' Chair is in the open drawing, so only its name comes back.
        Assert.Equal("Chair", CBoxToolsCAD.findBlockByName("Chair", True, True, "?"))
        ' D90 is found as a block file under the block paths, so its full file path comes back.
        Assert.Equal(Path.Combine(Cad.DataFolder, "Blocks", "Doors", "D90.dwg"), CBoxToolsCAD.findBlockByName("D90", True, True, "?"))
        ' Door is in the template drawing: the answer is the template path and the name between
        ' semicolons.
        Assert.Equal(";" & CBoxToolsCAD.Settings_TemplateDrawing & ";Door;", CBoxToolsCAD.findBlockByName("Door", True, True, "?"))
        ' With the third argument False the template is not searched, and the given default "?"
        ' comes back.
        Assert.Equal("?", CBoxToolsCAD.findBlockByName("Door", True, False, "?"))
    End Sub
End Class
