' Loads add-on drawing functions from CBox_*.dll files into a tree on a dockable BricsCAD palette
' and runs chosen tree nodes against the active drawing. A drop, a typed tree path or the reuse
' command fills the shared node queue and calls QuiescentStateHandlerMain. That method keeps a
' copy of the queue for reuse, hooks the editor's EnteringQuiescentState event and hands over to
' QuiescentStateHandlerSub, which takes one node per pass until the queue is empty and no draw
' function is still active. CBoxInitialize checks registration when the host loads the plug-in,
' may run an update, resolves dependencies and builds the palette; its myFinalize releases all of
' this again. CBoxCommands provides the command-line entry points.
Imports System.Reflection
Imports Teigha.DatabaseServices
Imports System.Resources
Imports System.Threading
Imports System.Globalization

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.CBox.CBoxToolsCAD
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows

Imports System.Drawing

Namespace TORTERIO.CBox
''' <summary>
''' Shared state of the plug-in. It holds the queue of tree nodes being run, the palette and its
''' control, the loaded module assemblies and the registration flags. The nested classes read and
''' write these fields directly.
''' </summary>
Public Class CBoxLoad

    ''' <summary>
    ''' Application names and IDs passed to TORTERIO_isregistered and to the updater. updateModules
    ''' chooses TORTERIOAppAdvancedID when the advanced registration succeeded and TORTERIOAppID
    ''' otherwise.
    ''' </summary>
    Friend Const TORTERIOAppNameEDV As String = "CBox"
    Friend Const TORTERIOAppNameDOC As String = "CBox"
    Friend Const TORTERIOAppID As String = "5920"
    Friend Const TORTERIOAppAdvancedNameEDV As String = "CBox_Advanced"
    Friend Const TORTERIOAppAdvancedID As String = "5930"
    ''' <summary>
    ''' Initialize calls CBoxCommands.CBoxLoad at the end of setup only when this constant is True.
    ''' </summary>
    Const AutoLoad As Boolean = False
    Friend Const AutoStartUpdate As Boolean = True
    ''' <summary>
    ''' Initialize sets this to False once the advanced registration succeeds, and updateModules
    ''' passes it on to the updater.
    ''' </summary>
    Friend Shared TORTERIOAppSplashScreen As Boolean = True

    ''' <summary>
    ''' Initialize fills both values: the major number of the assembly version, and the assembly
    ''' file's last write date as yyyyMMdd. Every registration check in this class receives them.
    ''' </summary>
    Friend Shared TORTERIOAppFileVer As String = "" ' Major
    Friend Shared TORTERIOAppFileDate As String = "" ' yyyymmdd

    ''' <summary>
    ''' Built in Initialize as the host product string, then "$$", then the application version.
    ''' Passed to every registration check.
    ''' </summary>
    Friend Shared CADAppVerLong As String = ""

    ''' <summary>
    ''' Set to True at the end of a successful Initialize, and again whenever CBox_Load shows the
    ''' palette.
    ''' </summary>
    Friend Shared isInitializedUC As Boolean = False
    ''' <summary>
    ''' Starts as True so that Initialize runs the first registration check. Once it is False, that
    ''' check is skipped, CBox_Load and CBox_UnhideForm only report a registration error, and
    ''' Initialize throws.
    ''' </summary>
    Private Shared isRegistered As Boolean = True
    Friend Shared isRegisteredAdvanced As Boolean = False

#Region "Loading AcScriptEnty items at start, listing loaded assemblies"
    ''' <summary>
    ''' Stays Nothing until InitializeValues_getAssembliesInstalled runs. That function fills the
    ''' list on its first call only. An empty list counts as filled, so later calls do not scan the
    ''' folder again.
    ''' </summary>
    Friend Shared pAssembliesInstalled As List(Of Assembly) = Nothing
    ''' <summary>
    ''' Set to True when InitializeValues_resolveEventHandler is attached to
    ''' AppDomain.AssemblyResolve.
    ''' </summary>
    Private Shared pAssemblyResolveHandlerSet As Boolean = False
    ''' <summary>
    ''' Prefix for the module file search pattern, so the folder is searched for "CBox_*.dll".
    ''' </summary>
    Const pAssemblyNamePrefix As String = "CBox_"
#End Region

#Region "User Interface definitions, variables and properties"

    ''' <summary>
    ''' Created once by InitializeValues_UserInterface and released by myFinalize. sendDebugOutput
    ''' reads isDebugMode from it without a null check, so it must exist before any queued node is
    ''' run.
    ''' </summary>
    Friend Shared pCBoxMainUI As UC_CBoxMain = Nothing

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on CBoxPaletteSet_StateChanged binds to it.
    ''' myFinalize resets it to Nothing, and CBox_Load and CBox_UnhideForm treat Nothing as "build
    ''' the palette again".
    ''' </summary>
    Private Shared WithEvents pCBoxPaletteSet As PaletteSet = Nothing
    Private Const usePaletteSet As Boolean = True
    Private Shared pCBoxPaletteSet2 As DockingTemplate = Nothing
    Private Shared pCBoxPalettePanel2 As Bricscad.Windows.Panel = Nothing

    ''' <summary>
    ''' Read-only access for other classes. The value is Nothing before
    ''' InitializeValues_UserInterface runs and after myFinalize.
    ''' </summary>
    Friend Shared ReadOnly Property CBoxPaletteSet() As PaletteSet
        Get
            Return pCBoxPaletteSet
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the palette's main control. Like the palette, it is Nothing before
    ''' initialization and after myFinalize.
    ''' </summary>
    Friend Shared ReadOnly Property CBoxMainUI() As UC_CBoxMain
        Get
            Return pCBoxMainUI
        End Get
    End Property

#End Region

#Region "Process AcadDoc Functions one by one in Treelist"

    ''' <summary>
    ''' Message ID recorded at the start of a run; -1 means no run is active. At the end of the run,
    ''' only the messages added after this ID are shown, and the value goes back to -1.
    ''' </summary>
    Private Shared pStartErrID As Long = -1
    ''' <summary>
    ''' VB Collection of TreeNodes waiting to run. It is 1-based and is consumed from item 1 onward,
    ''' so the order in which callers add nodes is the order of execution.
    ''' </summary>
    Private Shared pTreeNodesCollectionToWork As Collection = Nothing
    ''' <summary>
    ''' Copy of the queue, taken in QuiescentStateHandlerMain before any node is removed.
    ''' CBox_CommandReuse replays this copy.
    ''' </summary>
    Private Shared pTreeNodesCollectionToWorkBAK As Collection = Nothing
    ''' <summary>
    ''' Editor whose EnteringQuiescentState event is hooked to QuiescentStateHandlerSub. A value
    ''' other than Nothing means the handler is attached, and QuiescentStateHandlerEnable uses that
    ''' to avoid attaching it twice.
    ''' </summary>
    Private Shared pQuiescentStateEditor As Editor = Nothing
    ''' <summary>
    ''' Draw function most recently started. While its isActive is True, no further node is taken
    ''' from the queue and the run is not finished.
    ''' </summary>
    Private Shared pDrawFunc As CBoxBase = Nothing
    ''' <summary>
    ''' FullPath of the last IF-type node whose executeFunction returned False; empty when no such
    ''' skip is in force. QuiescentStateHandlerSub compares it with each later node's path.
    ''' </summary>
    Private Shared pLastNodePath_IF_FALSE As String = ""
    ''' <summary>
    ''' Starts a run of the current queue. It copies the queue into the backup, gives the host
    ''' application focus, hooks the active document's editor and then calls
    ''' QuiescentStateHandlerSub directly, so the first node runs at once instead of waiting for the
    ''' next idle event.
    ''' </summary>
    Private Shared Sub QuiescentStateHandlerMain(ByVal sender As Object, ByVal e As EventArgs)
        pTreeNodesCollectionToWorkBAK = New Collection
        sendDebugOutput("QuiescentHandler Start (1)")
        ' The copy must be taken here, before QuiescentStateHandlerSub removes item 1; otherwise
        ' CBox_CommandReuse would replay a shortened list. Every caller in this class creates the
        ' collection before calling in, because For Each over Nothing would throw.
        For Each tObj As Object In pTreeNodesCollectionToWork
            pTreeNodesCollectionToWorkBAK.Add(tObj)
        Next
        TORTERIOAcadConn.TORTERIOAcConn.AcSetFocusApp()
        QuiescentStateHandlerEnable(Application.DocumentManager.MdiActiveDocument.Editor)
        QuiescentStateHandlerSub(sender, e)
    End Sub

    ''' <summary>
    ''' Attaches the quiescent handler only when none is attached yet, so repeated starts do not
    ''' stack handlers. If a run is still hooked to another document's editor, that editor stays
    ''' hooked and the new one is not.
    ''' </summary>
    Private Shared Sub QuiescentStateHandlerEnable(ByRef AcadDocED As Editor)
        If pQuiescentStateEditor Is Nothing Then
            sendDebugOutput("QuiescentStateHandlerDisable")
            AddHandler AcadDocED.EnteringQuiescentState, AddressOf CBoxLoad.QuiescentStateHandlerSub
            pQuiescentStateEditor = AcadDocED
        End If
    End Sub

    ''' <summary>
    ''' Detaches the handler and clears the stored editor, so the next QuiescentStateHandlerEnable
    ''' can hook whichever editor is active at that time.
    ''' </summary>
    Private Shared Sub QuiescentStateHandlerDisable()
        If Not pQuiescentStateEditor Is Nothing Then
            sendDebugOutput("QuiescentStateHandlerDisable")
            RemoveHandler pQuiescentStateEditor.EnteringQuiescentState, AddressOf CBoxLoad.QuiescentStateHandlerSub
            pQuiescentStateEditor = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs one step of the queue each time it is called, either directly or from
    ''' EnteringQuiescentState. It takes at most one node and only when no draw function is still
    ''' active. It then either ends the run or, when more nodes wait and no command is in progress,
    ''' calls itself again. When a command is still running, it returns, and the next quiescent
    ''' event continues the queue.
    ''' </summary>
    Private Shared Sub QuiescentStateHandlerSub(ByVal sender As Object, ByVal e As EventArgs)
        ' Recorded only on the first pass of a run, because the tail of this method resets it to
        ' -1 when the run ends.
        If pStartErrID = -1 Then pStartErrID = MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)


        ' A draw function that left isActive set to True keeps every further node waiting. The
        ' queue continues on the first quiescent event after that function reports itself
        ' inactive.
        If Not pTreeNodesCollectionToWork Is Nothing AndAlso pTreeNodesCollectionToWork.Count > 0 AndAlso (pDrawFunc Is Nothing OrElse Not pDrawFunc.isActive) Then
            ' The node is removed before it is processed, so a node that throws or is skipped is
            ' not retried on the next pass.
            Dim tTreeNode As Windows.Forms.TreeNode = pTreeNodesCollectionToWork(1)
            pTreeNodesCollectionToWork.Remove(1)
            sendDebugOutput("QuiescentStateHandlerSub Start (1)")

            ' Nodes without a Tag are passed over silently; the queue still advances, because the
            ' tail of the method runs either way.
            If Not tTreeNode Is Nothing AndAlso Not tTreeNode.Tag Is Nothing Then
                ' HMapDrawFunc nodes map their FunctionName, compared in upper case, to a CAD
                ' command. German and English names and underscore forms are accepted. A name
                ' matching no Case sends nothing.
                If TypeOf (tTreeNode.Tag) Is HMapDrawFunc Then
                    ' HMap
                    Dim CboxCmd As HMapDrawFunc = DirectCast(tTreeNode.Tag, HMapDrawFunc)
                    Select Case CboxCmd.FunctionName.ToUpper
                        ' Every command here goes through SendCommandInternal, so "_.LINE"
                        ' followed by CR becomes the LISP expression (command "_.LINE" ) followed
                        ' by a CR.
                        Case "LINIE", "LINE", "_LINE"
                            SendCommandInternal("_.LINE" & vbCr)
                        Case "POLYLINIE", "PLINE", "_PLINE"
                            ' In SendCommandInternal, each ";" is an argument separator and each
                            ' backslash becomes the LISP symbol pause. This string therefore
                            ' becomes roughly (command "_.PLINE" pause pause "" ): two pauses,
                            ' then an empty string.
                            SendCommandInternal("_.PLINE;\\;" & vbCr)
                        Case "BLOCK EINFÜGEN", "BLOCK EINFUEGEN", "BLOCK", "_INSERT", "INSERT"
                            ' The ";" characters at the start and end of the returned value are
                            ' stripped first, so only a ";" in the middle leads to the branch
                            ' below.
                            Dim tBlkDefPath As String = CBoxToolsCAD.findBlockByName(CboxCmd.BlockName, True, True, "")
                            If tBlkDefPath.StartsWith(";") Then
                                tBlkDefPath = Mid(tBlkDefPath, 2)
                            End If
                            If tBlkDefPath.EndsWith(";") Then
                                tBlkDefPath = Left(tBlkDefPath, tBlkDefPath.Length - 1)
                            End If
                            ' When a ";" remains inside, the value is not inserted as it stands.
                            ' The branch looks up a definition named CboxCmd.BlockName in the
                            ' current drawing and either uses that plain name or clears the value,
                            ' so that nothing is sent.
                            If tBlkDefPath.Contains(";") Then
                                ' Block in Templatedatei --> übertragung dese Blocks in aktuelle Zeichnung als CBox_<BlockName> ...in anderen Temnplatedateien?

                                Dim tDoc As Document = Application.DocumentManager.MdiActiveDocument
                                ' The document is locked because this code can run from a palette
                                ' drop or an idle event rather than inside a registered command.
                                ' The Finally block disposes the transaction before the lock, the
                                ' reverse of the order in which they were opened.
                                Dim tLock As DocumentLock = Nothing
                                Dim tTrans As Teigha.DatabaseServices.Transaction = Nothing
                                Try
                                    tLock = tDoc.LockDocument
                                    tTrans = tDoc.Database.TransactionManager.StartTransaction
                                    Dim tObjIDBlkDef As ObjectId = CBoxToolsCAD.getBlockDefByBlockName(CboxCmd.BlockName, True, False, tDoc.Database, tTrans)
                                    If tObjIDBlkDef.IsValid Then
                                        ' schon definiert
                                        tBlkDefPath = CboxCmd.BlockName
                                    Else
                                        MessageAdd2("Error tranferring block-definition from template to current drawing / Fehler beim tranferieren der Blockdefinition von Vorlage in aktuelle DWG.", Nothing, MsgTypes.All, False, Nothing)
                                        tBlkDefPath = ""
                                    End If
                                    tTrans.Commit()
                                Catch ex As Exception
                                    ' After an exception, tBlkDefPath keeps the value it had
                                    ' before this block, and the insert below is still attempted
                                    ' with it.
                                    MessageAdd2("Error tranferring block-definition from template to current drawing / Fehler beim transferieren der Blockdefinition von Vorlage in aktuelle DWG.", ex, MsgTypes.All, False, Nothing)
                                Finally
                                    If Not tTrans Is Nothing Then
                                        tTrans.Dispose()
                                        tTrans = Nothing
                                    End If
                                    If Not tLock Is Nothing Then
                                        tLock.Dispose()
                                        tLock = Nothing
                                    End If
                                End Try

                            End If
                            ' SendCommandInternal turns every backslash into a pause, so a Windows
                            ' path is switched to forward slashes first. An empty value, whether
                            ' not found or cleared above, sends no INSERT at all.
                            tBlkDefPath = tBlkDefPath.Replace("\", "/")
                            If Not String.IsNullOrEmpty(tBlkDefPath) Then SendCommandInternal("_.INSERT" & vbCr & tBlkDefPath & vbCr)
                        Case "KREIS", "CIRCLE", "_CIRCLE"
                            SendCommandInternal("_.CIRCLE" & vbCr)
                        Case "BOGEN", "ARC", "_ARC"
                            SendCommandInternal("_.ARC" & vbCr)
                        Case "LISP-FUNKTION"
                            ' A trimmed LispString that starts with "(" is sent unchanged with a
                            ' CR. Any other text is split into arguments of a (command ...)
                            ' expression.
                            SendCommandInternal(CboxCmd.LispString.Trim & vbCr)
                    End Select
                ElseIf TypeOf (tTreeNode.Tag) Is CBoxBase Then
                    Try

                        ' The draw function stored in the Tag is the same object on each run, so
                        ' any state it keeps carries over from one run to the next.
                        Dim CboxCmd As CBoxBase = DirectCast(tTreeNode.Tag, CBoxBase)
                        ' The module is prepared with the plug-in folder before anything else.
                        ' pDrawFunc is set straight away, so the guard at the top of this method
                        ' sees this function while it is running.
                        CboxCmd.initAssembly(My.Application.Info.DirectoryPath)
                        pDrawFunc = CboxCmd
                        sendDebugOutput("QuiescentStateHandlerSub (2) DrawFunc: " & CboxCmd.AcScriptItemName_DISPLAY)

                        ' A node whose function is disabled only prints a "Disabled" message. It
                        ' still counts as consumed.
                        If CboxCmd.UserDef_FunctionEnabled Then

                            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Starting " & CboxCmd.AcScriptItemName_DISPLAY, True, True, True)

                            Dim tExecFunctionReturnValueString As String = ""
                            Dim tExecFunctionReturnValue As Boolean = False
                            ' When the module needs base software that is missing, nothing runs:
                            ' tExecFunctionReturnValue stays False and the timing text stays
                            ' empty.
                            If Not CboxCmd.isMissingBaseSoftware Then

                                Dim tDoc As Document = Application.DocumentManager.MdiActiveDocument
                                ' Example of the skip rule: an IF node "Root\A" returns False. The
                                ' later node "Root\A\B" starts with "Root\A\" and is skipped,
                                ' while "Root\AB" does not match, because the separator is
                                ' appended before the comparison. The next node outside the
                                ' prefix, for example "Root\C", runs.
                                Dim tTimeStart As Date = Now
                                ' Skipping uses a prefix match on FullPath: after an IF node
                                ' returns False, every later queued node below that node's path
                                ' is ignored. The first node outside the prefix runs and clears
                                ' the marker.
                                If Not String.IsNullOrWhiteSpace(pLastNodePath_IF_FALSE) AndAlso tTreeNode.FullPath.StartsWith(pLastNodePath_IF_FALSE & tTreeNode.TreeView.PathSeparator) Then
                                    Debug.Print("Node ignored: " & tTreeNode.FullPath)
                                    ' A skipped node did not run, so it is not announced as finished.
                                    pDrawFunc = Nothing
                                    ' Exit Try still runs the Finally block, so the command prompt
                                    ' is restored. The tail check below then moves on to the next
                                    ' queued node.
                                    Exit Try
                                Else
                                    tTreeNode.EnsureVisible()
                                    tTreeNode.TreeView.SelectedNode = tTreeNode ' needed for further processing of SHIFT-CLick (multiselection)
                                    ' The Boolean result is the function's success flag. It also
                                    ' drives the IF skip marker and the choice between the two
                                    ' finish messages below.
                                    tExecFunctionReturnValue = CboxCmd.executeFunction(tDoc)
                                    ' Only an IF-type function returning False sets the marker.
                                    ' Any other outcome clears it, including False from a non-IF
                                    ' function, so an ordinary failing node does not cause later
                                    ' nodes to be skipped.
                                    If Not tExecFunctionReturnValue AndAlso CboxCmd.isDevFunction_IF Then
                                        pLastNodePath_IF_FALSE = tTreeNode.FullPath
                                        Debug.Print("IF node returned FALSE: " & tTreeNode.FullPath)
                                    Else
                                        Debug.Print("Node executed: " & tTreeNode.FullPath)
                                        pLastNodePath_IF_FALSE = ""
                                    End If
                                    ' Elapsed time in seconds with two decimals. For example, 1234
                                    ' ms gives " (1.23s) ". The decimal point comes from the en-US
                                    ' culture that Initialize sets on this thread.
                                    tExecFunctionReturnValueString = " (" & Format((Now - tTimeStart).TotalMilliseconds / 1000, "0.00") & "s) "
                                End If
                            Else
                                ' Messages are chosen by language: any code starting with "DE"
                                ' gets German text, and every other code gets English.
                                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                                    MessageAdd2(CboxCmd.missingBaseSoftwareName & " notwendig für Ausführung dieses Moduls '" & CboxCmd.AcScriptItemName_DISPLAY & "'", Nothing, MsgTypes.All, False, Nothing)
                                Else
                                    MessageAdd2(CboxCmd.missingBaseSoftwareName & " necessary to run the module '" & CboxCmd.AcScriptItemName_DISPLAY & "'", Nothing, MsgTypes.All, False, Nothing)
                                End If
                            End If


                            ' A function that is still active after executeFunction, for example
                            ' one that keeps running on its own events, stays in pDrawFunc and
                            ' holds the queue. No finish message is sent for it here.
                            If CboxCmd.isActive Then
                                pDrawFunc = CboxCmd
                                sendDebugOutput("QuiescentStateHandlerSub (3) DrawFunc: '" & CboxCmd.AcScriptItemName_DISPLAY & "'")
                            Else
                                sendDebugOutput("QuiescentStateHandlerSub (4) isActive = false")
                                pDrawFunc = Nothing
                                ' With the base software missing, or when executeFunction returned
                                ' False, the "with errors" message is printed, with an empty time
                                ' text in the first case.
                                If Not tExecFunctionReturnValue Then
                                    sendDebugOutput("QuiescentStateHandlerSub (5) tExecFunctionReturnValue = false")
                                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Finished: '" & CboxCmd.AcScriptItemName_DISPLAY & "' with errors!" & tExecFunctionReturnValueString, True, True, True)
                                Else
                                    sendDebugOutput("QuiescentStateHandlerSub (5) tExecFunctionReturnValue = true")
                                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Finished: '" & CboxCmd.AcScriptItemName_DISPLAY & "'" & tExecFunctionReturnValueString, True, True, True)
                                End If
                            End If

                        Else

                            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Deaktiviert: '" & CboxCmd.UserDef_FunctionName & "'", True, True, True)
                            Else
                                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Disabled: '" & CboxCmd.UserDef_FunctionName & "'", True, True, True)
                            End If

                        End If
                    Catch ex As Exception
                        ' Any exception while handling the node is logged. The node has already
                        ' been removed, so the queue moves on.
                        MessageAdd2("Unknown Error / Unbekannter Fehler", ex, MsgTypes.All, False, Nothing)
                    Finally
                        ' Runs after every CBoxBase node, including disabled and skipped ones, so
                        ' the command line always returns to its prompt.
                        TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()
                    End Try
                End If
            End If
        End If

        ' End of the run: the queue is empty and nothing is active. The skip marker and the
        ' handler are cleared, and the messages since pStartErrID are shown if any were added. For
        ' example, with a start ID of 10 and a last ID of 12, messages 11 and 12 are shown. Then
        ' pStartErrID returns to -1.
        If (pTreeNodesCollectionToWork Is Nothing OrElse pTreeNodesCollectionToWork.Count = 0) AndAlso (pDrawFunc Is Nothing OrElse Not pDrawFunc.isActive) Then
            pLastNodePath_IF_FALSE = ""
            QuiescentStateHandlerDisable()
            If pStartErrID < MessagesLastID(MsgTypes.All) AndAlso pStartErrID >= 0 Then
                MessagesShow(pStartErrID, MsgTypes.All, Nothing, False, False, False)
            End If
            pStartErrID = -1
        ElseIf Not pTreeNodesCollectionToWork Is Nothing AndAlso pTreeNodesCollectionToWork.Count > 0 AndAlso (pDrawFunc Is Nothing OrElse Not pDrawFunc.isActive) Then
            If TORTERIOAcConn.AcadDocument_Current.CommandInProgress.Trim.Length = 0 Then
                QuiescentStateHandlerSub(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts command text into a LISP (command ...) expression and sends it to the active
    ''' document. A single parameter that starts with "(" is sent unchanged. Several parameters
    ''' where the first starts with "(" send nothing. In every other case the text is split into
    ''' arguments and rebuilt as a LISP expression.
    ''' </summary>
    Private Shared Sub SendCommandInternal(ByVal ParamArray Param() As Object)
        ' A missing or empty parameter list sends nothing.
        If Param Is Nothing OrElse Param.Count <= 0 Then Exit Sub

        Dim tSendImmediately As Boolean = True
        Dim tCmdStr As String = ""
        ' With a single LISP expression, the text is kept as it is and gets its closing CR below
        ' only if it ends with ")".
        If Param(0).ToString.StartsWith("(") AndAlso Param.Count = 1 Then
            ' use given lisp command string and send it with return if not already provided
            tCmdStr = Param(0).ToString
        ElseIf Param(0).ToString.StartsWith("(") AndAlso Param.Count > 1 Then
            ' lisp command string not in param(0) but sub-functions are needed ==> not alloewd
            tSendImmediately = False
        Else
            ' Check each string for separator characters to find double-words-arguments, else pass the single words as lisp-arguments
            ' Replace CR/LF, ";" and "\r" as Space-Chr
            ' Replace double words by single words
            ' Split into full words
            ' create command-string
            '  _.INSERT <args*> ==> (command "_.INSERT" ...)
            ' <base>:=="<args*> ...Base- and following arguments to function as individual lisp-arguments
            ' <args*>:=<args>[ <args*>]
            ' <args>:="<arg>"
            '  | <arg>
            ' <arg>:=" " --> quotation provided...
            ' <arg>:=\ --> pause within lisp-expression
            ' 
            If Param.Count = 1 Then
                tCmdStr = Param(0).ToString
            Else
                ' Several parameters are joined with "|||", the same token used below for every
                ' separator, so each parameter becomes at least one argument.
                tCmdStr = Join(Param, "|||")
            End If
            ' vbCrLf is replaced before vbCr; in the reverse order, each CRLF would leave a stray
            ' LF in front of the next argument. Semicolons and spaces become separators as well.
            tCmdStr = tCmdStr.Replace(vbCrLf, "|||")
            tCmdStr = tCmdStr.Replace(vbCr, "|||")
            tCmdStr = tCmdStr.Replace(";", "|||")
            tCmdStr = tCmdStr.Replace(" ", "|||")
            ' Only one trailing separator is removed, so a final CR does not add an empty
            ' argument. Two trailing CRs still leave one empty argument, which becomes "".
            If tCmdStr.EndsWith("|||") Then tCmdStr = Left(tCmdStr, tCmdStr.Length - 3)


            ' Each piece becomes one argument. Runs of ordinary characters are wrapped in double
            ' quotes, and each backslash becomes the symbol pause, closing any open quote first.
            ' For example, "_.LINE" gives (command "_.LINE" ), and a piece "a\b" gives "a" pause
            ' "b".
            Dim tlstSplit() As String = Split(tCmdStr, "|||")
            tCmdStr = "(command "

            For Each tStr As String In tlstSplit
                Dim tInQuotes As Boolean = False
                ' An empty piece comes from two adjacent separators and is written as an empty
                ' LISP string "".
                If tStr.Length = 0 Then ' space in between "|||" --> not closing quote -->  new start
                    If tInQuotes Then
                        tCmdStr &= """ """" "
                        tInQuotes = False
                    Else
                        tCmdStr &= " """" "
                    End If
                End If
                For Each tchar As Char In tStr
                    ' A backslash ends the current quoted run and inserts pause as a bare LISP
                    ' symbol, so the host waits for user input at that point of the command.
                    If tchar = "\" Then
                        If tInQuotes Then
                            tCmdStr &= """ pause "
                            tInQuotes = False
                        Else
                            tCmdStr &= " pause "
                        End If
                    Else
                        If tInQuotes Then
                            tCmdStr &= tchar
                        Else
                            tCmdStr &= """" & tchar
                            tInQuotes = True
                        End If
                    End If
                Next
                ' A quote still open at the end of a piece is closed, and a space separates this
                ' argument from the next one.
                If tInQuotes Then tCmdStr &= """"
                tCmdStr &= " "
            Next
            tCmdStr &= ")"

            System.Diagnostics.Debug.Print("LISP: " & tCmdStr)
        End If

        If tSendImmediately Then
            ' Only strings ending in ")" get the CR that submits them. The rebuilt (command ...)
            ' form always ends that way. SendStringToExecute is called with activate True,
            ' wrapUpInactiveDoc False and echoCommand True.
            If tCmdStr.EndsWith(")") Then tCmdStr &= vbCr
            Application.DocumentManager.MdiActiveDocument.SendStringToExecute(tCmdStr, True, False, True)
        End If

    End Sub


#End Region

#Region "DragDrop-Functions"
    ''' <summary>
    ''' Starts a host drag with the Copy effect and a fresh DragDrop_DropTarget that receives the
    ''' drop over the drawing. Exceptions from the drag are swallowed.
    ''' </summary>
    Public Shared Sub DragDropInitiate(ByRef DragSourceControl As Windows.Forms.Control, ByRef DataObj As Object)
        Try
            Application.DoDragDrop(DragSourceControl, DataObj, Windows.Forms.DragDropEffects.Copy, New DragDrop_DropTarget)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same queue setup as a drop without any drag taking place. It always starts at once,
    ''' whatever OnDropHandlingVersion is set to.
    ''' </summary>
    Public Shared Sub DragDropSimulate(ByRef DragSourceControl As Windows.Forms.Control, ByRef DataObj As Object)
        Try
            DragDrop_DropTarget.OnDropSimulate(DataObj)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Drop target for palette drags. It queues the dropped tree node and its eligible descendants,
    ''' removes nodes without a Tag and then starts the queue, either at once or on the next
    ''' Application.Idle event, depending on OnDropHandlingVersion.
    ''' </summary>
    Public Class DragDrop_DropTarget
        Inherits Bricscad.Windows.DropTarget

        ''' <summary>
        ''' Per-instance flag that keeps OnDrop2 attached to Application.Idle at most once.
        ''' DragDropInitiate creates a new target for each drag, so the flag applies to a single
        ''' drag.
        ''' </summary>
        Private pEventHandlerOnDrops2Enabled As Boolean = False
        ''' <summary>
        ''' Read from the settings when the class is first used; CBox_DragDropMode changes it at run
        ''' time. 0 starts the queue at once, 1 defers it to Application.Idle, and any other value
        ''' queues the nodes without starting them.
        ''' </summary>
        Friend Shared OnDropHandlingVersion As Integer = My.Settings.DragDropVersion_BC

        Public Overrides Sub OnDrop(ByVal e As Windows.Forms.DragEventArgs)
            ' Only TreeNode data is handled; a drop of any other data type does nothing.
            Dim tTreeNode As Windows.Forms.TreeNode = TryCast(e.Data.GetData(GetType(System.Windows.Forms.TreeNode)), System.Windows.Forms.TreeNode)

            If Not tTreeNode Is Nothing Then
                ' A new collection replaces any queue that is still waiting, so a drop during a
                ' run discards the nodes not yet taken.
                pTreeNodesCollectionToWork = New Collection
                TreeNodesToCollection(tTreeNode)

                ' The loop goes backward so that removing an item does not shift the unvisited
                ' ones. For example, with three nodes, removing item 2 leaves item 1 still at
                ' index 1.
                For tCount As Integer = pTreeNodesCollectionToWork.Count To 1 Step -1
                    Dim tNode As Windows.Forms.TreeNode = pTreeNodesCollectionToWork(tCount)
                    If tNode.Tag Is Nothing Then
                        pTreeNodesCollectionToWork.Remove(tCount)
                    End If
                Next
                ' The queue is only started when at least one node with a Tag remains, so dropping
                ' a group with no runnable nodes does nothing.
                If Not pTreeNodesCollectionToWork Is Nothing AndAlso pTreeNodesCollectionToWork.Count > 0 Then
                    sendDebugOutput("OnDrop (1)")
                    If OnDropHandlingVersion = 0 Then
                        QuiescentStateHandlerMain(Nothing, Nothing)
                    ElseIf OnDropHandlingVersion = 1 Then
                        If Not pEventHandlerOnDrops2Enabled Then
                            pEventHandlerOnDrops2Enabled = True
                            ' Deferring to Application.Idle lets the host finish its drop handling
                            ' before any command is sent.
                            AddHandler Application.Idle, AddressOf OnDrop2
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same filtering as OnDrop. Because there is no drag in progress, the queue always starts
        ''' at once.
        ''' </summary>
        Public Shared Sub OnDropSimulate(ByRef DataObj As Object)
            Dim tTreeNode As Windows.Forms.TreeNode = TryCast(DataObj, System.Windows.Forms.TreeNode)

            If Not tTreeNode Is Nothing Then
                pTreeNodesCollectionToWork = New Collection
                TreeNodesToCollection(tTreeNode)

                For tCount As Integer = pTreeNodesCollectionToWork.Count To 1 Step -1
                    Dim tNode As Windows.Forms.TreeNode = pTreeNodesCollectionToWork(tCount)
                    If tNode.Tag Is Nothing Then
                        pTreeNodesCollectionToWork.Remove(tCount)
                    End If
                Next
                If Not pTreeNodesCollectionToWork Is Nothing AndAlso pTreeNodesCollectionToWork.Count > 0 Then
                    QuiescentStateHandlerMain(Nothing, Nothing)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Runs the queue once on the first idle event, then detaches itself and clears the flag,
        ''' so later idle events do nothing.
        ''' </summary>
        Public Sub OnDrop2(ByVal sender As Object, ByVal e As EventArgs)
            If pEventHandlerOnDrops2Enabled Then
                QuiescentStateHandlerMain(Nothing, Nothing)
                RemoveHandler Application.Idle, AddressOf OnDrop2
                pEventHandlerOnDrops2Enabled = False
            End If
        End Sub


        ''' <summary>
        ''' Walks the tree in pre-order, so each parent comes before its children, which the IF skip
        ''' rule relies on. A node is kept if it has no Tag or if it holds an enabled CBoxBase. A
        ''' disabled CBoxBase, or a Tag of any other type such as HMapDrawFunc, excludes that node
        ''' together with its whole subtree.
        ''' </summary>
        Private Shared Sub TreeNodesToCollection(ByRef Node As Windows.Forms.TreeNode)
            If Node.Tag Is Nothing OrElse (TypeOf Node.Tag Is CBoxBase AndAlso DirectCast(Node.Tag, CBoxBase).UserDef_FunctionEnabled) Then
                pTreeNodesCollectionToWork.Add(Node)
                If Not Node.Nodes Is Nothing AndAlso Node.Nodes.Count > 0 Then
                    For Each tNode As Windows.Forms.TreeNode In Node.Nodes
                        TreeNodesToCollection(tNode)
                    Next
                End If
            End If
        End Sub
    End Class

#End Region

#Region "PaletteSet States"

    Friend Shared Sub CBoxPaletteSet_StateChanged(ByVal sender As Object, ByVal e As PaletteSetStateEventArgs) Handles pCBoxPaletteSet.StateChanged
    End Sub

    ''' <summary>
    ''' Limits docking to the left and top sides, then applies DocSide. With DockSides.None the
    ''' palette floats.
    ''' </summary>
    Private Shared Sub PaletteSetDockSET(ByRef PalSet As PaletteSet, ByVal DocSide As Bricscad.Windows.DockSides)
        PalSet.DockEnabled = DockSides.Left Or DockSides.Top
        PalSet.Dock = DocSide
    End Sub

    Private Shared Function PaletteSetDockGET(ByRef PalSet As PaletteSet) As Bricscad.Windows.DockSides
        Return PalSet.Dock
    End Function

    ''' <summary>
    ''' A null palette is ignored, and the size is only assigned when it differs from the current
    ''' one.
    ''' </summary>
    Private Shared Sub PaletteSetSizeSET(ByRef PalSet As PaletteSet, ByVal newSize As Drawing.Size)
        If Not PalSet Is Nothing AndAlso PalSet.Size <> newSize Then PalSet.Size = newSize
    End Sub

    ''' <summary>
    ''' Same pattern as PaletteSetSizeSET: a null palette is ignored, and the location is only set
    ''' when it changes.
    ''' </summary>
    Private Shared Sub PaletteSetLocationSET(ByRef PalSet As PaletteSet, ByVal newLocation As Point)
        If Not PalSet Is Nothing AndAlso PalSet.Location <> newLocation Then PalSet.Location = newLocation
    End Sub

#End Region

#Region "Debug Functionality"

    ''' <summary>
    ''' Forwards MsgStr to the debug window only when the main control is in debug mode. Relies on
    ''' pCBoxMainUI having been created.
    ''' </summary>
    Friend Shared Sub sendDebugOutput(ByVal MsgStr As String)
        If pCBoxMainUI.isDebugMode Then F_DebugMessage.addMessage(MsgStr)
    End Sub

    ''' <summary>
    ''' Frame 0 is this function and frame 1 is its caller, so frame 2 names the method that called
    ''' the caller. "+" in nested type names becomes ".", giving for example "OnDrop
    ''' (TORTERIO.CBox.CBoxLoad.DragDrop_DropTarget)". Any failure returns a fixed placeholder text.
    ''' </summary>
    Private Shared Function getCurrentMethod() As String

        Dim tMethodStr As String = ""

        Try
            ' Create a new stacktrace from the current Thread's StackTrace.
            Dim stackTrace As New System.Diagnostics.StackTrace()

            ' Get the StackFrame.
            Dim stackFrame As System.Diagnostics.StackFrame = stackTrace.GetFrame(2)

            ' Get the MethodBase.
            Dim methodBase As System.Reflection.MethodBase = stackFrame.GetMethod()

            tMethodStr = methodBase.Name + " (" + methodBase.ReflectedType.FullName.Replace("+", ".") + ")"

        Catch ex As Exception
            tMethodStr = "<unknown error position>"
        End Try

        Return tMethodStr
    End Function

#End Region

#Region "Public Class CBoxInitialize Initialisation/Ending of Assembly"
    ''' <summary>
    ''' The host calls Initialize when it loads the plug-in and Terminate when it unloads it,
    ''' because this class implements IExtensionApplication.
    ''' </summary>
    Public Class CBoxInitialize
        Implements Teigha.Runtime.IExtensionApplication

        Private Shared pActivationRetries As Integer = 0
        ''' <summary>
        ''' Set by CBox_Load after it attaches BeginQuit, so the handler is attached once per
        ''' session.
        ''' </summary>
        Friend Shared pEventHandlerActive_BeginQuit As Boolean = False

        ''' <summary>
        ''' Runs in this order: record the message position, capture version data, fix the culture,
        ''' check the basic and advanced registration, optionally update, connect to the CAD host,
        ''' then load modules and build the UI. Each later step is skipped once an error message has
        ''' appeared since lastMsgID.
        ''' </summary>
        Public Sub Initialize() Implements Teigha.Runtime.IExtensionApplication.Initialize
            ' Only messages added after this ID count as errors of this initialization.
            Dim lastMsgID As Long = MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

            ' Keep this on!!! not depending on structure nor culture!!!!10
            Dim CodeFileInfo As System.IO.FileInfo = New System.IO.FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            TORTERIOAppFileDate = CodeFileInfo.LastWriteTime.ToString("yyyyMMdd")
            TORTERIOAppFileVer = My.Application.Info.Version.Major.ToString

            ' Both cultures are fixed to en-US for this thread, so formats such as "0.00" always
            ' use a decimal point, whatever the user's locale.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US", False)
            System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US", False)

            Dim tProductStr As String = HostApplicationServices.Current.Product
            CADAppVerLong = tProductStr & "$$" & Application.Version.ToString

            If isRegistered Then
                ' The basic check runs only while isRegistered is still True. The flag arguments
                ' differ between this call and the advanced call below.
                isRegistered = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered(TORTERIOAppNameEDV, CBoxLoad.TORTERIOAppID, TORTERIOAppFileVer, TORTERIOAppFileDate, False, True, CADAppVerLong, False)
            End If

            If isRegistered Then
                isRegisteredAdvanced = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered(TORTERIOAppAdvancedNameEDV, CBoxLoad.TORTERIOAppAdvancedID, TORTERIOAppFileVer, TORTERIOAppFileDate, True, True, CADAppVerLong, True)
                ' A successful advanced registration switches off the splash screen passed to the
                ' updater and tells CBoxBase that the advanced features are on.
                If isRegisteredAdvanced Then
                    TORTERIOAppSplashScreen = False
                    CBoxBase.pIsActivated_CBoxAdvanced = True
                End If

                ' Keep default activation during Debug
                Dim tSystemIsDebugging As Boolean = False
                Try
                    ' USERS1 equal to "TORTERIO_CBOXLOAD", compared case-insensitively, means
                    ' debugging and skips the update. Any failure while reading the variable
                    ' counts as not debugging.
                    tSystemIsDebugging = Application.GetSystemVariable("USERS1").ToString.ToUpper = "TORTERIO_CBOXLOAD"
                Catch ex As Exception
                    tSystemIsDebugging = False
                End Try
                If Not tSystemIsDebugging Then
                    updateModules()
                End If

                ' Example: with the assembly at C:\A\B\C\D\CBox.dll, tAsmPath(1) is C:\A\B\C\D,
                ' tAsmPath(0) is C:\A\B\C, and the stored apps path is C:\A\B\ with a trailing
                ' backslash.
                If TORTERIOAcConn.AcConnect Then
                    Dim tAsmPath(2) As String
                    tAsmPath(2) = System.Reflection.Assembly.GetExecutingAssembly.Location
                    tAsmPath(1) = Left(tAsmPath(2), tAsmPath(2).LastIndexOf("\"))
                    tAsmPath(0) = Left(tAsmPath(1), tAsmPath(1).LastIndexOf("\"))
                    My.Settings.TORTERIOAcadAppsPath = Left(tAsmPath(0), tAsmPath(0).LastIndexOf("\")) & "\"

                    ' Switches the process-wide garbage collector to batch latency, which turns
                    ' off concurrent collection for the rest of the session.
                    System.Runtime.GCSettings.LatencyMode = System.Runtime.GCLatencyMode.Batch


                    If Not MessagesErrOccured(lastMsgID) Then TORTERIOAcConn.AcSendMessage("Loading CBox-Modules:", True, False, True)
                    ' Modules are loaded before the UI, because InitializeValues_UserInterface
                    ' passes pAssembliesInstalled to the main control.
                    If Not MessagesErrOccured(lastMsgID) Then InitializeValues_getAssembliesInstalled()
                    If Not MessagesErrOccured(lastMsgID) Then InitializeValues_UserInterface()
                    If Not MessagesErrOccured(lastMsgID) Then isInitializedUC = True
                    If AutoLoad Then Call CBoxCommands.CBoxLoad()
                Else
                    Call MessageAdd2("Could not initialize CBox.", Nothing, MsgTypes.All, False, Nothing)
                End If
            Else
                ' isRegistered is set to False here so that the check at the end finalizes and
                ' throws.
                Call MessageAdd2("Error activating the license for CBox." & _
                                    vbCrLf & "Please contact Example Engineering Office ==> " & CBoxConstants.TORTERIOActivationEMail, Nothing, MsgTypes.All, False, Nothing)
                isRegistered = False
            End If

            ' Shows only the messages produced during this Initialize call.
            If MessagesErrOccured(lastMsgID) Then MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)

            If Not isRegistered Then
                ' Everything set up so far is released before the exception leaves Initialize.
                myFinalize()
                Throw New Exception("Error during activation of module CBox.")
            End If
        End Sub


        ''' <summary>
        ''' Runs the same cleanup as CBox_UnLoad.
        ''' </summary>
        Public Sub Terminate() Implements Teigha.Runtime.IExtensionApplication.Terminate
            myFinalize()
        End Sub

        ''' <summary>
        ''' Returns True without updating when a debugger is attached. It returns False, also
        ''' without updating, when noUpdate.txt exists two folders above the plug-in folder. An
        ''' update failure is logged as a warning and also returns False. Initialize does not look
        ''' at the result.
        ''' </summary>
        Private Shared Function updateModules() As Boolean
            Dim tRetVal As Boolean = False
            If Not Debugger.IsAttached Then
                Dim tNoUpdatePath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..\noUpdate.txt")
                If Not My.Computer.FileSystem.FileExists(tNoUpdatePath) Then

                    Try
                        Dim tFileNameStr As String = "*Interop*.*"
                        ' Only files matching "*Interop*.*" are named as the file pattern. The ID
                        ' sent is the advanced one when the advanced registration succeeded.
                        Call TORTERIO.RegUpdate.Update.Update.DoUpdate_TORTERIOAcadAppsBaseNET(My.Application.Info.DirectoryPath, System.Reflection.Assembly.GetExecutingAssembly, tFileNameStr, False, CBoxLoad.TORTERIOAppSplashScreen, If(CBoxLoad.isRegisteredAdvanced, TORTERIOAppAdvancedID, TORTERIOAppID), TORTERIOAppNameEDV, CBoxLoad.TORTERIOAppFileVer, "")
                        Debug.Print(My.Application.Info.DirectoryPath)
                        tRetVal = True

                    Catch ex As Exception
                        MessageAdd2("Update failed", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.WarningAll, False, Nothing)
                        tRetVal = False
                    End Try
                End If
            Else
                tRetVal = True
            End If
            Return tRetVal
        End Function

        ''' <summary>
        ''' Repeats the basic registration check with a different first flag than Initialize uses.
        ''' Any exception gives False. isRegistered is not changed here.
        ''' </summary>
        Public Shared Function activateModuleManually() As Boolean
            Dim tRetVal As Boolean = False
            Try
                tRetVal = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered(TORTERIOAppNameEDV, CBoxLoad.TORTERIOAppID, TORTERIOAppFileVer, TORTERIOAppFileDate, True, True, CADAppVerLong, False)
            Catch ex As Exception
            End Try
            Return tRetVal
        End Function


        ''' <summary>
        ''' Advanced counterpart of activateModuleManually. Exceptions give False, and
        ''' isRegisteredAdvanced is not changed.
        ''' </summary>
        Public Shared Function activateModuleAdvancedManually() As Boolean
            Dim tRetVal As Boolean = False
            Try
                tRetVal = TORTERIO.RegUpdate.Registration.Registration.TORTERIO_isregistered(TORTERIOAppAdvancedNameEDV, CBoxLoad.TORTERIOAppAdvancedID, TORTERIOAppFileVer, TORTERIOAppFileDate, True, True, CADAppVerLong, False)
            Catch ex As Exception
            End Try
            Return tRetVal
        End Function

#Region "Private Initial Load of variables, menu-/toolbars and Handling of Resolve events"


#Region "Base UserInterface"

        ''' <summary>
        ''' Creates the main control once and, when no palette exists, a palette with a fixed GUID
        ''' that contains the control. On the very first start it sets a minimum size, makes the
        ''' palette float and saves the setting that prevents this from happening again. "CBox
        ''' loaded" is printed whenever a palette was built, even if the inner Try logged an error.
        ''' </summary>
        Friend Shared Sub InitializeValues_UserInterface()

            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            ' Tells the outer error message whether the failure happened while creating the
            ' control (1) or while setting up the palette (2).
            Dim tPosCounter As Integer = 0

            Try

                tPosCounter = tPosCounter + 1
                If pCBoxMainUI Is Nothing Then pCBoxMainUI = New UC_CBoxMain

                tPosCounter = tPosCounter + 1

                If pCBoxPaletteSet Is Nothing Then

                    Try
                        pCBoxPaletteSet = New PaletteSet("CBox", New System.Guid("0DD6AAB5-DCD0-454D-A1A0-A3D0B9A9D9DF"))
                        pCBoxPaletteSet.Add("CBoxMain", pCBoxMainUI)
                        pCBoxPaletteSet.Visible = True
                        If My.Settings.UCMainFirstStart Then
                            pCBoxPaletteSet.MinimumSize = New System.Drawing.Size(400, 560)
                            pCBoxPaletteSet.Dock = DockSides.None
                            pCBoxPaletteSet.Visible = False
                            pCBoxPaletteSet.Visible = True
                            ' The flag is saved at once, so the first-start layout is applied only
                            ' once, even if the host exits later without saving settings.
                            My.Settings.UCMainFirstStart = False
                            My.Settings.Save()
                        End If
                        ' Docking is limited to the left and top sides.
                        pCBoxPaletteSet.DockEnabled = DockSides.Left Or DockSides.Top
                        ' The control builds its function tree from the module assemblies
                        ' collected by InitializeValues_getAssembliesInstalled.
                        pCBoxMainUI.setAvailFunctions(pAssembliesInstalled)


                    Catch ex As Exception
                        MessageAdd2("CBox loading - Error", ex, MsgTypes.All, False, Nothing)
                    End Try

                    TORTERIOAcConn.AcSendMessage("CBox loaded", True, False, True)
                End If

            Catch ex As Exception
                MessageAdd2("CBox loading - Error (Pos:" & tPosCounter.ToString & ")", ex, MsgTypes.All, False, Nothing)
            End Try

        End Sub
        ''' <summary>
        ''' Scans only the top level of the plug-in folder for CBox_*.dll and skips names ending in
        ''' _BASE.DLL, compared case-insensitively. The resolve handler is attached before the first
        ''' load so that the modules' dependencies can be found. GetExportedTypes forces each
        ''' module's types to load; a module that throws there is left out silently, while LoadFile
        ''' failures are logged.
        ''' </summary>
        Private Shared Function InitializeValues_getAssembliesInstalled() As List(Of Assembly)
            If pAssembliesInstalled Is Nothing Then
                ' get dll-filenames matching CBox_*.dll

                pAssembliesInstalled = New List(Of Assembly)
                Dim AsmPath As String = My.Application.Info.DirectoryPath

                Dim filenames As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(AsmPath, FileIO.SearchOption.SearchTopLevelOnly, pAssemblyNamePrefix & "*.dll")
                If Not filenames Is Nothing AndAlso filenames.Count > 0 Then

                    AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf InitializeValues_resolveEventHandler
                    pAssemblyResolveHandlerSet = True

                    For Each fileN As String In filenames
                        If Not fileN.ToUpper.EndsWith("_BASE.DLL") Then
                            Try

                                Dim tAsm As Assembly = Assembly.LoadFile(fileN)
                                If Not tAsm Is Nothing Then
                                    Try

                                        tAsm.GetExportedTypes()

                                        pAssembliesInstalled.Add(tAsm)
                                    Catch ex As Exception

                                    End Try
                                End If


                            Catch ex As Exception
                                MessageAdd2("Error loading CBox-module: '" & fileN & "'", ex, MsgTypes.All, False, Nothing)
                            End Try
                        End If
                    Next

                Else
                    ' With no module files, the list stays empty but is not Nothing, and the
                    ' resolve handler is not attached.
                    MessageAdd2("No CBox-Modules installed", Nothing, MsgTypes.WarningAll, False, Nothing)
                End If

            End If

            Return pAssembliesInstalled

        End Function

        Private Shared Function InitializeValues_resolveEventHandler(ByVal sender As Object, ByVal args As System.ResolveEventArgs) As Assembly
            'This function will be called if the Assembly reference can't be resolved

            Dim tAssemblyIdentityKey As String = TORTERIO_StringPart(args.Name, 0, ",")
            Dim tAssemblyIdentityObj As System.Reflection.Assembly = Nothing

            ' Requests for generated serializer assemblies get the assembly that contains
            ' XmlSerializer.
            If tAssemblyIdentityKey.EndsWith(".XmlSerializers") Then
                tAssemblyIdentityObj = GetType(System.Xml.Serialization.XmlSerializer).Assembly

            ElseIf tAssemblyIdentityKey.Contains(".XmlSerializers.") Then

                tAssemblyIdentityObj = GetType(System.Xml.Serialization.XmlSerializer).Assembly

            ElseIf tAssemblyIdentityKey.StartsWith("TORTERIOAcScriptObjects") Then

                ' Satellite resource lookups end in ".RESOURCES" and are not resolved.
                If tAssemblyIdentityKey.ToUpper.EndsWith(".RESOURCES") Then
                    ' no action
                    tAssemblyIdentityObj = Nothing
                Else
                    tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, tAssemblyIdentityKey & ".dll"))
                End If

            ElseIf tAssemblyIdentityKey.StartsWith("CBox") Then

                If tAssemblyIdentityKey.ToUpper.EndsWith(".RESOURCES") Then
                    ' no action
                    tAssemblyIdentityObj = Nothing

                Else
                    ' Every other name starting with "CBox" is loaded from the plug-in folder as
                    ' the name plus ".dll".
                    tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, tAssemblyIdentityKey & ".dll"))
                End If


            ElseIf tAssemblyIdentityKey.Contains("MapTips") Then

                tAssemblyIdentityObj = Nothing


            Else

                ' Known library names map to an assembly already loaded through a type reference,
                ' or to a file in the plug-in folder. Unlisted names starting with "Interop." are
                ' tried from the plug-in folder; all other names resolve to Nothing.
                Select Case TORTERIO_StringPart(args.Name, 0, ",")
                    Case "CBox"
                        tAssemblyIdentityObj = GetType(CBoxLoad).Assembly
                    Case "TORTERIODrawFunc"
                        tAssemblyIdentityObj = GetType(CBoxLoad).Assembly
                    Case "TORTERIOAcadConn"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOAcadConn.TORTERIOAcConn).Assembly

                    Case "TORTERIOBricsCADConn"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOAcadConn.TORTERIOAcConn).Assembly

                    Case "TORTERIOGisConn"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOGisConn).Assembly

                    Case "TORTERIOMapConn"
                        tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "TORTERIOMapConn.dll"))
                    Case "TORTERIOMessaging"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOTools.TORTERIOMessaging).Assembly
                    Case "TORTERIOString", "TORTERIOStringLib"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOTools.TORTERIOString).Assembly
                    Case "TORTERIO_RegUpdate"
                        tAssemblyIdentityObj = GetType(TORTERIO.RegUpdate.CodeInfo).Assembly
                    Case "TORTERIOTypeDescriptor"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc).Assembly
                    Case "EPPlus"
                        tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "EPPlus.dll"))
                    Case "TORTERIO_GeomKernel"
                        tAssemblyIdentityObj = GetType(TORTERIO.GeomKernel.TORTERIOPoint).Assembly
                    Case "TORTERIOAcadTextLesbar"
                        tAssemblyIdentityObj = GetType(TORTERIO.TORTERIOAcadTextLesbar).Assembly
                    Case "TORTERIOOleDb"
                        tAssemblyIdentityObj = GetType(TORTERIO.MapOleDb).Assembly
                    Case "DocumentFormat.OpenXml"
                        tAssemblyIdentityObj = GetType(DocumentFormat.OpenXml.OpenXmlElement).Assembly
                    Case "Interop.ADOX"
                        tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "Interop.ADOX.dll"))
                    Case "Interop.ADODB"
                        tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "Interop.ADODB.dll"))

                    Case Else
                        If tAssemblyIdentityKey.StartsWith("Interop.") Then
                            ' Name should include "Interop."

                            Try
                                tAssemblyIdentityObj = [Assembly].LoadFile(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, tAssemblyIdentityKey & ".dll"))

                            Catch ex As Exception
                                tAssemblyIdentityObj = Nothing
                            End Try
                        Else
                            Debug.Print("invalid ... resolveEventHandler" & args.Name)
                            tAssemblyIdentityObj = Nothing
                        End If
                End Select

            End If

            Return tAssemblyIdentityObj

        End Function

#End Region

#End Region

        ''' <summary>
        ''' Shared cleanup for Terminate, CBox_UnLoad, BeginQuit and a failed Initialize, so it can
        ''' run more than once. On Error Resume Next lets every later step run even if an earlier
        ''' one fails. Parts already released are either Nothing or disposed and are skipped by
        ''' their checks.
        ''' </summary>
        Public Shared Sub myFinalize()
            On Error Resume Next

            My.Settings.Save()

            myFinalize_CBoxEvents()


            ' The question about saving is asked only when the control has unsaved changes and
            ' ConfigSaveRequest is 1. With 0, the changes are dropped without asking.
            If Not pCBoxMainUI Is Nothing AndAlso Not pCBoxMainUI.IsDisposed AndAlso pCBoxMainUI.UnsavedChangesExist Then
                Dim tSaveChangesDecision As Boolean = False
                If My.Settings.ConfigSaveRequest = 1 Then
                    If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                        If MsgBox("CBox enthält ungesicherte Änderungen, Speichern (JA) oder Verwerfen (NEIN)?", MsgBoxStyle.YesNo, "CBox - Änderungen Speichern") = MsgBoxResult.Yes Then
                            tSaveChangesDecision = True
                        End If
                    Else
                        If MsgBox("CBox contains unsaved modifications, Save (YES) or Ignore (NO)?", MsgBoxStyle.YesNo, "CBox - Save Changes") = MsgBoxResult.Yes Then
                            tSaveChangesDecision = True
                        End If
                    End If
                End If
                If tSaveChangesDecision Then
                    ' Saves the tree through the same handler as the UI's save button, passing
                    ' Nothing for sender and arguments.
                    pCBoxMainUI.CMD_DrawFunc_SaveTree_Click(Nothing, Nothing)
                End If
            End If

            If Not pCBoxPaletteSet2 Is Nothing Then
                pCBoxPaletteSet2 = Nothing
            End If

            ' The palette is closed and disposed before the UI control is finalized.
            ' pCBoxPaletteSet is reset to Nothing, so a later CBox_Load builds the palette again.
            If Not pCBoxPaletteSet Is Nothing AndAlso Not pCBoxPaletteSet.IsDisposed Then
                pCBoxPaletteSet.Close()
                pCBoxPaletteSet.Dispose()
            End If
            pCBoxPaletteSet = Nothing

            If Not pCBoxMainUI Is Nothing AndAlso Not pCBoxMainUI.IsDisposed Then
                ' The control runs its own cleanup before the reference is cleared, so the next
                ' CBox_Load creates a new control.
                pCBoxMainUI.myFinalize()
                pCBoxMainUI = Nothing
            End If
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcDisConnect()

            On Error GoTo 0
        End Sub

        Public Shared Sub myFinalize_CBoxEvents()
            EventTools.myFinalize()
        End Sub

        ''' <summary>
        ''' Attached by CBox_Load. When the host begins to quit, it runs the same cleanup as
        ''' CBox_UnLoad.
        ''' </summary>
        Public Shared Sub BeginQuit(ByVal sender As Object, ByVal e As EventArgs)
            CBoxCommands.CBoxUnLoad()
        End Sub


        Public Shared Sub BeginFileDrop(ByVal Filename As String, ByRef Cancel As Boolean)
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Command-line entry points of the plug-in. Each command records the current message ID and
    ''' shows only the messages it added.
    ''' </summary>
    Public Class CBoxCommands
        ''' <summary>
        ''' Holds the path typed in CBox_CommandX until the CommandEnded callback runs it.
        ''' </summary>
        Private Shared pFullPathStr As String = ""

        <Teigha.Runtime.CommandMethod("CBox_Load")> _
        Public Shared Sub CBoxLoad()

            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)
            If isRegistered Then
                If pCBoxPaletteSet Is Nothing Then CBoxInitialize.InitializeValues_UserInterface()

                If Not pCBoxPaletteSet Is Nothing AndAlso Not pCBoxPaletteSet.IsDisposed Then
                    Try
                        pCBoxPaletteSet.Visible = True
                        pCBoxMainUI.initializeMainSplitterPos()
                        isInitializedUC = True
                        If Not CBoxInitialize.pEventHandlerActive_BeginQuit Then
                            AddHandler Application.BeginQuit, AddressOf CBoxInitialize.BeginQuit
                            CBoxInitialize.pEventHandlerActive_BeginQuit = True
                        End If
                    Catch ex As Exception
                        MessageAdd2("UserInterface could not be activated", ex, MsgTypes.All, False, Nothing)
                    End Try
                Else
                    MessageAdd2("UserInterface not initialized", Nothing, MsgTypes.All, False, Nothing)
                End If

            Else
                MessageAdd2("Error during registration process / Fehler bei Registrierung" & vbCrLf & "Please contact / Bitte kontaktieren Sie" & vbCrLf & _
                            " Example Engineering Office ==> " & CBoxConstants.TORTERIOActivationEMail, Nothing, MsgTypes.All, False, Nothing)
            End If

            If MessagesErrOccured(lastMsgID) Then MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)

        End Sub

        <Teigha.Runtime.CommandMethod("CBox_UnLoad")> _
        Public Shared Sub CBoxUnLoad()
            CBoxInitialize.myFinalize()

        End Sub

        <Teigha.Runtime.CommandMethod("CBox_UnhideForm")> _
        Public Shared Sub CBoxUnhideForm()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            If isRegistered Then
                If pCBoxPaletteSet Is Nothing Then CBoxInitialize.InitializeValues_UserInterface()

                If Not pCBoxPaletteSet Is Nothing AndAlso Not pCBoxPaletteSet.IsDisposed Then
                    Try
                        Call pCBoxPaletteSet.Activate(0)
                        PaletteSetDockSET(pCBoxPaletteSet, DockSides.None)
                        pCBoxPaletteSet.Location = New Point(100, 100)
                    Catch ex As Exception
                        MessageAdd2("UserInterface could not be activated", ex, MsgTypes.All, False, Nothing)
                    End Try
                Else
                    MessageAdd2("UserInterface not initialized", Nothing, MsgTypes.All, False, Nothing)
                End If
            Else
                MessageAdd2("Error during registration process / Fehler bei Registrierung" & vbCrLf & "Please contact / Bitte kontaktieren Sie" & vbCrLf & _
                            " Example Engineering Office ==> " & CBoxConstants.TORTERIOActivationEMail, Nothing, MsgTypes.All, False, Nothing)
            End If

            If MessagesErrOccured(lastMsgID) Then MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
        End Sub
        <Teigha.Runtime.CommandMethod("CBox_UnDock")> _
        Public Shared Sub CBoxUnDock()

            TORTERIOAcConn.PaletteSetUnDock(pCBoxPaletteSet)

        End Sub


        <Teigha.Runtime.CommandMethod("CBox_CommandReuse", Teigha.Runtime.CommandFlags.UsePickSet Or Teigha.Runtime.CommandFlags.Session)> _
        Public Shared Sub CBox_CommandReuse()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            If Not pTreeNodesCollectionToWorkBAK Is Nothing AndAlso pTreeNodesCollectionToWorkBAK.Count > 0 Then

                pTreeNodesCollectionToWork = New Collection
                For Each tObj As Object In pTreeNodesCollectionToWorkBAK
                    pTreeNodesCollectionToWork.Add(tObj)
                Next

                QuiescentStateHandlerMain(Nothing, Nothing)

            End If

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If
        End Sub

        <Teigha.Runtime.CommandMethod("CBox_Command", Teigha.Runtime.CommandFlags.UsePickSet Or Teigha.Runtime.CommandFlags.Session)> _
        Public Shared Sub CBox_Command()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            Dim AcadDocED As Editor = TORTERIOAcConn.AcadDocEditor_Current

            Dim tPromptText As String = ""
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                tPromptText = "Funktion aus Tree (gesamter Pfad, mit \ getrennt):"
            Else
                tPromptText = "Function inside the tree (full path, \ as separator):"
            End If

            Dim oSelPath As New PromptStringOptions(tPromptText)
            oSelPath.AllowSpaces = True
            Dim tPromptResult As PromptResult = AcadDocED.GetString(oSelPath)

            If Not tPromptResult Is Nothing AndAlso tPromptResult.Status = PromptStatus.OK AndAlso Not String.IsNullOrEmpty(tPromptResult.StringResult) Then
                CBox_CommandFromPath(tPromptResult.StringResult.Trim)
            Else

                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOAcConn.AcSendMessage("Kein (gültiger) Pfad eingegeben", True, False, True)
                Else
                    TORTERIOAcConn.AcSendMessage("No (valid) path entered", True, False, True)
                End If

            End If

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If

        End Sub

        <Teigha.Runtime.CommandMethod("CBox_CommandX", Teigha.Runtime.CommandFlags.UsePickSet Or Teigha.Runtime.CommandFlags.Session)> _
        Public Shared Sub CBox_CommandX()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)
            Dim AcadDocED As Editor = TORTERIOAcConn.AcadDocEditor_Current


            Dim tPromptText As String = ""
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                tPromptText = "Funktion aus Tree (gesamter Pfad, mit \ getrennt):"
            Else
                tPromptText = "Function inside the tree (full path, \ as separator):"
            End If

            Dim oSelPath As New PromptStringOptions(tPromptText)
            oSelPath.AllowSpaces = True
            Dim tPromptResult As PromptResult = AcadDocED.GetString(oSelPath)
            If Not tPromptResult Is Nothing AndAlso tPromptResult.Status = PromptStatus.OK AndAlso Not String.IsNullOrEmpty(tPromptResult.StringResult) Then
                pFullPathStr = tPromptResult.StringResult
                AddHandler TORTERIOAcConn.AcadDocument_Current.CommandEnded, AddressOf CBox_CommandFromPathX
            Else

                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOAcConn.AcSendMessage("Kein (gültiger) Pfad eingegeben", True, False, True)
                Else
                    TORTERIOAcConn.AcSendMessage("No (valid) path entered", True, False, True)
                End If

            End If

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Collects only leaf nodes, depth-first in tree order. Group nodes are not queued. Unlike
        ''' the drag-drop collection there is no enabled filter, so a disabled function only prints
        ''' its "Disabled" message when its turn comes.
        ''' </summary>
        Private Shared Sub getSubNodes(ByRef Nodes As Windows.Forms.TreeNodeCollection, ByRef RetColl As Collection)
            If Not Nodes Is Nothing Then
                For Each tNode As Windows.Forms.TreeNode In Nodes
                    If Not tNode.Nodes Is Nothing AndAlso tNode.Nodes.Count > 0 Then
                        getSubNodes(tNode.Nodes, RetColl)
                    Else
                        RetColl.Add(tNode)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' The handler removes itself first, so one CBox_CommandX gives exactly one run.
        ''' </summary>
        Public Shared Sub CBox_CommandFromPathX(ByVal sender As Object, ByVal e As Bricscad.ApplicationServices.CommandEventArgs)
            RemoveHandler TORTERIOAcConn.AcadDocument_Current.CommandEnded, AddressOf CBox_CommandFromPathX
            CBox_CommandFromPath(pFullPathStr)
        End Sub
        ''' <summary>
        ''' Queues the node itself when it is a leaf, or all of its leaf descendants, and starts the
        ''' run. A Nothing node only gives a not-found message.
        ''' </summary>
        Public Shared Sub CBox_CommandFromNode(ByRef Node As Windows.Forms.TreeNode)

            If Not Node Is Nothing Then

                pTreeNodesCollectionToWork = New Collection

                If Not Node.Nodes Is Nothing AndAlso Node.Nodes.Count > 0 Then
                    getSubNodes(Node.Nodes, pTreeNodesCollectionToWork)
                Else
                    pTreeNodesCollectionToWork.Add(Node)
                End If

                QuiescentStateHandlerMain(Nothing, Nothing)

            Else
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOAcConn.AcSendMessage("Angebener Treenode/Pfad nicht gefunden", True, False, True)
                Else
                    TORTERIOAcConn.AcSendMessage("Path/Treenode with CBox-Function not found", True, False, True)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Normalizes the path: "/" becomes "\", leading backslashes and quotes are removed, and
        ''' trailing CRLFs, quotes and backslashes are removed. For example, "\"Root/Sub/Func\""
        ''' becomes Root\Sub\Func, which splits into Root, Sub and Func.
        ''' </summary>
        Public Shared Sub CBox_CommandFromPath(ByVal FullPathStr As String)

            Dim tFullPathStr As String = FullPathStr

            tFullPathStr = tFullPathStr.Replace("/", "\")
            While tFullPathStr.StartsWith("\")
                tFullPathStr = Mid(tFullPathStr, 2)
            End While
            While tFullPathStr.StartsWith("""")
                tFullPathStr = Mid(tFullPathStr, 2)
            End While
            While tFullPathStr.EndsWith(vbCrLf)
                tFullPathStr = Mid(tFullPathStr, 1, tFullPathStr.Length - vbCrLf.Length)
            End While
            While tFullPathStr.EndsWith("""") OrElse tFullPathStr.EndsWith("\")
                tFullPathStr = Mid(tFullPathStr, 1, tFullPathStr.Length - 1)
            End While
            Dim tNodePathStrs() As String = tFullPathStr.Split("\"c)

            Dim tNodes As Windows.Forms.TreeNodeCollection = pCBoxMainUI.TREE_DrawFunctions.Nodes

            ' Find Node recursively in Treeview
            Dim tNodeFound As Windows.Forms.TreeNode = Nothing
            ' Each level matches node text case-insensitively and takes the first match. The
            ' search goes down into that node's children. If any level has no match, the search
            ' stops and tNodeFound is Nothing.
            For Each tNodeToFind As String In tNodePathStrs
                tNodeFound = Nothing
                For Each tNode As Windows.Forms.TreeNode In tNodes
                    If tNode.Text.ToUpper = tNodeToFind.ToUpper Then
                        tNodeFound = tNode
                        tNodes = tNode.Nodes
                        Exit For
                    End If
                Next
                If tNodeFound Is Nothing Then
                    Exit For
                End If
            Next

            If Not tNodeFound Is Nothing Then

                pTreeNodesCollectionToWork = New Collection

                If Not tNodeFound.Nodes Is Nothing AndAlso tNodeFound.Nodes.Count > 0 Then
                    getSubNodes(tNodeFound.Nodes, pTreeNodesCollectionToWork)
                Else
                    pTreeNodesCollectionToWork.Add(tNodeFound)
                End If

                QuiescentStateHandlerMain(Nothing, Nothing)

            Else
                If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                    TORTERIOAcConn.AcSendMessage("Angebener Pfad nicht gefunden", True, False, True)
                Else
                    TORTERIOAcConn.AcSendMessage("Path not found", True, False, True)
                End If
            End If

        End Sub


        <Teigha.Runtime.CommandMethod("CBox_DrawFuncsFromDWGFiles")> _
        Public Shared Sub CBoxDrawFuncsFromDWGFiles()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            Dim fldrBrowseDialog As New Windows.Forms.FolderBrowserDialog
            fldrBrowseDialog.ShowNewFolderButton = False
            fldrBrowseDialog.SelectedPath = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..\..")
            If fldrBrowseDialog.ShowDialog = Windows.Forms.DialogResult.OK AndAlso My.Computer.FileSystem.DirectoryExists(fldrBrowseDialog.SelectedPath) Then

                Try
                    Dim filenames As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(fldrBrowseDialog.SelectedPath, FileIO.SearchOption.SearchAllSubDirectories, "*.DWG")
                    If Not filenames Is Nothing AndAlso filenames.Count > 0 Then

                        Dim tNodeStr As String = ""
                        DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromDWGFiles(filenames, tNodeStr, pCBoxMainUI.TREE_DrawFunctions, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                    Else
                        MessageAdd2("No files found in folder'" & fldrBrowseDialog.SelectedPath & "', function cancelled.", Nothing, MsgTypes.All, False, Nothing)
                    End If

                Catch ex As Exception
                    MessageAdd2("This folder contains subfolder(s) restricted for accessing, scan interrupted.", Nothing, MsgTypes.All, False, Nothing)

                End Try

            End If

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If
        End Sub

        <Teigha.Runtime.CommandMethod("CBox_DrawFuncsFromEntities", Teigha.Runtime.CommandFlags.UsePickSet)> _
        Public Shared Sub CBoxDrawFuncsFromEntities()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            Dim tCurrentDoc As Document = Nothing

            Try
                If Not Application.DocumentManager.MdiActiveDocument Is Nothing Then
                    tCurrentDoc = Application.DocumentManager.MdiActiveDocument
                    DrawFuncToolsCAD.DrawFuncGeomType.DrawFuncsFromEntities(tCurrentDoc, pCBoxMainUI.TREE_DrawFunctions, True, MsgTypes.All)

                Else
                    MessageAdd2("No document opened or current, function cancelled.", Nothing, MsgTypes.All, False, Nothing)
                End If

            Catch ex As Exception
                MessageAdd2("Unknown error occured.", ex, MsgTypes.All, False, Nothing)
            End Try

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If
        End Sub

        <Teigha.Runtime.CommandMethod("CBox_ListModules", Teigha.Runtime.CommandFlags.UsePickSet)> _
        Public Shared Sub CBoxListModules()
            Dim tFileStr As String = ""
            Try
                tFileStr = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "CBoxModules.csv")
                Dim tCSVString As String = """ASMName"";""isFree"";""GroupName"";""Name"";""NameDisplay"";""Description"";""DescriptionLong"";""DateFunctionIntroduced"";""DateFunctionLastUpdate""" & vbCrLf
                If Not pAssembliesInstalled Is Nothing Then
                    For Each tAsm As Assembly In pAssembliesInstalled
                        For Each tType As Type In tAsm.ExportedTypes

                            If GetType(CBoxBase).Equals(tType.BaseType) Then
                                Try

                                    Dim tFuncBase As CBoxBase = CType(tAsm.CreateInstance(tType.FullName), CBoxBase)

                                    tCSVString &= """" & tType.FullName & """;"
                                    tCSVString &= """" & tFuncBase.isFree.ToString & """;"
                                    tCSVString &= """" & tFuncBase.AcScriptItemGroupName & """;"
                                    tCSVString &= """" & tFuncBase.AcScriptItemName & """;"
                                    tCSVString &= """" & tFuncBase.AcScriptItemName_DISPLAY & """;"
                                    tCSVString &= """" & tFuncBase.AcScriptItemDescription.Replace(vbCrLf, " / ") & """;"
                                    tCSVString &= """" & tFuncBase.AcScriptItemDescriptionsLong.Replace(vbCrLf, " / ") & """;"
                                    tCSVString &= """" & tFuncBase.DateFunctionIntroduction & """;"
                                    tCSVString &= """" & tFuncBase.DateFunctionLastUpdate & """;"
                                    tCSVString &= vbCrLf
                                Catch ex As Exception

                                End Try
                            End If

                        Next
                    Next

                End If
                My.Computer.FileSystem.WriteAllText(tFileStr, tCSVString, False)
                MsgBox("ModuleList save to: " & tFileStr)
            Catch ex As Exception
                MsgBox("Error writing ModulesList-File")
            End Try

        End Sub

        <Teigha.Runtime.CommandMethod("CBox_DragDropMode", Teigha.Runtime.CommandFlags.UsePickSet Or Teigha.Runtime.CommandFlags.Session)> _
        Public Shared Sub CBox_DragDropMode()

            Dim tPromptText As String = ""
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                tPromptText = "Drag-Drop-Modus angeben, 0 für alten Modus (sollte System mit Modus=1 hängen bleiben), 1 für neuen Modus (für BricsCAD sollte auf 0 gestellt sein)."
            Else
                tPromptText = "Drag-Drop-Mode, 0 for old mode (in case system hangs when using Mode=1), 1 for new Mode (BricsCAD should use mode 0)."
            End If
            Dim oGetIntOptions1 As New PromptIntegerOptions(tPromptText)
            oGetIntOptions1.AllowArbitraryInput = False
            oGetIntOptions1.AllowNegative = False
            oGetIntOptions1.AllowNone = False
            oGetIntOptions1.AllowZero = True
            oGetIntOptions1.DefaultValue = My.Settings.DragDropVersion_BC
            Dim PromptResult1 As Bricscad.EditorInput.PromptIntegerResult = _
                TORTERIOAcConn.AcadDocEditor_Current.GetInteger(oGetIntOptions1)
            If Not PromptResult1 Is Nothing AndAlso PromptResult1.Status = PromptStatus.OK Then
                My.Settings.DragDropVersion_BC = PromptResult1.Value
                My.Settings.Save()
                DragDrop_DropTarget.OnDropHandlingVersion = PromptResult1.Value
            End If

        End Sub

        <Teigha.Runtime.CommandMethod("CBox_ConfigSaveRequest", Teigha.Runtime.CommandFlags.UsePickSet Or Teigha.Runtime.CommandFlags.Session)> _
        Public Shared Sub CBox_ConfigSaveRequest()
            Dim tPromptText As String = ""
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                tPromptText = "Abfrage für 'Config Sichern' bei AutoCAD beenden (0 keine Abfrage=Änderungen gehen verloren!!!     1 abfragen/Vorgabe)."
            Else
                tPromptText = "Request to 'Save Configfile' when AutoCAD quits (0 no request=modifications are lost!!!    1 request/default)."
            End If
            Dim oGetIntOptions1 As New PromptIntegerOptions(tPromptText)
            oGetIntOptions1.AllowArbitraryInput = False
            oGetIntOptions1.AllowNegative = False
            oGetIntOptions1.AllowNone = False
            oGetIntOptions1.AllowZero = True
            oGetIntOptions1.DefaultValue = My.Settings.ConfigSaveRequest
            Dim PromptResult1 As Bricscad.EditorInput.PromptIntegerResult = _
                TORTERIOAcConn.AcadDocEditor_Current.GetInteger(oGetIntOptions1)
            If Not PromptResult1 Is Nothing AndAlso PromptResult1.Status = PromptStatus.OK Then
                If PromptResult1.Value = 0 Then
                    My.Settings.ConfigSaveRequest = 0
                Else
                    My.Settings.ConfigSaveRequest = 1
                End If
                My.Settings.Save()
            End If

        End Sub

        <Teigha.Runtime.CommandMethod("CBoxInternal_ShowLoadtime")> _
        Public Shared Sub CBoxInternal_ShowLoadtime()
            Dim lastMsgID As Long = MessagesLastID(MsgTypes.All)

            pCBoxMainUI.showLoadtimes(3)

            If lastMsgID < MessagesLastID(MsgTypes.All) Then
                MessagesShow(lastMsgID, MsgTypes.All, Nothing, False, False, False)
            End If
        End Sub

    End Class

End Class
End Namespace
