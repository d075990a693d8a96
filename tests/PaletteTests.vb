Imports TORTERIO.CBox

<Collection("CAD")>
Public Class PaletteTests

    <Fact>
    Public Sub Load_opensThePaletteWithItsTreeAndModules()
        ' There is no constructor here, so each test starts the CAD host itself.
        Cad.Start()
        ' as at a new start of the CAD program: no palette, no history
        If CBoxLoad.pCBoxMainUI IsNot Nothing Then CBoxLoad.pCBoxMainUI.UnsavedChangesExist = False
        Cad.Run("CBox_UnLoad")
        My.MySettings.Default.ConfigFilesHistorical = ""
        Dim ui As UC_CBoxMain = Cad.Palette()
        Assert.True(CBoxLoad.CBoxPaletteSet.Visible)
        Dim lines As TreeNode = ui.TREE_DrawFunctions.Nodes("Basics").Nodes("Lines")
        ' The node's Tag is the function object itself; its command string comes from the loaded
        ' start configuration.
        Assert.Equal("_.LINE", DirectCast(lines.Tag, AcScriptObjects_AcadCommandExtended).CommandStr)
        ' The module tree has groups at its top level and modules as their children, flattened
        ' here to display texts.
        Dim modules As String() = ui.TREE_AcScriptModulesLoaded.Nodes.Cast(Of TreeNode).SelectMany(Function(g) g.Nodes.Cast(Of TreeNode)).Select(Function(n) n.Text).ToArray
        Assert.Contains("Command (extended)", modules)
        Assert.Contains("Insert Block", modules)
    End Sub

    <Fact>
    Public Sub FirstStart_withoutAnyConfiguration_endsTheLoad_andTheHistoryListWorks()
        Cad.Start()
        Cad.Palette().UnsavedChangesExist = False
        Cad.Run("CBox_UnLoad")
        ' Start.DRF beside the add-in folder is deleted so no configuration is found; the Finally
        ' block copies it back from the data folder.
        Dim found As String = Path.Combine(Cad.AddInFolder, "..", "Start.DRF")
        File.Delete(found)
        My.MySettings.Default.ConfigFilesHistorical = ""
        Dim template As String = Path.Combine(Cad.DataFolder, "Template.dwg")
        My.MySettings.Default.TemplateDrawing = template
        Try
            ' the open dialog is cancelled
            Assert.Single(Cad.Answering(Sub() Cad.Palette()))
            Dim ui As UC_CBoxMain = CBoxLoad.pCBoxMainUI
            Assert.Empty(ui.TREE_DrawFunctions.Nodes)
            Assert.Equal(template, ui.TXT_TemplateDrawing.Text)
            ' A new GUID name in the temp folder gives the copied configuration a path that has
            ' never been in the history.
            Dim picked As String = Path.Combine(Path.GetTempPath, "CBox_" & Guid.NewGuid.ToString("N") & ".DRF")
            File.Copy(Path.Combine(Cad.DataFolder, "Start.DRF"), picked)
            ' Setting the combo box text to a file path loads that configuration, so the tree then
            ' holds its Basics folder.
            ui.COMB_ConfigCurrentAndHistory.Text = picked
            Assert.Equal("Basics", ui.TREE_DrawFunctions.Nodes(0).Text)
        Finally
            File.Copy(Path.Combine(Cad.DataFolder, "Start.DRF"), found, True)
        End Try
    End Sub
End Class
