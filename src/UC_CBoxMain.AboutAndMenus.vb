Imports System.Reflection
Imports TORTERIO.CBox.CBoxBase
Imports TORTERIO.CBox.CBoxLoad
Imports TORTERIO.CBox.CBoxTools
Imports TORTERIO.CBox.CBoxToolsCAD
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.RegUpdate

Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    Private Sub CMD_AboutSupport_Click(sender As Object, e As EventArgs) Handles CMD_AboutSupport.Click
        Dim url As String = ""
        Dim Recipient As String = CBoxToolsCAD.CBoxConstants.TORTERIOHotlineEMail
        Dim sSubject As String = "CBox Support-Request"
        Dim sBody As String = ""


        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
            'german
            sBody = "Bitte beschreiben Sie uns Ihre Anfrage so genau wie möglich, legen Sie ev. eine Datei als Anhang bei, an Hand derer wir die Frage besser verstehen und damit schneller reagieren können." & vbNewLine
            sBody = sBody & vbNewLine
            sBody = sBody & "Geben Sie uns bitte auch Ihren Namen und Telefonnummer bekannt, damit wir rückfragen auch an Sie richten können." & vbNewLine
            sBody = sBody & vbNewLine
            sBody = sBody & "Vielen Dank für Ihre Anfrage!"
        Else
            'englisch
            sBody = "Please describe your question as detailed as possible, you are also pleased to attach files so we can look into your exact situation and (hopefully) solve the question as soon and as efficient as possible." & vbNewLine
            sBody = sBody & vbNewLine
            sBody = sBody & "Please send us also your name and phonenumber so we can get in contact with you." & vbNewLine
            sBody = sBody & vbNewLine
            sBody = sBody & "Thank youvery much for your inquiry."
        End If

        Try
            ' Subject and body are URL-encoded after "mailto: ". If starting the mail
            ' program fails in any way, the address is shown so the user can write manually.
            url = Recipient & "?subject=" & Uri.EscapeDataString(sSubject) & "&body=" & Uri.EscapeDataString(sBody)
            Process.Start("mailto: " & url)
        Catch ex As Exception
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                'german
                MsgBox("Fehler bei der Mailübermittlung, bitte senden Sie uns Ihre Anfrage direkt an " & CBoxToolsCAD.CBoxConstants.TORTERIOHotlineEMail)
            Else
                'englisch
                MsgBox("Error sending mail, please send us your question manually to " & CBoxToolsCAD.CBoxConstants.TORTERIOHotlineEMail)
            End If
        End Try

    End Sub

    Private Sub CMD_AboutRemoteControl_Click(sender As Object, e As EventArgs) Handles CMD_AboutRemoteControl.Click

        Try
            Fernwartung.StartFernwartung("", "fvw_kV3.exe")
        Catch ex As Exception
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                'german
                MsgBox("Fehler beim Start der Fernwartung, bitte kontaktieren Sie Example Engineering (" & CBoxToolsCAD.CBoxConstants.TORTERIOHotlineEMail & ")." & vbNewLine & ex.Message)
            Else
                'englisch
                MsgBox("Error starting remote support, please contact Example Engineering (" & CBoxToolsCAD.CBoxConstants.TORTERIOHotlineEMail & ")." & vbNewLine & ex.Message)
            End If
        End Try


    End Sub

    Private Sub CMD_AboutActivate_Click(sender As Object, e As EventArgs) Handles CMD_AboutActivate.Click

        ' The click that finds the counter at zero does not try to activate; it only disables the
        ' button. The user therefore needs one extra click before the button greys out.
        If pMaxRetries > 0 Then
            'only try aktivation if module not activated yet and MaxRetries is not reached yed
            CBoxLoad.CBoxInitialize.activateModuleManually()
            pMaxRetries = pMaxRetries - 1
        Else
            'disable Activate Button as it does not work anymore
            If CMD_AboutActivate.Enabled = True Then
                CMD_AboutActivate.Enabled = False
            End If
        End If

    End Sub

    Private Sub CMD_AboutActivateAdvanced_Click(sender As Object, e As EventArgs) Handles CMD_AboutActivateAdvanced.Click
        If pMaxRetries > 0 Then
            'only try aktivation if module not activated yet and MaxRetries is not reached yed
            CBoxLoad.CBoxInitialize.activateModuleAdvancedManually()
            pMaxRetries = pMaxRetries - 1
        Else
            'disable Activate Button as it does not work anymore
            If CMD_AboutActivateAdvanced.Enabled = True Then
                CMD_AboutActivateAdvanced.Enabled = False
            End If
        End If

    End Sub

    Private Sub Tree_AcScriptModule_initialize()

        ' Call this once only. Every call adds another Tick handler, and the tick logic would then
        ' run several times per tick.
        pToolTip.IsBalloon = False
        AddHandler pToolTipTimer.Tick, AddressOf TREE_AcScriptModulesLoaded_TimerTick

    End Sub

    ''' <summary>
    ''' Each hover restarts the delay, so only the node hovered last can get a tooltip.
    ''' </summary>
    Private Sub TREE_AcScriptModulesLoaded_NodeMouseHover(sender As Object, e As TreeNodeMouseHoverEventArgs) Handles TREE_AcScriptModulesLoaded.NodeMouseHover

        ' <Modul>CBox_BASEEvents</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Hilfetext Anzeigen 
        ' </Zweck>

        pToolTipTimer.Stop()


        'Hide the tooltip if it is currently visible.
        pToolTip.Hide(TREE_AcScriptModulesLoaded)


        'Keep track of the node that requested the tooltip.
        pToolTipNode = e.Node


        'Display the tooltip after the initial delay.
        pToolTipTimer.Interval = pToolTip_initialDelay
        pToolTipTimer.Start()

    End Sub

    Private Sub TREE_AcScriptModulesLoaded_TimerTick(sender As Object, e As EventArgs)

        ' <Modul>CBox_BASEEvents</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Hilfetext Anzeigen 
        ' </Zweck>

        pToolTipTimer.Stop()

        'Handle the initial delay event.
        If pToolTipTimer.Interval = pToolTip_initialDelay Then

            'If the mouse is not over the same node that requested the tooltip then don't 
            'display the tooltip.

            Dim cursorPosition As Point = TREE_AcScriptModulesLoaded.PointToClient(Control.MousePosition)

            ' Node.Bounds is in tree client coordinates, so the screen mouse position is converted
            ' first. If the mouse has moved to another node, nothing is shown.
            If pToolTipNode.Bounds.Contains(cursorPosition) Then
                Dim showTooltipAt As Point
                ' Placed 20 pixels right of the cursor; a cursor at (100, 40) shows the tip at
                ' (120, 40).
                showTooltipAt = New Point(cursorPosition.X + 20, cursorPosition.Y)
                pToolTip.Show(pToolTipNode.ToolTipText, TREE_AcScriptModulesLoaded, showTooltipAt)

                'Display the tooltip for a limited amount of time.
                pToolTipTimer.Interval = pToolTip_maxDisplayTime
                pToolTipTimer.Start()
            Else
                pToolTip.Hide(TREE_AcScriptModulesLoaded)

            End If

        Else
            ' The display time is over.
            pToolTip.Hide(TREE_AcScriptModulesLoaded)
        End If


    End Sub

    Private Sub TREE_AcScriptModulesLoaded_MouseLeave(sender As Object, e As EventArgs) Handles TREE_AcScriptModulesLoaded.MouseLeave
        ' Stopping the timer keeps a pending delay from showing a tooltip after the mouse has left
        ' the tree.
        pToolTipTimer.Stop()
        pToolTip.Hide(TREE_AcScriptModulesLoaded)
    End Sub

    Private Sub CHK_AutoStart_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_AutoStart.CheckedChanged

        'only update the AUTOSTART-file, if UC_Initializing has already been done!
        If CBoxLoad.isInitializedUC = True Then

            Dim mFilename As String = getAutostartFilename()


            Try

                If CHK_AutoStart.Checked = True Then
                    'checked now, write file
                    My.Computer.FileSystem.WriteAllText(mFilename, "Autostart Enabled = YES", True)
                Else
                    'unchecked now, delete file
                    If My.Computer.FileSystem.FileExists(mFilename) = True Then
                        My.Computer.FileSystem.DeleteFile(mFilename)
                    End If
                End If

            Catch ex As Exception

                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                    'german
                    MsgBox("Fehler beim Einstellen der Autostart-funktion (keine Schreibrechte zu dieser Datei: '" & mFilename & "'")
                Else
                    'englisch
                    MsgBox("Error while defining the state of the Autostart-function (invalid file write permissions for this file: '" & mFilename & "'")
                End If

            End Try
        End If


    End Sub

    Private Function getAutostartFilename() As String

        ' The file lies in the parent folder of the application directory, not inside it.
        Return My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\CBoxAutoload.txt")

    End Function

    Private Sub MenPop1_ItemExecute_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemExecute.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Cbox-command ausführen 
        ' </Zweck>

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then
            CBoxLoad.CBoxCommands.CBox_CommandFromNode(TreeDrawFunctions.SelectedNode)
        End If

    End Sub

    Private Sub MenPop1_ItemAddToRibbon_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemAddToRibbon.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Zum Menüband hinzufügen -> gleiche wie MenPop2_ItemAddToRibbon
        ' </Zweck>


        MenPop2_ItemAddToRibbon_Click(sender, e)

    End Sub

    Private Sub MenPop1_ItemEnableDisable_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemEnableDisable.Click

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then
            ' Toggles the checked flag of the selected node only; children and parents are left as
            ' they are.
            TreeDrawFunctions.SelectedNode.Checked = Not TreeDrawFunctions.SelectedNode.Checked
        End If

    End Sub

    Private Sub MenPop1_ItemSaveAs_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemSaveAs.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Save as... 
        ' </Zweck>


        CMD_DrawFunc_SaveTree_Click(sender, e)

    End Sub

    Private Sub MenPop1_ItemStartEditMode_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemStartEditMode.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Tree in Bearbeitungsmodus schalten 
        ' </Zweck>

        TreeDrawFunctions.EditMode = True

    End Sub

    Private Sub MenPop1_ItemShowHideCheckbox_Click(sender As Object, e As EventArgs) Handles MenPop1_ItemShowHideCheckbox.Click

        TreeDrawFunctions.SuspendLayout()
        pBlockNodeCheckedEvents = True
        TreeDrawFunctions.CheckBoxes = Not TreeDrawFunctions.CheckBoxes

        If TreeDrawFunctions.CheckBoxes = True Then
            'setzen: weil gerade vorher mit self.checkbock=false alle checked-flags reset wurden!!!!

            ' Must run after CheckBoxes is set to True, because the toggle has just cleared the
            ' flags that are restored here.
            restoreCheckedFlag(TreeDrawFunctions.Nodes)

        End If
        pBlockNodeCheckedEvents = False

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then
            TreeDrawFunctions.SelectedNode.EnsureVisible()
        End If


        ' Saved at once, so the checkbox choice persists into the next session.
        My.Settings.TREE_ShowCheckBoxes = TreeDrawFunctions.CheckBoxes
        My.Settings.Save()


        TreeDrawFunctions.ResumeLayout()

    End Sub

    Private Sub MenPop2_ItemRename_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemRename.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Node umbenennen 
        ' </Zweck>

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then

            TreeDrawFunctions.editLabel(TreeDrawFunctions.SelectedNode)

        End If

    End Sub

    Private Sub MenPop2_ItemNew_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemNew.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Neuen Node hinzufügen 
        ' </Zweck>

        TreeDrawFunctions.newNode(sender, e)

    End Sub

    Private Sub MenPop2_ItemCopy_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemCopy.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Node kopieren 
        ' </Zweck>

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then

            TreeDrawFunctions.copyNode(TreeDrawFunctions.SelectedNode)

        End If

    End Sub

    Private Sub MenPop2_ItemDelete_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemDelete.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Node löschen 
        ' </Zweck>

        If TreeDrawFunctions.SelectedNode IsNot Nothing Then
            TreeDrawFunctions.delNode(TreeDrawFunctions.SelectedNode)
        End If

    End Sub

    Private Sub MenPop2_ItemAddToRibbon_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemAddToRibbon.Click

        ' <Modul>CBox_Base</Modul>
        ' <ErstelltAm>2008-11-05</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>Erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' Einen DrawFunc zum Menüband hinzufügen 
        ' </Zweck>

        Dim Item As TreeNode
        Dim RibbonNode As TreeNode
        Dim PanelNode As TreeNode
        Dim itemObject As AcScriptObjects_AcadCommandExtended


        '8.2.2010 auch nodes bei denen nur der parent-node disbled ist können zum Ribbon hinzugefügt werden!
        If TreeDrawFunctions.SelectedNode IsNot Nothing Then

            '!!!!SelectedNode ist die node bei der das mouseClick passiert ist und die zur ShortCutMenu gehört!!!!
            '!!!!TreeDrawFunctions hält immer noch die selectierte node....die die auch hinzugefügt/zu add2icadmenu wird!!!

            'RibbonNode z.B = "RIBBON" node anlegen
            RibbonNode = Nothing
            For Each Item In TreeDrawFunctions.Nodes
                ' Wrapping the text in semicolons matches whole entries of the semicolon-separated
                ' constant only, ignoring case. "RIB" does not match ";RIBBON;". Each name in the
                ' constant must be enclosed by semicolons to be found.
                If CBoxToolsCAD.CBoxConstants.CBox_TreeNodeRibbonName.Contains(";" & Item.Text.ToUpper & ";") = True Then
                    'Node existiert schon
                    RibbonNode = Item
                    Exit For
                End If
            Next
            If RibbonNode Is Nothing Then
                RibbonNode = TreeDrawFunctions.Nodes.Add("RIBBON")
            End If

            'PanelNode z.B = "Gruppe 1"  anlegen
            PanelNode = Nothing
            ' The first child of the ribbon node always serves as the panel, whatever its name.
            If RibbonNode.Nodes.Count > 0 Then
                'ganz einfach einfach 1. subnode in ribbon auch zum panel machen
                PanelNode = RibbonNode.Nodes(0)
            Else
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                    PanelNode = RibbonNode.Nodes.Add("Gruppe 1")
                Else
                    PanelNode = RibbonNode.Nodes.Add("Panel 1")
                End If
            End If

            itemObject = New AcScriptObjects_AcadCommandExtended

            'eigentliche funktionalität des Buttons
            itemObject.CommandStr = "CBOX_COMMAND;" & TreeDrawFunctions.SelectedNode.FullPath.Replace(TreeDrawFunctions.PathSeparator, "\") & ";"


            'DrawFuncNode dem PanelNode hinzufügen
            Dim drawFuncNode As TreeNode = PanelNode.Nodes.Add(TreeDrawFunctions.SelectedNode.Text)

            'item als TAG setzen und DrawFuncNode-Namen als Button.Text
            drawFuncNode.Tag = itemObject
            ' The checked state comes from the freshly created object's default, not from the
            ' selected node.
            drawFuncNode.Checked = itemObject.UserDef_FunctionEnabled

            ' Called only after the node is attached, so it can be examined in its final place in
            ' the tree.
            Call CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(drawFuncNode)

        End If

    End Sub

    Private Sub MenPop2_ItemImportFromGeom_byObjectType_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemImportFromGeom_byObjectType.Click

        ' <Modul>CBox_BASEForm</Modul>
        ' <ErstelltAm>2008-01-01</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>2010-05-04</PrüfDatum>
        ' <PrüfText>erstelltes MSDN Video</PrüfText>
        ' <Zweck> 
        ' DrawFuncs aus Geometrie erzeugen 
        ' </Zweck>

        Dim lastMsgID As Long = MessagesLastID(MsgTypes.MsgArea_UC_main)

        Try

            ' False here and True in the layer variant is the only difference between the two
            ' import handlers.
            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(TORTERIOAcConn.AcadDocument_Current, TREE_DrawFunctions, False, MsgTypes.MsgArea_UC_main)

        Catch ex As Exception
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                'german
                TORTERIOMessaging.MessageAdd2("Fehler beim Importieren von Geometrie", Nothing, MsgTypes.MsgArea_UC_main, False, Nothing)
            Else
                'englisch
                TORTERIOMessaging.MessageAdd2("Error importing geometry", Nothing, MsgTypes.MsgArea_UC_main, False, Nothing)
            End If
        End Try

        If MessagesLastID(MsgTypes.MsgArea_UC_main) > lastMsgID Then
            'show messages: IDDs with anz=0 are not shown!?
            MessagesShow(lastMsgID, MsgTypes.MsgArea_UC_main, Nothing, False, False, False)
        End If

    End Sub

    Private Sub MenPop2_ItemImportFromGeom_byLayerAndByObjecttype_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemImportFromGeom_byLayerAndByObjecttype.Click


        Dim lastMsgID As Long = MessagesLastID(MsgTypes.MsgArea_UC_main)


        Try

            DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(TORTERIOAcConn.AcadDocument_Current, TREE_DrawFunctions, True, MsgTypes.MsgArea_UC_main)


        Catch ex As Exception
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") = True Then
                'german
                TORTERIOMessaging.MessageAdd2("Fehler beim Importieren von Geometrie", Nothing, MsgTypes.MsgArea_UC_main, False, Nothing)
            Else
                'englisch
                TORTERIOMessaging.MessageAdd2("Error importing geometry", Nothing, MsgTypes.MsgArea_UC_main, False, Nothing)
            End If
        End Try

        If MessagesLastID(MsgTypes.MsgArea_UC_main) > lastMsgID Then
            'show messages: IDDs with anz=0 are not shown!?
            MessagesShow(lastMsgID, MsgTypes.MsgArea_UC_main, Nothing, False, False, False)
        End If


    End Sub

    Private Sub MenPop2_ItemImportFromFileDXX_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemImportFromFileDXX.Click

        ' Passes Nothing as sender and e, so the called handler must not use them.
        CMD_Import_SelectObjectsFromDwgFiles_Click(Nothing, Nothing)

    End Sub

    Private Sub MenPop2_ItemImportFromFileXTP_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemImportFromFileXTP.Click

        CMD_Import_Structured_SelectObjectsFromXTPFiles_Click(Nothing, Nothing)

    End Sub

    Private Sub MenPop2_ItemFinishEditMode_Click(sender As Object, e As EventArgs) Handles MenPop2_ItemFinishEditMode.Click

        TreeDrawFunctions.EditMode = False

    End Sub

    ''' <summary>
    ''' Children are restored first, because a parent without a CBoxBase tag takes its state from
    ''' its already restored children. An untagged leaf has no children, so areSubItemsUnchecked
    ''' returns False and the leaf ends up checked.
    ''' </summary>
    Private Sub restoreCheckedFlag(ByRef Nodes As TreeNodeCollection)

        ' <Modul>Cbox_Base</Modul>
        ' <ErstelltAm>06.03.2009</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>6.12.2010</PrüfDatum>
        ' <PrüfText>erledigt</PrüfText>

        If Nodes Is Nothing OrElse Nodes.Count <= 0 Then Exit Sub
        For Each Item As TreeNode In Nodes

            'first: process subitems
            restoreCheckedFlag(Item.Nodes)

            If Item.Tag IsNot Nothing AndAlso TypeOf (Item.Tag) Is CBoxBase Then
                'nodes with tag <> funktion nach Name suchen und  UserDef_FunctionEnabled auslesen!
                Item.Checked = (CType(Item.Tag, CBoxBase)).UserDef_FunctionEnabled

            ElseIf areSubItemsUnchecked(Item) = True Then

                'alle geprüften parents-node-sind unchecked
                Item.Checked = False
            Else
                Item.Checked = True
            End If


        Next

    End Sub

    ''' <summary>
    ''' Returns True only when the node has at least one child and none of them is checked. A node
    ''' with no children returns False.
    ''' </summary>
    Private Function areSubItemsUnchecked(ByRef Node As TreeNode) As Boolean

        Dim res As Boolean = False

        If Node IsNot Nothing AndAlso Node.Nodes IsNot Nothing AndAlso Node.Nodes.Count > 0 Then

            Dim preChecked As Boolean = True
            For Each SubNode As TreeNode In Node.Nodes

                If SubNode.Checked = True Then
                    preChecked = False
                    Exit For
                End If

            Next

            If preChecked = True Then

                'aus subnodes in summe gehört gar keines checked!
                res = True
            End If


        End If

        Return res

    End Function

    ''' <summary>
    ''' Orders nodes by Text using String.Compare, which is culture-sensitive and case-sensitive.
    ''' Arguments that are not TreeNodes throw on the cast.
    ''' </summary>
    Private Class TreeViewSubNodesComparer
        Implements IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare

            Dim tx As TreeNode = CType(x, TreeNode)
            Dim ty As TreeNode = CType(y, TreeNode)

            Dim res As Integer = String.Compare(tx.Text, ty.Text)

            Return res

        End Function

    End Class

    Private Class myDrawFuncType
        Public Sub New(ByRef DrawFuncType As Type)
            DF_Description = ""

            Name = DrawFuncType.Name
            FullName = DrawFuncType.FullName
            DF_Type = DrawFuncType
            DF_Assembly = DrawFuncType.Assembly

            ' The type is instantiated only to read its long description, but its constructor side
            ' effects still happen. The description stays empty when the instance is not a
            ' CBoxBase.
            Dim newDF As CBoxBase = TryCast(Me.DF_Assembly.CreateInstance(DrawFuncType.FullName), CBoxBase)
            If newDF IsNot Nothing Then
                DF_Description = newDF.AcScriptItemDescriptionsLong
            End If

        End Sub

        Public Property Name As String
        Public Property FullName As String
        Public Property DF_Type As Type
        Public Property DF_Assembly As Assembly
        Public Property DF_Description As String
    End Class

    Public Function showLoadtimes(ByVal TimeType As Integer) As Boolean

        ' <Modul>Cbox_base</Modul>
        ' <ErstelltAm>4.10</ErstelltAm>
        ' <Prüfvermerk>GEPRÜFT</Prüfvermerk>
        ' <PrüfDatum>6.12.2010</PrüfDatum>
        ' <PrüfText>geprüft</PrüfText>

        If CBoxTools.useLoadTimer = False Then
            ' Load times exist only while the load timer is in use, so this message is shown and
            ' nothing else happens.
            MessageAdd2("Funktion intern, hier nicht unterstützt", Nothing, MsgTypes.MsgArea_UC_main, False, Nothing)
            Exit Function
        End If

        ' Only top-level nodes that have children are relabelled. Top-level leaves keep their
        ' text, and the returned totals are discarded.
        For Each Item As TreeNode In TreeDrawFunctions.Nodes
            'first: process subitems

            If Item.Nodes.Count > 0 Then
                getLoadTime(Item, TimeType)
            End If

        Next

    End Function

    ''' <summary>
    ''' Returns the node's own LoadTimeNODE plus the totals of all its descendants. For example,
    ''' children with 30 and 20 plus its own 5 give 55.
    ''' </summary>
    Private Function getLoadTime(ByRef Node As TreeNode, ByVal TimeType As Integer) As Long

        Dim TimeMS As Long = 0

        If Node.Nodes.Count > 0 Then
            For Each subNode As TreeNode In Node.Nodes
                TimeMS = TimeMS + getLoadTime(subNode, TimeType)
            Next
        End If

        If Node.Tag IsNot Nothing AndAlso TypeOf (Node.Tag) Is CBoxBase Then

            TimeMS = TimeMS + CType(Node.Tag, CBoxBase).LoadTimeNODE

        End If

        'die zeitaufzeichnungen der subnodes aufzeichnen
        Node.Text = toTimeNodeStr(Node.Text, TimeMS)

        Return TimeMS

    End Function

    Private Function toTimeNodeStr(ByVal NodeStr As String, ByVal TimeMS As Long) As String
        Dim res As String = NodeStr
        ' Strips a suffix from an earlier run so that repeated calls replace it instead of
        ' stacking. For example "Walls [[ 55 <unit> ]]" becomes "Walls" before the new time is
        ' appended. A name that itself contains " [[" loses everything from that point on.
        If res.Contains(" [[") = True AndAlso res.EndsWith("]]") = True Then
            'bereits einmal editiert
            Dim sstr() As String
            sstr = Split(res, " [[")
            res = sstr(0)
        End If


        res = res & " [[ " & TimeMS.ToString & " " & CBoxTools.getNodeTimeUnits() & " ]]"

        Return res
    End Function

End Class



End Namespace
