Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports TORTERIO.CBox

''' <summary>The plug-in's load and its commands.</summary>
<Collection("CAD")>
Public Class LoadTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so Cad.Start runs before every test
    ''' method; the Collection("CAD") attribute puts this class in the same collection as the other
    ''' CAD test classes, so none of them run in parallel against the shared static CBoxLoad state.
    ''' </summary>
    Public Sub New()
        Cad.Start()
    End Sub

    <Fact>
    Public Sub Initialize_refusesWithTheLicenceMessage_andCBoxLoadAnswersTheRegistrationError()
        ' The palette is opened and marked as having no unsaved changes; the failed Initialize
        ' below must still leave pCBoxMainUI at Nothing.
        Dim ui As UC_CBoxMain = Cad.Palette()
        ui.UnsavedChangesExist = False
        ' The private static isRegistered flag is fetched by reflection so the Finally block can
        ' set it back to True; the failed Initialize leaves the plug-in unregistered, and without
        ' the reset every later test in the collection would meet the registration error.
        Dim registered As FieldInfo = GetType(CBoxLoad).GetField("isRegistered", BindingFlags.NonPublic Or BindingFlags.Static)
        Try
            Dim failure As Exception = Nothing
            ' Record.Exception catches what Initialize throws instead of failing the test, and
            ' Cad.Capture around it returns the command-line text written during the attempt, so
            ' both the exception message and the licence line can be checked.
            Dim output As String = Cad.Capture(Sub() failure = Record.Exception(Sub() Call New CBoxLoad.CBoxInitialize().Initialize()))
            Assert.Equal("Error during activation of module CBox.", failure.Message)
            Assert.Contains("Error activating the license for CBox.", output)
            ' While unregistered, CBox_Load answers with the registration error instead of opening
            ' the palette.
            Assert.Contains("Error during registration process", Cad.Run("CBox_Load"))
            Assert.Null(CBoxLoad.pCBoxMainUI)
        Finally
            registered.SetValue(Nothing, True)
        End Try
    End Sub

    <Fact>
    Public Sub Load_showsThePalette_andHooksQuitOnce()
        Cad.Run("CBox_Load")
        ' Loading a second time must neither fail nor hide the palette, and the BeginQuit flag
        ' stays set.
        Cad.Run("CBox_Load")
        Assert.True(CBoxLoad.CBoxPaletteSet.Visible)
        Assert.True(CBoxLoad.CBoxInitialize.pEventHandlerActive_BeginQuit)
    End Sub

    <Fact>
    Public Sub UnhideForm_andUnDock_undockThePalette()
        Cad.Palette()
        ' Docked first so the command has a state to undo: CBox_UnhideForm must leave the palette
        ' floating at (100, 100).
        CBoxLoad.CBoxPaletteSet.Dock = Bricscad.Windows.DockSides.Left
        Cad.Run("CBox_UnhideForm")
        Assert.Equal(Bricscad.Windows.DockSides.None, CBoxLoad.CBoxPaletteSet.Dock)
        Assert.Equal(New Drawing.Point(100, 100), CBoxLoad.CBoxPaletteSet.Location)
        ' Docked again so CBox_UnDock is checked on its own from the same docked state.
        CBoxLoad.CBoxPaletteSet.Dock = Bricscad.Windows.DockSides.Left
        Cad.Run("CBox_UnDock")
        Assert.Equal(Bricscad.Windows.DockSides.None, CBoxLoad.CBoxPaletteSet.Dock)
    End Sub

    <Fact>
    Public Sub UnLoad_closesThePalette_andAskToSaveOnlyWhenSet()
        ' With the save request at "0", unloading with unsaved changes asks nothing (the list
        ' Cad.Answering returns stays empty) and still drops the palette.
        Cad.Run("CBox_ConfigSaveRequest", "0")
        Cad.Palette().UnsavedChangesExist = True
        Assert.Empty(Cad.Answering(Sub() Cad.Run("CBox_UnLoad"), "No"))
        Assert.Null(CBoxLoad.pCBoxMainUI)
        ' With "7" the same unsaved state brings up the question about unsaved modifications;
        ' answering "No" lets the unload go on without saving.
        Cad.Run("CBox_ConfigSaveRequest", "7")
        Cad.Palette().UnsavedChangesExist = True
        Dim asked As List(Of String) = Cad.Answering(Sub() Cad.Run("CBox_UnLoad"), "No")
        Assert.Contains(asked, Function(t) t.Contains("unsaved modifications"))
        Cad.Run("CBox_Load")
        Assert.True(CBoxLoad.CBoxPaletteSet.Visible)
        Assert.NotEmpty(CBoxLoad.pCBoxMainUI.TREE_DrawFunctions.Nodes)
        ' quitting the CAD program unloads CBox as well
        Cad.Run("CBox_ConfigSaveRequest", "0")
        ' The save request was set back to "0" just before, so the quit does not stop on the save
        ' question.
        CadHost.Quit()
        Assert.Null(CBoxLoad.pCBoxMainUI)
    End Sub

    <Fact>
    Public Sub ListModules_writesOneRowAModule()
        Dim shown As List(Of String) = Cad.Answering(Sub() Cad.Run("CBox_ListModules"), "OK")
        ' The list is read back from CBoxModules.csv in the temp folder; the shown message must
        ' name that file.
        Dim rows As String() = File.ReadAllLines(Path.Combine(Path.GetTempPath, "CBoxModules.csv"))
        Assert.StartsWith("""ASMName"";""isFree""", rows(0))
        Assert.Contains(rows, Function(r) r.StartsWith("""TORTERIO.CBox.AcScriptObjects_CADBLOCK_BlockInsert"";""True"";""CAD"";""CADBLOCK_BlockInsert"";""Insert Block"";"))
        ' The header plus one row for each of the two modules of the installed assembly.
        Assert.Equal(3, rows.Length)
        ' every quoted field stands whole: as many in each row as in the header
        Assert.All(rows, Sub(r) Assert.Equal(9, Text.RegularExpressions.Regex.Matches(r, """[^""]*""").Count))
        Assert.Contains(shown, Function(t) t.Contains("CBoxModules.csv"))
    End Sub

    <Fact>
    Public Sub DragDropMode_storesTheModeTheNextDropUses()
        ' The command reports the mode it replaces in angle brackets: setting 1 reports <0>, then
        ' setting 0 reports <1>; the mode lives in the static OnDropHandlingVersion.
        Assert.Contains("<0>", Cad.Run("CBox_DragDropMode", "1"))
        Assert.Equal(1, CBoxLoad.DragDrop_DropTarget.OnDropHandlingVersion)
        Assert.Contains("<1>", Cad.Run("CBox_DragDropMode", "0"))
        Assert.Equal(0, CBoxLoad.DragDrop_DropTarget.OnDropHandlingVersion)
    End Sub

    <Fact>
    Public Sub ShowLoadtime_needsTheLoadTimer_andReplacesItsSuffix()
        Cad.Palette()
        ' Without the load timer the internal command only answers that it is unsupported.
        Assert.Contains("Funktion intern, hier nicht unterstützt", Cad.Run("CBoxInternal_ShowLoadtime"))
        CBoxTools.useLoadTimer = True
        Try
            ' The tree is loaded again after the timer is switched on, so its nodes get timings.
            Cad.LoadTree()
            Cad.Run("CBoxInternal_ShowLoadtime")
            ' Run twice: the anchored patterns only match if the second run replaced the " [[ n ms
            ' ]]" suffix instead of adding another.
            Cad.Run("CBoxInternal_ShowLoadtime")
            Dim basics As TreeNode = CBoxLoad.pCBoxMainUI.TREE_DrawFunctions.Nodes(0)
            Assert.Matches("^Basics \[\[ \d+ ms \]\]$", basics.Text)
            Assert.Matches("^Lines \[\[ \d+ ms \]\]$", basics.Nodes(0).Text)
        Finally
            ' useLoadTimer is static, so it is switched off even when an assertion fails, keeping
            ' later tests' node texts plain.
            CBoxTools.useLoadTimer = False
        End Try
    End Sub
End Class
