' Runs the main user control's work of saving the draw-function tree and importing into it. Save
' and save-as write the tree, the quick-commands panel and the template drawing name to an XML
' config file. setAvailFunctions fills the loaded-modules tree from concrete CBoxBase subclasses
' in the installed assemblies, filtered for the registered customer. Its nodes can be dragged into
' the draw-function tree, and MouseDown must store the node before ItemDrag can start the drag.
' The other handlers pass drawings, XTP palettes, dropped CAD data and dropped files or folders to
' DrawFuncToolsCAD. Most handlers note the last message ID first and afterwards show only the
' messages added since then.
#Region "Imports"
Imports System.Reflection
Imports Teigha.DatabaseServices
Imports Teigha.GraphicsInterface
Imports Teigha.Runtime
Imports Teigha.Geometry
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml.Packaging
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Runtime
Imports Bricscad.Windows
Imports BrxDb = Bricscad.DatabaseServices
Imports BrxBr = Bricscad.BoundaryRepresentation
Imports BrxGe = Teigha.Geometry

Imports TORTERIO.TORTERIOTools
Imports CBoxBase = CBox_BASE.CBoxBase
Imports CBoxDrawingBase = CBox_BASE.CBoxDrawingBase
Imports CBoxTools = CBox_BASEGlobalTools.CBoxTools
Imports CBoxToolsCAD = CBox_CAD1.CBoxToolsCAD
Imports DrawFuncBase = CBox_BASE.DrawFuncBase
Imports DrawFuncToolsBASE = CBox_BASE.DrawFuncToolsBASE
Imports DrawFuncToolsCAD = CBox_CAD1.DrawFuncToolsCAD
#End Region

Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

#Region "PrivateVariables/Properties"
#End Region

#Region "Controls"
#End Region

#Region "CMD_DrawFunc_SaveTree_Click"
    ''' <summary>
    ''' Handles the plain save button, the new-name button, a ToolStripMenuItem or a Nothing sender.
    ''' A plain save, or Nothing, first overwrites the current config file if it exists. Save-as
    ''' runs only when that was not done and the sender is the new-name button or
    ''' MenPop1_ItemSaveAs. For example, the plain save button with a missing config file gives
    ''' bHandled False, and the name check makes bSaveAs False, so no dialog opens.
    ''' </summary>
    Public Sub CMD_DrawFunc_SaveTree_Click(sender As System.Object, e As System.EventArgs) Handles CMD_DrawFunc_SaveTree.Click, CMD_DrawFunc_SaveTreeNewName.Click
        ' Marks where this command's messages start, so the check at the end shows only messages
        ' raised during this run.
        Dim lMsgStartID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Dim bHandled As Boolean = False
        ' A Nothing sender counts as the plain save button here, so code can call this handler
        ' directly to save.
        If sender Is Nothing OrElse (TypeOf sender Is Control AndAlso CType(sender, Control).Name = CMD_DrawFunc_SaveTree.Name) Then
            Try
                ' The current config path. The direct overwrite happens only if this file already
                ' exists on disk.
                Dim lStrConfigFileName As String = getConfigFileName(False, False)
                If My.Computer.FileSystem.FileExists(lStrConfigFileName) Then
                    'save the config to current file name
                    If DrawFuncNodeConfig.exportConfigToFileXML(lStrConfigFileName, True, TREE_DrawFunctions, PAN_QuickCommands, TXT_TemplateDrawing.Text) = True Then
                        bHandled = True
                        ' The unsaved flag is cleared only after the export reports success.
                        UnsavedChangesExist = False
                    End If
                End If

            Catch ex As Exception
                ' The error becomes a warning and bHandled stays False, so the save-as branch
                ' below is still considered for the matching sender.
                TORTERIOMessaging.MessageAdd2("Error saving to current file, SAVEAS will be tried instead", ex, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                bHandled = False
            End Try
        End If

        ' Save-as never runs for a Nothing sender, even when the plain save failed.
        Dim bSaveAs As Boolean = Not bHandled AndAlso sender IsNot Nothing
        If bSaveAs Then
            If TypeOf sender Is Control Then
                ' For a control, only the new-name button leads to save-as. The plain save button
                ' never opens the dialog, even after a failed save.
                bSaveAs = CType(sender, Control).Name = CMD_DrawFunc_SaveTreeNewName.Name
            ElseIf TypeOf sender Is ToolStripMenuItem Then
                bSaveAs = TryCast(sender, ToolStripMenuItem).Name = MenPop1_ItemSaveAs.Name
            End If
        End If

        If bSaveAs Then
            Try
                ' An empty tree saves nothing and opens no dialog.
                If TREE_DrawFunctions.Nodes IsNot Nothing AndAlso TREE_DrawFunctions.Nodes.Count > 0 Then

                    Dim TreeToSave As TORTERIOTreeView = TREE_DrawFunctions
                    ' Whether the saved file becomes the current config and clears the unsaved
                    ' flag. This is True for the whole tree and False for a single-branch export.
                    Dim bConfigChangeAttached As Boolean = True

                    'new version 2.0.
                    'This allows to select between whole tree or selected node
                    If TreeDrawFunctions.SelectedNode IsNot Nothing Then
                        ' Text shown in the choice form, for example "Walls ( \Root\Walls )" for a
                        ' node named Walls under Root.
                        Dim strSelectedNodeInfo As String = TreeDrawFunctions.SelectedNode.Text & " ( \" & TreeDrawFunctions.SelectedNode.FullPath & " )"
                        'Ask what to do
                        Select Case F_SaveConfigTree.ShowForm(strSelectedNodeInfo)
                            Case 1
                                TreeToSave = TREE_DrawFunctions
                                bConfigChangeAttached = True
                            Case 2
                                ' The clone goes into a new tree that uses the same image lists,
                                ' so the file holds only that branch and the live tree is left as
                                ' it is.
                                TreeToSave = New TORTERIOTreeView(TreeDrawFunctions.IMGLSTsmall, TreeDrawFunctions.IMGLSTlarge)
                                TreeToSave.Nodes.Add(TreeDrawFunctions.SelectedNode.Clone)
                                bConfigChangeAttached = False
                            Case Else
                                ' A Nothing tree skips the file dialog entirely, so this is a
                                ' silent cancel.
                                TreeToSave = Nothing
                                bConfigChangeAttached = False
                        End Select
                    End If


                    If TreeToSave IsNot Nothing Then
                        Dim sgd As New SaveFileDialog
                        sgd.CheckFileExists = False
                        sgd.AddExtension = True
                        sgd.CheckPathExists = True
                        sgd.CreatePrompt = False
                        sgd.DefaultExt = CBoxToolsCAD.CBoxConstants.CBox_FileExtension
                        ' The filter is built from the constants, for example "Description
                        ' (*.ext)|*.ext", so only files with the configured extension are listed.
                        sgd.Filter = CBoxToolsCAD.CBoxConstants.CBox_FileExtensionDescription & " (*." & CBoxToolsCAD.CBoxConstants.CBox_FileExtension & ")|*." & CBoxToolsCAD.CBoxConstants.CBox_FileExtension

                        ' The dialog opens on the current config's folder and file name when that
                        ' file exists. Otherwise it opens in My Documents with an empty name.
                        Dim lStrCurrConfigFile As String = getConfigFileName(False, False)
                        If My.Computer.FileSystem.FileExists(lStrCurrConfigFile) Then
                            sgd.InitialDirectory = My.Computer.FileSystem.GetFileInfo(lStrCurrConfigFile).DirectoryName
                            sgd.FileName = My.Computer.FileSystem.GetFileInfo(lStrCurrConfigFile).Name
                        Else
                            sgd.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                            sgd.FileName = ""
                        End If

                        ' With OverwritePrompt the user must confirm before an existing file is
                        ' replaced, because CheckFileExists is off.
                        sgd.OverwritePrompt = True
                        Dim DLGRES As Windows.Forms.DialogResult = sgd.ShowDialog
                        If DLGRES = Windows.Forms.DialogResult.OK Then
                            If DrawFuncNodeConfig.exportConfigToFileXML(
                                sgd.FileName, True,
                                TreeToSave, PAN_QuickCommands,
                                TXT_TemplateDrawing.Text) = True Then

                                Dim strCurrConfigDisp As String = sgd.FileName
                                ' Only a whole-tree save clears the unsaved flag. A branch export
                                ' leaves the live tree marked as changed.
                                If bConfigChangeAttached Then UnsavedChangesExist = False
                                'change the config-file
                                If Not COMB_ConfigCurrentAndHistory.Text = strCurrConfigDisp AndAlso bConfigChangeAttached Then
                                    COMB_FullFileNameChanged(strCurrConfigDisp)
                                End If
                            End If
                        End If
                    Else
                    End If

                End If
            Catch ex As Exception
                ' Any failure in the save-as path is logged here and not raised to the caller.
                TORTERIOMessaging.MessageAdd2("Unknown error occured during exporting the config file.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)

            End Try
        End If

        'maybe show the messages retrieved during the execution of the command
        If lMsgStartID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then
            ' Shows every message added since lMsgStartID, whether it is a warning or an error.
            TORTERIOMessaging.MessagesShow(lMsgStartID, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub
#End Region
#Region "setAvailFunctions"
    ''' <summary>
    ''' Rebuilds TREE_AcScriptModulesLoaded from the exported types of each assembly given and
    ''' always returns True. Each concrete CBoxBase subclass is created through CreateInstance to
    ''' read its display, group, icon and customer-limit properties. The node gets a myDrawFuncType
    ''' as its Tag, which the drag and help-text handlers depend on.
    ''' </summary>
    Friend Function setAvailFunctions(ByRef AssembliesInstalled As System.Collections.Generic.List(Of System.Reflection.Assembly)) As Boolean
        Dim mRet As Boolean = True

        ' A blank 16x16 image is stored once under the empty-icon key, so later calls do not add
        ' it again.
        If Not TreeImgList2.Images.ContainsKey(HMapDrawFunc.pTreeNodeIconImg_EmptyKey) Then
            Dim pImage As Drawing.Image = New Drawing.Bitmap(16, 16)
            TreeImgList2.Images.Add(HMapDrawFunc.pTreeNodeIconImg_EmptyKey, pImage)
        End If


        ' Clearing first means repeated calls rebuild the tree and do not add the nodes twice.
        TREE_AcScriptModulesLoaded.Nodes.Clear()

        Dim lswRegNo_registered_ism As String

        ' A Nothing or empty list leaves the tree empty and sets no sorter.
        If AssembliesInstalled Is Nothing OrElse AssembliesInstalled.Count <= 0 Then
        Else
            'check against the registered customer
            lswRegNo_registered_ism = RegUpdate.Registration.Registration.GetRegisteredCustomer("CBox", "5920", CBoxLoad.TORTERIOAppFileVer)
            lswRegNo_registered_ism = lswRegNo_registered_ism.Trim.ToUpper


            For Each pAssForOptions As Reflection.Assembly In AssembliesInstalled

                Dim pTreeNodeForGRP As TreeNode = Nothing
                If My.Settings.TREE_AcScriptModulesLoaded_SortByGroup = False Then
                    ' In assembly mode each assembly gets a node named after its simple name, even
                    ' if none of its types are added later.
                    pTreeNodeForGRP = TREE_AcScriptModulesLoaded.Nodes.Add(pAssForOptions.GetName.Name)
                End If

                For Each pType As Type In pAssForOptions.GetExportedTypes

                    ' A type qualifies when it can be assigned to CBoxBase and does not have the
                    ' Abstract flag. The flag is tested by masking the attributes.
                    If GetType(CBoxBase).IsAssignableFrom(pType) AndAlso
                        Not (pType.Attributes And TypeAttributes.Abstract) = TypeAttributes.Abstract Then

                        Dim pMyDFItemType As New myDrawFuncType(pType)

                        'the class may want to be hidden or is outdated
                        Dim pCBoxObject As CBoxBase = TryCast(pType.Assembly.CreateInstance(pType.FullName), CBoxBase)
                        Dim bAvailableForCurrCust As Boolean = False
                        If pCBoxObject.isOutdated Then
                            'don't show outdated items in the list
                            bAvailableForCurrCust = False
                        Else
                            ' An empty limit or "*" makes the module available to every customer.
                            If String.IsNullOrEmpty(pCBoxObject.ModuleLimitedToCompanies) OrElse pCBoxObject.ModuleLimitedToCompanies = "*" Then
                                bAvailableForCurrCust = True
                            Else
                                ' Commas and semicolons both separate entries. For example
                                ' "ab*;x1" becomes "AB*" and "X1", so customer "ABC" matches the
                                ' first entry through Like and customer "X1" matches the second
                                ' exactly.
                                Dim pStrLimits() As String = pCBoxObject.ModuleLimitedToCompanies.ToUpper.Replace(",", ";").Split(";")
                                For Each pStrLimCurr As String In pStrLimits
                                    ' Entries with ? or * are matched as Like patterns, where ? is
                                    ' one character and * is any run. Other entries must equal the
                                    ' customer string exactly.
                                    If pStrLimCurr.Contains("?") OrElse pStrLimCurr.Contains("*") Then
                                        If lswRegNo_registered_ism Like pStrLimCurr Then
                                            bAvailableForCurrCust = True
                                            Exit For
                                        End If
                                    Else
                                        If pStrLimCurr = lswRegNo_registered_ism Then
                                            bAvailableForCurrCust = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' A module is listed only if it is not outdated, passes the customer check
                        ' and reports AcScriptItemEnabled.
                        If bAvailableForCurrCust AndAlso pCBoxObject.AcScriptItemEnabled Then

                            Dim pAdd As TreeNode = Nothing

                            If My.Settings.TREE_AcScriptModulesLoaded_SortByGroup Then
                                'get the requested group node
                                Dim pGrpNode As TreeNode = Nothing
                                Dim strGRP As String = pCBoxObject.AcScriptItemGroupName
                                ' Group nodes are added with their group name as the key, so
                                ' ContainsKey finds the same node for later modules of that group.
                                If TREE_AcScriptModulesLoaded.Nodes.ContainsKey(strGRP) Then
                                    pGrpNode = TREE_AcScriptModulesLoaded.Nodes(strGRP)
                                Else
                                    pGrpNode = TREE_AcScriptModulesLoaded.Nodes.Add(strGRP, strGRP)
                                End If

                                ' Module nodes get display text only and no key, so two modules
                                ' with the same display name appear twice.
                                pAdd = pGrpNode.Nodes.Add(pCBoxObject.AcScriptItemName_DISPLAY)

                            Else
                                pAdd = pTreeNodeForGRP.Nodes.Add(pCBoxObject.AcScriptItemName_DISPLAY)
                            End If


                            ' This Tag is what MouseDown and FillHelpText test for, so only module
                            ' nodes can be selected for dragging.
                            pAdd.Tag = pMyDFItemType


                            'imagelst2 is AcScript ImageList
                            If pAdd.TreeView.ImageList IsNot Nothing Then
                                Dim pImageSmall As Drawing.Image = pCBoxObject.UserDef_FunctionTreeIconImageSmall
                                Dim pImageLarge As Drawing.Image = pCBoxObject.UserDef_FunctionTreeIconImageLarge
                                Dim lTypeImageIdx As Integer = 0
                                If pImageLarge IsNot Nothing Then
                                    pAdd.TreeView.ImageList.Images.Add(pImageLarge)
                                    lTypeImageIdx = pAdd.TreeView.ImageList.Images.Count - 1
                                ElseIf pImageSmall IsNot Nothing Then
                                    pAdd.TreeView.ImageList.Images.Add(pImageSmall)
                                    lTypeImageIdx = pAdd.TreeView.ImageList.Images.Count - 1
                                End If
                                pAdd.ImageIndex = lTypeImageIdx
                                pAdd.SelectedImageIndex = lTypeImageIdx
                            End If

                            pAdd.ForeColor = pCBoxObject.TreeNodeColor
                            pAdd.BackColor = pCBoxObject.TreeNodeBackgroundColor

                            ' The tooltip is built by the module object, which receives the
                            ' assembly it came from.
                            pAdd.ToolTipText = pCBoxObject.TreeNodeTooltip(pAssForOptions)

                        End If

                    Else
                        If pType.BaseType IsNot Nothing Then
                            ' Types that do not qualify are only written to the debug output,
                            ' using their base type's name.
                            Debug.Print(pType.BaseType.FullName)
                        End If
                    End If

                Next
            Next
            ' The sorter is set after filling, and setting it makes the TreeView sort its nodes.
            TREE_AcScriptModulesLoaded.TreeViewNodeSorter = New TreeViewSubNodesComparer
        End If
        Return mRet
    End Function
#End Region
#Region "TREE_AcScriptModulesLoaded with DragDrop ... "
    ''' <summary>
    ''' Runs on each press. It first forgets the stored node, so a click away from a module node or
    ''' with another button prevents ItemDrag from starting a drag.
    ''' </summary>
    Private Sub TREE_AcScriptModulesLoaded_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TREE_AcScriptModulesLoaded.MouseDown
        tLastSelNode_AcScriptModule = Nothing

        'need to check a specific, otherwise the tree can not be used for navigating around
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Try
                Dim pNode As TreeNode = TREE_AcScriptModulesLoaded.GetNodeAt(e.Location)
                ' Only nodes tagged with myDrawFuncType are stored. Group and assembly nodes can
                ' still be clicked to expand or collapse them.
                If pNode IsNot Nothing AndAlso TypeOf pNode.Tag Is myDrawFuncType Then
                    tLastSelNode_AcScriptModule = pNode
                    TXT_AcScriptModuleLoaded_FillHelpText(pNode)
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Starts a copy drag of the node stored by MouseDown. The data is keyed by the TreeNode type,
    ''' whose full name is the format DragEnter checks for.
    ''' </summary>
    Private Sub TREE_AcScriptModulesLoaded_ItemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles TREE_AcScriptModulesLoaded.ItemDrag
        'initialize dragdrop
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso tLastSelNode_AcScriptModule IsNot Nothing Then
            Try
                Try
                    Dim DATA As New DataObject
                    DATA.SetData(GetType(TreeNode), tLastSelNode_AcScriptModule)
                    ' Limits drops on the draw-function tree to this source control.
                    TREE_DrawFunctions.allowedDropSourceControlNames = TREE_AcScriptModulesLoaded.Name


                    TreeDrawFunctions.DragDropIsActive = True
                    ' DoDragDrop blocks until the drop ends, so DragDropIsActive is True for
                    ' exactly the length of the drag.
                    DoDragDrop(DATA, DragDropEffects.Copy)
                    TreeDrawFunctions.DragDropIsActive = False
                Catch ex As Exception

                End Try
            Finally
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shows the DF_Description of a module node. In every other case, including Nothing, the help
    ''' box is cleared so an old text does not stay.
    ''' </summary>
    Private Sub TXT_AcScriptModuleLoaded_FillHelpText(ByVal Node As TreeNode)
        Dim bHelptextSet As Boolean = False
        If Node IsNot Nothing Then
            If Node.Tag IsNot Nothing AndAlso TypeOf Node.Tag Is myDrawFuncType Then
                Dim pDrawFuncType As myDrawFuncType = TryCast(Node.Tag, myDrawFuncType)
                If pDrawFuncType IsNot Nothing Then
                    TXT_AcScriptModulesLoaded_HelpText.Text = pDrawFuncType.DF_Description
                    bHelptextSet = True
                End If
            End If

        End If
        If Not bHelptextSet Then
            TXT_AcScriptModulesLoaded_HelpText.Text = ""
        End If
    End Sub
#End Region
#Region "CMD_OLD_Import_Structured_SelectObjectsFromEditor_click"

    ''' <summary>
    ''' Imports entities from the current drawing's selection into the draw-function tree. The
    ''' sender must be a Control because its Name picks the mode, and only the structured button
    ''' passes True as the third argument.
    ''' </summary>
    Private Sub CMD_Import_SelectObjectsFromEditor_Click(sender As System.Object, e As System.EventArgs) Handles CMD_Import_SelectObjectsFromEditor.Click, CMD_Import_Structured_SelectObjectsFromEditor.Click
        Dim lMsgStart_ism As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Dim lswCommand As String = CType(sender, Windows.Forms.Control).Name
        Dim lBlRedraw As Boolean = (lswCommand = CMD_Import_Structured_SelectObjectsFromEditor.Name)


        Try
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current(), TREE_DrawFunctions, lBlRedraw, TORTERIOMessaging.MsgTypes.All)
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error getting objects from selection to DrawFunctions tree.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        ' Unlike the save handler, messages are shown here only when an error was logged.
        If TORTERIOMessaging.MessagesErrOccured(lMsgStart_ism) Then
            TORTERIOMessaging.MessagesShow(lMsgStart_ism, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub
#End Region

#Region "some more import functions..."

    ''' <summary>
    ''' Lets the user pick several DWG, DWT or DXF files. Filter texts are German when the short
    ''' language code starts with "DE". Each file is imported separately, so one failure is logged
    ''' and the loop goes on.
    ''' </summary>
    Private Sub CMD_Import_SelectObjectsFromDwgFiles_Click(sender As System.Object, e As System.EventArgs) Handles CMD_Import_Structured_SelectObjectsFromDwgFiles.Click
        Dim lMsgStart_ism As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Dim lswFILES As New System.Collections.Generic.List(Of String)


        Try
            Dim userSel As New OpenFileDialog
            userSel.CheckFileExists = True
            userSel.Multiselect = True
            userSel.DefaultExt = "DWG"
            If CBoxBase.LanguageCodeShort.ToUpper().StartsWith("DE") Then
                userSel.Filter = "Zeichnungsdateien (*.dwg)|*.dwg|Vorlagedateien (*.dwt)|*.dwt|DXF Dateien (*.dxf)|*.dxf"
            Else
                userSel.Filter = "Drawing Files (*.dwg)|*.dwg|Template Files (*.dwt)|*.dwt|DXF Files (*.dxf)|*.dxf"
            End If


            If userSel.ShowDialog = Windows.Forms.DialogResult.OK Then
                If userSel.FileNames IsNot Nothing AndAlso userSel.FileNames.GetLength(0) > 0 Then
                    lswFILES.AddRange(userSel.FileNames)
                End If
            Else
            End If


        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error selecting drawings to import.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try

        If lswFILES IsNot Nothing AndAlso lswFILES.Count > 0 Then
            For Each lswFILESCURR As String In lswFILES
                Try
                    ' Files that have disappeared since they were picked are skipped without a
                    ' message.
                    If My.Computer.FileSystem.FileExists(lswFILESCURR) Then
                        DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(lswFILESCURR, TREE_DrawFunctions, True, TORTERIOMessaging.MsgTypes.All)
                    End If
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Error importing objects from drawing-file '" & lswFILESCURR & "'.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            Next
        End If


        If TORTERIOMessaging.MessagesErrOccured(lMsgStart_ism) Then
            TORTERIOMessaging.MessagesShow(lMsgStart_ism, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Imports one or more XTP palette files. pXTPImportFolderPrev keeps the folder between calls
    ''' and is set from the first selected file's directory.
    ''' </summary>
    Private Sub CMD_Import_Structured_SelectObjectsFromXTPFiles_Click(sender As System.Object, e As System.EventArgs) Handles CMD_Import_Structured_SelectObjectsFromXTPFiles.Click
        Dim lMsgStart_ism As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

        Dim lswFILES As New System.Collections.Generic.List(Of String)

        Dim mySeldialog As Windows.Forms.DialogResult
        Try
            Dim ofd As New OpenFileDialog()
            ofd.CheckFileExists = True
            ofd.AddExtension = True
            ofd.CheckPathExists = True
            ofd.DefaultExt = "xtp"
            ofd.Filter = "Exported Palettes (*.xtp)|*.xtp"
            ofd.Multiselect = True
            ofd.InitialDirectory = pXTPImportFolderPrev


            mySeldialog = ofd.ShowDialog()
            If mySeldialog = Windows.Forms.DialogResult.OK Then
                If ofd.FileNames IsNot Nothing AndAlso ofd.FileNames.GetLength(0) > 0 Then
                    lswFILES.AddRange(ofd.FileNames)
                End If
                pXTPImportFolderPrev = My.Computer.FileSystem.GetFileInfo(lswFILES(0)).DirectoryName
            Else
                ' Cancelling or a selection error sets the list to Nothing, which skips the import
                ' loop.
                lswFILES = Nothing
            End If


        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error selecting XTP-file to import.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            lswFILES = Nothing
        End Try

        If lswFILES IsNot Nothing Then
            For Each lstrFile As String In lswFILES
                Try
                    ' Each file is imported on its own, so one failing XTP file does not stop the
                    ' rest.
                    DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromXTPFiles(lstrFile, TREE_DrawFunctions, TORTERIOMessaging.MsgTypes.All)
                Catch ex As Exception
                    TORTERIOMessaging.MessageAdd2("Error importing XTP file.", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
            Next
        End If


        If TORTERIOMessaging.MessagesErrOccured(lMsgStart_ism) Then
            TORTERIOMessaging.MessagesShow(lMsgStart_ism, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Handles drops that carry a data format whose name starts with "AUTOCAD.". The first such
    ''' stream holding an existing file path is imported like a drawing file.
    ''' </summary>
    Private Sub TREE_DrawFunctions_UCDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TREE_DrawFunctions.UCDragDrop
        If e.Data IsNot Nothing Then
            Dim lBlDrawFuncsFromEntitiesOrFILES As Boolean = False
            Dim lswFILENAME As String = ""


            ' The drop point is given in screen coordinates and must be converted to client
            ' coordinates before the node lookup. The node under the cursor is selected before the
            ' import runs.
            Dim tRightNode As TreeNode = TREE_DrawFunctions.getNodeAt(
                TREE_DrawFunctions.PointToClient(New System.Drawing.Point(e.X, e.Y)))
            If tRightNode IsNot Nothing Then
                TREE_DrawFunctions.SelectedNode = tRightNode
            End If

            For Each lDataFORMATS As String In e.Data.GetFormats()
                If lDataFORMATS.ToUpper().StartsWith("AUTOCAD.") Then
                    Using lStreamData As IO.MemoryStream = e.Data.GetData(lDataFORMATS)
                        ' The stream is read as UTF-16 text. Its first 260 characters are taken
                        ' and trailing null characters removed to get the path.
                        Using lTStreamTextReader As IO.TextReader = New IO.StreamReader(lStreamData, System.Text.Encoding.Unicode)
                            Dim lchBUFFER(259) As Char
                            lTStreamTextReader.Read(lchBUFFER, 0, 260)
                            Dim lswFILENAMECURR As String = New String(lchBUFFER).TrimEnd(New Char() {vbNullChar})
                            If My.Computer.FileSystem.FileExists(lswFILENAMECURR) Then
                                lBlDrawFuncsFromEntitiesOrFILES = True
                                lswFILENAME = lswFILENAMECURR
                                ' The first format that yields an existing file wins, and the rest
                                ' are not read.
                                Exit For
                            End If
                        End Using
                    End Using
                End If
            Next
            If lBlDrawFuncsFromEntitiesOrFILES Then
                DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(lswFILENAME, TREE_DrawFunctions, True, TORTERIOMessaging.MsgTypes.All)
            End If



        End If

    End Sub

    ''' <summary>
    ''' Sorts dropped paths by extension, compared case-insensitively: DWG, ISHACSCR, DRF, XML
    ''' config files and folders, whose DWG files are collected recursively. Other files are
    ''' ignored. Each group is then imported with one call, and every group receives the same single
    ''' base path.
    ''' </summary>
    Private Sub TREE_DrawFunctions_UCTreeViewDropGot_FileSystem(ByRef DestNode As TreeNode, FileSystemNamesStr() As String) Handles TREE_DrawFunctions.UCDragDrop_FromFileSystem


        Dim lMsgStart_ism As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)


        Dim lswFILES() As String = FileSystemNamesStr
        Dim lswFILES_DWG As New Microsoft.VisualBasic.Collection                    '<-- complete list to insert dwg files
        Dim lswFILES_DRF As New Microsoft.VisualBasic.Collection                    '<-- complete list to insert doc files
        Dim lswFILES_ISHACSCR As New Microsoft.VisualBasic.Collection               '<-- complete list to insert script files
        Dim lswFILES_ISHDFHMap As New Microsoft.VisualBasic.Collection              '<-- complete list to insert hmap files
        Dim lswPATH As String = ""                                  '<-- we will extract the path and remember it

        For Each lswFILE As String In lswFILES
            If lswFILE.ToUpper.EndsWith(".DWG") Then
                lswFILES_DWG.Add(lswFILE)
                ' The first DWG sets the base path to its folder, unless a path was already taken.
                If lswPATH = "" Then
                    lswPATH = My.Computer.FileSystem.GetFileInfo(lswFILE).DirectoryName
                End If

            ElseIf lswFILE.ToUpper.EndsWith(".ISHACSCR") Then
                lswFILES_ISHACSCR.Add(lswFILE)
            ElseIf lswFILE.ToUpper.EndsWith(".DRF") Then
                lswFILES_DRF.Add(lswFILE)
                If DestNode IsNot Nothing Then
                    ' Each DRF file overwrites the base path with the destination node's full
                    ' path, even if a DWG or folder set it before.
                    lswPATH = DestNode.FullPath
                End If

            ElseIf lswFILE.ToUpper.EndsWith(".XML") Then
                ' An XML file is read in full and upper-cased. It counts as a config only when all
                ' three markers are present, and otherwise it is ignored without a message.
                Dim tstrCONTENT As String = My.Computer.FileSystem.ReadAllText(lswFILE).ToUpper
                If tstrCONTENT.Contains("HMapDrawFuncConfig".ToUpper()) AndAlso
                    tstrCONTENT.Contains("<HMapDrawFunctions>".ToUpper()) AndAlso
                    tstrCONTENT.Contains("<HMapLayerFilters>".ToUpper()) Then

                    lswFILES_ISHDFHMap.Add(lswFILE)
                End If

            ElseIf My.Computer.FileSystem.DirectoryExists(lswFILE) Then
                ' A folder contributes every *.dwg file below it, including those in subfolders.
                Dim lswFILES_RECUR As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(lswFILE, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.dwg"})
                If lswFILES_RECUR IsNot Nothing Then
                    For Each lswDWGCURR As String In lswFILES_RECUR
                        lswFILES_DWG.Add(lswDWGCURR)
                    Next
                End If
                ' A dropped folder sets the base path to its parent folder, but only if no path
                ' was taken earlier. The part TORTERIO_StringPart returns for the slash-separated
                ' name is cut off the end, along with one trailing separator.
                If lswPATH = "" Then
                    lswPATH = lswFILE
                    Dim lswDFP As String = TORTERIOString.TORTERIO_StringPart(lswFILE.Replace("\", "/"), -1, "/")
                    If lswPATH.Length > lswDFP.Length Then
                        lswPATH = Strings.Left(lswPATH, lswPATH.Length - lswDFP.Length)
                        If lswPATH.Replace("\", "/").EndsWith("/") Then
                            lswPATH = Strings.Left(lswPATH, lswPATH.Length - 1)
                        End If
                    End If
                End If

            End If
        Next

        Dim lBlSomethingRecognized As Boolean = False

        ' The importers run in a fixed order: DWG, then DRF, then script files, then XML configs.
        If lswFILES_DWG IsNot Nothing AndAlso lswFILES_DWG.Count > 0 Then
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromDWGFiles(lswFILES_DWG, lswPATH, TREE_DrawFunctions, TORTERIOMessaging.MsgTypes.All)
            lBlSomethingRecognized = True
        End If
        If lswFILES_DRF IsNot Nothing AndAlso lswFILES_DRF.Count > 0 Then
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromDRFFiles(lswFILES_DRF, lswPATH, TREE_DrawFunctions, TORTERIOMessaging.MsgTypes.All)
            lBlSomethingRecognized = True
        End If

        If lswFILES_ISHACSCR IsNot Nothing AndAlso lswFILES_ISHACSCR.Count > 0 Then
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromISHACSCRFiles(lswFILES_ISHACSCR, lswPATH, TREE_DrawFunctions, TORTERIOMessaging.MsgTypes.All)
            lBlSomethingRecognized = True
        End If

        If lswFILES_ISHDFHMap IsNot Nothing AndAlso lswFILES_ISHDFHMap.Count > 0 Then
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromISHDFHMAPFiles(lswFILES_ISHDFHMap, lswPATH, TREE_DrawFunctions, TORTERIOMessaging.MsgTypes.All)
            lBlSomethingRecognized = True
        End If

        ' When nothing is recognised, this message raises the last message ID, so the check below
        ' shows it to the user.
        If Not lBlSomethingRecognized Then
            'rather message...
            TORTERIOMessaging.MessageAdd2("No valid files/directories found/handled / Keine gültigen Dateien/Verzeichnisse gefunden/angehandelt, function cancelled.", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If

        'show the messages retrieved during the execution of the command
        If lMsgStart_ism < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then
            TORTERIOMessaging.MessagesShow(lMsgStart_ism, TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Sets the drag effect only for TreeNode payloads. A node from the loaded-modules tree is
    ''' copied, so the module stays listed. A node from anywhere else is moved. Other payloads leave
    ''' the effect unchanged here.
    ''' </summary>
    Private Sub TREE_DrawFunctions_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles TREE_DrawFunctions.DragEnter

        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", False) Then
            Dim pNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            If pNode.TreeView.Name = TREE_AcScriptModulesLoaded.Name Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
