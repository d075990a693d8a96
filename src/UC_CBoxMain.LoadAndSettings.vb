' Loads and saves the palette control's state between sessions and reacts when the user changes
' its settings. On load it sets German captions when the short language code starts with DE and
' places the show/hide arrow images. It then restores the visibility of the details and settings
' panels by calling their click handlers, picks a config file through getConfigFileName and loads
' it through COMB_FullFileNameChanged. It also restores the template drawing and block paths into
' both the text boxes and CBoxToolsCAD. COMB_FullFileNameChanged rebuilds the history combo, saves
' it as a semicolon-separated setting and refills the tree, with pCOMBListUpdating blocking the
' combo's own change events meanwhile. isLoading, derived from CBoxLoad.isInitializedUC, makes the
' text-changed and splitter handlers skip persisting while it is true.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports CBox.CBoxConstants

Imports TORTERIO.Tools.CAD
Imports TORTERIO.Tools.IO
Imports TORTERIO.Tools.TORTERIOString

Namespace TORTERIO.CBox


Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl


#Region "Form Load"
    ''' <summary>
    ''' The order of steps matters here. Edit mode is switched off before the panels are restored,
    ''' and the panels are restored before the config file fills the tree. The click handlers are
    ''' called with Nothing arguments, so they also write the same visibility values back to
    ''' My.Settings.
    ''' </summary>
    Private Sub UC_CBoxMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PAN_unused.Visible = False
        Tree_AcScriptModule_initialize()

        ' Only a short language code starting with DE (compared in upper case) gets German
        ' captions; every other language gets the English set.
        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
            L_CBoxRevision.Text = "CBox-Version: " & My.Application.Info.Version.ToString

            CMD_AboutActivate.Text = "Aktivieren CBox (frei)"
            CMD_AboutActivateAdvanced.Text = "Aktivieren CBox Advanced"
            CMD_AboutRemoteControl.Text = "Fernwartung"
            CMD_AboutSupport.Text = "Support - Mail"
        Else
            L_CBoxRevision.Text = "CBox-Revision: " & My.Application.Info.Version.ToString

            CMD_AboutActivate.Text = "Activate CBox (free)"
            CMD_AboutActivateAdvanced.Text = "Activate CBox Advanced"
            CMD_AboutRemoteControl.Text = "Remote"
            CMD_AboutSupport.Text = "Support - Mail"
        End If



        ' This block has no English branch, so for other languages the menu items keep the
        ' captions they already had.
        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
            MenPop1_ItemEnableDisable.Text = "Aktivieren/Deaktivieren"
            MenPop1_ItemAddToRibbon.Text = "Zu Multifunktionsleiste hinzufügen"
            MenPop1_ItemExecute.Text = "Ausführen"
            MenPop1_ItemSaveAs.Text = "Speichern unter"
            MenPop1_ItemStartEditMode.Text = "Start Edit-Modus"
            MenPop1_ItemShowHideCheckbox.Text = "Checkbox anzeigen/verdecken"
            MenPop1_ItemAddToRibbon.Text = "Zu Multifunktionsleiste hinzufügen"

            MenPop2_ItemCopy.Text = "Kopieren"
            MenPop2_ItemDelete.Text = "Löschen"
            MenPop2_ItemFinishEditMode.Text = "Beenden Edit-Modus"
            MenPop2_ItemRename.Text = "Umbenennen"
            MenPop2_ItemNew.Text = "Neu"
            MenPop2_ItemImportFromFile.Text = "Import von Datei"
            MenPop2_ItemImportFromFileDXX.Text = "Import von DWG/DWT/DXF"
            MenPop2_ItemImportFromFileXTP.Text = "Import von XTP (Werkzeugpaletten)"
            MenPop2_ItemImportFromGeom.Text = "Import aus Geometrieableitung"
            MenPop2_ItemImportFromGeom_byObjectType.Text = "Import nach Objekttyp"
            MenPop2_ItemImportFromGeom_byLayerAndByObjecttype.Text = "Import nach Layer und Objekttyp"
            MenPop2_ItemAddToRibbon.Text = "Zu Multifunktionsleiste hinzufügen"
        End If


        PIC_ShowHideDetails_HIDE.Image = TREE_DrawFunctions.IMGLST.Images.Item("ArrowRight")
        ' Centres the arrow vertically in the caption label. For example, a label of height 23 and
        ' an image of height 16 give (23-16)/2 = 3.5, which CInt rounds to 4 using banker's
        ' rounding.
        PIC_ShowHideDetails_HIDE.Top = CInt((L_DrawFuncsMain.Height - TREE_DrawFunctions.IMGLST.ImageSize.Height) / 2)
        PIC_ShowHideDetails_HIDE.Height = TREE_DrawFunctions.IMGLST.ImageSize.Height
        PIC_ShowHideDetails_SHOW.Image = TREE_DrawFunctions.IMGLST.Images.Item("ArrowLeft")
        ' The SHOW picture takes the HIDE picture's position, so the two images swap in the same
        ' spot when toggled.
        PIC_ShowHideDetails_SHOW.Top = PIC_ShowHideDetails_HIDE.Top
        PIC_ShowHideDetails_SHOW.Height = TREE_DrawFunctions.IMGLST.ImageSize.Height

        PIC_ShowHideConfig_HIDE.Image = TREE_DrawFunctions.IMGLST.Images.Item("ArrowUp")
        PIC_ShowHideConfig_HIDE.Top = CInt((L_SettingsCaption.Height - TREE_DrawFunctions.IMGLST.ImageSize.Height) / 2)
        PIC_ShowHideConfig_HIDE.Height = TREE_DrawFunctions.IMGLST.ImageSize.Height

        PIC_ShowHideConfig_SHOW.Image = TREE_DrawFunctions.IMGLST.Images.Item("ArrowDown")
        PIC_ShowHideConfig_SHOW.Top = PIC_ShowHideConfig_HIDE.Top
        PIC_ShowHideConfig_SHOW.Height = TREE_DrawFunctions.IMGLST.ImageSize.Height


        ' The SHOW click handler turns EditModeEnable back on. While isLoading is true it also
        ' forces EditMode off, so the tree does not start in edit mode.
        TREE_DrawFunctions.EditModeEnable = False
        TREE_DrawFunctions.EditMode = False

        If My.Settings.PANMain_DetailsVisible = True Then
            PIC_ShowHideDetails_SHOW_Click(Nothing, Nothing)
        Else
            PIC_ShowHideDetails_HIDE_Click(Nothing, Nothing)
        End If

        'consider last palette's visible state of sub controls 
        If My.Settings.PANMain_SettingsVisible = True Then
            PIC_ShowHideConfig_SHOW_Click(Nothing, Nothing)
        Else
            PIC_ShowHideConfig_HIDE_Click(Nothing, Nothing)
        End If

        'consider last palette's tree's visible state of checkboxes
        TreeDrawFunctions.CheckBoxes = My.Settings.TREE_ShowCheckBoxes

        'consider last opened config file
        Dim lLastUsedConfigFilename As String = getConfigFileName(True, True)
        ' getConfigFileName may open the selection dialog. If the user confirms, the dialog path
        ' has already run COMB_FullFileNameChanged once, so this call rebuilds the history and
        ' tree a second time. An empty result makes COMB_FullFileNameChanged return at once.
        COMB_FullFileNameChanged(lLastUsedConfigFilename)

        'consider last opened TemplateDrawing
        If (My.Computer.FileSystem.FileExists(My.Settings.TemplateDrawing)) Then
            If My.Settings.TemplateDrawing.ToUpper.EndsWith(".DWG") Then
                TXT_TemplateDrawing.Text = My.Settings.TemplateDrawing
                CBoxToolsCAD.Settings_TemplateDrawing = My.Settings.TemplateDrawing
            End If
        End If

        'Set path for symbols
        If String.IsNullOrEmpty(My.Settings.PathsToBlocks) Then
            ' The default block path is a Symbols folder two levels above the application
            ' directory. It is stored only when that folder exists; otherwise PathsToBlocks stays
            ' empty and the empty value is passed on below.
            Dim lPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..\Symbols")
            If My.Computer.FileSystem.DirectoryExists(lPath) Then
                My.Settings.PathsToBlocks = lPath & "\..." 'so include subfolders
                My.Settings.Save()
            End If
        End If
        ' Setting the text can raise TXT_PathsToBlocks_TextChanged, which persists only when
        ' isLoading is false, so CBoxToolsCAD is also assigned directly here.
        TXT_PathsToBlocks.Text = My.Settings.PathsToBlocks
        CBoxToolsCAD.Settings_PathsToBlocks = My.Settings.PathsToBlocks

        'Autostart
        If CBoxLoad.isRegisteredAdvanced Then
            CHK_AutoStart.Enabled = True
            If (My.Computer.FileSystem.FileExists(getAutostartFilename())) Then CHK_AutoStart.Checked = True
        End If

        TREE_DrawFunctions.DragPreviewObjectsColor = pDragDestObjectsColor

    End Sub

    ''' <summary>
    ''' The stored percent is a fraction of the width, as written by SplitterMoved. For example,
    ''' width 400 and 0.35 give a distance of 140. A value of zero or less leaves the splitter
    ''' untouched. Assigning only when the value differs avoids a needless SplitterMoved event,
    ''' which would save the setting again.
    ''' </summary>
    Friend Sub initializeMainSplitterPos()

        If My.Settings.PANMain_SplitterDistancePercent > 0 Then
            If SPLCONT_DrawFuncMain.SplitterDistance <> CInt(SPLCONT_DrawFuncMain.Width * My.Settings.PANMain_SplitterDistancePercent) Then
                SPLCONT_DrawFuncMain.SplitterDistance = CInt(SPLCONT_DrawFuncMain.Width * My.Settings.PANMain_SplitterDistancePercent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the tree and the shared DrawFuncNodeConfig.pConfigFileFilledPrev string together, so
    ''' no tree content and no previous file name from the last fill remain.
    ''' </summary>
    Public Sub myFinalize()
        TREE_DrawFunctions.Nodes.Clear()
        DrawFuncNodeConfig.pConfigFileFilledPrev = ""
    End Sub

    ''' <summary>
    ''' True until CBoxLoad.isInitializedUC becomes true. The splitter, text-changed and SHOW click
    ''' handlers check it to behave differently during setup.
    ''' </summary>
    Private ReadOnly Property isLoading As Boolean
        Get
            Return Not CBoxLoad.isInitializedUC
        End Get
    End Property
#End Region

#Region "Public Access Methods, Properties"
    ''' <summary>
    ''' COMB_FullFileNameChanged reads this flag to ask about saving before it switches config
    ''' files, and it clears the flag afterwards whatever the user answered.
    ''' </summary>
    Public Property UnsavedChangesExist() As Boolean
        Get
            Return pUnsavedModificationsExist
        End Get
        Set(ByVal value As Boolean)
            pUnsavedModificationsExist = value
        End Set
    End Property
    Public ReadOnly Property TreeDrawFunctions() As TORTERIOTreeView
        Get
            Return TREE_DrawFunctions
        End Get
    End Property

#End Region

#Region "MainScreen_SizeChanged, SPLCONT_DrawFuncMain, SPLCONT_DrawFuncDetails"
    ''' <summary>
    ''' Stores the splitter as a fraction of the container width. The / operator yields a Double, so
    ''' a distance of 150 in a width of 500 is saved as 0.3 and not truncated to 0.
    ''' </summary>
    Private Sub SPLCONT_DrawFuncMain_SplitterMoved(ByVal sender As Object, ByVal e As System.EventArgs) Handles SPLCONT_DrawFuncMain.SplitterMoved
        If isLoading Then Return


        'save splittercontainers relative size (SPLCONT_DrawFuncMain == SPLMain)
        My.Settings.PANMain_SplitterDistancePercent = CDbl(SPLCONT_DrawFuncMain.SplitterDistance / SPLCONT_DrawFuncMain.Width)
        My.Settings.Save()

    End Sub

    ''' <summary>
    ''' Records the current palette width in either the with-details or the without-details field,
    ''' depending on the saved details visibility. Nothing is recorded while loading or when there
    ''' is no palette set.
    ''' </summary>
    Private Sub SPLCONT_DrawFuncMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SPLCONT_DrawFuncMain.SizeChanged
        If (isLoading) Then Return

        If Not CBoxLoad.CBoxPaletteSet Is Nothing Then
            If My.Settings.PANMain_DetailsVisible = True Then
                pPaletteSizeWithDetails = CBoxLoad.CBoxPaletteSet.Size.Width
            Else
                pPaletteSizeWithoutDetails = CBoxLoad.CBoxPaletteSet.Size.Width
            End If
        End If
    End Sub
#End Region

#Region "Panels ShowHide"
    '-----------------------------------------------------------
    'Main Panel

    Private Sub PIC_ShowHideDetails_SHOW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PIC_ShowHideDetails_SHOW.Click
        ' Shows panel 2 and allows edit mode. During loading it also forces edit mode off, so a
        ' restored details panel does not open in edit mode.
        SPLCONT_DrawFuncMain.Panel2Collapsed = False
        TREE_DrawFunctions.EditModeEnable = True
        If isLoading Then TREE_DrawFunctions.EditMode = False
        PIC_ShowHideDetails_SHOW.Visible = False
        PIC_ShowHideDetails_HIDE.Visible = True
        My.Settings.PANMain_DetailsVisible = True
        My.Settings.Save()

    End Sub
    ''' <summary>
    ''' Reads the palette width before and after collapsing panel 2, so both the with-details and
    ''' without-details widths are updated in one click.
    ''' </summary>
    Private Sub PIC_ShowHideDetails_HIDE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PIC_ShowHideDetails_HIDE.Click
        pPaletteSizeWithDetails = CBoxLoad.CBoxPaletteSet.Size.Width

        SPLCONT_DrawFuncMain.Panel2Collapsed = True
        TREE_DrawFunctions.EditModeEnable = False

        PIC_ShowHideDetails_SHOW.Visible = True
        PIC_ShowHideDetails_HIDE.Visible = False
        My.Settings.PANMain_DetailsVisible = False
        My.Settings.Save()

        pPaletteSizeWithoutDetails = CBoxLoad.CBoxPaletteSet.Size.Width

    End Sub
    ''' <summary>
    ''' A floating palette set is left alone. A docked one gets its current dock side assigned
    ''' again.
    ''' </summary>
    Private Sub PaletteSetReDock()
        If (CBoxLoad.CBoxPaletteSet.Dock = Bricscad.Windows.DockSides.None) Then
            Exit Sub
        Else
            Dim lOldDockSide As Bricscad.Windows.DockSides = CBoxLoad.CBoxPaletteSet.Dock
            CBoxLoad.CBoxPaletteSet.Dock = lOldDockSide
        End If

    End Sub


    ''' <summary>
    ''' The settings panel toggles keep PAN_DrawFuncSettings, the two arrow images and the saved
    ''' PANMain_SettingsVisible value in step.
    ''' </summary>
    Private Sub PIC_ShowHideConfig_SHOW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PIC_ShowHideConfig_SHOW.Click
        PAN_DrawFuncSettings.Visible = True
        PIC_ShowHideConfig_SHOW.Visible = False
        PIC_ShowHideConfig_HIDE.Visible = True
        My.Settings.PANMain_SettingsVisible = True
        My.Settings.Save()
    End Sub
    Private Sub PIC_ShowHideConfig_HIDE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PIC_ShowHideConfig_HIDE.Click
        PAN_DrawFuncSettings.Visible = False
        PIC_ShowHideConfig_SHOW.Visible = True
        PIC_ShowHideConfig_HIDE.Visible = False
        My.Settings.PANMain_SettingsVisible = False
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Runs only when the caption label is taller than 24. Because \ binds tighter than +, each
    ''' expression such as Height + 24 \ 3 means Height + 8. Each arrow therefore moves 8 pixels
    ''' left and grows 8 pixels in width and height, and both captions grow 8 pixels taller.
    ''' SuspendLayout and ResumeLayout batch these changes into one layout pass.
    ''' </summary>
    Private Sub setEditIconSizeToLarge()
        If (L_DrawFuncsMain.Height > 24) Then

            Me.SuspendLayout()


            L_DrawFuncsMain.Height = L_DrawFuncsMain.Height + 24 \ 3

            PIC_ShowHideConfig_HIDE.Left = PIC_ShowHideConfig_HIDE.Left - 24 \ 3
            PIC_ShowHideConfig_HIDE.Width = PIC_ShowHideConfig_HIDE.Width + 24 \ 3
            PIC_ShowHideConfig_HIDE.Height = PIC_ShowHideConfig_HIDE.Height + 24 \ 3
            PIC_ShowHideConfig_HIDE.Image = My.Resources.CircleArrowDown_ISHC_24x24

            PIC_ShowHideConfig_SHOW.Left = PIC_ShowHideConfig_SHOW.Left - 24 \ 3
            PIC_ShowHideConfig_SHOW.Width = PIC_ShowHideConfig_SHOW.Width + 24 \ 3
            PIC_ShowHideConfig_SHOW.Height = PIC_ShowHideConfig_SHOW.Height + 24 \ 3
            PIC_ShowHideConfig_SHOW.Image = My.Resources.CircleArrowUp_ISHC_24x24

            PAN_SettingsCaption.Height = PAN_SettingsCaption.Height + 24 \ 3

            PIC_ShowHideDetails_HIDE.Left = PIC_ShowHideDetails_HIDE.Left - 24 \ 3
            PIC_ShowHideDetails_HIDE.Width = PIC_ShowHideDetails_HIDE.Width + 24 \ 3
            PIC_ShowHideDetails_HIDE.Height = PIC_ShowHideDetails_HIDE.Height + 24 \ 3
            PIC_ShowHideDetails_HIDE.Image = My.Resources.CircleArrowRight_ISHC_24x24

            PIC_ShowHideDetails_SHOW.Left = PIC_ShowHideDetails_SHOW.Left - 24 \ 3
            PIC_ShowHideDetails_SHOW.Width = PIC_ShowHideDetails_SHOW.Width + 24 \ 3
            PIC_ShowHideDetails_SHOW.Height = PIC_ShowHideDetails_SHOW.Height + 24 \ 3
            PIC_ShowHideDetails_SHOW.Image = My.Resources.CircleArrowLeft_ISHC_24x24

            Me.ResumeLayout()

        End If
    End Sub


#End Region

#Region "Config DRF"
    ''' <summary>
    ''' Tries three sources in order and returns the first existing file, or an empty string. For a
    ''' history of "a.drf;b.drf;" the first choice is "a.drf", used only if that file exists.
    ''' </summary>
    Private Function getConfigFileName(ByVal OpenDefaultIfInvalid As Boolean,
                                       ByVal showDialogIfInvalid As Boolean) As String
        Dim lConfigFullFilename As String = ""


        'first choice, take last history item if saved configfile exists
        If (My.Settings.ConfigFilesHistorical.Trim.Length > 0) Then
            Dim lConfigFilesHistorical As String = My.Settings.ConfigFilesHistorical
            If (lConfigFilesHistorical.Trim.Length > 0) Then
                Dim lCurrentConfigFilename As String = lConfigFilesHistorical.Split(";"c)(0).Trim
                If My.Computer.FileSystem.FileExists(lCurrentConfigFilename) Then
                    lConfigFullFilename = lCurrentConfigFilename
                End If
            End If
        End If


        'second choice if not set yet : take first found filename in Base folder, open without dialog 
        If (String.IsNullOrEmpty(lConfigFullFilename)) OrElse (Not My.Computer.FileSystem.FileExists(lConfigFullFilename)) Then
            ' Second choice: the first file with the CBox extension directly in the folder above
            ' the application directory. "First" follows the order GetFiles returns.
            If OpenDefaultIfInvalid Then
                Dim lSearchPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..")
                Dim lFileNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(lSearchPath, FileIO.SearchOption.SearchTopLevelOnly, "*." & CBoxToolsCAD.CBoxConstants.CBox_FileExtension)
                If Not (lFileNames Is Nothing) Then
                    If lFileNames.Count > 0 Then
                        Dim lCurrentConfigFilename As String = lFileNames(0)
                        If My.Computer.FileSystem.FileExists(lCurrentConfigFilename) Then
                            lConfigFullFilename = lCurrentConfigFilename
                        End If
                    End If
                End If
            End If
        End If

        'check if set now
        If (String.IsNullOrEmpty(lConfigFullFilename)) OrElse (Not My.Computer.FileSystem.FileExists(lConfigFullFilename)) Then
            'third choice, open file selection dialog if not set yet 

            If showDialogIfInvalid Then
                ' Third choice: opens the selection dialog. If confirmed, the dialog runs
                ' COMB_FullFileNameChanged, so the chosen name is read back from the combo text.
                ' The dialog handler calls this function with False, False, so the two cannot
                ' recurse into each other.
                CMD_DrawFuncSettings_ConfigFileSelect_Click(Nothing, Nothing)
                Dim lCurrentConfigFilename As String = COMB_ConfigCurrentAndHistory.Text
                If My.Computer.FileSystem.FileExists(lCurrentConfigFilename) Then
                    lConfigFullFilename = lCurrentConfigFilename
                End If
            End If
        End If

        'return found config full filename
        Return lConfigFullFilename
    End Function


    Private Sub CMD_DrawFuncSettings_ConfigFileSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFuncSettings_ConfigFileSelect.Click


        ' Passing False, False limits this lookup to the first history entry, only to preset the
        ' dialog's folder and file name; it never opens another dialog.
        Dim lCurrentConfigFullFilename As String = getConfigFileName(False, False)

        Dim lPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..")
        Dim lFilename As String = ""
        If (My.Computer.FileSystem.FileExists(lCurrentConfigFullFilename)) Then
            lPath = My.Computer.FileSystem.GetFileInfo(lCurrentConfigFullFilename).DirectoryName
            lFilename = My.Computer.FileSystem.GetFileInfo(lCurrentConfigFullFilename).Name
        End If

        ' Only a single existing .drf file can be chosen. Cancelling leaves the current config and
        ' the history unchanged.
        Dim dlg As New OpenFileDialog()
        dlg.AddExtension = True
        dlg.CheckFileExists = True
        dlg.CheckPathExists = True
        dlg.DefaultExt = ".DRF"
        dlg.Filter = "DrawFunctionsConfig (*.drf)|*.drf"
        dlg.InitialDirectory = lPath
        If lFilename.Trim.Length > 0 Then
            dlg.FileName = lFilename
        End If
        dlg.Multiselect = False

        If dlg.ShowDialog = DialogResult.OK Then COMB_FullFileNameChanged(dlg.FileName)
    End Sub

    ''' <summary>
    ''' pCOMBListUpdating is set first so that clearing and refilling the combo does not fire the
    ''' SelectedIndexChanged and TextChanged handlers, which would call back into this method.
    ''' Answering Yes saves the tree through CMD_DrawFunc_SaveTree_Click before switching; answering
    ''' No discards the changes.
    ''' </summary>
    Private Sub COMB_FullFileNameChanged(ByVal FullFileNameNew As String)
        If String.IsNullOrEmpty(FullFileNameNew) Then Exit Sub
        pCOMBListUpdating = True

        'Workaround in order to save settings first
        If UnsavedChangesExist Then
            Dim DoSaveChanges As Boolean = False
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                If MsgBox("CBox enthält ungesicherte Änderungen, Speichern (JA) oder Verwerfen (NEIN)?", vbYesNo, "CBox - Änderungen Speichern") = vbYes Then
                    DoSaveChanges = True
                End If
            Else
                If MsgBox("CBox contains unsaved modifications, Save (YES) or Ignore (NO)?", vbYesNo, "CBox - Save Changes") = vbYes Then
                    DoSaveChanges = True
                End If
            End If
            If DoSaveChanges = True Then CMD_DrawFunc_SaveTree_Click(Nothing, Nothing)
            UnsavedChangesExist = False
        End If


        'take State from previous history item...
        Dim lPath As String = My.Computer.FileSystem.GetFileInfo(FullFileNameNew).DirectoryName
        Dim lFilename As String = My.Computer.FileSystem.GetFileInfo(FullFileNameNew).Name

        'add last used config file to Historical drop-down list (if not exists add in list, if exists move to first pos in list)
        COMB_ConfigCurrentAndHistory.Items.Clear()
        ' Rebuilds the history with the new file first. Then come the saved entries that still
        ' exist, skipping the new name (compared case-insensitively) and exact duplicates. Only
        ' the old entries are counted, so with a maximum of 5 the list can hold the new file plus
        ' 5 older ones.
        Dim lItemControlCount As Integer = 0
        If (My.Computer.FileSystem.FileExists(FullFileNameNew)) Then
            COMB_ConfigCurrentAndHistory.Items.Add(FullFileNameNew)
            COMB_ConfigCurrentAndHistory.SelectedItem = FullFileNameNew
        End If
        Dim lConfigFilesHistorical() As String = My.Settings.ConfigFilesHistorical.Split(";"c)
        For Each lItem As String In lConfigFilesHistorical
            If lItem.ToUpper <> FullFileNameNew.ToUpper Then
                If (My.Computer.FileSystem.FileExists(lItem)) Then
                    If Not (COMB_ConfigCurrentAndHistory.Items.Contains(lItem)) Then
                        COMB_ConfigCurrentAndHistory.Items.Add(lItem)
                        lItemControlCount = lItemControlCount + 1
                    End If
                End If
            End If
            If lItemControlCount >= My.Settings.ConfigFilesHistoricalMaxCount Then Exit For
        Next

        'always select historical filename with top indexnumber1
        If (COMB_ConfigCurrentAndHistory.Items.Count > 0) AndAlso (COMB_ConfigCurrentAndHistory.SelectedIndex < 0) Then COMB_ConfigCurrentAndHistory.SelectedIndex = 0

        'Add current config file list to settings list
        Dim lConfigFilesHistoricalNew As String = ""
        ' Serialised with a trailing semicolon, for example "a.drf;b.drf;". The empty last piece
        ' after splitting fails FileExists and is skipped in the next rebuild.
        For Each lItem As String In COMB_ConfigCurrentAndHistory.Items
            lConfigFilesHistoricalNew = lConfigFilesHistoricalNew & lItem & ";"
        Next
        My.Settings.ConfigFilesHistorical = lConfigFilesHistoricalNew
        My.Settings.Save()

        'Refresh tree
        FillTree()

        ' This check runs after FillTree, which receives TXT_TemplateDrawing. If the template is
        ' still empty or missing, the first .dwg file in the folder above the application
        ' directory is used. TXT_TemplateDrawing_TextChanged persists it once loading is over.
        If (String.IsNullOrEmpty(TXT_TemplateDrawing.Text.Trim) OrElse Not My.Computer.FileSystem.FileExists(TXT_TemplateDrawing.Text.Trim)) Then
            'get first file in base folder
            Dim lSearchPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..")
            Dim lFileNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(lSearchPath, FileIO.SearchOption.SearchTopLevelOnly, "*.dwg")
            If Not (lFileNames Is Nothing) Then
                If lFileNames.Count > 0 Then TXT_TemplateDrawing.Text = lFileNames(0)
            End If
        End If

        pCOMBListUpdating = False
    End Sub

    ''' <summary>
    ''' Picking a history entry reloads the config only when the text ends in .DRF and the file
    ''' exists. The same rule in TextChanged lets a typed path load once it names an existing file.
    ''' </summary>
    Private Sub COMB_ConfigCurrentAndHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_ConfigCurrentAndHistory.SelectedIndexChanged
        If pCOMBListUpdating = True Then Exit Sub

        Dim lSelectedConfig As String = COMB_ConfigCurrentAndHistory.Text.Trim
        If lSelectedConfig.ToUpper.EndsWith(".DRF") = True Then
            If My.Computer.FileSystem.FileExists(lSelectedConfig) Then COMB_FullFileNameChanged(lSelectedConfig)
        End If
    End Sub


    Private Sub COMB_ConfigCurrentAndHistory_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_ConfigCurrentAndHistory.TextChanged
        If pCOMBListUpdating = True Then Exit Sub

        Dim lSelectedConfig As String = COMB_ConfigCurrentAndHistory.Text.Trim
        If lSelectedConfig.ToUpper.EndsWith(".DRF") = True Then
            If My.Computer.FileSystem.FileExists(lSelectedConfig) Then COMB_FullFileNameChanged(lSelectedConfig)
        End If
    End Sub


    ''' <summary>
    ''' Imports from whatever the combo text holds, as set by COMB_FullFileNameChanged. Both the
    ''' success and the failure branch are empty, so the import result is ignored.
    ''' </summary>
    Private Sub FillTree()

        Dim lConfigFullFilename As String = COMB_ConfigCurrentAndHistory.Text

        If (DrawFuncNodeConfig.importConfigFromFile(lConfigFullFilename, TREE_DrawFunctions, PAN_QuickCommands, TXT_TemplateDrawing)) Then
            'success
            'no alert if new file was saved 
        Else
            'no error alert if last file wasn't successfull imported from file
        End If

    End Sub


    ''' <summary>
    ''' Falls back to the default Symbols folder when the text is empty or not an existing
    ''' directory. A confirmed choice replaces the text, which raises TXT_PathsToBlocks_TextChanged
    ''' to persist it.
    ''' </summary>
    Private Sub CMD_BlockFolder_Select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_BlockFolder_Select.Click


        Dim lFolderPath As String = TXT_PathsToBlocks.Text
        If lFolderPath.Trim.Length > 0 AndAlso (My.Computer.FileSystem.DirectoryExists(lFolderPath)) Then
        Else
            lFolderPath = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..\Symbols")
        End If

        Dim FBD As New FolderBrowserDialog
        FBD.RootFolder = Environment.SpecialFolder.MyComputer
        FBD.SelectedPath = lFolderPath
        FBD.ShowNewFolderButton = False

        'Returns DialogResult.OK or DialogResult.Cancel
        If FBD.ShowDialog = DialogResult.OK Then
            TXT_PathsToBlocks.Text = FBD.SelectedPath
        End If


    End Sub
    ''' <summary>
    ''' After loading, each edit is saved at once and passed on to CBoxToolsCAD, including partial
    ''' paths typed keystroke by keystroke.
    ''' </summary>
    Private Sub TXT_PathsToBlocks_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_PathsToBlocks.TextChanged
        If Not isLoading Then
            My.Settings.PathsToBlocks = TXT_PathsToBlocks.Text
            My.Settings.Save()
            CBoxToolsCAD.Settings_PathsToBlocks = My.Settings.PathsToBlocks

        End If
    End Sub


    ''' <summary>
    ''' The dialog is preset with the current file's name and folder only when that file exists;
    ''' otherwise it opens with no initial file.
    ''' </summary>
    Private Sub CMD_TemplateDrawing_Select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_TemplateDrawing_Select.Click

        Dim lFullFileName As String = TXT_TemplateDrawing.Text

        'get out of dir & filename from current template drawing file name
        If lFullFileName.Trim.Length > 0 AndAlso My.Computer.FileSystem.FileExists(lFullFileName) Then
        Else
            lFullFileName = ""
        End If


        Dim dlg As New OpenFileDialog()
        dlg.CheckFileExists = True
        dlg.CheckPathExists = True
        dlg.DefaultExt = ".DWG"
        If lFullFileName <> "" Then
            dlg.FileName = System.IO.Path.GetFileName(lFullFileName)
            dlg.InitialDirectory = System.IO.Path.GetDirectoryName(lFullFileName)
        End If
        dlg.Filter = "Drawing Files (*.dwg)|*.dwg"
        dlg.Multiselect = False

        If dlg.ShowDialog = DialogResult.OK Then TXT_TemplateDrawing.Text = dlg.FileName

    End Sub

    ''' <summary>
    ''' Unlike the block path, the template is persisted only when the text names an existing file
    ''' ending in .DWG, so partial or invalid text never reaches the settings.
    ''' </summary>
    Private Sub TXT_TemplateDrawing_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_TemplateDrawing.TextChanged
        If (isLoading) Then Exit Sub

        If My.Computer.FileSystem.FileExists(TXT_TemplateDrawing.Text) Then
            If TXT_TemplateDrawing.Text.ToUpper.EndsWith(".DWG") Then
                My.Settings.TemplateDrawing = TXT_TemplateDrawing.Text
                My.Settings.Save()
                CBoxToolsCAD.Settings_TemplateDrawing = My.Settings.TemplateDrawing
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
