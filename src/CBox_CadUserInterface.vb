' Builds a BricsCAD ribbon tab named CBox from the CBox function tree and keeps it in step with
' that tree. Top-level tree nodes whose names appear in CBox_TreeNodeRibbonName supply the
' content: their children become panels and their grandchildren become buttons. Each button
' carries a CBox_COMMANDX macro, and the nested ICommand handler turns that macro back into a tree
' path. Adding a node under such a root sets the shared RibbonIsOutdated flag and subscribes
' RibbonUpdateHandler to idle and quiescent events; the first of those events unsubscribes it and
' rebuilds the tab.
Option Explicit
Imports System.IO
Imports TORTERIO.TORTERIOTools
Imports RBX = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn

Namespace TORTERIO.CBox
Public Class CBox_CadUserInterface

  ''' <summary>
  ''' Prepended to the trimmed, upper-cased name to form tab, panel and button ids, so the tab
  ''' titled CBox gets the id TORTERIO_CBOX_CBOX and lookups ignore the case of the names.
  ''' </summary>
  Const IDPrefix As String = "TORTERIO_CBOX_"
  Const sendRibbonDebugMsg As Boolean = False
  ''' <summary>
  ''' Set when a node lands under a ribbon root; updateRibbonFromTree rebuilds only while it is True
  ''' and clears it only after the loop finishes, so an exception leaves it set.
  ''' </summary>
  Friend Shared RibbonIsOutdated As Boolean = False
  ''' <summary>
  ''' Keeps RibbonUpdateHandler subscribed at most once and lets RibbonEventHandlerDeactivate remove
  ''' it only when it was added.
  ''' </summary>
  Private Shared RibbonIsOutdatedEventHandlerIsActive As Boolean = False

  ''' <summary>
  ''' Every button created by getCreateRibbonButton gets its own instance of this command, and the
  ''' ribbon passes the clicked button itself as the parameter.
  ''' </summary>
  Private Class CBoxRibbonCommandhandler
    Implements System.Windows.Input.ICommand
    Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Sub Execute(parameter As Object) Implements System.Windows.Input.ICommand.Execute
      ' The check compares exact types, so a subclass of RibbonButton would be ignored.
      If parameter.GetType.Equals(GetType(Bricscad.Windows.RibbonButton)) Then
        Dim tb As Bricscad.Windows.RibbonButton = CType(parameter, Bricscad.Windows.RibbonButton)

        If Not tb.CommandParameter Is Nothing AndAlso Not String.IsNullOrEmpty(tb.CommandParameter.ToString) Then
          ' The parameter is a macro, CBox_COMMANDX "<path>"; the path between the quotes is run.
          CBoxLoad.CBoxCommands.CBox_CommandFromPath(tb.CommandParameter.ToString.Split(Chr(34))(1))
        End If

      End If
    End Sub

    ''' <summary>
    ''' A button reports itself executable only when it carries a non-empty macro, which buttons
    ''' made by getCreateRibbonButton always do.
    ''' </summary>
    Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
      Dim mycheck As Boolean = False
      If parameter.GetType.Equals(GetType(Bricscad.Windows.RibbonButton)) Then
        Dim tb As Bricscad.Windows.RibbonButton = CType(parameter, Bricscad.Windows.RibbonButton)

        If Not tb.CommandParameter Is Nothing AndAlso Not String.IsNullOrEmpty(tb.CommandParameter.ToString) Then
          mycheck = True
        End If
      End If
      Return mycheck
    End Function

  End Class
  ''' <summary>
  ''' Reads only the top-level nodes, hands the children of each matching root to createRibbon, and
  ''' does nothing unless RibbonIsOutdated is set. Failures are logged in German or English
  ''' depending on the language code, and the result is True on every path.
  ''' </summary>
  Private Shared Function updateRibbonFromTree(ByRef DrawFuncTreeView As TORTERIO.TORTERIOTreeView, deleteExistingContent As Boolean) As Boolean
    Dim mbool As Boolean = True
    Try
      If Not DrawFuncTreeView Is Nothing AndAlso Not DrawFuncTreeView.Nodes Is Nothing AndAlso RibbonIsOutdated Then
        For Each tn As TreeNode In DrawFuncTreeView.Nodes
          ' Wrapping the name in semicolons forces a whole-entry match: with a list such as
          ' ";A;BC;", the name B would not match, though it occurs inside BC.
          If CBoxToolsCAD.CBoxConstants.CBox_TreeNodeRibbonName.Contains(";" & tn.Text.ToUpper & ";") Then
            createRibbon(tn.Nodes, False, deleteExistingContent)
          End If
        Next
        RibbonIsOutdated = False
      End If
    Catch ex As Exception
      If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
        TORTERIOMessaging.MessageAdd2("Fehler bei Ableitung der Multifunktionsleiste aus CBox Befehlen.", ex, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
      Else
        TORTERIOMessaging.MessageAdd2("Error creating ribbon from CBox-Treefunctions.", ex, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
      End If
    End Try
    Return mbool
  End Function

  ''' <summary>
  ''' Nodes are the panel level: each node that has children becomes a panel, and each of its
  ''' children becomes a button, while childless nodes are skipped. An empty collection, or a tab
  ''' that cannot be obtained, produces a localized message instead.
  ''' </summary>
  Friend Shared Function createRibbon(ByRef Nodes As TreeNodeCollection, activate As Boolean, deleteExistingContent As Boolean) As Boolean
    Dim mBool As Boolean = False
    ' The main UI tab.
    Debug.Print("UpdateRibbon")
    If Not Nodes Is Nothing AndAlso Nodes.Count > 0 Then
      Dim tab As Bricscad.Windows.RibbonTab = getCreateRibbonTab("CBox", "CBox", deleteExistingContent)
      If Not tab Is Nothing Then
        For Each tn As TreeNode In Nodes
          If Not tn.Nodes Is Nothing AndAlso tn.Nodes.Count > 0 Then
            Dim panel As Bricscad.Windows.RibbonPanel = getCreateRibbonPanel(tab, tn.Text, tn.Text)
            For Each tns As TreeNode In tn.Nodes
              Dim useLargeIcon As Boolean = True
              Dim ImgSmall As Image = Nothing, ImgLarge As Image = Nothing, ImgFilenameSmall As String = "", ImgFilenameLarge As String = ""
              If Not tns.Tag Is Nothing AndAlso TypeOf tns.Tag Is CBoxBase Then
                Dim mytag As CBoxBase = TryCast(tns.Tag, CBoxBase)
                If Not String.IsNullOrEmpty(mytag.UserDef_RibbonIconFilename) Then
                  ' Upper-casing lets Replace catch any spelling of .png, so C:\icons\wall.png
                  ' becomes C:\ICONS\WALL_16x16.PNG and C:\ICONS\WALL_32x32.PNG; a name without
                  ' .PNG stays unchanged for both sizes.
                  ImgFilenameSmall = mytag.UserDef_RibbonIconFilename.ToUpper.Replace(".PNG", "_16x16.PNG")
                  ImgFilenameLarge = mytag.UserDef_RibbonIconFilename.ToUpper.Replace(".PNG", "_32x32.PNG")
                Else
                  ' Without an icon file name, the tree's own icons are rescaled to the 16 and 32
                  ' pixel sizes the ribbon uses.
                  If Not mytag.UserDef_FunctionTreeIconImageSmall Is Nothing Then _
                    ImgSmall = New Bitmap(mytag.UserDef_FunctionTreeIconImageSmall, 16, 16)
                  If Not mytag.UserDef_FunctionTreeIconImageLarge Is Nothing Then _
                    ImgLarge = New Bitmap(mytag.UserDef_FunctionTreeIconImageLarge, 32, 32)
                End If
                ' Nodes whose Tag is not a CBoxBase keep the default of a large icon and get no
                ' image.
                useLargeIcon = mytag.UserDef_RibbonIconSizeLarge
              End If
              ' ImgFilenameSmall und ImgFilenameLarge bleiben leer, falls in UserDef_RibbonIconFilename kein Dateiname steht.
              getCreateRibbonButton(panel.Source, tns.Text, tns.Text, tns.FullPath, ImgSmall, ImgLarge, ImgFilenameSmall, ImgFilenameLarge, useLargeIcon)
            Next
          End If
        Next
        If activate Then Bricscad.Windows.ComponentManager.Ribbon.ActiveTab = tab
      Else
        If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
          TORTERIOMessaging.MessageAdd2("Fehler beim Erstellen eines Ribbon-Tabs.", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        Else
          TORTERIOMessaging.MessageAdd2("Error creating Ribbon-Tab.", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
        End If
      End If
    Else
      If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
        TORTERIOMessaging.MessageAdd2("Keine Elemente für die Übertragung in die Multifunktionsleiste vorhanden.", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
      Else
        TORTERIOMessaging.MessageAdd2("No items available to be transferred to the ribbon.", Nothing, TORTERIOMessaging.MsgTypes.Standard, False, Nothing)
      End If
    End If
    Return mBool
  End Function

  ' Check if the given tab exists or is new, in which case it has to be added.
  Private Shared Function getCreateRibbonTab(Title As String, ID As String, deleteExistingContent As Boolean) As Bricscad.Windows.RibbonTab
    Dim myTab As Bricscad.Windows.RibbonTab = Nothing
    ' The tab id search is case-insensitive, and it stops at the first match.
    Dim tabId As String = IDPrefix & ID.Trim.ToUpper
    For Each t As Bricscad.Windows.RibbonTab In Bricscad.Windows.ComponentManager.Ribbon.Tabs
      If t.Id.ToUpper = tabId Then
        myTab = t
        ' With deleteExistingContent, the panels are cleared, and the loop then removes any that
        ' are still present, so the rebuild starts from an empty tab.
        If deleteExistingContent Then
          t.Panels.Clear()
          If t.Panels.Count > 0 Then
            Do While t.Panels.Count > 0
              t.Panels.RemoveAt(0)
            Loop
          End If
        End If
        Exit For
      End If
    Next
    If myTab Is Nothing Then
      myTab = New Bricscad.Windows.RibbonTab()
      myTab.Title = Title
      myTab.Id = tabId
      Bricscad.Windows.ComponentManager.Ribbon.Tabs.Add(myTab)
    End If
    Return myTab
  End Function
  ' Check if the given panel exists or is new, in which case it has to be created.
  Private Shared Function getCreateRibbonPanel(ByRef Tab As Bricscad.Windows.RibbonTab, Title As String, ID As String) As Bricscad.Windows.RibbonPanel
    Dim myPanel As Bricscad.Windows.RibbonPanel = Nothing
    ' A new panel's title and id live on a fresh RibbonPanelSource, and buttons are later added to
    ' that source rather than to the panel.
    Dim panelId As String = IDPrefix & ID.Trim.ToUpper

    If Not Tab Is Nothing Then
      myPanel = Tab.FindPanel(panelId)
      If myPanel Is Nothing Then
        Dim newSource As Bricscad.Windows.RibbonPanelSource = New Bricscad.Windows.RibbonPanelSource()
        newSource.Title = Title
        newSource.Id = panelId
        Dim newPanel As Bricscad.Windows.RibbonPanel = New Bricscad.Windows.RibbonPanel()
        newPanel.Source = newSource
        Tab.Panels.Add(newPanel)
        myPanel = newPanel
      End If
    End If
    Return myPanel
  End Function

  ' Check if the given button exists or is new, in which case it has to be created.
  Private Shared Function getCreateRibbonButton(ByRef PanSource As Bricscad.Windows.RibbonPanelSource, Title As String, ID As String,
                                           CommandStr As String, ImgSmall As Image, ImgLarge As Image,
                                           ImgFilenameSmall As String, ImgFilenameLarge As String, RibbonIconSizeLarge As Boolean) As Bricscad.Windows.RibbonButton
    Dim myButton As Bricscad.Windows.RibbonButton = Nothing
    Dim ButtonId As String = IDPrefix & ID.Trim.ToUpper
    If Not PanSource Is Nothing Then
      myButton = TryCast(PanSource.FindItem(ButtonId), Bricscad.Windows.RibbonButton)

      If myButton Is Nothing Then
        Dim newitem As Bricscad.Windows.RibbonButton = New Bricscad.Windows.RibbonButton()
        newitem.Id = ButtonId

        ' A new button gets LargeWithText when RibbonIconSizeLarge is True and SmallWithText when
        ' it is False.
        Dim myButtonStyle As Bricscad.Windows.RibbonButtonStyle = Bricscad.Windows.RibbonButtonStyle.LargeWithoutText
        If RibbonIconSizeLarge Then myButtonStyle = Bricscad.Windows.RibbonButtonStyle.LargeWithText _
          Else If Not RibbonIconSizeLarge Then myButtonStyle = Bricscad.Windows.RibbonButtonStyle.SmallWithText _
            Else If RibbonIconSizeLarge Then myButtonStyle = Bricscad.Windows.RibbonButtonStyle.LargeWithoutText _
              Else myButtonStyle = Bricscad.Windows.RibbonButtonStyle.SmallWithoutText
        newitem.ButtonStyle = myButtonStyle
        ' File icons take precedence: ImagePath points to the large file's folder and both sizes
        ' load from disk; otherwise the in-memory images are converted, and a missing image yields
        ' Nothing.
        If Not String.IsNullOrEmpty(ImgFilenameLarge) Then
          newitem.ImagePath = My.Computer.FileSystem.GetFileInfo(ImgFilenameLarge).DirectoryName
          newitem.Image = getImage(ImgFilenameSmall)
          newitem.LargeImage = getImage(ImgFilenameLarge)
        Else
          newitem.ImagePath = ""
          newitem.Image = getImage(ImgSmall)
          newitem.LargeImage = getImage(ImgLarge)
        End If
        ' Example: FullPath "Ribbon\Walls\Door" becomes CBox_COMMANDX "Ribbon/Walls/Door"; whose
        ' quoted path the command handler passes to CBox_CommandFromPath.
        newitem.CommandParameter = "CBox_COMMANDX " & Chr(34) & CommandStr.Replace("\", "/") & Chr(34) & ";"
        ' The handler later splits this macro on the double quote and runs the path it finds
        ' between the quotes.
        newitem.CommandHandler = New CBoxRibbonCommandhandler
        ' Add the new item to the collection.
        PanSource.Items.Add(newitem)
        myButton = newitem
      Else
        ' An existing button keeps its images and command. Only a without-text style is switched
        ' between small and large to follow the flag, so an existing LargeWithText button stays
        ' unchanged even when the flag is False.
        If myButton.ButtonStyle = Bricscad.Windows.RibbonButtonStyle.LargeWithoutText AndAlso
          Not RibbonIconSizeLarge Then myButton.ButtonStyle = Bricscad.Windows.RibbonButtonStyle.SmallWithoutText _
        Else If myButton.ButtonStyle = Bricscad.Windows.RibbonButtonStyle.SmallWithoutText AndAlso
          RibbonIconSizeLarge Then myButton.ButtonStyle = Bricscad.Windows.RibbonButtonStyle.LargeWithoutText
      End If
    End If
    Return myButton
  End Function

  ' Convert the given image into a suitable format for multi-resolution ribbon display.
  Private Shared Function getImage(ByRef Image As Drawing.Image) As System.Windows.Media.Imaging.BitmapImage
    Dim myBmpImg As System.Windows.Media.Imaging.BitmapImage = Nothing
    If Not Image Is Nothing Then
      ' The image is encoded to PNG in memory and its bytes are copied into a second stream that
      ' feeds the WPF BitmapImage.
      Dim myMemSTr As MemoryStream = New MemoryStream()
      Image.Save(myMemSTr, Imaging.ImageFormat.Png)
      myBmpImg = New System.Windows.Media.Imaging.BitmapImage()
      myBmpImg.BeginInit()
      myBmpImg.StreamSource = New MemoryStream(myMemSTr.ToArray)
      ' Decoding at the source size keeps a 16x16 icon at 16x16 instead of whatever size the PNG
      ' metadata implies.
      myBmpImg.DecodePixelHeight = Image.Height
      myBmpImg.DecodePixelWidth = Image.Width
      ' BitmapImage applies StreamSource and the decode sizes only between BeginInit and EndInit,
      ' so every setting must come before this call.
      myBmpImg.EndInit()
    End If
    Return myBmpImg
  End Function

  ' Convert the given image into a suitable format for multi-resolution ribbon display.
  Private Shared Function getImage(ByRef ImageFileName As String) As System.Windows.Media.Imaging.BitmapImage
    Dim myBmpImg As System.Windows.Media.Imaging.BitmapImage = Nothing
    If Not String.IsNullOrEmpty(ImageFileName) Then
      ' Image.FromFile throws for a missing or unreadable file, and nothing here catches it. The
      ' Using block disposes the GDI image once its pixels have been copied to PNG bytes.
      Using myImage As System.Drawing.Image = Image.FromFile(ImageFileName)
        myBmpImg = getImage(myImage)
      End Using
    End If
    Return myBmpImg
  End Function

  ''' <summary>
  ''' Called for each added node. The caller must pass a node attached to a TreeView, because the
  ''' node's TreeView supplies the path separator.
  ''' </summary>
  Friend Shared Sub checkRibbonOutdatedFlag_NodeAdded(ByRef NodeAdded As TreeNode)
    If Not NodeAdded Is Nothing Then
      If Not RibbonIsOutdated AndAlso Not RibbonIsOutdatedEventHandlerIsActive Then
        ' The first FullPath segment names the root: with a backslash separator, Ribbon\Walls\Door
        ' yields RIBBON, which is then checked against the list.
        If CBoxToolsCAD.CBoxConstants.CBox_TreeNodeRibbonName.Contains(";" & Split(NodeAdded.FullPath, NodeAdded.TreeView.PathSeparator)(0).ToUpper & ";") Then
          RibbonIsOutdated = True
          RibbonEventHandlerActivate()
        End If
      ElseIf RibbonIsOutdated AndAlso Not RibbonIsOutdatedEventHandlerIsActive Then
        ' The flag is already set but the handler is not subscribed, for example because no editor
        ' existed earlier, so subscription is retried here.
        RibbonEventHandlerActivate()
      End If
    End If
  End Sub

  Private Shared Sub RibbonEventHandlerActivate()
    ' Without a current editor nothing is subscribed; the flag stays set and the next added node
    ' retries.
    If Not RibbonIsOutdatedEventHandlerIsActive AndAlso Not RBX.AcadDocEditor_Current Is Nothing Then
      ' The WinForms idle, BricsCAD idle and editor quiescent events are all wired to the same
      ' handler, so whichever fires first triggers the update.
      AddHandler Application.Idle, AddressOf RibbonUpdateHandler
      AddHandler Bricscad.ApplicationServices.Application.Idle, AddressOf RibbonUpdateHandler
      AddHandler RBX.AcadDocEditor_Current.EnteringQuiescentState, AddressOf RibbonUpdateHandler
      RibbonIsOutdatedEventHandlerIsActive = True
    End If
  End Sub

  Private Shared Sub RibbonEventHandlerDeactivate()
    If RibbonIsOutdatedEventHandlerIsActive Then
      RemoveHandler Application.Idle, AddressOf RibbonUpdateHandler
      RemoveHandler Bricscad.ApplicationServices.Application.Idle, AddressOf RibbonUpdateHandler
      Dim myED As Bricscad.EditorInput.Editor = RBX.AcadDocEditor_Current
      ' The quiescent handler is removed from whichever editor is current at this point.
      If Not myED Is Nothing Then RemoveHandler myED.EnteringQuiescentState, AddressOf RibbonUpdateHandler
      RibbonIsOutdatedEventHandlerIsActive = False
    End If
  End Sub

  Private Shared Sub RibbonUpdateHandler(ByVal sender As Object, ByVal e As EventArgs)

    ' During a drag-and-drop the handlers stay attached, so a later event retries the update.
    If CBoxLoad.pCBoxMainUI.TREE_DrawFunctions.DragDropIsActive Then Exit Sub

    ' Unsubscribing before rebuilding makes the update run once per outdated period, and events
    ' raised during the rebuild do not start another.
    RibbonEventHandlerDeactivate()

    ' Passing True clears the existing panels, so panels and buttons removed from the tree
    ' disappear from the ribbon.
    updateRibbonFromTree(CBoxLoad.CBoxMainUI.TreeDrawFunctions, True)

  End Sub


End Class
End Namespace
