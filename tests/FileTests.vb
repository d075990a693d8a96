Imports TORTERIO.CBox

''' <summary>Configuration files (.drf): open, save, save as, history, drop.</summary>
<Collection("CAD")>
Public Class FileTests

    ''' <summary>
    ''' The palette is the one Cad.Palette keeps for the whole CAD session, so its tree, history and
    ''' flags carry over from earlier tests unless reset here.
    ''' </summary>
    Private ReadOnly ui As UC_CBoxMain
    ''' <summary>
    ''' xUnit makes a new class instance for each test, so every test gets its own empty temporary
    ''' folder and copies never collide.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath, "CBoxFiles_" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Cad.Start registers commands only on its first call but opens a fresh drawing every time;
    ''' clearing UnsavedChangesExist keeps a flag left by an earlier test from adding an
    ''' unsaved-modifications question that would take one of the queued answers.
    ''' </summary>
    Public Sub New()
        Cad.Start()
        ui = Cad.Palette()
        ui.UnsavedChangesExist = False
        Directory.CreateDirectory(folder)
    End Sub

    ''' <summary>
    ''' File.Copy is called without overwrite, so each Name can be used only once per test; a second
    ''' copy under the same name throws.
    ''' </summary>
    Private Function Copy(ByVal DataFile As String, ByVal Name As String) As String
        Dim target As String = Path.Combine(folder, Name)
        File.Copy(Path.Combine(Cad.DataFolder, DataFile), target)
        Return target
    End Function

    ''' <summary>A copy of a data configuration whose first entry can't be read.</summary>
    Private Function WithUnreadableEntry(ByVal DataFile As String, ByVal Name As String) As String
        Dim target As String = Copy(DataFile, Name)
        ' The replacement puts a DrawFuncNode holding plain text right after the opening
        ' DrawFuncNodes tag, making it the first entry; the entries after it stay untouched.
        File.WriteAllText(target, File.ReadAllText(target).Replace("<DrawFuncNodes>", "<DrawFuncNodes><DrawFuncNode>not xml</DrawFuncNode>"))
        Return target
    End Function

    <Fact>
    Public Sub OpenDialog_loadsTheFile_andPutsItFirstInTheHistory()
        Dim a As String = Copy("Start.DRF", "A.DRF")
        Dim b As String = Copy("Missing.DRF", "B.DRF")
        ' The limit is set to 1 yet two history entries are expected below; the Finally block sets
        ' it back to 10 for the other tests.
        My.MySettings.Default.ConfigFilesHistoricalMaxCount = 1
        Try
            ' The two Nothing arguments fill the click handler's sender and event arguments; the
            ' only window, the file dialog, gets a's full path as its file name.
            Cad.Answering(Sub() CallPrivate(ui, "CMD_DrawFuncSettings_ConfigFileSelect_Click", Nothing, Nothing), a)
            Assert.Equal("Basics", ui.TREE_DrawFunctions.Nodes(0).Text)
            ui.UnsavedChangesExist = True
            ' The answers are matched to windows in opening order, so the file dialog opens first
            ' and gets b, and then the unsaved-modifications question gets No; the tree still
            ' loads b.
            Dim asked As List(Of String) = Cad.Answering(Sub() CallPrivate(ui, "CMD_DrawFuncSettings_ConfigFileSelect_Click", Nothing, Nothing), b, "No")
            Assert.Contains(asked, Function(t) t.Contains("unsaved modifications"))
            Assert.Equal("Other", ui.TREE_DrawFunctions.Nodes(0).Text)
            ' The history holds full paths, newest first, each one followed by a semicolon.
            Assert.Equal(b & ";" & a & ";", My.MySettings.Default.ConfigFilesHistorical)
            Assert.False(ui.UnsavedChangesExist)
            ' typed into the history box up to an existing file: asked once, whatever the answer
            ui.UnsavedChangesExist = True
            ' Two answers are queued, but Assert.Single shows that only one window opens, with no
            ' file dialog, and the second No stays unused.
            asked = Cad.Answering(Sub() ui.COMB_ConfigCurrentAndHistory.Text = a, "No", "No")
            Assert.Single(asked)
            Assert.Equal("Basics", ui.TREE_DrawFunctions.Nodes(0).Text)
            Assert.Equal(a & ";" & b & ";", My.MySettings.Default.ConfigFilesHistorical)
            ' Called with both flags False, getConfigFileName returns the path of the
            ' configuration now loaded.
            Assert.Equal(a, CallPrivate(ui, "getConfigFileName", False, False))
        Finally
            My.MySettings.Default.ConfigFilesHistoricalMaxCount = 10
        End Try
    End Sub

    <Fact>
    Public Sub ModuleNotInstalled_keepsItsNodeMarked()
        ' Missing.DRF names a module that is not installed, so its Survey node is loaded but
        ' marked with the unavailable colour and tooltip.
        Cad.LoadTree("Missing.DRF")
        Dim survey As TreeNode = ui.TREE_DrawFunctions.Nodes("Other").Nodes("Survey")
        Assert.Equal(CBoxBase.pTreeNodeColor_DllUnavailable_Color, survey.ForeColor)
        Assert.Equal("Module not installed/available ('MISSING')", survey.ToolTipText)
    End Sub

    <Fact>
    Public Sub Save_writesTheTree_keepingThePreviousFileAsBackup()
        Dim a As String = Copy("Start.DRF", "Save.DRF")
        ' This makes a the current file, so the save below writes to it and not to a file left by
        ' another test.
        CallPrivate(ui, "COMB_FullFileNameChanged", a)
        ui.TREE_DrawFunctions.Nodes.Add("Added")
        ui.UnsavedChangesExist = True
        ' The backup takes the file's name with the extension DRK and holds the content from
        ' before this save, which here is the untouched Start.DRF.
        ui.CMD_DrawFunc_SaveTree_Click(ui.CMD_DrawFunc_SaveTree, EventArgs.Empty)
        Assert.False(ui.UnsavedChangesExist)
        Assert.Contains("Added", File.ReadAllText(a))
        Assert.Equal(File.ReadAllText(Path.Combine(Cad.DataFolder, "Start.DRF")), File.ReadAllText(Path.Combine(folder, "Save.DRK")))
        ' A second save with Nothing arguments also writes to the current file and refreshes the
        ' backup, which now holds the version containing Added.
        ui.CMD_DrawFunc_SaveTree_Click(Nothing, Nothing)
        Assert.Contains("Added", File.ReadAllText(Path.Combine(folder, "Save.DRK")))
        ' a backup that can't be made cancels the save: the file stays as it was
        File.Delete(Path.Combine(folder, "Save.DRK"))
        ' A folder at the backup path makes the backup fail; the save must then leave the file as
        ' it was and keep the unsaved flag set.
        Directory.CreateDirectory(Path.Combine(folder, "Save.DRK"))
        ui.TREE_DrawFunctions.Nodes.Add("Not saved")
        ui.UnsavedChangesExist = True
        Assert.Contains("error creating BAK", Messages(Sub() ui.CMD_DrawFunc_SaveTree_Click(Nothing, Nothing)))
        Assert.DoesNotContain("Not saved", File.ReadAllText(a))
        Assert.True(ui.UnsavedChangesExist)
    End Sub

    <Fact>
    Public Sub SaveAs_theSelectedNodeOnly_orTheWholeTree()
        Dim a As String = Copy("Start.DRF", "Current.DRF")
        CallPrivate(ui, "COMB_FullFileNameChanged", a)
        ui.TREE_DrawFunctions.SelectedNode = ui.TREE_DrawFunctions.Nodes("HMap Line")
        Dim part As String = Path.Combine(folder, "Part.DRF")
        ' The SaveTreeNewName sender first asks what to save; Save selected Item writes only the
        ' HMap Line node, and the current file name stays a.
        Cad.Answering(Sub() ui.CMD_DrawFunc_SaveTree_Click(ui.CMD_DrawFunc_SaveTreeNewName, EventArgs.Empty), "Save selected Item", part)
        Assert.Contains("HMap Line", File.ReadAllText(part))
        Assert.DoesNotContain("Basics", File.ReadAllText(part))
        Assert.Equal(a, ui.COMB_ConfigCurrentAndHistory.Text)
        Dim whole As String = Path.Combine(folder, "Whole.DRF")
        ' Save ALL writes the whole tree and makes the new file the current one, as the next
        ' assertion shows.
        Cad.Answering(Sub() CallPrivate(ui, "MenPop1_ItemSaveAs_Click", ui.MenPop1_ItemSaveAs, EventArgs.Empty), "Save ALL", whole)
        Assert.Contains("Basics", File.ReadAllText(whole))
        Assert.Equal(whole, ui.COMB_ConfigCurrentAndHistory.Text)
        ' Cancelling the first question writes nothing, so no backup of Whole.DRF is made either.
        Cad.Answering(Sub() ui.CMD_DrawFunc_SaveTree_Click(ui.CMD_DrawFunc_SaveTreeNewName, EventArgs.Empty), "Cancel")
        Assert.False(File.Exists(Path.Combine(folder, "Whole.DRK")))
    End Sub

    <Fact>
    Public Sub DroppedDrf_addsItsTreeBelowTheDropNode()
        Cad.LoadTree()
        Dim basics As TreeNode = ui.TREE_DrawFunctions.Nodes("Basics")
        ' The handler takes the drop target node and an array of paths; the dropped file's top
        ' node Other is added below Basics.
        CallPrivate(ui, "TREE_DrawFunctions_UCTreeViewDropGot_FileSystem", basics, {Path.Combine(Cad.DataFolder, "Missing.DRF")})
        Assert.Equal("Survey", basics.Nodes("Other").Nodes("Survey").Text)
        ' an entry that can't be read is left out, the others are added
        CallPrivate(ui, "TREE_DrawFunctions_UCTreeViewDropGot_FileSystem", basics, {WithUnreadableEntry("Start.DRF", "Dropped.DRF")})
        ' Start.DRF's own Basics node is nested under the existing Basics, and the broken first
        ' entry is skipped.
        Assert.Equal("Lines", basics.Nodes("Basics").Nodes("Lines").Text)
    End Sub

    <Fact>
    Public Sub SavedTree_readsBackWithEveryKindOfNode()
        Cad.LoadTree()
        Dim tree As TORTERIO.TORTERIOTreeView = ui.TREE_DrawFunctions
        Dim lines As TreeNode = tree.Nodes("Basics").Nodes("Lines")
        ' addToImgList gets a 16-pixel and a 32-pixel image; the 32-pixel width is checked after
        ' reading back, so both sizes must be saved.
        lines.ImageIndex = tree.addToImgList(New Drawing.Bitmap(16, 16), New Drawing.Bitmap(32, 32))
        ' A disabled function comes back as an unchecked node, as checked below.
        DirectCast(tree.Nodes("Basics").Nodes("Door").Tag, CBoxBase).UserDef_FunctionEnabled = False
        Dim file As String = Path.Combine(folder, "Round.DRF")
        Dim template As String = Path.Combine(Cad.DataFolder, "Template.dwg")
        Assert.True(DrawFuncNodeConfig.exportConfigToFileXML(file, False, tree, ui.PAN_QuickCommands, template))
        ' A second export to the file that now exists returns False.
        Assert.False(DrawFuncNodeConfig.exportConfigToFileXML(file, False, tree, ui.PAN_QuickCommands, template))

        ' A detached tree and a fresh text box ensure that everything checked below comes from the
        ' file alone.
        Dim back As New TORTERIO.TORTERIOTreeView(Nothing, Nothing)
        Dim templateBox As New TextBox
        Assert.True(DrawFuncNodeConfig.importConfigFromFile(file, back, Nothing, templateBox))
        Assert.Equal(template, templateBox.Text)
        Dim cmd As AcScriptObjects_AcadCommandExtended = DirectCast(back.Nodes("Basics").Nodes("Lines").Tag, AcScriptObjects_AcadCommandExtended)
        Assert.Equal("_.LINE", cmd.CommandStr)
        Assert.Equal(1S, cmd.EntColor.ColorIndex)
        Assert.Equal(Teigha.DatabaseServices.LineWeight.LineWeight050, cmd.EntLineweight)
        Assert.Equal(32, back.getImagesLarge(back.Nodes("Basics").Nodes("Lines").ImageIndex).Width)
        Dim door As TreeNode = back.Nodes("Basics").Nodes("Door")
        Assert.False(door.Checked)
        Assert.Equal(2.0, DirectCast(door.Tag, AcScriptObjects_CADBLOCK_BlockInsert).Scale)
        Assert.Equal("Linie", DirectCast(back.Nodes("HMap Line").Tag, HMapDrawFunc).FunctionName)
        Assert.True(back.Nodes("Basics").Checked)
    End Sub

    <Fact>
    Public Sub Import_refusesBadNames()
        Dim tree As New TORTERIO.TORTERIOTreeView(Nothing, Nothing)
        Dim box As New TextBox
        Assert.Contains("No Filename given", Messages(Sub() DrawFuncNodeConfig.importConfigFromFile("", tree, Nothing, box)))
        Assert.Contains("does not exist", Messages(Sub() DrawFuncNodeConfig.importConfigFromFile(Path.Combine(folder, "None.DRF"), tree, Nothing, box)))
        Dim text As String = Copy("Start.DRF", "Start.txt")
        Assert.Contains("is not valid", Messages(Sub() DrawFuncNodeConfig.importConfigFromFile(text, tree, Nothing, box)))
        Assert.Contains("Error reading File", Messages(Sub() DrawFuncNodeConfig.importConfigFromFile(Copy("Broken.DRF", "Broken.DRF"), tree, Nothing, box)))
        Dim good As String = Copy("Start.DRF", "Twice.DRF")
        Assert.True(DrawFuncNodeConfig.importConfigFromFile(good, tree, Nothing, box))
        ' The same path with its letters in a different case is refused as already loaded, so file
        ' names are compared without regard to case.
        Assert.False(DrawFuncNodeConfig.importConfigFromFile(good.ToLower.Replace("twice", "TWICE"), tree, Nothing, box))
        ' an entry that can't be read is left out, the others are read
        Assert.True(DrawFuncNodeConfig.importConfigFromFile(WithUnreadableEntry("Start.DRF", "OneBad.DRF"), tree, Nothing, box))
        Assert.Equal("HMap Line", tree.Nodes("HMap Line").Text)
    End Sub
End Class
