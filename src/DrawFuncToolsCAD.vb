' Turns CAD content into entries of a function tree. It reads drawing thumbnails, resolves icons
' for commands and blocks, and prompts the user in the active drawing for a layer, block,
' attribute or entity type name. It also builds tree nodes from selected entities, drawing files,
' script configuration files, node configuration files, HMap XML files and tool palette exports.
' The nested DrawFuncGeomType captures one entity, block file or palette tool as a set of
' properties and derives a semicolon-separated key from them; its createNode then adds nested tree
' nodes whose Tag holds a CBoxBase script object. The entity and drawing-file entry points gather
' unique instances in a SortedList by that key, so nodes appear in key order under the tree's
' selected node or a new root. Two shared dictionaries, keyed by upper-case block name, cache
' small and large icons across calls: the constructors and getImageByBlockName fill them, and
' getImages reads them.
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcBlockPreview

Imports Bricscad.EditorInput
Imports Bricscad.ApplicationServices
Imports Bricscad.PlottingServices

Imports Teigha.DatabaseServices
Imports Teigha.Colors
Imports Teigha.Geometry


Namespace TORTERIO.CBox

    ''' <summary>
    ''' Holds only shared members, so callers never create it. The icon cache lives in the nested
    ''' DrawFuncGeomType and is shared by every caller in the process.
    ''' </summary>
    Public Class DrawFuncToolsCAD

#Region "getDwgFileThumbnail"

        ''' <summary>
        ''' Returns the preview bitmap stored in a drawing file, or Nothing in these cases: the name
        ''' is Nothing, it does not end in .DWG (checked case-insensitively), no such file exists,
        ''' reading throws, or the drawing carries no preview. ErrorIsCritical only chooses the
        ''' message type, Critical or CriticalIgnored; both paths log the same bilingual text.
        ''' DrawFuncsFromDWGFiles calls it with False for each file of a batch.
        ''' </summary>
        Public Shared Function getDwgFileThumbnail(ByVal DwgFileName As String, ByVal ErrorIsCritical As Boolean) As System.Drawing.Image
            Dim ImgPreview As System.Drawing.Image = Nothing

            If (Not (DwgFileName Is Nothing)) AndAlso DwgFileName.ToUpper.EndsWith(".DWG") AndAlso
                    My.Computer.FileSystem.FileExists(DwgFileName) Then

                Dim wDB As Database = Nothing
                Try
                    ' The first argument False creates an empty database without a default
                    ' drawing, which ReadDwgFile then fills; the second argument True keeps the
                    ' database from being bound to an open document.
                    wDB = New Database(False, True)
                    ' The file is opened with FileShare.Read, so other readers are not locked out
                    ' while it loads; no password is passed.
                    wDB.ReadDwgFile(DwgFileName, IO.FileShare.Read, False, Nothing)
                    ' CloseInput(True) forces all remaining data to load and closes the file, so
                    ' the drawing file is no longer held once the thumbnail is taken.
                    wDB.CloseInput(True)

                    ' When the drawing holds no preview, ThumbnailBitmap is Nothing, ImgPreview
                    ' stays Nothing and no message is logged, unlike the error paths.
                    Dim wImg As System.Drawing.Image = wDB.ThumbnailBitmap
                    If (Not (wImg Is Nothing)) Then
                        ImgPreview = wImg
                    End If
                Catch ex As Exception
                    If ErrorIsCritical Then
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting thumbnail-image from drawing '" & DwgFileName & "' / " &
                                                             "Fehler beim Laden der Thumbnails.", ex, MsgTypes.Critical, False)
                    Else
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting thumbnail-image from drawing '" & DwgFileName & "' / " &
                                                             "Fehler beim Laden der Thumbnails.", ex, MsgTypes.CriticalIgnored, False)
                    End If

                Finally
                    ' The database is disposed in Finally whether reading succeeded or threw; the
                    ' IsDisposed check keeps Dispose from running twice.
                    If (Not (wDB Is Nothing)) Then
                        If (Not wDB.IsDisposed) Then wDB.Dispose()
                        wDB = Nothing
                    End If
                End Try

            Else
                ' Reached for a Nothing name, a wrong extension or a missing file; no exception
                ' object is attached to the message in this case.
                If ErrorIsCritical Then
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting thumbnail-image from drawing '" & DwgFileName & "', not a valid file / " &
                                                         "Fehler beim Laden der Thumbnails, ungültige Datei.", Nothing, MsgTypes.Critical, False)
                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error getting thumbnail-image from drawing '" & DwgFileName & "', not a valid file / " &
                                                         "Fehler beim Laden der Thumbnails, ungültige Datei.", Nothing, MsgTypes.CriticalIgnored, False)
                End If
            End If

            Return ImgPreview
        End Function

#End Region 'getDwgFileThumbnail

#Region "Get Images - BlockName, CommandName"

        ''' <summary>
        ''' Returns a two-element array {small, large} of icons for a command string, or Nothing
        ''' when neither size is found. An INSERT command first tries the block icons of the name
        ''' after ';'. Other commands, or an INSERT whose block gave no full pair, fall back to
        ''' resources named '&lt;command&gt;_small' and '&lt;command&gt;_large'.
        ''' </summary>
        Public Shared Function getImageByCommandName(ByVal CommandName As String) As System.Drawing.Image()
            Dim wImg(1) As System.Drawing.Image

            ' Normalization example: '_.3DPOLY' keeps no ';' part to cut, loses '_' and '.' to
            ' become '3DPOLY', and then the leading '3' is replaced by '_', giving '_DPOLY'.
            ' Resources '_DPOLY_small' and '_DPOLY_large' are then looked up. A Nothing
            ' CommandName is not accepted here, because Trim is called on it directly.
            Dim wCommandName As String = CommandName.Trim.ToUpper

            If wCommandName.Contains(";") Then wCommandName = TORTERIO_StringPart(wCommandName, 0, ";")
            wCommandName = wCommandName.Replace("_", "")
            wCommandName = wCommandName.Replace(".", "")
            wCommandName = wCommandName.Replace("-", "")
            ' Mid(…, 2) drops only the first character, so the '_' replaces the leading '3' rather
            ' than being added in front of it.
            If wCommandName.StartsWith("3") Then wCommandName = "_" & Mid(wCommandName, 2)

            ' createNode builds INSERT commands as '_.-INSERT;<block path>', so part 1 of the
            ' ';'-split holds the block path. It is taken from the untouched, trimmed CommandName,
            ' so its case and slashes are kept. Both icons must come back before they are used.
            If wCommandName = "INSERT" Then
                Dim wRet As System.Drawing.Image() = getImageByBlockName(TORTERIO_StringPart(CommandName.Trim, 1, ";"))
                If (Not (wRet Is Nothing)) AndAlso (Not (wRet(0) Is Nothing)) AndAlso (Not (wRet(1) Is Nothing)) Then
                    wImg(0) = wRet(0)
                    wImg(1) = wRet(1)
                End If
            End If

            ' Each size is looked up on its own; TryCast turns a non-image resource into Nothing,
            ' and exceptions are swallowed, so a missing resource only leaves that slot empty.
            If ((wImg(0) Is Nothing) OrElse (wImg(1) Is Nothing)) Then
                Try
                    wImg(0) = TryCast(My.Resources.ResourceManager.GetObject(wCommandName & "_small"), System.Drawing.Image)
                Catch ex As Exception
                End Try
                Try
                    wImg(1) = TryCast(My.Resources.ResourceManager.GetObject(wCommandName & "_large"), System.Drawing.Image)
                Catch ex As Exception
                End Try
            End If

            ' A half-filled array, with only one size found, is still returned; createNode checks
            ' both entries before assigning icons from it.
            If (wImg(0) Is Nothing) AndAlso (wImg(1) Is Nothing) Then wImg = Nothing

            Return wImg
        End Function

        ''' <summary>
        ''' Looks up icons for a block in two steps. First the shared cache is read by the bare
        ''' block name; if the cache lacks either size, the block is looked up in the current
        ''' drawing and both sizes are rendered with getImage and stored in the cache. It always
        ''' returns a two-element array whose entries stay Nothing when neither step yields both
        ''' images.
        ''' </summary>
        Private Shared Function getImageByBlockName(ByVal BlockName As String) As System.Drawing.Image()
            Dim wImg(1) As System.Drawing.Image

            Dim wBlockFound As Boolean = False
            ' Example: 'C:\lib\Valve.dwg' becomes 'Valve', the same bare name the path-based
            ' constructor uses as its cache key.
            Dim wBlockName As String = DrawFuncGeomType.getBlockName(BlockName)

            ' 1. Versuch einem viewed file
            Dim wRet() As System.Drawing.Image = DrawFuncGeomType.getImages(wBlockName)
            If (Not (wRet Is Nothing)) AndAlso (Not (wRet(0) Is Nothing)) AndAlso (Not (wRet(1) Is Nothing)) Then
                wImg(0) = wRet(0)
                wImg(1) = wRet(1)

                wBlockFound = True
            End If

            ' 2. Versuch aus dem RAM /Cache
            If (Not wBlockFound) Then
                ' When no current document is open, or it is disposed, the second step is skipped
                ' silently and the result stays empty.
                If TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current IsNot Nothing AndAlso Not TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current.IsDisposed Then
                    Dim wDB As Teigha.DatabaseServices.Database = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current.Database
                    Dim wTR As Teigha.DatabaseServices.Transaction = Nothing
                    Try
                        ' The block definition is only read, under an open-close transaction that
                        ' is disposed in Finally even when getBlockDef or getImage throws. Every
                        ' exception in this block is swallowed.
                        wTR = wDB.TransactionManager.StartOpenCloseTransaction()
                        ' The returned record only confirms that the definition exists in the
                        ' current drawing; the images are rendered from the document by name, not
                        ' from this record.
                        Dim wBlockTRec As Teigha.DatabaseServices.BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockDef(wTR, wDB, wBlockName, Teigha.DatabaseServices.OpenMode.ForRead)
                        If wBlockTRec IsNot Nothing Then
                            ' The small icon is 15 by 15 pixels and the large one 47 by 47, taken
                            ' from pIconImageSize1 and pIconImageSize2.
                            Dim wImgSmall As System.Drawing.Image = getImage(TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current, wBlockName, New System.Drawing.Size(DrawFuncGeomType.pIconImageSize1, DrawFuncGeomType.pIconImageSize1), False)
                            Dim wImgLarge As System.Drawing.Image = getImage(TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current, wBlockName, New System.Drawing.Size(DrawFuncGeomType.pIconImageSize2, DrawFuncGeomType.pIconImageSize2), False)
                            ' Both sizes must render before anything is cached or returned.
                            ' addImages skips keys already present, so an earlier cache entry is
                            ' never replaced.
                            If (wImgSmall IsNot Nothing) AndAlso (wImgLarge IsNot Nothing) Then
                                Call DrawFuncGeomType.addImages(wBlockName, wImgSmall, wImgLarge)
                                wImg(0) = wImgSmall
                                wImg(1) = wImgLarge
                                wBlockFound = True
                            End If
                        End If
                    Catch ex As Exception
                    Finally
                        If (Not (wTR Is Nothing)) Then
                            wTR.Dispose()
                            wTR = Nothing
                        End If
                    End Try
                End If
            End If

            Return wImg
        End Function

#End Region 'Get Images - BlockName, CommandName

#Region "getLayerNameByEntity, XXXX"

        ''' <summary>
        ''' Prompts in the current drawing for entities and returns their layer names joined by ';',
        ''' each name once regardless of case, or an empty string when nothing is picked. With
        ''' selectMultiple False the loop ends after the first pick. Otherwise it repeats until the
        ''' prompt ends with anything but OK, which Enter can do through AllowNone, or until a
        ''' picked object is not an Entity. Prompt texts switch to German when the language code
        ''' starts with DE.
        ''' </summary>
        Friend Shared Function getLayerNameByEntity(ByVal selectMultiple As Boolean) As String
            Dim wReturnLayerName As String = ""
            Dim wQueFunc As String = "Select Entity to get Layername from: "
            Dim wErrTextAcad As String = "Error selecting object."
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                wQueFunc = "Element für Layername wählen: "
                wErrTextAcad = "Fehler bei Selektion"
            End If

            Dim tr As Transaction = Nothing
            Try
                Dim dwg As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                ' The transaction only opens picked objects for reading; it is never committed and
                ' is disposed in Finally, so the drawing is not changed.
                tr = dwg.Database.TransactionManager.StartTransaction()

                Call setFocusToDwgView()

                Dim entPO As New PromptEntityOptions(wQueFunc)
                entPO.AllowNone = True

                Dim entPR As PromptEntityResult
                Do
                    entPR = dwg.Editor.GetEntity(entPO)
                    If ((Not entPR Is Nothing) AndAlso (entPR.Status = PromptStatus.OK) AndAlso entPR.ObjectId.IsValid) Then

                        Dim ent As Entity = TryCast(tr.GetObject(entPR.ObjectId, OpenMode.ForRead), Entity)
                        If Not ent Is Nothing Then
                            ' Wrapping both sides in ';' matches only whole names. Example: with
                            ' ';WALL' collected, picking layer 'wall' tests whether ';;WALL;'
                            ' contains ';WALL;', so the pick is skipped; a layer 'WAL' is not
                            ' matched, because ';WAL;' does not occur.
                            If Not (";" & wReturnLayerName & ";").ToUpper.Contains(";" & ent.Layer.ToUpper & ";") Then
                                ' Every name is added with a ';' in front, so the string starts
                                ' with a separator that the trimming below removes.
                                wReturnLayerName = wReturnLayerName & ";" & ent.Layer
                            End If
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If

                    If (Not selectMultiple) Then Exit Do
                Loop

                ' These three loops strip leading and trailing separators and collapse doubled
                ' ones; for example ';WALL;DOOR' becomes 'WALL;DOOR'.
                While wReturnLayerName.StartsWith(";") : wReturnLayerName = Mid(wReturnLayerName, 2) : End While
                While wReturnLayerName.EndsWith(";") : wReturnLayerName = Left(wReturnLayerName, wReturnLayerName.Length - 1) : End While
                While wReturnLayerName.Contains(";;") : wReturnLayerName = wReturnLayerName.Replace(";;", ";") : End While

            Catch ex As Exception
                ' Errors, including a missing current document, are logged as Critical, and
                ' whatever names were collected so far are still returned.
                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(wErrTextAcad, ex, MsgTypes.Critical)
            Finally
                If (Not tr Is Nothing) Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

            ' AcSendCommandPrompt is called after the Finally block on every path, including
            ' cancellation and the error path.
            Call TORTERIOAcConn.AcSendCommandPrompt()

            Return wReturnLayerName
        End Function

        ''' <summary>
        ''' Works like getLayerNameByEntity but with a single nested pick, so an entity inside a
        ''' block reference can be chosen. It returns that entity's own layer, or an empty string on
        ''' cancel or on a pick that is not an Entity, and shows no message on cancel.
        ''' </summary>
        Friend Shared Function getLayerNameByNestedEntity() As String
            Dim wReturnLayerName As String = ""
            Dim wQueFunc As String = "Select (nested) Entity to get Layername from: "
            Dim wErrTextAcad As String = "Error selecting object."
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                wQueFunc = "Sub-Element für Layername wählen: "
                wErrTextAcad = "Fehler bei Selektion"
            End If

            Dim tr As Transaction = Nothing
            Try
                Dim dwg As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                tr = dwg.Database.TransactionManager.StartTransaction()

                Call setFocusToDwgView()

                Dim entPR As PromptEntityResult
                ' GetNestedEntity returns the id of the innermost picked entity, which can belong
                ' to a block definition rather than to model space.
                entPR = dwg.Editor.GetNestedEntity(wQueFunc)
                If ((Not entPR Is Nothing) AndAlso (entPR.Status = PromptStatus.OK) AndAlso entPR.ObjectId.IsValid) Then

                    Dim ent As Entity = TryCast(tr.GetObject(entPR.ObjectId, OpenMode.ForRead), Entity)
                    If Not ent Is Nothing Then
                        wReturnLayerName = ent.Layer
                    End If
                End If

            Catch ex As Exception
                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(wErrTextAcad, ex, MsgTypes.Critical)
            Finally
                If (Not tr Is Nothing) Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

            Call TORTERIOAcConn.AcSendCommandPrompt()

            Return wReturnLayerName
        End Function

#End Region 'getLayerNameByEntity, XXXX

#Region "getBlockName, AttName, EntityType, "

        ''' <summary>
        ''' Prompts for one block reference and returns the name resolved by
        ''' TORTERIOAcTools.getBlockName, which receives the reference's IsDynamicBlock flag as its
        ''' third argument. A failed prompt, or a pick that is not a block reference, prints the
        ''' cancel message and returns an empty string.
        ''' </summary>
        Friend Shared Function getBlockName() As String
            Dim wQueFunc As String = "Select Block: "
            Dim wMesgAcad1 As String = "No block selected, function cancelled."
            Dim wErrTextAcad As String = "Error selecting object."

            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                wQueFunc = "Block wählen: "
                wMesgAcad1 = "Kein Block gewählt, Funktion abgebrochen."
                wErrTextAcad = "Fehler bei Selektion"
            End If

            Dim wReturnBlockName As String = ""

            Dim tr As Transaction = Nothing
            Try
                Dim dwg As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                tr = dwg.Database.TransactionManager.StartTransaction()

                Call setFocusToDwgView()

                Dim entPR As PromptEntityResult = dwg.Editor.GetEntity(wQueFunc)
                If ((Not entPR Is Nothing) AndAlso (entPR.Status = PromptStatus.OK) AndAlso entPR.ObjectId.IsValid) Then

                    ' TryCast yields Nothing for any other entity type, and that case gets the
                    ' same cancel message as an aborted prompt.
                    Dim bRef As BlockReference = TryCast(tr.GetObject(entPR.ObjectId, OpenMode.ForRead), BlockReference)

                    If Not bRef Is Nothing Then
                        wReturnBlockName = TORTERIOAcTools.getBlockName(tr, bRef, bRef.IsDynamicBlock)

                    Else
                        Call TORTERIOAcConn.AcSendMessage(wMesgAcad1, True, False, True)
                    End If

                Else
                    Call TORTERIOAcConn.AcSendMessage(wMesgAcad1, True, False, True)
                End If

            Catch ex As Exception
                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(wErrTextAcad, ex, MsgTypes.Critical)
            Finally
                If (Not tr Is Nothing) Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

            Call TORTERIOAcConn.AcSendCommandPrompt()

            Return wReturnBlockName
        End Function

        ''' <summary>
        ''' Uses a nested pick so that an attribute reference inside a block can be chosen instead
        ''' of the block reference that holds it. The attribute's Tag is returned, not its text
        ''' value.
        ''' </summary>
        Friend Shared Function getAttributeNameByNestedEntity() As String
            Dim wQueFunc As String = "Select Attribute: "
            Dim wMesgAcad1 As String = "No attribute selected, function cancelled."
            Dim wErrTextAcad As String = "Error selecting object."
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                wQueFunc = "Attribut wählen: "
                wMesgAcad1 = "Kein Attribut gewählt, Funktion abgebrochen."
                wErrTextAcad = "Fehler bei Selektion"
            End If

            Dim wReturnAttName As String = ""

            Dim tr As Transaction = Nothing
            Try
                Dim dwg As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                tr = dwg.Database.TransactionManager.StartTransaction()

                Call setFocusToDwgView()

                Dim entPR As PromptEntityResult
                ' Any nested pick that is not an AttributeReference, for example the block's
                ' geometry, ends in the cancel message.
                entPR = dwg.Editor.GetNestedEntity(wQueFunc)
                If ((Not entPR Is Nothing) AndAlso (entPR.Status = PromptStatus.OK) AndAlso entPR.ObjectId.IsValid) Then

                    Dim AttRef As AttributeReference = TryCast(tr.GetObject(entPR.ObjectId, OpenMode.ForRead), AttributeReference)

                    If Not AttRef Is Nothing Then
                        wReturnAttName = AttRef.Tag
                    Else
                        Call TORTERIOAcConn.AcSendMessage(wMesgAcad1, True, False, True)
                    End If

                Else
                    Call TORTERIOAcConn.AcSendMessage(wMesgAcad1, True, False, True)
                End If

            Catch ex As Exception
                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(wErrTextAcad, ex, MsgTypes.Critical)
            Finally
                If (Not tr Is Nothing) Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

            Call TORTERIOAcConn.AcSendCommandPrompt()

            Return wReturnAttName
        End Function

        ''' <summary>
        ''' Returns the DXF class name of the picked object, read from ObjectClass.DxfName without
        ''' opening the object; a failed prompt prints the cancel message and returns an empty
        ''' string.
        ''' </summary>
        Friend Shared Function getEntityTypeName() As String
            Dim wQueFunc As String = "Select Entity: "
            Dim wMesgAcad1 As String = "No object selected, function cancelled."
            Dim wErrTextAcad As String = "Error selecting object."
            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                wQueFunc = "Objekt wählen: "
                wMesgAcad1 = "Kein Objekt gewählt, Funktion abgebrochen."
                wErrTextAcad = "Fehler bei Selektion"
            End If

            Dim wReturnEntityTypeName As String = ""

            Dim tr As Transaction = Nothing
            Try
                Dim dwg As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                tr = dwg.Database.TransactionManager.StartTransaction()

                Call setFocusToDwgView()

                Dim entPR As PromptEntityResult
                entPR = dwg.Editor.GetEntity(wQueFunc)
                If ((Not entPR Is Nothing) AndAlso (entPR.Status = PromptStatus.OK) AndAlso entPR.ObjectId.IsValid) Then

                    wReturnEntityTypeName = entPR.ObjectId.ObjectClass.DxfName

                Else
                    Call TORTERIOAcConn.AcSendMessage(wMesgAcad1, True, False, True)
                End If

            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(wErrTextAcad, ex, MsgTypes.Critical)
            Finally
                If (Not tr Is Nothing) Then
                    tr.Dispose()
                    tr = Nothing
                End If
            End Try

            Call TORTERIOAcConn.AcSendCommandPrompt()

            Return wReturnEntityTypeName
        End Function

#End Region 'getBlockName, AttName, EntityType, 

        ''' <summary>
        ''' Every interactive prompt in this file calls this right before asking for input, to move
        ''' keyboard focus to the drawing view.
        ''' </summary>
        Private Shared Sub setFocusToDwgView()
            Call Bricscad.Internal.Utils.SetFocusToDwgView()
        End Sub


        ''' <summary>
        ''' Describes one source item, which is a drawing entity, a block file or a tool palette
        ''' tool, by the properties needed to recreate it. These are layer, color, lineweight,
        ''' linetype and transparency, plus type-specific data for block references, text and
        ''' hatches. Instances are only built through the private constructors, called from the
        ''' shared DrawFuncsFrom... methods; a constructor clears pGeomTypeAllowed when the source
        ''' cannot become a tree entry, and callers skip such instances.
        ''' </summary>
        Friend Class DrawFuncGeomType

            ''' <summary>
            ''' Every constructor starts this at True and only ever clears it; callers drop
            ''' instances where it ends False.
            ''' </summary>
            Private pGeomTypeAllowed As Boolean
            '
            Private pGeomTypeName As String
            ''' <summary>
            ''' An empty value means no layer was taken; createNode then leaves the command object's
            ''' LayerName unset.
            ''' </summary>
            Private pGeomLayerName As String

            Private pGeomColor As Teigha.Colors.Color
            Private pGeomLineWeight As Teigha.DatabaseServices.LineWeight
            Private pGeomLineTypeName As String
            ''' <summary>
            ''' Stays 0 unless the entity constructor reads a value; the palette constructor writes
            ''' -1 when transparency is unspecified.
            ''' </summary>
            Private pGeomTransparency As Integer
            '
            Private pCircleRadius As Double

            ''' <summary>
            ''' A value of -1 means no height was taken; only DBText and MText sources set it.
            ''' </summary>
            Private pText_Height As Double
            Private pText_StyleName As String
            '
            Private pBlockRef_BlockFullName As String
            ''' <summary>
            ''' Holds the drawing file that contains a palette block's definition; createNode passes
            ''' it as BlockSourceDwgFile when it gets no source drawing name.
            ''' </summary>
            Private pBlockRef_BlockInDwgName As String
            ''' <summary>
            ''' Key cuts this base folder off the front of pBlockRef_BlockFullName, so tree paths
            ''' start below it; DrawFuncsFromDWGFiles sets it right before createNode.
            ''' </summary>
            Private pBlockRef_BlockFolderBaseName As String
            ''' <summary>
            ''' createNode reads only X, as a uniform scale for the insert.
            ''' </summary>
            Private pBlockRef_Scale As Teigha.Geometry.Scale3d
            Private pBlockRef_ScaleRequest As Boolean
            ''' <summary>
            ''' Kept in radians; createNode converts it to degrees, so Math.PI / 2 becomes 90.
            ''' </summary>
            Private pBlockRef_RotationRad As Double
            Private pBlockRef_RotationRequest As Boolean
            ''' <summary>
            ''' These two hold the node's small and large icon; they are either read from the shared
            ''' caches or stored into them.
            ''' </summary>
            Private pBlockRef_Icon1 As System.Drawing.Image
            Private pBlockRef_Icon2 As System.Drawing.Image
            Private pBlockRef_Explode As Boolean
            Private pBlockRef_AttDia As Boolean
            Private pBlockRef_AttReq As Boolean
            '
            Private pHatch_PatternName As String
            ''' <summary>
            ''' A value of -1 means no scale was taken; only hatch sources set it.
            ''' </summary>
            Private pHatch_Scale As Double
            Private pHatch_AngleRad As Double
            '
            Private pDimStyleName As String
            '
            Private pTPCommandStr As String
            '
            Private pImg As System.Drawing.Image
            '
            Friend Const pIconImageSize1 As Integer = 15 'px
            ''' <summary>
            ''' Side lengths of the square block icons rendered by getImageByBlockName and the
            ''' entity constructor.
            ''' </summary>
            Friend Const pIconImageSize2 As Integer = 47 'px

            ' object must be in that list of allowed objectnames
            Private Shared pAllowedObjectTypeNames As List(Of String) = New List(Of String)({"ARC", "BLOCKREFERENCE", "CIRCLE",
                                                                          "DBPOINT", "DBTEXT", "ELLIPSE", "FACE",
                                                                          "HATCH", "LINE", "MTEXT", "POLYLINE",
                                                                          "POLYLINE2D", "POLYLINE3D", "SPLINE"})

            ' not all object have specific commands
            Private Shared pAllowedObjectCommandNames As List(Of String) = New List(Of String)({"_.ARC", "_.-INSERT", "_.CIRCLE",
                                                                          "_.POINT", "_.TEXT", "_.ELLIPSE", "_.3DFACE",
                                                                          "_.HATCH", "_.LINE", "_.MTEXT", "_.PLINE",
                                                                          "_.PLINE", "_.3DPOLY", "_.SPLINE"})

            ' list of icons
            Private Shared pImgCollection1 As Dictionary(Of String, System.Drawing.Image) = New Dictionary(Of String, System.Drawing.Image)    'Small Images  (indexed by BlockName)
            ''' <summary>
            ''' Both caches are filled together under the same upper-case key: addImages and the two
            ''' constructors always add a small and a large icon in one step. The constructors read
            ''' pImgCollection2 with a key they found only in pImgCollection1, so the two
            ''' dictionaries must hold the same keys.
            ''' </summary>
            Private Shared pImgCollection2 As Dictionary(Of String, System.Drawing.Image) = New Dictionary(Of String, System.Drawing.Image)    'Large Images  (indexed by BlockName)

#Region "Factories"

            ''' <summary>
            ''' Reads an open entity's general properties and, for allowed types, its type-specific
            ''' values. A type is allowed only when its upper-cased .NET class name appears in
            ''' pAllowedObjectTypeNames; any other type is marked not allowed and keeps the defaults
            ''' set below.
            ''' </summary>
            Private Sub New(ByRef Ent As Teigha.DatabaseServices.Entity)
                pGeomTypeAllowed = True
                pGeomTypeName = ""
                pGeomLayerName = ""
                pGeomColor = Nothing
                pGeomLineWeight = LineWeight.ByLayer
                pGeomLineTypeName = ""
                pGeomTransparency = 0
                ' The defaults repeated in all three constructors work as follows: -1 marks
                ' numeric values not taken from a source, empty strings mark missing names, and
                ' the block flags default to prompting for scale, rotation and attributes.
                pCircleRadius = -1
                pText_Height = -1
                pText_StyleName = ""

                pBlockRef_BlockFullName = ""
                pBlockRef_BlockInDwgName = ""
                pBlockRef_BlockFolderBaseName = ""
                pBlockRef_Scale = Nothing
                pBlockRef_ScaleRequest = True
                pBlockRef_RotationRad = 0
                pBlockRef_RotationRequest = True
                pBlockRef_Icon1 = Nothing
                pBlockRef_Icon2 = Nothing
                pBlockRef_Explode = False
                pBlockRef_AttDia = True
                pBlockRef_AttReq = True

                pHatch_PatternName = ""
                pHatch_Scale = -1
                pHatch_AngleRad = 0

                pDimStyleName = ""
                pTPCommandStr = ""
                pImg = Nothing


                ' Example: a Line entity yields 'Line', which is tested as 'LINE'; a class whose
                ' name is not in the list is rejected even if it derives from an allowed type.
                pGeomTypeName = Ent.GetType.Name

                If pAllowedObjectTypeNames.Contains(pGeomTypeName.ToUpper) Then

                    '... allowed object
                    pGeomLayerName = Ent.Layer
                    pGeomColor = Ent.Color
                    pGeomLineWeight = Ent.LineWeight
                    pGeomLineTypeName = Ent.Linetype
                    ' The transparency value is set only when AcadApp_VersionDouble is at least
                    ' 18.2. It is the leading number that Val reads from Transparency.ToString,
                    ' and 0 when the text does not start with one.
                    If AcadApp_VersionDouble >= 18.2 Then pGeomTransparency = CInt(Val(Ent.Transparency.ToString))
                    ' ... get extra properties for different objects

                    Select Case pGeomTypeName.ToUpper
                        Case "BLOCKREFERENCE"
                            pBlockRef_BlockFullName = ""
                            Dim wBlkRef As BlockReference = Ent
                            ' A valid AnonymousBlockTableRecord marks a reference to an anonymous
                            ' definition. A dynamic one has its name resolved in a short
                            ' open-close transaction. Any other anonymous reference keeps an empty
                            ' name and is rejected below.
                            If wBlkRef.AnonymousBlockTableRecord.IsValid Then
                                ' dynamic Block?
                                If wBlkRef.IsDynamicBlock Then
                                    ' anonymes Block
                                    Dim wTR As Teigha.DatabaseServices.Transaction = Nothing
                                    Try
                                        ' Errors while resolving the name are swallowed, leaving
                                        ' it empty, so the instance ends up not allowed.
                                        wTR = Ent.Database.TransactionManager.StartOpenCloseTransaction
                                        pBlockRef_BlockFullName = TORTERIOAcTools.getBlockName(wTR, wBlkRef, True)
                                    Catch ex As Exception
                                    Finally
                                        If (Not (wTR Is Nothing)) Then
                                            wTR.Dispose()
                                            wTR = Nothing
                                        End If
                                    End Try

                                Else
                                    ' in this case, the orig. block name is not known, so the anon. block contains the basic real name and setups for all references
                                    ' ...therefore the whole definition is copied into the current file for all references
                                End If
                            Else
                                ' block is NOT anonymous

                                pBlockRef_BlockFullName = wBlkRef.Name

                            End If

                            ' An empty name means the block could not be identified; the Else
                            ' branch then clears pGeomTypeAllowed, and scale, rotation and icons
                            ' are not read.
                            If pBlockRef_BlockFullName <> "" Then

                                pBlockRef_Scale = wBlkRef.ScaleFactors
                                pBlockRef_RotationRad = wBlkRef.Rotation

                                ' A cache hit on the upper-case full name skips rendering;
                                ' pImgCollection2 is read with the same key.
                                If pImgCollection1.ContainsKey(pBlockRef_BlockFullName.ToUpper) Then
                                    pBlockRef_Icon1 = pImgCollection1.Item(pBlockRef_BlockFullName.ToUpper)
                                    pBlockRef_Icon2 = pImgCollection2.Item(pBlockRef_BlockFullName.ToUpper)
                                Else
                                    Try
                                        Dim wDoc As Document = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current
                                        ' Icons are rendered only when the entity comes from the
                                        ' same file as the current document, since getImage
                                        ' renders from that document. Entities from a file read in
                                        ' the background get no icons here.
                                        If wDoc.Database.Filename = Ent.Database.Filename Then
                                            pBlockRef_Icon1 = getImage(wDoc, wBlkRef.Name, New Size(DrawFuncGeomType.pIconImageSize1, DrawFuncGeomType.pIconImageSize1), False)
                                            pBlockRef_Icon2 = getImage(wDoc, wBlkRef.Name, New Size(DrawFuncGeomType.pIconImageSize2, DrawFuncGeomType.pIconImageSize2), False)
                                            ' A Nothing result from getImage is cached as well, so
                                            ' later instances of the same block reuse it without
                                            ' rendering again. A duplicate key or a rendering
                                            ' error throws into the empty Catch and leaves the
                                            ' icons as they are.
                                            pImgCollection1.Add(pBlockRef_BlockFullName.ToUpper, pBlockRef_Icon1)
                                            pImgCollection2.Add(pBlockRef_BlockFullName.ToUpper, pBlockRef_Icon2)
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If

                            Else
                                ' no blockname detected
                                pGeomTypeAllowed = False
                            End If

                        Case "DBTEXT"
                            Dim wDbTxt As DBText = Ent
                            ' The text style name becomes the last key part and is handed to the
                            ' command object; the height is only stored.
                            pText_Height = wDbTxt.Height
                            pText_StyleName = wDbTxt.TextStyleName

                        Case "HATCH"
                            Dim wHtc As Hatch = Ent
                            ' The pattern name becomes the last key part, so hatches with
                            ' different patterns give separate nodes.
                            pHatch_PatternName = wHtc.PatternName
                            pHatch_Scale = wHtc.PatternScale
                            pHatch_AngleRad = wHtc.PatternAngle

                        Case "MTEXT"
                            Dim wTxt As MText = Ent
                            pText_Height = wTxt.TextHeight
                            pText_StyleName = wTxt.TextStyleName

                        Case Else
                    End Select

                Else
                    ' no allowed object
                    pGeomTypeAllowed = False
                End If
            End Sub

            ''' <summary>
            ''' Describes a block stored as its own drawing file. The full path becomes
            ''' pBlockRef_BlockFullName, the properties are fixed to ByLayer with scale 1 and
            ''' rotation 0, and the type name 'BlockReference' makes createNode build a block-insert
            ''' object.
            ''' </summary>
            Private Sub New(ByVal BlockFileName As String, ByVal BaseFolderName As String,
                            ByRef ImgSmall As System.Drawing.Image, ByRef ImgLarge As System.Drawing.Image)

                pGeomTypeAllowed = True
                pGeomTypeName = ""
                pGeomLayerName = ""
                pGeomColor = Nothing
                pGeomLineWeight = LineWeight.ByLayer
                pGeomLineTypeName = ""
                pGeomTransparency = 0
                pCircleRadius = -1
                pText_Height = -1
                pText_StyleName = ""

                pBlockRef_BlockFullName = ""
                pBlockRef_BlockInDwgName = ""
                pBlockRef_BlockFolderBaseName = ""
                pBlockRef_Scale = Nothing
                pBlockRef_ScaleRequest = True
                pBlockRef_RotationRad = 0
                pBlockRef_RotationRequest = True
                pBlockRef_Icon1 = Nothing
                pBlockRef_Icon2 = Nothing
                pBlockRef_Explode = False
                pBlockRef_AttDia = True
                pBlockRef_AttReq = True
                '
                pHatch_PatternName = ""
                pHatch_Scale = -1
                pHatch_AngleRad = 0
                '
                pDimStyleName = ""
                pTPCommandStr = ""
                pImg = Nothing


                pGeomTypeName = "BlockReference"
                pGeomLayerName = ""
                ' Color index 256 is the ByLayer index, matching the ByLayer color method passed
                ' with it.
                pGeomColor = Teigha.Colors.Color.FromColorIndex((Teigha.Colors.ColorMethod.ByLayer), 256)
                pGeomLineWeight = LineWeight.ByLayer
                pGeomLineTypeName = "byLayer"
                If AcadApp_VersionDouble >= 18.2 Then pGeomTransparency = 0

                '
                ' ... get extra properties

                pBlockRef_BlockFullName = BlockFileName
                pBlockRef_Scale = New Teigha.Geometry.Scale3d(1, 1, 1)
                pBlockRef_RotationRad = 0

                ' Icons are set only when a small image is given; DrawFuncsFromDWGFiles passes the
                ' same thumbnail for both sizes.
                If (Not (ImgSmall Is Nothing)) Then

                    ' The cache key is the bare block name; for example 'C:\lib\pumps\P1.dwg'
                    ' gives 'P1'. An existing entry wins over the passed images, so two files with
                    ' the same base name in different folders share the first file's icons.
                    Dim wBlkRefName As String = getBlockName(pBlockRef_BlockFullName)
                    If pImgCollection1.ContainsKey(wBlkRefName.ToUpper) Then
                        pBlockRef_Icon1 = pImgCollection1.Item(wBlkRefName.ToUpper)
                        pBlockRef_Icon2 = pImgCollection2.Item(wBlkRefName.ToUpper)
                    Else
                        pBlockRef_Icon1 = ImgSmall
                        pBlockRef_Icon2 = ImgLarge
                        pImgCollection1.Add(wBlkRefName.ToUpper, pBlockRef_Icon1)
                        pImgCollection2.Add(wBlkRefName.ToUpper, pBlockRef_Icon2)
                    End If

                End If

                ' BaseFolderName is only stored here; Key uses it to shorten the tree path.
                pBlockRef_BlockFolderBaseName = BaseFolderName

            End Sub

            ''' <summary>
            ''' Describes one tool from a tool palette export, either a block tool mapped to a block
            ''' insert or a command tool mapped to its macro text. Other tool kinds, and tools
            ''' without data, are marked not allowed. XTPFullFileName is used in messages and to
            ''' locate image files in the folder named like the export without its extension.
            ''' </summary>
            Private Sub New(ByVal ToolPaletteItem As AcToolPalettes.PaletteTool, ByVal XTPFullFileName As String)

                pGeomTypeAllowed = True
                pGeomTypeName = ""
                pGeomLayerName = ""
                pGeomColor = Nothing
                pGeomLineWeight = LineWeight.ByLayer
                pGeomLineTypeName = ""
                pGeomTransparency = 0
                pCircleRadius = -1
                pText_Height = -1
                pText_StyleName = ""

                pBlockRef_BlockFullName = ""
                pBlockRef_BlockInDwgName = ""
                pBlockRef_BlockFolderBaseName = ""
                pBlockRef_Scale = Nothing
                pBlockRef_ScaleRequest = True
                pBlockRef_RotationRad = 0
                pBlockRef_RotationRequest = True
                pBlockRef_Icon1 = Nothing
                pBlockRef_Icon2 = Nothing
                pBlockRef_Explode = False
                pBlockRef_AttDia = True
                pBlockRef_AttReq = True
                '
                pHatch_PatternName = ""
                pHatch_Scale = -1
                pHatch_AngleRad = 0
                '
                pDimStyleName = ""
                pTPCommandStr = ""
                pImg = Nothing


                If (Not (ToolPaletteItem.Data Is Nothing)) Then

                    ' determine Type
                    If (Not (ToolPaletteItem.Data.Block Is Nothing)) Then
                        ' it is a block
                        Debug.Print("TODO BLOCK")

                        pGeomTypeName = "BLOCKREFERENCE"

                        ' Three cases on BlockName and SourceFile. Both empty is rejected. Only
                        ' SourceFile set means the file itself is the block, stored as the full
                        ' name. Both set means a named block inside that file, whose path goes to
                        ' pBlockRef_BlockInDwgName. A missing file rejects the tool with a
                        ' CriticalIgnored message. BlockName set without SourceFile matches no
                        ' branch and leaves the name empty.
                        If String.IsNullOrEmpty(ToolPaletteItem.Data.Block.BlockName) AndAlso String.IsNullOrEmpty(ToolPaletteItem.Data.Block.SourceFile) Then
                            ' incorrect
                            Debug.Print("TODO INCORRECT BLOCK DEFINITION")
                            pGeomTypeAllowed = False

                        ElseIf String.IsNullOrEmpty(ToolPaletteItem.Data.Block.BlockName) AndAlso (Not String.IsNullOrEmpty(ToolPaletteItem.Data.Block.SourceFile)) Then
                            pBlockRef_BlockFullName = ToolPaletteItem.Data.Block.SourceFile
                            If (Not My.Computer.FileSystem.FileExists(pBlockRef_BlockFullName)) Then
                                pGeomTypeAllowed = False
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("PaletteImport: invalid filename: '" & pBlockRef_BlockFullName & "'", , MsgTypes.CriticalIgnored)
                            End If

                        ElseIf (Not String.IsNullOrEmpty(ToolPaletteItem.Data.Block.BlockName)) AndAlso (Not String.IsNullOrEmpty(ToolPaletteItem.Data.Block.SourceFile)) Then
                            pBlockRef_BlockFullName = ToolPaletteItem.Data.Block.BlockName
                            pBlockRef_BlockInDwgName = ToolPaletteItem.Data.Block.SourceFile
                            If (Not My.Computer.FileSystem.FileExists(pBlockRef_BlockInDwgName)) Then
                                pGeomTypeAllowed = False
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("PaletteImport: invalid filename: '" & pBlockRef_BlockInDwgName & "'", , MsgTypes.CriticalIgnored)
                            End If

                        End If

                        '...only one is relevant...
                        pBlockRef_RotationRad = ToolPaletteItem.Data.Block.Rotation
                        ' PromptRotation and Explode are numeric flags, and any non-zero value
                        ' counts as True.
                        pBlockRef_RotationRequest = (ToolPaletteItem.Data.Block.PromptRotation <> 0)

                        ' A Scale3d built from one value is uniform; palette blocks never prompt
                        ' for scale.
                        pBlockRef_Scale = New Scale3d(ToolPaletteItem.Data.Block.Scale)
                        pBlockRef_ScaleRequest = False

                        pBlockRef_Explode = (ToolPaletteItem.Data.Block.Explode <> 0)

                        ' An AuxiliaryScale other than 'NONE' (case-insensitive) only logs a
                        ' Critical message; the tool stays allowed.
                        If ToolPaletteItem.Data.Block.AuxiliaryScale.ToUpper <> "NONE" Then
                            If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Wert '" & ToolPaletteItem.Data.Block.AuxiliaryScale & "' für AuxiliaryScale nicht unterstützt.", , MsgTypes.Critical)
                            Else
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Value '" & ToolPaletteItem.Data.Block.AuxiliaryScale & "' not supported (for property AuxiliaryScale).", , MsgTypes.Critical)
                            End If
                        End If

                    ElseIf (Not (ToolPaletteItem.Data.Command Is Nothing)) Then
                        ' it is a command string
                        pGeomTypeName = "COMMANDSTR"
                        ' get the string and remove ^Cs - for safety
                        Dim wCmd As String = ToolPaletteItem.Data.Command.Macro
                        ' Example: '^C^C_LINE' becomes '_LINE'. The check ignores case, and only
                        ' one leading '^C^C' pair is removed, because Mid from position 5 drops
                        ' exactly four characters.
                        If wCmd.ToUpper.StartsWith("^C^C") Then wCmd = Mid(wCmd, 5)

                        ' A macro starting with $M, in any case, rejects the tool with a
                        ' CriticalIgnored message, and no command string is stored.
                        If wCmd.ToUpper.StartsWith("$M") Then
                            ' Dieselmacros can't be supported
                            ' All Macros must be in LISP...
                            Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Toolpalette contains Diesel-Macros ... not supported (" & XTPFullFileName & " / " & wCmd & "), function cancelled.", , MsgTypes.CriticalIgnored)
                            pGeomTypeAllowed = False
                        Else
                            pTPCommandStr = wCmd

                        End If

                    Else
                        Debug.Print("TODO UNKNOWNTYPE")
                        pGeomTypeAllowed = False
                    End If

                    If (Not (ToolPaletteItem.Data.GeneralProperties Is Nothing)) Then
                        ' Each general property is taken only when its 'unspecified' flag reads
                        ' 'FALSE' (case-insensitive). Layer and linetype copy the stored value. An
                        ' unspecified color or lineweight falls back to ByLayer, an unspecified
                        ' linetype to 'byLayer', and an unspecified transparency to -1.
                        If ToolPaletteItem.Data.GeneralProperties.Layer.BasicPropInfo.PropValue.unspecified.ToUpper = "FALSE" Then
                            pGeomLayerName = ToolPaletteItem.Data.GeneralProperties.Layer.BasicPropInfo.PropValue.value
                        End If
                        'Color
                        If ToolPaletteItem.Data.GeneralProperties.Color.BasicPropInfo.PropValue.unspecified.ToUpper = "FALSE" Then
                            Debug.Print("TODO Color")
                        Else
                            pGeomColor = Teigha.Colors.Color.FromColorIndex((Teigha.Colors.ColorMethod.ByLayer), 256)
                        End If
                        If ToolPaletteItem.Data.GeneralProperties.LineWeight.BasicPropInfo.PropValue.unspecified.ToUpper = "FALSE" Then
                            Debug.Print("TODO Color")
                        Else
                            pGeomLineWeight = LineWeight.ByLayer
                        End If
                        '
                        If ToolPaletteItem.Data.GeneralProperties.Linetype.BasicPropInfo.PropValue.unspecified.ToUpper = "FALSE" Then
                            pGeomLineTypeName = ToolPaletteItem.Data.GeneralProperties.Linetype.BasicPropInfo.PropValue.value
                        Else
                            pGeomLineTypeName = "byLayer"
                        End If
                        '
                        If AcadApp_VersionDouble >= 18.2 Then
                            If (Not ToolPaletteItem.Data.GeneralProperties.Transparency Is Nothing) AndAlso ToolPaletteItem.Data.GeneralProperties.Transparency.BasicPropInfo.PropValue.unspecified.ToUpper = "FALSE" Then
                                Debug.Print("TODO Color")
                            Else
                                pGeomTransparency = -1
                            End If
                        End If

                    End If

                    If (Not (ToolPaletteItem.Properties.Images Is Nothing)) Then
                        If (Not (ToolPaletteItem.Properties.Images.Image Is Nothing)) Then

                            For Each wImage As AcToolPalettes.PaletteToolImagesImage In ToolPaletteItem.Properties.Images.Image
                                If Not String.IsNullOrEmpty(wImage.src) AndAlso Not wImage.src.Contains("%") AndAlso Not wImage.IsDark Then
                                    ' The folder is the export path minus its last four
                                    ' characters. Example: 'C:\p\Tools.xtp' with src 'a.png' gives
                                    ' 'C:\p\Tools\a.png'. Entries with an empty src, a '%' in src
                                    ' or the dark flag set are skipped, and the first existing
                                    ' file wins.
                                    Dim wImgFile As String = My.Computer.FileSystem.CombinePath(Left(XTPFullFileName, XTPFullFileName.Length - 4), wImage.src)
                                    If My.Computer.FileSystem.FileExists(wImgFile) Then
                                        ' Image.FromFile keeps the image file open for as long as
                                        ' the image object lives.
                                        pImg = System.Drawing.Image.FromFile(wImgFile)
                                        Exit For
                                    End If
                                End If
                            Next

                        End If
                    End If

                Else
                    ' no data
                    ' no command

                    If CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE") Then
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Toolpalette enthält nicht erkannte Deklarationen (" & XTPFullFileName & "), Funktion abgebrochen.", , MsgTypes.Critical)
                    Else
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Toolpalette contains unidentified structure (" & XTPFullFileName & "), function cancelled.", , MsgTypes.Critical)
                    End If

                    ' Tools without a Data element are rejected after a Critical message in German
                    ' or English.
                    pGeomTypeAllowed = False
                End If

            End Sub

#End Region 'Factories

#Region "createNode, Key, "

            ''' <summary>
            ''' Adds this item under DestNodes at the path given by Key(AddLayerGroup). Every
            ''' ';'-separated part except the last becomes a group node, reused when a node with
            ''' that key exists, and the last part becomes the leaf. Only a new leaf gets a script
            ''' object in Tag, a Checked state and an icon; an existing leaf is left untouched.
            ''' Returns False only when DestNodes is Nothing. Example: key 'WALLS;Line' gives group
            ''' 'WALLS' with leaf 'Line'.
            ''' </summary>
            Private Function createNode(ByRef DestNodes As TreeNodeCollection,
                                        ByRef DestTreeControl As Object,
                                        ByVal AddLayerGroup As Boolean,
                                        ByVal SourceDwgName As String) As Boolean

                Dim wRes As Boolean = True

                If (Not (DestNodes Is Nothing)) Then

                    Dim wDestNode As TreeNodeCollection = DestNodes

                    Dim wKeyParts() As String = Me.Key(AddLayerGroup).Split(";"c)
                    ' Blank parts are skipped, so no nameless group is created. Example: an empty
                    ' layer with AddLayerGroup gives key ';Line', and the leaf 'Line' sits
                    ' directly in DestNodes.
                    For i As Integer = wKeyParts.GetLowerBound(0) To wKeyParts.GetUpperBound(0) - 1
                        Dim wKeyPart As String = wKeyParts(i)
                        If wKeyPart.Trim.Length > 0 Then
                            If wDestNode.ContainsKey(wKeyPart) Then
                                wDestNode = wDestNode.Item(wKeyPart).Nodes
                            Else
                                Dim wNewNode As TreeNode = wDestNode.Add(wKeyPart, wKeyPart)
                                wDestNode = wNewNode.Nodes
                                ' Every newly created node, group or leaf, is passed to
                                ' checkRibbonOutdatedFlag_NodeAdded.
                                CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(wNewNode)
                            End If
                        End If
                    Next

                    Dim wKey As String = wKeyParts(wKeyParts.GetUpperBound(0))
                    If Not wDestNode.ContainsKey(wKey) Then
                        ' This starts as an empty array, not Nothing; a length of 2 later tells
                        ' the checks that block icons were already set.
                        Dim wImage() As System.Drawing.Image = {} ' de icons for the treeview
                        Dim wNewNode As TreeNode = wDestNode.Add(wKey, wKey)

                        If Not (Me.pBlockRef_Icon1 Is Nothing) Then
                            ' This is an exact type match, so a subclass of TORTERIOTreeView goes
                            ' to the message branch and the node gets no block icon here.
                            If DestTreeControl.GetType.Equals(GetType(TORTERIO.TORTERIOTreeView)) Then
                                Dim wImgIndex As Integer = CType(DestTreeControl, TORTERIO.TORTERIOTreeView).addToImgList(Me.pBlockRef_Icon1, Me.pBlockRef_Icon2)
                                wNewNode.ImageIndex = wImgIndex
                                wNewNode.SelectedImageIndex = wImgIndex
                            Else
                                MsgBox("Err: incorrect tree / " & "Fehler in der Baumstruktur")
                            End If

                            wImage = {Me.pBlockRef_Icon1, Me.pBlockRef_Icon2}
                        End If

                        Call CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(wNewNode)

                        ' create the scripts and add them to the tree
                        Dim wCBox As CBoxBase = Nothing

                        ' The type name picks the script object: block references and block files
                        ' become a block-insert object, and every other allowed type becomes a
                        ' command object.
                        If Me.pGeomTypeName.ToUpper = "BLOCKREFERENCE" Then
                            ' block
                            Dim wTmp As New AcScriptObjects_CADBLOCK_BlockInsert
                            wTmp.DestBlkLayer = Me.pGeomLayerName
                            wTmp.AttDia = Me.pBlockRef_AttDia
                            wTmp.AttReq = Me.pBlockRef_AttReq
                            wTmp.BlockName = Me.pBlockRef_BlockFullName
                            If (Not String.IsNullOrEmpty(SourceDwgName)) Then
                                ' A source path containing '\A$' (case-insensitive) is replaced by
                                ' the active document's name. When no source name is given at all,
                                ' the palette's source file in pBlockRef_BlockInDwgName is used,
                                ' which is empty for entity and file blocks.
                                If SourceDwgName.ToUpper.Contains("\A$") Then
                                    ' block wants to create temporary... so block is copied to active drawing
                                    wTmp.BlockSourceDwgFile = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Name
                                Else
                                    wTmp.BlockSourceDwgFile = SourceDwgName
                                End If
                            Else
                                wTmp.BlockSourceDwgFile = Me.pBlockRef_BlockInDwgName
                            End If
                            ' This converts radians to degrees; for example 0.5236 rad gives about
                            ' 30.
                            wTmp.Rotation = Me.pBlockRef_RotationRad / Math.PI * 180
                            wTmp.RotationRequest = Me.pBlockRef_RotationRequest
                            wTmp.Scale = Me.pBlockRef_Scale.X
                            wTmp.ScaleRequest = Me.pBlockRef_ScaleRequest
                            ' pImg fills in only when no block icons were set, since wImage then
                            ' still has length 0.
                            If (Not (Me.pImg Is Nothing)) AndAlso (wImage Is Nothing OrElse (Not (wImage.Length = 2))) Then
                                wImage = {Me.pImg, Me.pImg}
                            End If
                            wCBox = wTmp
                        Else
                            ' !=block ... maybe command?
                            Dim wTmp As New AcScriptObjects_AcadCommandExtended

                            ' The two lists run in step, so the type's index selects its command;
                            ' for example 'POLYLINE2D' at index 11 maps to '_.PLINE'. Both lists
                            ' must keep the same order and length.
                            If (Not String.IsNullOrEmpty(Me.pTPCommandStr)) Then
                                ' use tp command string for element
                                wTmp.CommandStr = Me.pTPCommandStr
                            Else
                                ' create special cmd string for element
                                wTmp.CommandStr = pAllowedObjectCommandNames.Item(pAllowedObjectTypeNames.IndexOf(Me.pGeomTypeName.ToUpper))
                            End If

                            ' For '_.-INSERT' the block path is appended after a ';' with
                            ' backslashes turned into forward slashes; getImageByCommandName reads
                            ' it back as part 1.
                            If wTmp.CommandStr = "_.-INSERT" Then wTmp.CommandStr = wTmp.CommandStr & ";" & Me.pBlockRef_BlockFullName.Replace("\", "/")
                            If Me.pGeomLayerName.Length > 0 Then wTmp.LayerName = Me.pGeomLayerName
                            wTmp.EntColor = pGeomColor
                            wTmp.EntLinetypeName = pGeomLineTypeName
                            wTmp.EntLineweight = pGeomLineWeight
                            wTmp.TextStyleName = pText_StyleName
                            wCBox = wTmp

                            ' A palette image wins over the command icons. Otherwise
                            ' getImageByCommandName supplies them, and it may return Nothing or a
                            ' pair with one empty slot.
                            If (Not (Me.pImg Is Nothing)) AndAlso (wImage Is Nothing OrElse (Not (wImage.Length = 2))) Then
                                wImage = {Me.pImg, Me.pImg}
                            Else
                                wImage = getImageByCommandName(wTmp.CommandStr)
                            End If

                        End If

                        ' Icons reach the script object only as a complete pair; otherwise its
                        ' icon properties are not touched.
                        If (Not (wImage Is Nothing)) AndAlso wImage.Length = 2 AndAlso (Not (wImage(0) Is Nothing)) AndAlso (Not (wImage(1) Is Nothing)) Then
                            wCBox.UserDef_FunctionTreeIconImageSmall = wImage(0)
                            wCBox.UserDef_FunctionTreeIconImageLarge = wImage(1)
                        End If

                        wNewNode.Tag = wCBox
                        ' The node's check box mirrors the script object's UserDef_FunctionEnabled
                        ' value.
                        wNewNode.Checked = wCBox.UserDef_FunctionEnabled

                        ' This is a fallback when no image index was set yet (a new TreeNode
                        ' starts at -1). TORTERIOTreeView stores both sizes. A plain ImageList
                        ' gets only the small image, and the node uses its last index.
                        If (Not (wNewNode.ImageIndex >= 0)) AndAlso (Not (wNewNode.TreeView.ImageList Is Nothing)) Then
                            ' At this point wImage is empty, Nothing or a pair, so index 1 exists
                            ' whenever Count is above 0.
                            If (Not (wImage Is Nothing)) AndAlso (wImage.Count > 0) Then
                                Dim wISHTV As TORTERIO.TORTERIOTreeView = TryCast(DestTreeControl, TORTERIO.TORTERIOTreeView)
                                Dim wNewImgIndex As Integer = 0
                                If (Not (wISHTV Is Nothing)) Then
                                    wNewImgIndex = wISHTV.addToImgList(wImage(0), wImage(1))
                                Else
                                    wNewNode.TreeView.ImageList.Images.Add(wImage(0))
                                    wNewImgIndex = wNewNode.TreeView.ImageList.Images.Count - 1
                                End If
                                wNewNode.ImageIndex = wNewImgIndex
                                wNewNode.SelectedImageIndex = wNewImgIndex
                            End If
                        End If
                    Else
                        ' already existing
                    End If

                Else
                    wRes = False
                End If

                Return wRes
            End Function

            ''' <summary>
            ''' Variant for palette tools. The leaf is keyed by ToolItemName and added under
            ''' DestNodes, and the script object is chosen from the type names 'BLOCKREFERENCE' and
            ''' 'COMMANDSTR', compared case-sensitively exactly as the palette constructor writes
            ''' them. Returns False only when DestNodes is Nothing.
            ''' </summary>
            Private Function createNode(ByRef DestNodes As TreeNodeCollection,
                                        ByRef DestTreeControl As Object,
                                        ByVal ToolPaletteName As String,
                                        ByVal ToolItemName As String) As Boolean

                Dim wRes As Boolean = True

                If (Not (DestNodes Is Nothing)) Then

                    Dim wDestNode As TreeNodeCollection = DestNodes

                    Dim wKeyParts() As String = {ToolPaletteName}
                    For i As Integer = wKeyParts.GetLowerBound(0) To wKeyParts.GetUpperBound(0) - 1
                        Dim wKeyPart As String = wKeyParts(i)
                        If wKeyPart.Trim.Length > 0 Then
                            If wDestNode.ContainsKey(wKeyPart) Then
                                wDestNode = wDestNode.Item(wKeyPart).Nodes
                            Else
                                wDestNode = wDestNode.Add(wKeyPart, wKeyPart).Nodes
                            End If
                        End If
                    Next

                    Dim wKey As String = ToolItemName
                    ' A leaf with this key already in the collection is skipped, so two tools with
                    ' the same item name give a single node.
                    If Not wDestNode.ContainsKey(wKey) Then
                        Dim wNewNode As TreeNode = wDestNode.Add(wKey, wKey)
                        If Not (Me.pBlockRef_Icon1 Is Nothing) Then
                            If DestTreeControl.GetType.Equals(GetType(TORTERIO.TORTERIOTreeView)) Then
                                Dim wImgIndex As Integer = CType(DestTreeControl, TORTERIO.TORTERIOTreeView).addToImgList(Me.pBlockRef_Icon1, Me.pBlockRef_Icon2)
                                wNewNode.ImageIndex = wImgIndex
                                wNewNode.SelectedImageIndex = wImgIndex
                            Else
                                MsgBox("Err: incorrect tree")
                            End If
                        End If


                        ' create the scripts and add them to the tree
                        Dim wCBox As CBoxBase = Nothing
                        Dim wImage() As System.Drawing.Image = {}

                        If Me.pGeomTypeName = "BLOCKREFERENCE" Then
                            ' block
                            Dim wTmp As New AcScriptObjects_CADBLOCK_BlockInsert
                            wTmp.DestBlkLayer = Me.pGeomLayerName
                            wTmp.AttDia = Me.pBlockRef_AttDia
                            wTmp.AttReq = Me.pBlockRef_AttReq
                            wTmp.BlockName = Me.pBlockRef_BlockFullName
                            ' Palette blocks always take pBlockRef_BlockInDwgName as their source
                            ' drawing. It is empty when the palette gave only a source file; in
                            ' that case BlockName itself holds the file path.
                            wTmp.BlockSourceDwgFile = Me.pBlockRef_BlockInDwgName
                            wTmp.Rotation = Me.pBlockRef_RotationRad / Math.PI * 180
                            wTmp.RotationRequest = Me.pBlockRef_RotationRequest
                            wTmp.Scale = Me.pBlockRef_Scale.X
                            wTmp.ScaleRequest = Me.pBlockRef_ScaleRequest
                            ' Unlike the entity variant, a palette image here replaces the icon
                            ' pair whenever one was loaded.
                            If (Not (Me.pImg Is Nothing)) Then
                                wImage = {Me.pImg, Me.pImg}
                            End If
                            wCBox = wTmp

                        ElseIf Me.pGeomTypeName = "COMMANDSTR" Then
                            ' commandtring
                            Dim wTmp As New AcScriptObjects_AcadCommandExtended

                            If (Not String.IsNullOrEmpty(Me.pTPCommandStr)) Then
                                ' use tp command string for element
                                wTmp.CommandStr = Me.pTPCommandStr
                            Else
                                ' create special cmd string for element
                                wTmp.CommandStr = pAllowedObjectCommandNames.Item(pAllowedObjectTypeNames.IndexOf(Me.pGeomTypeName.ToUpper))
                            End If

                            If wTmp.CommandStr = "_.-INSERT" Then wTmp.CommandStr = wTmp.CommandStr & ";" & Me.pBlockRef_BlockFullName.Replace("\", "/")
                            If Me.pGeomLayerName.Length > 0 Then wTmp.LayerName = Me.pGeomLayerName
                            wTmp.EntColor = pGeomColor
                            wTmp.EntLinetypeName = pGeomLineTypeName
                            wTmp.EntLineweight = pGeomLineWeight
                            wTmp.TextStyleName = pText_StyleName
                            ' Command tools get their icons only from getImageByCommandName, keyed
                            ' on the macro text, for example '_LINE' becomes 'LINE'.
                            wImage = getImageByCommandName(wTmp.CommandStr)
                            wCBox = wTmp

                        Else
                            Debug.Print("not clear when that can happen")
                        End If

                        wNewNode.Tag = wCBox
                        wNewNode.Checked = wCBox.UserDef_FunctionEnabled

                        If (Not (wNewNode.ImageIndex >= 0)) AndAlso (Not (wNewNode.TreeView.ImageList Is Nothing)) Then
                            If (Not (wImage Is Nothing)) AndAlso (wImage.Count > 0) Then
                                Dim wISHTV As TORTERIO.TORTERIOTreeView = TryCast(DestTreeControl, TORTERIO.TORTERIOTreeView)
                                Dim wNewImgIndex As Integer = 0
                                If (Not (wISHTV Is Nothing)) Then
                                    wNewImgIndex = wISHTV.addToImgList(wImage(0), wImage(1))
                                Else
                                    wNewNode.TreeView.ImageList.Images.Add(wImage(0))
                                    wNewImgIndex = wNewNode.TreeView.ImageList.Images.Count - 1
                                End If
                                wNewNode.ImageIndex = wNewImgIndex
                                wNewNode.SelectedImageIndex = wNewImgIndex
                            End If
                        End If
                    Else
                        ' already existing
                    End If

                Else
                    wRes = False
                End If

                Return wRes
            End Function

            ''' <summary>
            ''' Builds the sort and tree key. Without a block path the key is 'Layer;Type' with
            ''' AddLayerGroup or 'Type (Layer)' without, followed by ';text style' or ';hatch
            ''' pattern' for those types. With a block path it is the path below the base folder,
            ''' with separators turned into ';' and '.DWG' dropped, prefixed by 'Layer;' or followed
            ''' by ' (Layer)'.
            ''' </summary>
            Private Function Key(ByVal AddLayerGroup As Boolean) As String
                Dim wRes As String = ""

                If Me.pBlockRef_BlockFullName.Trim.Length = 0 Then

                    If AddLayerGroup Then
                        wRes = wRes & Me.pGeomLayerName & ";" & Me.pGeomTypeName
                    Else
                        ' Example: a circle on layer 'A' gives 'A;Circle' with grouping and
                        ' 'Circle (A)' without.
                        wRes = wRes & Me.pGeomTypeName & " (" & Me.pGeomLayerName & ")"
                    End If

                    Select Case Me.pGeomTypeName.ToUpper
                        Case "BLOCKREFERENCE"
                            ' die Extraengebnise noch dranhängen
                            wRes = wRes & ";" & getBlockName(Me.pBlockRef_BlockFullName)

                        ' Example: MText with style 'Standard' on layer 'T', grouped, gives
                        ' 'T;MText;Standard', so texts with different styles get separate leaves.
                        Case "DBTEXT", "MTEXT"
                            ' die Extraengebnise noch dranhängen
                            wRes = wRes & ";" & Me.pText_StyleName

                        Case "HATCH"
                            ' die Extraengebnise noch dranhängen
                            wRes = wRes & ";" & Me.pHatch_PatternName
                        Case Else
                    End Select

                Else
                    ' Das Key enthält auch das Files als Folder...
                    Dim wBlocksResName As String = ""
                    ' The base is cut by length only, so the full name must begin with the base
                    ' folder. Example: base 'C:\lib' and block 'C:\lib\pumps\P1.dwg' give
                    ' '\pumps\P1.dwg', then 'pumps\P1.dwg', then 'pumps;P1'. The grouped key for
                    ' an empty layer is ';pumps;P1'.
                    If Me.pBlockRef_BlockFolderBaseName.Trim.Length > 0 Then
                        wBlocksResName = Mid(Me.pBlockRef_BlockFullName, Me.pBlockRef_BlockFolderBaseName.Length + 1)
                        If wBlocksResName.StartsWith("\") Then wBlocksResName = Mid(wBlocksResName, 2)
                    Else
                        wBlocksResName = Me.pBlockRef_BlockFullName
                    End If

                    wBlocksResName = wBlocksResName _
                                    .Replace("\", ";") _
                                    .Replace("/", ";")
                    ' The extension is dropped only for '.DWG', in any case; entity block names
                    ' without a path, such as 'Door', pass unchanged.
                    If wBlocksResName.ToUpper.EndsWith(".DWG") Then wBlocksResName = Left(wBlocksResName, wBlocksResName.Length - 4)

                    If AddLayerGroup Then
                        wRes = wRes & Me.pGeomLayerName & ";" & wBlocksResName
                    Else
                        wRes = wRes & wBlocksResName & " (" & Me.pGeomLayerName & ")"
                    End If
                End If

                Return wRes
            End Function

#End Region 'createNode, Key, Val

#Region "Properties"

            Private ReadOnly Property GeomTypeAllowed() As Boolean
                Get
                    Return Me.pGeomTypeAllowed
                End Get
            End Property

#End Region 'Properties

            ''' <summary>
            ''' Reduces a block path to its bare name: '.DWG' is removed (case-insensitive) and,
            ''' when '\' or '/' occurs, the last path segment is kept. Example: 'C:/lib\P1.DWG'
            ''' gives 'P1', while 'Door' stays 'Door'. This bare form is the cache key for block
            ''' icons.
            ''' </summary>
            Friend Shared Function getBlockName(ByVal BlockFullName As String) As String
                Dim wRes As String = BlockFullName
                If wRes.ToUpper.EndsWith(".DWG") Then wRes = Left(wRes, wRes.Length - 4)
                If wRes.Contains("\") OrElse wRes.Contains("/") Then
                    wRes = wRes.Replace("\", ";").Replace("/", ";")
                    wRes = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(wRes, -1, ";")
                End If
                Return wRes
            End Function

#Region "Collection: Get, Add"

            ''' <summary>
            ''' Returns a two-element array from the caches for the upper-cased name; an entry is
            ''' Nothing when its dictionary lacks the key, but the array itself is never Nothing.
            ''' </summary>
            Friend Shared Function getImages(ByVal BlockName As String) As System.Drawing.Image()
                Dim wImg(1) As System.Drawing.Image
                If (Not (pImgCollection1 Is Nothing)) AndAlso pImgCollection1.ContainsKey(BlockName.ToUpper) Then
                    wImg(0) = pImgCollection1.Item(BlockName.ToUpper)
                End If
                If (Not (pImgCollection2 Is Nothing)) AndAlso pImgCollection2.ContainsKey(BlockName.ToUpper) Then
                    wImg(1) = pImgCollection2.Item(BlockName.ToUpper)
                End If
                Return wImg
            End Function

            ''' <summary>
            ''' Each size is added only when its upper-cased key is new, so cached icons are never
            ''' replaced.
            ''' </summary>
            Friend Shared Sub addImages(ByVal BlockName As String, ByRef ImgSmall As System.Drawing.Image, ByRef ImgLarge As System.Drawing.Image)
                If Not pImgCollection1.ContainsKey(BlockName.ToUpper) Then
                    pImgCollection1.Add(BlockName.ToUpper, ImgSmall)
                End If
                If Not pImgCollection2.ContainsKey(BlockName.ToUpper) Then
                    pImgCollection2.Add(BlockName.ToUpper, ImgLarge)
                End If
            End Sub

#End Region 'Collection: Get, Add

#Region "Functions DrawFuncsFromEntities"

            ''' <summary>
            ''' Uses the pick-first selection when there is one, otherwise prompts for a selection
            ''' without duplicates. The ids then go to the private overload inside a transaction
            ''' that is disposed without commit. A cancelled or empty selection passes Nothing,
            ''' which the private overload reports as nothing selected. A Nothing document does
            ''' nothing.
            ''' </summary>
            Public Shared Sub DrawFuncsFromEntities(ByRef AcadDoc As Document,
                                                    ByRef DestTreeView As TORTERIO.TORTERIOTreeView,
                                                    ByVal AddLayerGroup As Boolean,
                                                    ByVal ErrorMsgType As TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes)

                If (Not (AcadDoc Is Nothing)) Then
                    Dim wTRActive As Teigha.DatabaseServices.Transaction = Nothing
                    Try
                        wTRActive = AcadDoc.TransactionManager.StartTransaction()

                        Dim wObjIDs() As Teigha.DatabaseServices.ObjectId = Nothing
                        Dim wSelResult As Bricscad.EditorInput.PromptSelectionResult =
                                                         AcadDoc.Editor.SelectImplied()
                        ' The implied selection counts only when its status is OK and it holds at
                        ' least one id.
                        If ((Not wSelResult Is Nothing) AndAlso (wSelResult.Status = Bricscad.EditorInput.PromptStatus.OK) AndAlso
                                (Not wSelResult.Value Is Nothing) AndAlso wSelResult.Value.GetObjectIds.Length > 0) Then
                            wObjIDs = wSelResult.Value.GetObjectIds
                        Else
                            Call setFocusToDwgView()
                            Dim wPSO As New Bricscad.EditorInput.PromptSelectionOptions
                            wPSO.AllowDuplicates = False
                            wPSO.MessageForAdding = "Select objects: "
                            wPSO.MessageForRemoval = "Remove objects: "
                            wSelResult = AcadDoc.Editor.GetSelection(wPSO)
                            If ((Not wSelResult Is Nothing) AndAlso (wSelResult.Status = Bricscad.EditorInput.PromptStatus.OK) AndAlso
                                    (Not wSelResult.Value Is Nothing) AndAlso wSelResult.Value.GetObjectIds.Length > 0) Then
                                wObjIDs = wSelResult.Value.GetObjectIds
                            End If
                        End If

                        Call DrawFuncsFromEntities(AcadDoc.Database, wTRActive, wObjIDs, DestTreeView, AddLayerGroup, ErrorMsgType)

                    Catch ex As Exception
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error occured / Unbekannter Fehler aufgetreten.", ex, ErrorMsgType)
                    Finally
                        If (Not wTRActive Is Nothing) Then
                            wTRActive.Dispose()
                            wTRActive = Nothing
                        End If
                    End Try
                End If
            End Sub

            ''' <summary>
            ''' Reads a .DWG or .DWT file, or any other file as DXF, into a database not bound to a
            ''' document, and takes every object in model space as input without prompting. A file
            ''' that does not exist is skipped without a message. Transaction and database are
            ''' disposed in Finally.
            ''' </summary>
            Public Shared Sub DrawFuncsFromEntities(ByRef DwgFileName As String,
                                                    ByRef DestTreeView As TORTERIO.TORTERIOTreeView,
                                                    ByVal AddLayerGroup As Boolean,
                                                    ByVal ErrMsgType As TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes)

                If (My.Computer.FileSystem.FileExists(DwgFileName)) Then

                    Dim wDBNonActive As Teigha.DatabaseServices.Database = Nothing
                    Dim wTRNonActive As Teigha.DatabaseServices.Transaction = Nothing

                    Try

                        wDBNonActive = New Teigha.DatabaseServices.Database(False, True)
                        If DwgFileName.ToUpper.EndsWith(".DWG") OrElse DwgFileName.ToUpper.EndsWith(".DWT") Then
                            ' OpenForReadAndAllShare leaves the file open to other readers and
                            ' writers while it loads.
                            wDBNonActive.ReadDwgFile(DwgFileName, Teigha.DatabaseServices.FileOpenMode.OpenForReadAndAllShare, True, Nothing)
                        Else
                            wDBNonActive.DxfIn(DwgFileName, Nothing)
                        End If
                        ' CloseInput(True) loads all data and closes the file before model space
                        ' is scanned.
                        wDBNonActive.CloseInput(True)

                        wTRNonActive = wDBNonActive.TransactionManager.StartOpenCloseTransaction
                        Dim wBTR As Teigha.DatabaseServices.BlockTableRecord = getModelSpace(wTRNonActive, wDBNonActive, Teigha.DatabaseServices.OpenMode.ForRead)
                        Dim wObjIds() As Teigha.DatabaseServices.ObjectId = New Teigha.DatabaseServices.ObjectId() {}
                        For Each wObjID As Teigha.DatabaseServices.ObjectId In wBTR
                            ' The array grows by one slot per id, so it ends with every model
                            ' space id in iteration order.
                            ReDim Preserve wObjIds(0 To wObjIds.GetUpperBound(0) + 1)
                            wObjIds(wObjIds.GetUpperBound(0)) = wObjID
                        Next
                        Call DrawFuncsFromEntities(wDBNonActive, wTRNonActive, wObjIds, DestTreeView, AddLayerGroup, ErrMsgType)

                    Catch ex As Exception
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing file", ex, ErrMsgType, False)
                    Finally
                        If (Not (wTRNonActive Is Nothing)) Then
                            If (Not wTRNonActive.IsDisposed) Then wTRNonActive.Dispose()
                            wTRNonActive = Nothing
                        End If
                        If (Not wDBNonActive Is Nothing) Then
                            If (Not wDBNonActive.IsDisposed) Then wDBNonActive.Dispose()
                            wDBNonActive = Nothing
                        End If
                    End Try
                End If
            End Sub

            ''' <summary>
            ''' Turns object ids into unique DrawFuncGeomType instances. Invalid, erased and proxy
            ''' objects are skipped, instances not allowed are dropped, and of several instances
            ''' with the same key only the first is kept. Nodes are then created in key order under
            ''' the selected node or a new 'CurrentDrawingEntities' root, and that node is expanded.
            ''' </summary>
            Private Shared Sub DrawFuncsFromEntities(ByRef AcadDocDB As Teigha.DatabaseServices.Database,
                                                     ByRef TrAct As Teigha.DatabaseServices.Transaction,
                                                     ByRef ObjIDs() As Teigha.DatabaseServices.ObjectId,
                                                     ByRef DestTreeView As TORTERIO.TORTERIOTreeView,
                                                     ByVal AddLayerGroup As Boolean,
                                                     ByVal ErrorMsgType As TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes)
                Try
                    If (Not (ObjIDs Is Nothing)) AndAlso (Not (ObjIDs.GetUpperBound(0) < 0)) Then
                        ' some objects selected

                        Dim wCollection As System.Collections.Generic.SortedList(Of String, DrawFuncGeomType)
                        Dim wCollectedInDwg As String = ""

                        ' Only a file name ending in .DWG counts as the source drawing for block
                        ' inserts; for .DWT, DXF or unnamed databases the string stays empty, and
                        ' createNode falls back to pBlockRef_BlockInDwgName.
                        If (Not String.IsNullOrEmpty(AcadDocDB.Filename)) AndAlso AcadDocDB.Filename.ToUpper.EndsWith(".DWG") Then
                            wCollectedInDwg = AcadDocDB.Filename
                        End If

                        'collect available GeomTypes
                        wCollection = New System.Collections.Generic.SortedList(Of String, DrawFuncGeomType)
                        For Each wObjID As Teigha.DatabaseServices.ObjectId In ObjIDs
                            If wObjID.IsValid AndAlso (Not wObjID.IsErased) Then

                                ' The conversion to Entity needs every id to refer to an entity; a
                                ' non-entity object throws, and the Catch below then ends the
                                ' whole loop with one message.
                                Dim wEnt As Teigha.DatabaseServices.Entity = TrAct.GetObject(wObjID, Teigha.DatabaseServices.OpenMode.ForRead)
                                If (Not wEnt.IsAProxy) Then
                                    Dim wActGeomType As New DrawFuncGeomType(wEnt)
                                    ' Example: two lines on layer 'A' both give key 'A;Line' with
                                    ' grouping, so only the first is kept and one tool node
                                    ' results.
                                    If (wActGeomType.GeomTypeAllowed) AndAlso (Not wCollection.ContainsKey(wActGeomType.Key(AddLayerGroup))) Then
                                        Call wCollection.Add(wActGeomType.Key(AddLayerGroup), wActGeomType)
                                    End If
                                End If
                            End If
                        Next

                        If wCollection.Count > 0 Then

                            Dim wTN As TreeNode = DestTreeView.SelectedNode
                            ' With no node selected, a new root is added on every call, even when
                            ' one with this text already exists.
                            If (wTN Is Nothing) Then wTN = DestTreeView.Nodes.Add("CurrentDrawingEntities")
                            For Each wActFuncNode As DrawFuncGeomType In wCollection.Values
                                wActFuncNode.createNode(wTN.Nodes, DestTreeView, AddLayerGroup, wCollectedInDwg)
                            Next

                            If (Not wTN.IsExpanded) Then wTN.Expand()

                        Else
                            Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No objects available / keine Objekte verfügbar, function cancelled.", , ErrorMsgType)
                        End If

                    Else
                        ' nothing selected
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No objects selected / keine Objekte gewählt, function cancelled.", , ErrorMsgType)
                    End If

                Catch ex As Exception
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error occured / Unbekannter Fehler aufgetreten.", ex, ErrorMsgType)
                End Try
            End Sub

#End Region 'Functions DrawFuncsFromEntities

#Region "Functions DrawFuncsFrom..."

            ''' <summary>
            ''' Copies the read-only list into a Collection and passes it on; a Nothing or empty
            ''' list does nothing and logs nothing.
            ''' </summary>
            Public Shared Sub DrawFuncsFromDWGFiles(ByRef Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String),
                                                    ByVal BasePath As String,
                                                    ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                    ByVal ErrorMsgType As MsgTypes)

                If (Not (Files Is Nothing)) AndAlso Files.Count > 0 Then

                    Dim wFileCol As New Microsoft.VisualBasic.Collection
                    For Each wFile As String In Files
                        wFileCol.Add(wFile)
                    Next

                    Call DrawFuncsFromDWGFiles(wFileCol, BasePath, DestTree, ErrorMsgType)
                End If
            End Sub

            ''' <summary>
            ''' Each file becomes a path-based instance with its thumbnail as both icons. While
            ''' collecting, the base folder is still empty, so duplicates are detected on full paths
            ''' such as ';C:;lib;P1'. BasePath is set only afterwards, so createNode builds node
            ''' paths relative to it, such as 'P1' under base 'C:\lib'.
            ''' </summary>
            Public Shared Sub DrawFuncsFromDWGFiles(ByRef Files As Microsoft.VisualBasic.Collection,
                                                    ByVal BasePath As String,
                                                    ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                    ByVal ErrorMsgType As MsgTypes)

                If (Not (Files Is Nothing)) AndAlso Files.Count > 0 Then

                    Dim wCollection As New Generic.SortedList(Of String, DrawFuncGeomType)

                    For Each wFile In Files
                        Dim wFileName As String = CStr(wFile)

                        ' Thumbnail errors are logged as CriticalIgnored and give Nothing, in
                        ' which case the instance takes no icons from this file.
                        Dim wImg As System.Drawing.Image = getDwgFileThumbnail(wFileName, False)
                        Dim wActGeomType As New DrawFuncGeomType(wFileName, "", wImg, wImg)

                        If (wActGeomType.GeomTypeAllowed) AndAlso (Not wCollection.ContainsKey(wActGeomType.Key(True))) Then
                            wCollection.Add(wActGeomType.Key(True), wActGeomType)
                        End If
                    Next

                    If wCollection.Count > 0 Then

                        Dim wTN As TreeNode = DestTree.SelectedNode
                        If (wTN Is Nothing) Then wTN = DestTree.Nodes.Add("DrawingsFromFilesystem")
                        For Each wActFuncNode As DrawFuncGeomType In wCollection.Values
                            ' Setting the base folder here changes what Key returns from now on,
                            ' so the SortedList key and the node path differ.
                            wActFuncNode.pBlockRef_BlockFolderBaseName = BasePath

                            ' Passing Nothing as the source drawing makes createNode use
                            ' pBlockRef_BlockInDwgName, which is empty for file blocks; the file
                            ' path itself is the block name.
                            Call wActFuncNode.createNode(wTN.Nodes, DestTree, True, Nothing)
                        Next
                        If (Not wTN.IsExpanded) Then wTN.Expand()

                    Else
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No objects available / Keine Objekte verfügbar, function cancelled.", , ErrorMsgType)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Reads each existing file as an AcScriptConfig XML document. A node named after the
            ''' file, without '.ISHACSCR', is added under the selected node or the tree root. Each
            ''' serialized entry in AcScriptItems becomes a child whose Tag is the deserialized
            ''' CBoxBase and whose icon pair goes into the tree's image list. Entries that do not
            ''' deserialize to a CBoxBase are logged and skipped; a failing file is logged, and the
            ''' next file is still read.
            ''' </summary>
            Public Shared Sub DrawFuncsFromISHACSCRFiles(ByRef Files As Microsoft.VisualBasic.Collection,
                                                         ByVal BasePath As String,
                                                         ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                         ByVal ErrorMsgType As MsgTypes)
                If (Not (Files Is Nothing)) AndAlso Files.Count > 0 Then

                    For Each wFile In Files

                        Dim wFileName As String = wFile
                        If My.Computer.FileSystem.FileExists(wFileName) Then
                            Dim wConfigReader As IO.FileStream = Nothing
                            Try
                                ' Construct an instance of the XmlSerializer with the type
                                ' of object that is being deserialized.
                                Dim mySerializer As New System.Xml.Serialization.XmlSerializer(GetType(AcScriptConfig))

                                ' To read the file, create a FileStream.
                                wConfigReader = New IO.FileStream(wFileName, IO.FileMode.Open, IO.FileAccess.Read)

                                ' Call the Deserialize method and cast to the object type.
                                Dim CBoxCfg As AcScriptConfig
                                ' TryCast leaves Nothing when the root object is not an
                                ' AcScriptConfig, and that case is logged as an import error.
                                CBoxCfg = TryCast(mySerializer.Deserialize(wConfigReader), AcScriptConfig)

                                If Not CBoxCfg Is Nothing Then

                                    '...create Config-File entry in tree

                                    Dim wBaseName As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(wFileName.Replace("\", "/"), -1, "/")
                                    If wBaseName.ToUpper.EndsWith(".ISHACSCR") Then wBaseName = Left(wBaseName, wBaseName.Length - ".ISHACSCR".Length)

                                    Dim wConfigNodeCol As TreeNodeCollection = DestTree.Nodes
                                    If DestTree.SelectedNode IsNot Nothing Then wConfigNodeCol = DestTree.SelectedNode.Nodes
                                    ' Add creates a node even when one with the same key exists,
                                    ' so importing the same file twice gives two nodes.
                                    Dim wNewTreeNode As TreeNode = wConfigNodeCol.Add(wBaseName, wBaseName)

                                    For Each wItmStr As String In CBoxCfg.AcScriptItems
                                        ' Each entry is deserialized against the assemblies listed
                                        ' in CBoxLoad.pAssembliesInstalled; the child node is
                                        ' keyed by AcScriptItemName and shows
                                        ' AcScriptItemName_DISPLAY.
                                        Dim wDeserialized As Object = CBoxBase.getDeSerialized(wItmStr, CBoxLoad.pAssembliesInstalled)
                                        If (Not wDeserialized Is Nothing) AndAlso (TypeOf wDeserialized Is CBoxBase) Then
                                            Dim wCbx As CBoxBase = CType(wDeserialized, CBoxBase)
                                            Dim wNewTReeNodeSub As TreeNode = wNewTreeNode.Nodes.Add(wCbx.AcScriptItemName, wCbx.AcScriptItemName_DISPLAY)
                                            wNewTReeNodeSub.Tag = wCbx
                                            wNewTReeNodeSub.ImageIndex = DestTree.addToImgList(wCbx.UserDef_FunctionTreeIconImageSmall, wCbx.UserDef_FunctionTreeIconImageLarge)
                                            wNewTReeNodeSub.SelectedImageIndex = wNewTReeNodeSub.ImageIndex
                                        Else
                                            Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error reading Script-Line in file: / Fehler beim Einlesen der Skript-Zeile in Datei: '" & wFileName & "': " & vbNewLine & wItmStr, , ErrorMsgType)
                                        End If
                                    Next
                                Else
                                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing the TORTERIOAcScr file: / Fehler beim importieren der TORTERIOAcScr-Datei: '" & wFileName & "'.", , ErrorMsgType)
                                End If

                            Catch ex As Exception
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing the TORTERIOAcScr file: / Fehler beim importieren der TORTERIOAcScr-Datei: '" & wFileName & "'.", ex, ErrorMsgType)
                            Finally
                                If (Not wConfigReader Is Nothing) Then
                                    ' The stream is closed in Finally, so the file is released
                                    ' even when deserialization throws.
                                    Call wConfigReader.Close()
                                    wConfigReader = Nothing
                                End If
                            End Try

                        End If

                    Next

                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No files (TORTERIOAcScr) available / Keine TORTERIOAcScr-Datei verfügbar, function cancelled.", , ErrorMsgType)
                End If
            End Sub

            ''' <summary>
            ''' Reads DrawFuncNodeConfig XML files. Each serialized entry becomes a DrawFuncNode
            ''' whose NodeFullPath is prefixed with BasePath, or with the file name minus its last
            ''' four characters when BasePath is empty, joined by the tree's PathSeparator; the node
            ''' then adds itself to the tree. Read errors are always logged as Critical;
            ''' ErrorMsgType is used only when no files are given.
            ''' </summary>
            Public Shared Sub DrawFuncsFromDRFFiles(ByRef Files As Microsoft.VisualBasic.Collection,
                                                    ByVal BasePath As String,
                                                    ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                    ByVal ErrorMsgType As MsgTypes)
                If (Not (Files Is Nothing)) AndAlso Files.Count > 0 Then

                    For Each wFile In Files

                        Dim wFileName As String = wFile
                        If My.Computer.FileSystem.FileExists(wFileName) Then
                            Dim wConfigReader As IO.FileStream = Nothing
                            Try
                                ' Construct an instance of the XmlSerializer with the type
                                ' of object that is being deserialized.
                                Dim mySerializer As New System.Xml.Serialization.XmlSerializer(GetType(DrawFuncNodeConfig))

                                ' To read the file, create a FileStream.
                                wConfigReader = New IO.FileStream(wFileName, IO.FileMode.Open, IO.FileAccess.Read)

                                ' Call the Deserialize method and cast to the object type.
                                Dim DFCfg As DrawFuncNodeConfig = CType(mySerializer.Deserialize(wConfigReader), DrawFuncNodeConfig)

                                If Not DFCfg Is Nothing Then

                                    '...create Config-File entry in tree

                                    Dim wNmf As String = BasePath
                                    If String.IsNullOrEmpty(wNmf) Then
                                        wNmf = New IO.FileInfo(wFileName).Name
                                        ' Example: 'Setup.dat' gives 'Setup', so with the default
                                        ' '\' separator a node path 'Pumps' becomes 'Setup\Pumps'.
                                        wNmf = Left(wNmf, wNmf.Length - 4)
                                    End If

                                    For Each wItmStr As String In DFCfg.DrawFuncNodes
                                        Dim wDeserialized As DrawFuncNode = DrawFuncNode.getDeSerialized(wItmStr)
                                        ' Entries that fail to deserialize are skipped without a
                                        ' message.
                                        If wDeserialized Is Nothing Then Continue For
                                        wDeserialized.NodeFullPath = wNmf & DestTree.PathSeparator & wDeserialized.NodeFullPath
                                        wDeserialized.addNodeToTree(DestTree, Nothing)
                                    Next
                                End If

                            Catch ex As Exception
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error reading File: / Fehler beim Lesen der Datei: '" & wFileName & "' (for importing Config). Function cancelled!", ex, MsgTypes.Critical)
                            Finally
                                If (Not wConfigReader Is Nothing) Then
                                    Call wConfigReader.Close()
                                End If
                            End Try

                        End If

                    Next

                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No files (TORTERIOAcScr) available / Keine TORTERIOAcScr-Datei verfügbar, function cancelled.", , ErrorMsgType)
                End If
            End Sub

            ''' <summary>
            ''' Reads HMapDrawFuncConfig XML files. Each HMapDrawFunc is placed along its
            ''' TreePosition, split at '\', reusing child nodes with a matching key and creating
            ''' missing ones. It ends as a leaf named after the function, holding the function
            ''' object in Tag. Errors are logged per file, and the next file is still read.
            ''' </summary>
            Public Shared Sub DrawFuncsFromISHDFHMAPFiles(ByRef Files As Microsoft.VisualBasic.Collection,
                                                          ByVal BasePath As String,
                                                          ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                          ByVal ErrorMsgType As MsgTypes)
                If (Not (Files Is Nothing)) AndAlso Files.Count > 0 Then

                    For Each wFNf In Files

                        Dim wFileName As String = CStr(wFNf)
                        If My.Computer.FileSystem.FileExists(wFileName) Then
                            Dim wConfigReader As IO.FileStream = Nothing
                            Try
                                Dim wBaseName As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(wFileName.Replace("\", "/"), -1, "/")
                                If wBaseName.ToUpper.EndsWith(".XML") Then wBaseName = Left(wBaseName, wBaseName.Length - ".XML".Length)

                                Dim wItmNodeCol As TreeNodeCollection = DestTree.Nodes
                                If DestTree.SelectedNode IsNot Nothing Then wItmNodeCol = DestTree.SelectedNode.Nodes
                                ' The file node, named after the file without '.XML', is added
                                ' before the file is parsed, so it stays in the tree, empty, when
                                ' deserialization fails.
                                Dim wELemTreeNode As TreeNode = wItmNodeCol.Add(wBaseName, wBaseName)

                                Dim wConfigSerializer As New System.Xml.Serialization.XmlSerializer(GetType(HMapDrawFuncConfig))
                                wConfigReader = New IO.FileStream(wFileName, IO.FileMode.Open, IO.FileAccess.Read)

                                Dim HMAPFctCfg As HMapDrawFuncConfig = CType(wConfigSerializer.Deserialize(wConfigReader), HMapDrawFuncConfig)

                                If (Not (HMAPFctCfg Is Nothing)) AndAlso
                                        (Not (HMAPFctCfg.FunctionsList Is Nothing)) AndAlso
                                        HMAPFctCfg.FunctionsList.Count > 0 Then

                                    For Each wAcFunc As HMapDrawFunc In HMAPFctCfg.FunctionsList
                                        'Create TreeNode und Position
                                        'was: Group\Layer\BlkName
                                        'is: Layer\Group\Typology\ConnType\PipeMat\NodeCat

                                        Dim wTreePosNode As TreeNode = wELemTreeNode
                                        ' Example: TreePosition 'L1\G1' under file node 'Pipes'
                                        ' gives Pipes, then L1, then G1, and the function's Name
                                        ' becomes a leaf there. An empty TreePosition yields one
                                        ' child with an empty name. Leaves with the same name are
                                        ' added again each time.
                                        For Each wTreeNodeName As String In wAcFunc.TreePosition.Split("\"c)
                                            If wTreePosNode.Nodes.ContainsKey(wTreeNodeName) Then
                                                wTreePosNode = wTreePosNode.Nodes.Item(wTreeNodeName)
                                            Else
                                                wTreePosNode = wTreePosNode.Nodes.Add(wTreeNodeName, wTreeNodeName)
                                            End If
                                        Next
                                        Dim wNewNode As TreeNode = wTreePosNode.Nodes.Add(wAcFunc.Name, wAcFunc.Name)
                                        wNewNode.Tag = wAcFunc
                                        ' Only functions with a non-blank BlockName and an icon
                                        ' get an image; addToImgList receives Nothing as the large
                                        ' image.
                                        If wAcFunc.BlockName.Trim.Length > 0 AndAlso wAcFunc.TreeIconImage IsNot Nothing Then
                                            ' Nur für Icon auf knoten
                                            wNewNode.ImageIndex = DestTree.addToImgList(wAcFunc.TreeIconImage, Nothing)
                                            wNewNode.SelectedImageIndex = wNewNode.ImageIndex
                                        End If
                                    Next
                                End If

                            Catch ex As Exception
                                Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Error importing the HMap-DrawFunc file: / Fehler beim Importieren der HMap-DrawFunc Datei: '" & wFileName & "'.", ex, ErrorMsgType)
                            Finally
                                If (Not wConfigReader Is Nothing) Then
                                    Call wConfigReader.Close()
                                    wConfigReader = Nothing
                                End If
                            End Try
                        End If

                    Next

                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("No files (HMap-DrawFunc, *.XML) available / Keine Dateien (HMap-DrawFunc, *.xml) verfügbar, function cancelled.", , ErrorMsgType)
                End If
            End Sub

            ''' <summary>
            ''' Imports one tool palette export whose name ends in 'XTP' (case-insensitive). A node
            ''' titled with the export's DependentFilesPath is added under the selected node or the
            ''' root. Each allowed tool of the palette becomes a leaf through the palette
            ''' createNode, and the node is removed again when it got no children. Afterwards the
            ''' node is expanded and scrolled into view.
            ''' </summary>
            Public Shared Sub DrawFuncsFromXTPFiles(ByRef FileName As String,
                                                    ByRef DestTree As TORTERIO.TORTERIOTreeView,
                                                    ByVal ErrorMsgType As MsgTypes)
                If Not String.IsNullOrEmpty(FileName) AndAlso
                        FileName.ToUpper.EndsWith("XTP") AndAlso
                        My.Computer.FileSystem.FileExists(FileName) Then

                    Dim wXTPNode As TreeNode = Nothing

                    Try
                        Dim wXTPF As AcToolPalettes.ToolPaletteExport = AcToolPalettes.readXTP(FileName)
                        If (Not (wXTPF Is Nothing)) Then

                            wXTPNode = DestTree.SelectedNode

                            Dim wXTPDescription As String = wXTPF.DependentFilesPath
                            If (wXTPNode Is Nothing) Then
                                wXTPNode = DestTree.Nodes.Add(wXTPDescription)
                            Else
                                wXTPNode = wXTPNode.Nodes.Add(wXTPDescription)
                            End If

                            ' Follows the export's nested structure down to a single palette's
                            ' tool list; a missing level throws and is reported by the Catch
                            ' below.
                            For Each wAcadToolItem As AcToolPalettes.PaletteTool In wXTPF.PaletteSets.PaletteSetData.PaletteSetContent.Palettes.PaletteData.PaletteContent.Palette.Tools
                                Dim wCADTool As New DrawFuncGeomType(wAcadToolItem, FileName)
                                If (wCADTool.pGeomTypeAllowed) Then

                                    ' getTextForMenuItem
                                    Dim wTextForItem As String = wAcadToolItem.Properties.ItemName

                                    ' Tools without an item name are labelled from their macro:
                                    ' upper-cased, every '^C^C' removed, then one leading '*' and
                                    ' one leading '_' dropped. Example: '^C^C_line' gives 'LINE'.
                                    If String.IsNullOrEmpty(wTextForItem) AndAlso (Not wAcadToolItem.Data.Command Is Nothing) Then
                                        wTextForItem = wAcadToolItem.Data.Command.Macro.ToUpper.Replace("^C^C", "")
                                        ' remove * for autoload
                                        If wTextForItem.StartsWith("*") Then wTextForItem = Mid(wTextForItem, 2)
                                        ' remove _ for nolangauge support
                                        If wTextForItem.StartsWith("_") Then wTextForItem = Mid(wTextForItem, 2)
                                    End If

                                    wCADTool.createNode(wXTPNode.Nodes, DestTree, wXTPF.PaletteSets.PaletteSetData.PaletteSetContent.Palettes.PaletteData.PaletteContent.Palette.Properties.ItemName, wTextForItem)
                                End If
                            Next

                            ' An export that produced no tool nodes leaves no empty node behind.
                            If (wXTPNode.Nodes Is Nothing) OrElse (wXTPNode.Nodes.Count = 0) Then wXTPNode.Remove()

                        End If

                    Catch ex As Exception
                        Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Unknown error reading/importing file: " & FileName,
                                                                  ex, MsgTypes.Critical)
                    End Try

                    If (Not (wXTPNode Is Nothing)) Then
                        If (Not (wXTPNode.IsExpanded)) Then wXTPNode.Expand()
                        wXTPNode.EnsureVisible()
                    End If

                Else
                    Call TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Invalid file: '" & FileName & "'",
                                                                  , MsgTypes.Critical)
                End If
            End Sub

#End Region 'Functions DrawFuncsFrom...

        End Class

    End Class

End Namespace
