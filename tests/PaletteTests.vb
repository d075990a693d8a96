Imports System.Reflection
Imports TORTERIO.CBox

<Collection("CAD")>
Public Class PaletteTests

    <Fact>
    Public Sub Load_opensThePaletteWithItsTreeAndModules()
        Cad.Start()
        ' as at a new start of the CAD program: no palette, no configuration read yet
        If CBoxLoad.pCBoxMainUI IsNot Nothing Then CBoxLoad.pCBoxMainUI.UnsavedChangesExist = False
        Cad.Run("CBox_UnLoad")
        GetType(DrawFuncNodeConfig).GetField("pConfigFileFilledPrev", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "")
        My.MySettings.Default.ConfigFilesHistorical = ""
        Dim ui As UC_CBoxMain = Cad.Palette()
        Assert.True(CBoxLoad.CBoxPaletteSet.Visible)
        Dim lines As TreeNode = ui.TREE_DrawFunctions.Nodes("Basics").Nodes("Lines")
        Assert.Equal("_.LINE", DirectCast(lines.Tag, AcScriptObjects_AcadCommandExtended).CommandStr)
        Dim modules As String() = ui.TREE_AcScriptModulesLoaded.Nodes.Cast(Of TreeNode).SelectMany(Function(g) g.Nodes.Cast(Of TreeNode)).Select(Function(n) n.Text).ToArray
        Assert.Contains("Command (extended)", modules)
        Assert.Contains("Insert Block", modules)
    End Sub
End Class
