' Runs the draw-function tree, the property grid that shows the selected node's object, and the
' filterable list of loaded script modules in the main control. A click on the tree puts the
' node's Tag object into PG_DrawFuncDetails and the node itself into the grid's Tag. A left-button
' drag then reads that grid Tag to get the node it hands to CBoxLoad, and caches the DYNMODE
' system variable before the drag and restores it afterwards. Edits in the grid flow back to the
' node's text, icon, colour and check state, set UnsavedChangesExist and ask CBox_CadUserInterface
' to recheck the ribbon. Pick buttons read a name from the drawing and append it to the selected
' string property, and the module list is filtered by rebuilding it from a cloned copy kept in
' TREE_AcScriptModulesLoaded_ORIG.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports TORTERIO.CBox.CBoxToolsCAD
Imports TORTERIO.TORTERIOTools
Imports Teigha.Colors
Imports System.ComponentModel
Imports TORTERIO.CBox.DrawFuncToolsCAD
Imports System.Runtime.InteropServices

Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    '###################################
    '###Treeview



    Private Sub TREE_DrawFunctions_MouseDown(sender As Object, e As MouseEventArgs) Handles TREE_DrawFunctions.UCMouseDown

        ' The left button chooses what the grid shows and what a following drag carries; the right
        ' button only opens a context menu.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            'show details
            Try

                ' The help text is cleared first, so it stays filled only when the click lands on
                ' a CBoxBase leaf.
                TXT_AcScriptModulesLoaded_HelpText.Text = ""

                Dim eNode As TreeNode = TREE_DrawFunctions.getNodeAt(e.Location)
                If eNode IsNot Nothing Then
                    ' The node's Bounds cover only its label, so a click further left (indentation
                    ' or expand glyph) is handled like a click on empty space and clears the
                    ' selection.
                    If e.X >= eNode.Bounds.Left Then 'nur wenn auch wirklich auf ein Node geklickt wird
                        ' A leaf with a Tag shows that object in the grid; the help text is filled
                        ' only for a CBoxBase.
                        If eNode.Nodes.Count = 0 AndAlso eNode.Tag IsNot Nothing Then
                            If TypeOf eNode.Tag Is HMapDrawFunc Then
                                Dim fTag As HMapDrawFunc = eNode.Tag
                                Me.PG_DrawFuncDetails.SelectedObject = fTag
                            ElseIf TypeOf eNode.Tag Is CBoxBase Then
                                Dim fTag As CBoxBase = eNode.Tag
                                Me.PG_DrawFuncDetails.SelectedObject = fTag
                                TXT_AcScriptModulesLoaded_HelpText.Text = fTag.AcScriptItemDescriptionsLong
                            Else
                                Me.PG_DrawFuncDetails.SelectedObject = Nothing
                            End If
                            ' The grid's Tag holds the clicked node; MouseMove and runDragDrop use
                            ' it as the drag source, so a leaf with an unknown Tag type can still
                            ' be dragged.
                            Me.PG_DrawFuncDetails.Tag = eNode
                        ElseIf eNode.Nodes.Count > 0 Then
                            Me.PG_DrawFuncDetails.SelectedObject = Nothing
                            Me.PG_DrawFuncDetails.Tag = eNode
                        ElseIf eNode.Nodes.Count = 0 Then
                            ' A leaf without a Tag clears both values, so the following MouseMove
                            ' starts no drag.
                            Me.PG_DrawFuncDetails.SelectedObject = Nothing
                            Me.PG_DrawFuncDetails.Tag = Nothing
                        End If
                    Else
                        Me.PG_DrawFuncDetails.SelectedObject = Nothing
                        Me.PG_DrawFuncDetails.Tag = Nothing
                    End If
                Else
                    Me.PG_DrawFuncDetails.SelectedObject = Nothing
                    Me.PG_DrawFuncDetails.Tag = Nothing
                End If

            Catch ex As Exception
            End Try
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            'Handle context menu
            Try
                Dim eNode As TreeNode = TREE_DrawFunctions.getNodeAt(e.Location)
                If eNode IsNot Nothing Then
                    If e.X >= eNode.Bounds.Left Then 'nur wenn auch wirklich auf ein Node geklickt wird
                        ' The right-clicked node also becomes the selected node, so the menu
                        ' commands act on it.
                        Me.TreeDrawFunctions.SelectedNode = Me.TreeDrawFunctions.getNodeAt(e.Location)
                        Dim fNode As TreeNode = Me.TreeDrawFunctions.SelectedNode

                        ' Normal mode and edit mode use different context menus; both apply the
                        ' same rule to the add-to-ribbon item.
                        If Not Me.TreeDrawFunctions.EditMode Then
                            ' The root of the node's path is uppercased, wrapped in semicolons and
                            ' searched in a semicolon-delimited list. For example, with a list
                            ' ";ABC;XYZ;" and the path "Xyz\Tools", the lookup is ";XYZ;" and
                            ' matches, while a root "AB" gives ";AB;" and does not. Nodes under
                            ' such a root cannot be added to the ribbon.
                            If CBoxConstants.CBox_TreeNodeRibbonName.Contains(";" & Split(fNode.FullPath, fNode.TreeView.PathSeparator)(0).ToUpper & ";") Then
                                Me.MenPop1_ItemAddToRibbon.Enabled = False
                            Else
                                Me.MenPop1_ItemAddToRibbon.Enabled = True
                            End If
                            Me.MenPop1_DrawFuncTree.Show(Me.TreeDrawFunctions.PointToScreen(e.Location))
                        Else
                            If CBoxConstants.CBox_TreeNodeRibbonName.Contains(";" & Split(fNode.FullPath, fNode.TreeView.PathSeparator)(0).ToUpper & ";") Then
                                Me.MenPop2_ItemAddToRibbon.Enabled = False
                            Else
                                Me.MenPop2_ItemAddToRibbon.Enabled = True
                            End If
                            Me.MenPop2_DrawFuncTreeEdit.Show(Me.TreeDrawFunctions.PointToScreen(e.Location))
                        End If
                    End If
                End If

            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' There is no distance threshold: any mouse movement with the left button down and a selection
    ''' present starts a drag.
    ''' </summary>
    Private Sub TREE_DrawFunctions_MouseMove(sender As Object, e As MouseEventArgs) Handles TREE_DrawFunctions.UCMouseMove

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            If Me.PG_DrawFuncDetails.SelectedObject IsNot Nothing OrElse Me.PG_DrawFuncDetails.Tag IsNot Nothing Then
                runDragDrop(False) 'lösen drag&drop aus
            End If
        End If

    End Sub
    ''' <summary>
    ''' With DropSimulate True the node is run directly through CBoxLoad.DragDropSimulate; otherwise
    ''' a real drag and drop is started with the node packed in a DataObject.
    ''' </summary>
    Private Sub runDragDrop(ByVal DropSimulate As Boolean)

        If Me.PG_DrawFuncDetails.SelectedObject IsNot Nothing OrElse Me.PG_DrawFuncDetails.Tag IsNot Nothing Then

            Try

                ' The control is disabled while the function runs so further mouse events cannot
                ' start a second run; the Finally block re-enables it.
                Me.Enabled = False

                'Drag an drop vom Zeichenmenü

                Dim myObj As New System.Windows.Forms.DataObject
                ' The data is keyed by the TreeNode type; if the grid's Tag is Nothing, the stored
                ' value is Nothing.
                myObj.SetData(GetType(System.Windows.Forms.TreeNode), CType(Me.PG_DrawFuncDetails.Tag, TreeNode))

                If DropSimulate Then
                    'für Doppelclick Code durchführung
                    CBoxLoad.DragDropSimulate(Me.TREE_DrawFunctions, CType(Me.PG_DrawFuncDetails.Tag, TreeNode))
                Else
                    'DragDrop ausführen
                    'sysvar raussschreiben um eine QNEW ausführung zu verhinden, wenn der Funktion mit Kontextmenu
                    'Nachbearbeitungsfunktionen aufgeruft wird, da diese Funktion ja schon von außerhalb des Bricscad kommt
                    doSysVarCache()
                    ' doSysVarCache is called just before the drag, so the restore in Finally can
                    ' put DYNMODE back once the drop handling has finished.
                    CBoxLoad.DragDropInitiate(Me.TREE_DrawFunctions, myObj)


                End If

            Catch ex As Exception
                ' Every failure while running the function is reported through the messaging
                ' helper with a bilingual text instead of propagating.
                TORTERIOMessaging.MessageAdd2("Error running the drawing function / Fehler beim Ausführen der Zeichenfunktion.", ex, TORTERIOMessaging.MsgTypes.All, True, Nothing)
            Finally
                ' The restore sits in Finally so DYNMODE is returned even when the drag throws.
                doSysVarRestore()
                Me.Enabled = True
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Stores DYNMODE together with the database of the active document in shared fields; when
    ''' there is no document or database, nothing is cached and the earlier cache stays.
    ''' </summary>
    Private Shared Sub doSysVarCache()
        ' cache system variables
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        If doc IsNot Nothing AndAlso doc.Database IsNot Nothing Then
            pSysVar_DYNMODE = CInt(Bricscad.ApplicationServices.Application.GetSystemVariable("DYNMODE"))
            pSysVar_DYNMODE_DB = doc.Database
        End If
    End Sub
    ''' <summary>
    ''' Restores only when the active document's database is the cached one, then clears the cached
    ''' database so a second call does nothing. If another document became active during the drag,
    ''' the cache is kept.
    ''' </summary>
    Private Shared Sub doSysVarRestore()
        ' restore cached system variables
        Dim doc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        If doc IsNot Nothing AndAlso doc.Database IsNot Nothing AndAlso pSysVar_DYNMODE_DB IsNot Nothing Then
            If pSysVar_DYNMODE_DB.Equals(doc.Database) Then
                Bricscad.ApplicationServices.Application.SetSystemVariable("DYNMODE", pSysVar_DYNMODE)
                pSysVar_DYNMODE_DB = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' The new node gets the emptyNodeName text and is placed by the tree control at its current
    ''' position.
    ''' </summary>
    Private Sub TREE_DrawFunctions_UCCreateNode() Handles TREE_DrawFunctions.UCCreateNode

        'create new node
        Dim newNode As TreeNode = New TreeNode(emptyNodeName)

        TREE_DrawFunctions.addNewNodeAtCurrentPos(newNode)

    End Sub

    ''' <summary>
    ''' Keeps the grid in step when the selection changes by keyboard or code, not only by mouse
    ''' clicks.
    ''' </summary>
    Private Sub TREE_DrawFunctions_UCNodeAfterSelect(sender As Object, e As TreeViewEventArgs) Handles TREE_DrawFunctions.UCNodeAfterSelect
        If e.Node.Tag Is Nothing Then
            Me.PG_DrawFuncDetails.SelectedObject = Nothing
        ElseIf TypeOf e.Node.Tag Is HMapDrawFunc Then
            Me.PG_DrawFuncDetails.SelectedObject = e.Node.Tag
        ElseIf TypeOf e.Node.Tag Is CBoxBase Then
            Me.PG_DrawFuncDetails.SelectedObject = e.Node.Tag
        ElseIf TypeOf e.Node.Tag Is myDrawFuncType Then
            'execute load
            Dim dFuncType As myDrawFuncType = TryCast(e.Node.Tag, myDrawFuncType)
            ' A myDrawFuncType Tag is loaded on demand: an instance is created from its assembly
            ' by full name and replaces the Tag, so later selections find the instance instead of
            ' the type. If CreateInstance finds no such type it returns Nothing, and both the Tag
            ' and the grid are cleared.
            Dim objC As Object = dFuncType.DF_Assembly.CreateInstance(dFuncType.FullName)
            e.Node.Tag = objC
            Me.PG_DrawFuncDetails.SelectedObject = objC
        End If
    End Sub

    Private Sub TREE_DrawFunctions_UCNodeAfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles TREE_DrawFunctions.UCNodeAfterLabelEdit
        ' A renamed label is written into the function name property of the Tag object, and the
        ' grid is refreshed to show it.
        If e.Node IsNot Nothing AndAlso e.Node.Tag IsNot Nothing Then
            If TypeOf e.Node.Tag Is HMapDrawFunc Then
                Dim fTag As HMapDrawFunc = e.Node.Tag
                fTag.FunctionName = e.Label
                Me.PG_DrawFuncDetails.Refresh()
            ElseIf TypeOf e.Node.Tag Is CBoxBase Then
                Dim fTag As CBoxBase = e.Node.Tag
                fTag.UserDef_FunctionName = e.Label
                Me.PG_DrawFuncDetails.Refresh()
            End If

        End If
    End Sub

    Private Sub TREE_DrawFunctions_UCNodeAfterCheck(sender As Object, e As TreeViewEventArgs) Handles TREE_DrawFunctions.UCNodeAfterCheck
        ' pBlockNodeCheckedEvents lets other code change check boxes without a cascade. Setting a
        ' child's Checked inside setNodeCheck raises this handler again for that child; because
        ' setNodeCheck only writes values that differ, these repeated calls change nothing more.
        If Not pBlockNodeCheckedEvents AndAlso e.Node IsNot Nothing Then
            setNodeCheck(e.Node, e.Node.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Applies the check state to the node and, depth first, to all its descendants. Only a CBoxBase
    ''' Tag is enabled or disabled; other Tags (HMap functions) only get their check box set.
    ''' </summary>
    Private Sub setNodeCheck(ByRef Node As TreeNode, ByVal Checked As Boolean)

        ' A Nothing node is ignored, which also ends the recursion safely.
        If Node Is Nothing Then Exit Sub
        If Node.Tag IsNot Nothing Then
            'Prüfen ob Elemt überhaupt gesetzt werden darf 
            Dim CntrlLib As CBoxBase = TryCast(Node.Tag, CBoxBase)
            'Set node
            If CntrlLib IsNot Nothing Then
                ' Values are written only when they differ, so UnsavedChangesExist is set only on
                ' a real change, and the background colour then follows the library's enabled
                ' state.
                If CntrlLib.UserDef_FunctionEnabled <> Checked Then
                    CntrlLib.UserDef_FunctionEnabled = Checked
                    Node.BackColor = CntrlLib.TreeNodeBackgroundColor
                    Me.UnsavedChangesExist = True
                End If
            End If
        End If
        ' Children are handled depth first, before this node's own check box is updated.
        If Node.Nodes IsNot Nothing Then
            For Each fNode As TreeNode In Node.Nodes
                setNodeCheck(fNode, Checked)
            Next
        End If
        'Update checkstate
        If Node.Checked <> Checked Then Node.Checked = Checked

    End Sub

    ''' <summary>
    ''' Any structural change to the tree marks unsaved changes and lets the ribbon check look at
    ''' the current selection.
    ''' </summary>
    Private Sub TREE_DrawFunctions_UCItemsChanged(sender As Object, e As EventArgs) Handles TREE_DrawFunctions.UCItemsChanged
        Me.UnsavedChangesExist = True
        CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(Me.TreeDrawFunctions.SelectedNode)
    End Sub

    Private Sub PG_DrawFuncDetails_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles PG_DrawFuncDetails.SelectedObjectsChanged
        ' Mono's PropertyGrid.Refresh selects the object again and so raises this event again.
        Static inHandler As Boolean
        ' The Static flag keeps its value between calls and blocks re-entry while the handler
        ' itself refreshes the grid.
        If inHandler Then Exit Sub

        If Me.PG_DrawFuncDetails.SelectedObject IsNot Nothing Then
            ' Only a CBoxBase gets the custom layout: everything is collapsed, then every top
            ' category except "Global" and "Misc" is expanded.
            If TypeOf Me.PG_DrawFuncDetails.SelectedObject Is CBoxBase Then
                Try
                    inHandler = True
                    Me.PG_DrawFuncDetails.Refresh()
                    Me.PG_DrawFuncDetails.SuspendLayout()
                    Me.PG_DrawFuncDetails.CollapseAllGridItems()

                    ' Walks up from the selected row to the root grid item, whose children are the
                    ' category rows.
                    Dim Parent As GridItem = Me.PG_DrawFuncDetails.SelectedGridItem

                    Do While Parent.Parent IsNot Nothing
                        Parent = Parent.Parent
                    Loop

                    For Each vv As GridItem In Parent.GridItems
                        If vv.Label <> "Global" AndAlso vv.Label <> "Misc" Then
                            vv.Expanded = True
                        End If
                    Next


                Catch ex As Exception
                Finally
                    ' The guard and layout are reset in Finally, so an exception cannot leave the
                    ' handler blocked for good.
                    inHandler = False
                    Me.PG_DrawFuncDetails.ResumeLayout()
                End Try
            End If
        End If

    End Sub


    ''' <summary>
    ''' Every grid edit marks unsaved changes; the branches are chosen by the text of the edited
    ''' row's label, tested in this order, and the first match wins.
    ''' </summary>
    Private Sub PG_DrawFuncDetails_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG_DrawFuncDetails.PropertyValueChanged
        'handle change in name of Nodenanme
        Me.UnsavedChangesExist = True

        If e.ChangedItem.Label.EndsWith("Function Name") AndAlso TREE_DrawFunctions.SelectedNode IsNot Nothing Then
            ' The tree node text follows the edited function name.
            TREE_DrawFunctions.SelectedNode.Text = e.ChangedItem.Value.ToString
            CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(TREE_DrawFunctions.SelectedNode)
        ElseIf e.ChangedItem.Label.EndsWith("Command") AndAlso TREE_DrawFunctions.SelectedNode IsNot Nothing Then
            Dim cmd As String = e.ChangedItem.Value.ToString
            If cmd IsNot Nothing AndAlso cmd.Trim.Length > 0 Then
                ' For a non-blank command, the icons registered for that command are looked up;
                ' index 0 is the small image and index 1 the large one. Both go into the tree
                ' image list and, for a CBoxBase, into the library's icon properties.
                Dim img As System.Drawing.Image() = getImageByCommandName(cmd)
                If img IsNot Nothing Then
                    DrawFuncNode_ImageUpdate(TREE_DrawFunctions.SelectedNode, img(0), img(1))
                    If TREE_DrawFunctions.SelectedNode.Tag IsNot Nothing Then
                        Dim cBoxLib As CBoxBase = TryCast(TREE_DrawFunctions.SelectedNode.Tag, CBoxBase)
                        If cBoxLib IsNot Nothing Then
                            cBoxLib.UserDef_FunctionTreeIconImageSmall = img(0)
                            cBoxLib.UserDef_FunctionTreeIconImageLarge = img(1)
                        End If
                        Me.PG_DrawFuncDetails.Refresh()
                    End If
                End If
            End If
            CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(TREE_DrawFunctions.SelectedNode)
        ElseIf e.ChangedItem.Label.StartsWith("Function Tree-IconImage") AndAlso TREE_DrawFunctions.SelectedNode IsNot Nothing Then
            ' A directly edited icon is used for both the small and the large image; a value that
            ' is not an Image becomes Nothing.
            Dim img As Drawing.Image = TryCast(e.ChangedItem.Value, Drawing.Image)
            DrawFuncNode_ImageUpdate(TREE_DrawFunctions.SelectedNode, img, img)
        ElseIf CBoxConstants.CBox_TreeNodeRibbonName.ToUpper.Contains(";" & e.ChangedItem.Label.ToUpper & ";") AndAlso TREE_DrawFunctions.SelectedNode IsNot Nothing Then
            CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(TREE_DrawFunctions.SelectedNode)
        ElseIf e.ChangedItem.Label.EndsWith("Active") AndAlso TREE_DrawFunctions.SelectedNode IsNot Nothing Then
            If TREE_DrawFunctions.SelectedNode.Tag IsNot Nothing Then
                ' Setting Checked here raises AfterCheck, which cascades the state to the child
                ' nodes unless pBlockNodeCheckedEvents is set.
                Dim cBoxLib As CBoxBase = CType(TREE_DrawFunctions.SelectedNode.Tag, CBoxBase)
                TREE_DrawFunctions.SelectedNode.BackColor = cBoxLib.TreeNodeBackgroundColor
                TreeDrawFunctions.SelectedNode.Checked = cBoxLib.UserDef_FunctionEnabled

            End If
        End If

    End Sub


    ''' <summary>
    ''' Scales the image to fit NewSize while keeping its aspect ratio. For a 100x50 image into
    ''' 32x32: newWidth = 32/50*100 = 64, which is too wide, so the width becomes 32 and the height
    ''' 32/100*50 = 16. The Double results are rounded when they are converted to Integer.
    ''' </summary>
    Private Function ScaleImage(ByVal OrigImage As Drawing.Image, ByVal NewSize As Drawing.Size) As Drawing.Image

        ScaleImage = OrigImage
        Dim newHeight As Integer = NewSize.Height
        Dim newWidth As Integer = newHeight / OrigImage.Height * OrigImage.Width
        If newWidth > NewSize.Width Then
            'mit maximaler breite
            newWidth = NewSize.Width
            newHeight = newWidth / OrigImage.Width * OrigImage.Height
        End If
        ScaleImage = New Drawing.Bitmap(OrigImage, newWidth, newHeight)

    End Function

    ''' <summary>
    ''' Adds the images to the tree's image list, points the node at the new index for both normal
    ''' and selected state, and updates the quick-command button bound to the same node.
    ''' </summary>
    Private Sub DrawFuncNode_ImageUpdate(ByRef Node As TreeNode, ByRef ImgSmall As Drawing.Image, ByRef ImgLarge As Drawing.Image)

        If Node IsNot Nothing Then
            Dim ImgNr As Integer = TREE_DrawFunctions.addToImgList(ImgSmall, ImgLarge)
            Node.ImageIndex = ImgNr
            Node.SelectedImageIndex = ImgNr
            'check quick command
            For Each BttnQ As Button In Me.PAN_QuickCommands.Controls
                If BttnQ.Tag IsNot Nothing AndAlso TypeOf BttnQ.Tag Is TreeNode Then
                    Dim BttnNode As TreeNode = CType(BttnQ.Tag, TreeNode)
                    ' Buttons whose node has been removed from the tree are skipped.
                    If BttnNode.TreeView Is Nothing Then
                    ElseIf BttnNode.FullPath & "|||" & BttnNode.Index.ToString _
                                            = Node.FullPath & "|||" & Node.Index Then
                        ' A button matches when both the full path and the index are equal; only
                        ' the first matching button gets the new image.
                        BttnQ.Image = ImgSmall
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the settings caption switches the edit icons to the large size.
    ''' </summary>
    Private Sub L_SettingsCaption_DoubleClick(sender As Object, e As EventArgs) Handles L_SettingsCaption.DoubleClick
        Me.setEditIconSizeToLarge()
    End Sub


    Private Sub bSelectLayerName_Click(sender As Object, e As EventArgs) Handles CMD_SelectLayerName.Click
        ' Each pick button reads one name from the drawing and appends it to the selected grid
        ' property, using ";" as the separator; an empty result changes nothing.
        Dim Layernam As String = DrawFuncToolsCAD.getLayerNameByEntity(True)
        If Not String.IsNullOrEmpty(Layernam) Then
            'Add to selected property
            Me.AddValueToSelectedProperty(Layernam, ";")
        End If
    End Sub

    Private Sub bSelectDetailLayerName_Click(sender As Object, e As EventArgs) Handles CMD_SelectDetailLayerName.Click
        Dim Layernam As String = DrawFuncToolsCAD.getLayerNameByNestedEntity()
        If Not String.IsNullOrEmpty(Layernam) Then
            'Add to selected property
            Me.AddValueToSelectedProperty(Layernam, ";")
        End If
    End Sub

    Private Sub bSelectBlockName_Click(sender As Object, e As EventArgs) Handles CMD_SelectBlockName.Click
        Dim Name As String = DrawFuncToolsCAD.getBlockName()
        If Not String.IsNullOrEmpty(Name) Then
            'Add to selected property
            Me.AddValueToSelectedProperty(Name, ";")
        End If
    End Sub

    Private Sub bSelectAttributName_Click(sender As Object, e As EventArgs) Handles CMD_SelectAttributName.Click
        ' The attribute name is appended with an empty separator, so it is added directly to the
        ' existing text.
        Dim Name As String = DrawFuncToolsCAD.getAttributeNameByNestedEntity()
        If Not String.IsNullOrEmpty(Name) Then
            'Add to selected property
            Me.AddValueToSelectedProperty(Name, "")
        End If
    End Sub

    Private Sub bSelectEntTypeName_Click(sender As Object, e As EventArgs) Handles CMD_SelectEntTypeName.Click
        Dim Name As String = DrawFuncToolsCAD.getEntityTypeName()
        If Not String.IsNullOrEmpty(Name) Then
            'Add to selected property
            Me.AddValueToSelectedProperty(Name, ";")
        End If
    End Sub

    ''' <summary>
    ''' Appends a value to the selected grid row, but only when that row is a writable String
    ''' property. For example, with separator ";": "A" becomes "A;B", "A;" becomes "A;B", and "*" is
    ''' treated as empty, so the result is "B".
    ''' </summary>
    Private Sub AddValueToSelectedProperty(ByVal value As String, ByVal AddSplitChar As String)

        If Not String.IsNullOrEmpty(value) Then
            Try
                Dim selItem As GridItem = Me.PG_DrawFuncDetails.SelectedGridItem

                If selItem IsNot Nothing Then
                    If selItem.PropertyDescriptor.PropertyType Is GetType(String) AndAlso Not selItem.PropertyDescriptor.IsReadOnly Then
                        Dim SetValue As String = ""
                        If Me.PG_DrawFuncDetails.SelectedGridItem.Value IsNot Nothing Then
                            SetValue = Me.PG_DrawFuncDetails.SelectedGridItem.Value.ToString
                        End If
                        If SetValue = "*" Then SetValue = ""
                        If Not String.IsNullOrEmpty(AddSplitChar) Then
                            ' The trailing-separator check ignores case, so an existing separator
                            ' is not doubled.
                            If SetValue.Length > 0 AndAlso Not SetValue.ToUpper.EndsWith(AddSplitChar.ToUpper) Then
                                SetValue &= AddSplitChar
                            End If
                        End If

                        SetValue &= value
                        ' The value is written through the property descriptor straight onto the
                        ' selected object, and the grid is then refreshed to show it.
                        selItem.PropertyDescriptor.SetValue(Me.PG_DrawFuncDetails.SelectedObject, SetValue)

                        Me.PG_DrawFuncDetails.Refresh()
                        ' This focus sequence reselects the edited row and puts the caret at the
                        ' end of its editor, so the user can keep typing.
                        Me.Focus()
                        Me.PG_DrawFuncDetails.Focus()
                        selItem.Select()
                        FocusPropertoTexBox()

                    End If
                End If

            Catch ex As Exception
                ' The error text follows the language code: German when it starts with "DE",
                ' English otherwise.
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOMessaging.MessageAdd2("Fehler bei Wertauswahl für Eigenschaft", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                Else
                    TORTERIOMessaging.MessageAdd2("Error evaluating a new value for property", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                End If

            End Try


        End If

    End Sub

    ''' <summary>
    ''' Finds a TextBox among the children of the grid's active control and moves the caret to its
    ''' end; failures such as having no active control are ignored.
    ''' </summary>
    Private Sub FocusPropertoTexBox()

        Try

            For Each C As Control In PG_DrawFuncDetails.ActiveControl.Controls

                If TypeOf C Is TextBox Then
                    Dim txtBox As TextBox = C
                    txtBox.Focus()
                    txtBox.Select(txtBox.Text.Length, 0)
                End If

            Next
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CMD_Search_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            ' The previous search text is offered again; a cancelled InputBox returns an empty
            ' string, which only clears the old marks.
            Dim searchStr As String = InputBox("Search criteria:", , pSearchStr)
            CMD_Search_Unmark()
            If searchStr.Replace("*", "").Trim.Length = 0 Then
                'nothing

            Else

                ' Plain text is wrapped in "*" so Like tests containment: "line" becomes "*line*"
                ' and matches "Polyline" once both sides are uppercased.
                If Not searchStr.Contains("*") AndAlso Not searchStr.Contains("?") Then
                    searchStr = "*" & searchStr & "*"
                End If

                Dim res As Boolean = False

                ' Only the second level is searched: functions below each top group, matched by
                ' text or tooltip.
                For Each TN As TreeNode In TREE_AcScriptModulesLoaded.Nodes

                    For Each FN As TreeNode In TN.Nodes
                        If FN.Text.ToUpper Like searchStr.ToUpper OrElse FN.ToolTipText.ToUpper Like searchStr.ToUpper Then
                            FN.BackColor = Me.pNodeColorMarked
                            If Not TN.IsExpanded Then TN.Expand()
                            ' Groups with a match are expanded, but only the first match is
                            ' scrolled into view.
                            If Not res Then
                                FN.EnsureVisible()
                                res = True

                            End If
                        Else
                            ' Non-matching nodes get the tree's background colour back, which also
                            ' clears marks from an earlier search.
                            If FN.BackColor <> TREE_AcScriptModulesLoaded.BackColor Then FN.BackColor = TREE_AcScriptModulesLoaded.BackColor
                        End If
                    Next

                Next


            End If


        Catch
        End Try

    End Sub

    Private Sub CMD_SearchUnmark_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        CMD_Search_Unmark()

    End Sub

    ''' <summary>
    ''' Only nodes with the marked colour are reset, so other colours set on nodes stay.
    ''' </summary>
    Private Sub CMD_Search_Unmark()

        For Each TN As TreeNode In TREE_AcScriptModulesLoaded.Nodes
            For Each FN As TreeNode In TN.Nodes
                If FN.BackColor = Me.pNodeColorMarked Then
                    FN.BackColor = TREE_AcScriptModulesLoaded.BackColor
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' The selected function and its group are remembered by text before the tree is rebuilt, so
    ''' they can be selected again afterwards.
    ''' </summary>
    Private Sub TXT_FunctionFilter_TextChanged(sender As Object, e As EventArgs) Handles TXT_FunctionFilter.TextChanged

        Dim oldNodeFilter As String = ""
        Dim oldNodeFunct As String = ""
        If TREE_AcScriptModulesLoaded.SelectedNode IsNot Nothing AndAlso TREE_AcScriptModulesLoaded.SelectedNode.Parent IsNot Nothing Then
            oldNodeFunct = TREE_AcScriptModulesLoaded.SelectedNode.Text
            oldNodeFilter = TREE_AcScriptModulesLoaded.SelectedNode.Parent.Text
        End If

        'copy list if neccessary
        If Me.TREE_AcScriptModulesLoaded_ORIG.Nodes Is Nothing OrElse Me.TREE_AcScriptModulesLoaded_ORIG.Nodes.Count = 0 Then
            ' The unfiltered copy is made once, from the full list, when the backup tree is still
            ' empty; later filters always start from that copy.
            Me.TREE_AcScriptModulesLoaded_ORIG.Nodes.Clear()
            FunctionFilter_NodeCopy(Me.TREE_AcScriptModulesLoaded.Nodes, Me.TREE_AcScriptModulesLoaded_ORIG.Nodes)
        End If
        Dim tNodesFilterStrU As String = Me.TXT_FunctionFilter.Text.Trim.ToUpper

        ' The same trimmed, uppercased filter does nothing, so typing a trailing space does not
        ' rebuild the tree.
        If tNodesFilterStrU = Me.tNodesFilteredStrU Then Exit Sub

        Me.TREE_AcScriptModulesLoaded.SuspendLayout()
        Me.TREE_AcScriptModulesLoaded.Nodes.Clear()
        FunctionFilter_NodeCopy(Me.TREE_AcScriptModulesLoaded_ORIG.Nodes, Me.TREE_AcScriptModulesLoaded.Nodes)

        ' An empty filter or a lone "*" shows the full list.
        If tNodesFilterStrU.Length = 0 OrElse tNodesFilterStrU = "*" Then
            'Nichts machen
        Else
            FunctionFilter_removeNodesNotMatching(Me.TREE_AcScriptModulesLoaded.Nodes, tNodesFilterStrU)
        End If


        'Wenn begriff gesetzt dann node suchen und selektieren
        If oldNodeFilter.Trim.Length > 0 Then
            For Each fNode As TreeNode In Me.TREE_AcScriptModulesLoaded.Nodes
                If fNode.Text = oldNodeFilter Then
                    'Diese Filtergruppe selektieren and bis zur funktion filtern
                    fNode.EnsureVisible()
                    fNode.Expand()
                    If oldNodeFunct.Trim.Length > 0 Then
                        For Each ffNode As TreeNode In fNode.Nodes
                            If ffNode.Text = oldNodeFunct Then
                                'Diese Funktion selektieren
                                ffNode.EnsureVisible()
                                Me.TREE_AcScriptModulesLoaded.SelectedNode = ffNode
                                Exit For
                            End If
                        Next
                    End If
                    Exit For
                End If
            Next
        Else
            ' Without a remembered selection, all groups are expanded when there are between one
            ' and nine of them.
            If TREE_AcScriptModulesLoaded.Nodes.Count > 0 AndAlso TREE_AcScriptModulesLoaded.Nodes.Count < 10 Then
                For Each fNode As TreeNode In Me.TREE_AcScriptModulesLoaded.Nodes
                    fNode.Expand()
                Next
            End If
        End If

        Me.TREE_AcScriptModulesLoaded.ResumeLayout()

        ' The filter is stored only after a completed rebuild, for the equality check at the
        ' start.
        Me.tNodesFilteredStrU = tNodesFilterStrU

    End Sub

    Private Sub FunctionFilter_NodeCopy(ByRef SourceNodes As TreeNodeCollection, ByRef DestNodes As TreeNodeCollection)
        For Each fnode2 As TreeNode In SourceNodes
            ' TreeNode.Clone copies the node with its whole subtree, so the two trees never share
            ' node objects.
            DestNodes.Add(CType(fnode2.Clone, TreeNode))
        Next
    End Sub

    ''' <summary>
    ''' Removes leaf nodes whose text or tooltip does not contain the filter, or, when the filter
    ''' has "*" or "?", does not match it as a Like pattern. For example, "LI" keeps "Line", and
    ''' "L*E" keeps "LINE" through Like.
    ''' </summary>
    Private Sub FunctionFilter_removeNodesNotMatching(ByRef Nodes As TreeNodeCollection, ByVal MatchStrU As String)

        Dim ii As Integer = Nodes.Count
        ' The loop runs backwards so RemoveAt does not shift the indexes still to be visited.
        For i As Integer = ii - 1 To 0 Step -1
            Dim fNode As TreeNode = Nodes.Item(i)
            If fNode.Nodes IsNot Nothing AndAlso fNode.Nodes.Count > 0 Then
                FunctionFilter_removeNodesNotMatching(fNode.Nodes, MatchStrU)
            End If
            ' Children are filtered first; a parent that still has children is kept, and one left
            ' with none is then tested like a leaf.
            If fNode.Nodes IsNot Nothing AndAlso fNode.Nodes.Count > 0 Then
                'Bei nodes Funktionen mit subnodes nicht löschen
            Else
                If fNode.Text.ToUpper.Contains(MatchStrU) OrElse fNode.ToolTipText.ToUpper.Contains(MatchStrU) Then
                    'nichts machen enthält text
                ElseIf (MatchStrU.Contains("*") OrElse MatchStrU.Contains("?")) AndAlso (fNode.Text.ToUpper Like MatchStrU OrElse fNode.ToolTipText.ToUpper Like MatchStrU) Then
                    'nichts machen ensprioch wildcards
                Else
                    Nodes.RemoveAt(i)
                End If
            End If
        Next

    End Sub

    Private Sub UC_CBoxMain_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Every resize is forwarded to the palette state handler with Nothing arguments.
        Call CBoxLoad.CBoxPaletteSet_StateChanged(Nothing, Nothing)

    End Sub


End Class
End Namespace
