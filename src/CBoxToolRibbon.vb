' Saves the entries of a tree view to an XML configuration file and rebuilds the tree from it.
' DrawFuncNode holds one tree node's text, full path, small and large icon, attached function
' object and quick-panel button index, and addNodeToTree turns it back into a live node.
' DrawFuncNodeConfig holds the whole configuration as a list of per-node XML strings plus a
' template drawing path. Export walks the tree depth-first, serializes each node and writes the
' file after keeping a backup; import clears the tree and re-adds the nodes in stored order.
' Quick-panel buttons link to nodes through their Tag in both directions.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection
Imports System.Xml

Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.CBox_BASE.CBox_BASE

Namespace TORTERIO.CBox
#Region "Nodes/Items"
    ''' <summary>
    ''' Entspricht den Daten und Methoden des Tree-Viewers (für die Ribbon-Items / Befehle)
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    Public Class DrawFuncNode
        ''' <summary>
        ''' Display text of the node; addNodeToTree uses it as both the key and the text of the
        ''' created node.
        ''' </summary>
        Private pNodeText As String                                     ' Bezeichnung des Eintrags
        ''' <summary>
        ''' Path made of node texts joined by the tree's PathSeparator; only its parent segments are
        ''' used to find or create the folder nodes on import.
        ''' </summary>
        Private pNodeFullPath As String
        Private pNodeIndex As Integer                                   ' Index (ggf.)
        ''' <summary>
        ''' Images are held as Image objects in memory but travel through XML as byte arrays via the
        ''' *Bytes properties.
        ''' </summary>
        Private pNodeImgSmall As Image = Nothing                        ' BITMAP bzw. Icon für/zu dem Eintrag
        Private pNodeImgLarge As Image = Nothing
        ''' <summary>
        ''' Index into the quick panel's Controls, or -1 when no button is linked to this node;
        ''' addItem sets it and addNodeToTree reads it.
        ''' </summary>
        Private pNodeOnTSItem As Integer = -1                           ' Referenz zu einer Bitmap/Toolstrip-Position
        ''' <summary>
        ''' Only an HMapDrawFunc or a CBoxBase instance is ever kept here; the constructor ignores
        ''' other Tag types and the property setter rejects them.
        ''' </summary>
        Private pNodeDrawFuncObj As Object = Nothing
        ''' <summary>
        ''' Serialized form of the function object as read from XML; while it is blank, the
        ''' NodeDrawFuncObj_Serialized getter serializes the live object instead.
        ''' </summary>
        Private pNodeDrawFuncObj_XmlSerializedStr As String = ""

#Region "New"
        ''' <summary>
        ''' New (für XML-Deserialisierung)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Captures a live tree node for export. The icons are looked up by the node's ImageIndex
        ''' in the tree view's own small and large lists, and the Tag is copied only when it is one
        ''' of the two accepted function types, so any other Tag leaves the object Nothing.
        ''' NodeIndex is not set here, and NodeOnTsItem stays -1 until addItem matches a button.
        ''' </summary>
        Public Sub New(ByRef Node As Windows.Forms.TreeNode, ByRef SourceTreeView As TORTERIO.TORTERIOTreeView)

            pNodeText = Node.Text
            pNodeFullPath = Node.FullPath

            pNodeImgSmall = SourceTreeView.getImagesSmall(Node.ImageIndex)    ' standard ImageList not selected!
            pNodeImgLarge = SourceTreeView.getImagesLarge(Node.ImageIndex)

            If (Node.Tag IsNot Nothing) Then
                If (TypeOf Node.Tag Is HMapDrawFunc) Then
                    pNodeDrawFuncObj = Node.Tag
                ElseIf (TypeOf Node.Tag Is CBoxBase) Then
                    pNodeDrawFuncObj = Node.Tag
                Else
                End If
            End If

        End Sub
#End Region

#Region "Properties"
        Public Property NodeText() As String
            Get
                Return pNodeText
            End Get
            Set(ByVal value As String)
                pNodeText = value
            End Set
        End Property
        Public Property NodeFullPath() As String
            Get
                Return pNodeFullPath
            End Get
            Set(ByVal value As String)
                pNodeFullPath = value
            End Set
        End Property
        Public Property NodeIndex() As Integer
            Get
                Return pNodeIndex
            End Get
            Set(ByVal value As Integer)
                pNodeIndex = value
            End Set
        End Property
        ''' <summary>
        ''' Excluded from XML because an Image can't be written by XmlSerializer; NodeImgSmallBytes
        ''' carries it instead.
        ''' </summary>
        <XmlIgnore()> Public Property NodeImgSmall() As Image
            Get
                Return pNodeImgSmall
            End Get
            Set(ByVal value As Image)
                pNodeImgSmall = value
            End Set
        End Property
        ''' <summary>
        ''' XML form of the small icon, hidden from property grids. The getter converts the image
        ''' through its TypeConverter into a byte array and gives Nothing when there is no image;
        ''' the setter rebuilds a Bitmap from the bytes, and Nothing clears the icon.
        ''' </summary>
        <Browsable(False)> Public Property NodeImgSmallBytes() As Byte()
            Get
                ' The empty array is only there to supply the target type to ConvertTo; it is
                ' replaced in both branches.
                Dim ImgByte() As Byte = New Byte() {}
                If (pNodeImgSmall IsNot Nothing) Then
                    Dim converter As TypeConverter = TypeDescriptor.GetConverter(pNodeImgSmall.GetType())
                    ImgByte = DirectCast(converter.ConvertTo(pNodeImgSmall, ImgByte.GetType()), Byte())
                Else
                    ImgByte = Nothing
                End If
                Return ImgByte
            End Get
            Set(ByVal value As Byte())
                If (value IsNot Nothing) Then
                    ' Called by the deserializer for the stored bytes, and by addNodeToTree when
                    ' it borrows the icon of an HMapDrawFunc.
                    pNodeImgSmall = New Bitmap(New MemoryStream(value))
                Else
                    pNodeImgSmall = Nothing
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same in-memory/XML split as the small icon; the large one is carried by
        ''' NodeImgLargeBytes.
        ''' </summary>
        <XmlIgnore()> Public Property NodeImgLarge() As Image
            Get
                Return pNodeImgLarge
            End Get
            Set(ByVal value As Image)
                pNodeImgLarge = value
            End Set
        End Property
        ''' <summary>
        ''' Same conversion as NodeImgSmallBytes, applied to the large icon.
        ''' </summary>
        <Browsable(False)> Public Property NodeImgLargeBytes() As Byte()
            Get
                Dim ImgByte() As Byte = New Byte() {}
                If (pNodeImgLarge IsNot Nothing) Then
                    Dim converter As TypeConverter = TypeDescriptor.GetConverter(pNodeImgLarge.GetType())
                    ImgByte = DirectCast(converter.ConvertTo(pNodeImgLarge, ImgByte.GetType()), Byte())
                Else
                    ImgByte = Nothing
                End If
                Return ImgByte
            End Get
            Set(ByVal value As Byte())
                If (value IsNot Nothing) Then
                    pNodeImgLarge = New Bitmap(New MemoryStream(value))
                Else
                    pNodeImgLarge = Nothing
                End If
            End Set
        End Property

        ''' <summary>
        ''' Excluded from XML; the object reaches the file only as the string from
        ''' NodeDrawFuncObj_Serialized. The setter throws for any other type, and also for Nothing,
        ''' since TypeOf Nothing fails both checks.
        ''' </summary>
        <XmlIgnore()> Public Property NodeDrawFuncObj() As Object
            Get
                Return pNodeDrawFuncObj
            End Get
            Set(ByVal value As Object)
                If (TypeOf value Is HMapDrawFunc) Then
                    pNodeDrawFuncObj = value
                ElseIf (TypeOf value Is CBoxBase) Then
                    pNodeDrawFuncObj = value
                Else
                    Throw New Exception("Invalid DrawFunc-Object on/for Node")
                End If
            End Set
        End Property
        ''' <summary>
        ''' A non-blank stored string always wins, so a node read from XML passes its original text
        ''' on unchanged. Only when the string is blank and an object is attached is the object
        ''' serialized on demand; with neither, the result is the empty string.
        ''' </summary>
        <Browsable(False)> Public Property NodeDrawFuncObj_Serialized() As String
            Get
                Dim ObjStr As String = pNodeDrawFuncObj_XmlSerializedStr

                ' Whitespace-only stored text counts as blank, which makes a freshly built node
                ' serialize its live object here.
                If (NodeDrawFuncObj IsNot Nothing AndAlso ObjStr.Trim.Length = 0) Then
                    If (TypeOf NodeDrawFuncObj Is HMapDrawFunc) Then
                        Dim Obj As HMapDrawFunc = CType(NodeDrawFuncObj, HMapDrawFunc)
                        ObjStr = HMapDrawFunc.getSerialized(Obj)

                    ElseIf (TypeOf NodeDrawFuncObj Is CBoxBase) Then
                        ' Kept as Object and passed ByRef to CBoxBase.getSerialized. The result is
                        ' written back through the property setter, which throws if the value is
                        ' no longer an accepted type.
                        Dim Obj As Object = NodeDrawFuncObj
                        Dim ObjStr2 As String = CBoxBase.getSerialized(Obj)
                        NodeDrawFuncObj = Obj
                        ObjStr = ObjStr2
                    End If
                End If

                Return ObjStr
            End Get
            Set(ByVal value As String)
                pNodeDrawFuncObj_XmlSerializedStr = value
            End Set
        End Property
        ''' <summary>
        ''' Any value below zero means the node has no quick-panel button.
        ''' </summary>
        Public Property NodeOnTsItem() As Integer
            Get
                Return pNodeOnTSItem
            End Get
            Set(ByVal value As Integer)
                pNodeOnTSItem = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' (!) Adds Node to tree
        ''' </summary>
        ''' <param name="DestTreeView"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function addNodeToTree(ByRef DestTreeView As TORTERIO.TORTERIOTreeView, ByRef QCPanel As Panel) As Boolean
            ' Starts True and becomes False on any exception while loading the function object.
            ' The node itself is still added in that case, only without a Tag.
            Dim Success As Boolean = True

            If Not DestTreeView Is Nothing Then
                Dim runWatch As Stopwatch = Nothing
                If (CBoxTools.useLoadTimer) Then
                    runWatch = New Stopwatch()
                    runWatch.Start()
                End If

                Dim CurrentNodes As TreeNodeCollection = DestTreeView.Nodes
                Dim CurrentNode As TreeNode = Nothing

                Dim arr() As String = Nothing
                ' Example: full path "Tools\Walls\Line" with separator "\" gives three segments.
                ' The loop below walks "Tools" and "Walls" as folder levels, and the node itself
                ' is then added under "Walls" using NodeText.
                arr = Split(NodeFullPath, DestTreeView.PathSeparator)

                ' Runs to one less than the upper bound, so the last segment (the node's own text)
                ' is never treated as a folder.
                For i = arr.GetLowerBound(0) To arr.GetUpperBound(0) - 1
                    Dim key As String = arr(i)

                    ' First tries the node Name, which matches nodes created by Add(key, key) here
                    ' and in the final Add below.
                    If (CurrentNodes.ContainsKey(key)) Then
                        CurrentNodes = CurrentNodes.Item(key).Nodes
                    Else
                        Dim bExists As Boolean = False
                        ' Falls back to a case-insensitive comparison of the visible text, for
                        ' nodes whose Name differs from their text.
                        For Each tn As System.Windows.Forms.TreeNode In CurrentNodes
                            If (tn.Text.ToUpper = key.ToUpper()) Then
                                CurrentNodes = tn.Nodes
                                bExists = True
                                Exit For
                            End If
                        Next
                        If (Not bExists) Then
                            ' A missing level becomes a plain folder node that is checked and has
                            ' no Tag. Because export stores parents before their children, a
                            ' parent carrying its own data is normally added before any child
                            ' needs it, so this branch is rarely taken.
                            Dim tn As TreeNode = CurrentNodes.Add(key, key)
                            tn.Checked = True
                            CurrentNodes = tn.Nodes
                        End If
                    End If
                Next

                ' Added with NodeText as both its key and its text, so later nodes in the same
                ' file can find it as a parent by key.
                CurrentNode = CurrentNodes.Add(NodeText, NodeText)

                ' The NodeDrawFuncObj_Serialized getter runs again on each use here; for a
                ' deserialized node it just returns the stored string.
                If ((Not NodeDrawFuncObj_Serialized Is Nothing) AndAlso NodeDrawFuncObj_Serialized.Length > 0) Then
                    Dim functionLoaded As Boolean = False

                    ' Always True here, because functionLoaded was set to False just above; the
                    ' same guard pattern is repeated for the second format.
                    If (Not functionLoaded) Then
                        ' Checked on the upper-cased text, so the marker matches regardless of
                        ' case.
                        If (NodeDrawFuncObj_Serialized.ToUpper.Contains("<HMAPDRAWFUNC XML")) Then      ' "<HMapDrawFunc xmlns:xs"
                            Dim srMF As StringReader = New StringReader(NodeDrawFuncObj_Serialized)
                            Try
                                ' Deserialized with a fixed default namespace string, which has to
                                ' be the one the object was written with for the read to succeed.
                                Dim serializer As XmlSerializer = New XmlSerializer(GetType(HMapDrawFunc), "TORTERIO.HMapDrawFunc")
                                Dim MapFunc As HMapDrawFunc = TryCast(serializer.Deserialize(srMF), HMapDrawFunc)
                                If MapFunc IsNot Nothing Then
                                    ' An icon stored on the node itself takes precedence; the
                                    ' function's own tree icon is only used when the node has
                                    ' none.
                                    If (MapFunc.TreeIconImageBytes IsNot Nothing AndAlso NodeImgSmall Is Nothing) Then
                                        NodeImgSmallBytes = MapFunc.TreeIconImageBytes
                                    End If
                                    CurrentNode.Tag = MapFunc
                                    CurrentNode.Checked = True
                                    functionLoaded = True
                                End If

                            Catch ex As Exception
                                Success = False

                            Finally
                                If srMF IsNot Nothing Then
                                    srMF.Close()
                                    srMF = Nothing
                                End If
                            End Try
                        End If

                    End If

                    If (Not functionLoaded) Then
                        ' Script objects come from separately installed assemblies, so their
                        ' concrete type is not known here and has to be searched for.
                        If (NodeDrawFuncObj_Serialized.ToUpper.Contains("<ACSCRIPTOBJECTS_")) Then      ' --> "<CBoxTestAcScript2 xmlns:xs"
                            Try
                                ' --> eigener Assembly-Loader erforderlich, da DLL immer aktuell in den LoadDir. kopiert wird 
                                For Each ass As Reflection.Assembly In CBoxLoad.pAssembliesInstalled
                                    ' Only exported class types are candidates. The first one
                                    ' whose "<TypeName xmlns:xs" opening tag appears in the string
                                    ' (compared with case) is used to deserialize it.
                                    For Each typ As Type In ass.GetExportedTypes
                                        If (typ.IsClass) Then
                                            If (NodeDrawFuncObj_Serialized.Contains("<" & typ.Name & " xmlns:xs")) Then   ' nur die aktuell Class der DLL aufrufen zum Entschlüsseln des Strings!!
                                                Dim srSO As StringReader = New StringReader(NodeDrawFuncObj_Serialized)
                                                Try
                                                    Dim serializer As XmlSerializer = New XmlSerializer(typ, "TORTERIO.TORTERIOAcScript")
                                                    Dim ObjectFunc As CBoxBase = TryCast(serializer.Deserialize(srSO), CBoxBase)

                                                    If (ObjectFunc IsNot Nothing) Then
                                                        ' The node text overrides the name stored inside the
                                                        ' object. If the property setter does not keep the
                                                        ' value as given, the node text and tree label
                                                        ' follow the object's version instead, so both stay
                                                        ' equal.
                                                        ObjectFunc.UserDef_FunctionName = NodeText
                                                        If (Not ObjectFunc.UserDef_FunctionName = NodeText) Then
                                                            NodeText = ObjectFunc.UserDef_FunctionName
                                                            CurrentNode.Text = NodeText
                                                        End If

                                                        ' When the node has its own small icon, both of its
                                                        ' icons are pushed into the object; otherwise the
                                                        ' object's icons, if it has a small one, become the
                                                        ' node's icons.
                                                        If (NodeImgSmall IsNot Nothing) Then
                                                            ObjectFunc.UserDef_FunctionTreeIconImageSmall = NodeImgSmall
                                                            ObjectFunc.UserDef_FunctionTreeIconImageLarge = NodeImgLarge
                                                        Else
                                                            If (ObjectFunc.UserDef_FunctionTreeIconImageSmall IsNot Nothing) Then
                                                                NodeImgSmall = ObjectFunc.UserDef_FunctionTreeIconImageSmall
                                                                NodeImgLarge = ObjectFunc.UserDef_FunctionTreeIconImageLarge
                                                            End If
                                                        End If
                                                        CurrentNode.Tag = ObjectFunc
                                                        CurrentNode.ForeColor = ObjectFunc.TreeNodeColor
                                                        CurrentNode.BackColor = ObjectFunc.TreeNodeBackgroundColor
                                                        ' Here the checked state follows the object's
                                                        ' enabled flag; the other two paths always check the
                                                        ' node.
                                                        CurrentNode.Checked = ObjectFunc.UserDef_FunctionEnabled

                                                        ' Only subclasses of CBoxEventsBase get their event
                                                        ' handlers activated, and they receive the new node.
                                                        If (ObjectFunc.GetType.IsSubclassOf(GetType(CBoxEventsBase))) Then
                                                            CType(ObjectFunc, CBoxEventsBase).EventHandlerActivate(CurrentNode)
                                                        End If

                                                        functionLoaded = True

                                                        ' Load time is recorded only on this path. The
                                                        ' stopwatch is started near the top of the method,
                                                        ' so the measured time covers the folder walk as
                                                        ' well as the deserialization.
                                                        If (CBoxTools.useLoadTimer) Then
                                                            runWatch.Stop()
                                                            If (CurrentNode.Tag IsNot Nothing) Then
                                                                CType(CurrentNode.Tag, CBoxBase).LoadTimeNODE = CBoxTools.getNodeTime(runWatch)
                                                            End If
                                                        End If
                                                    End If

                                                Catch ex As Exception
                                                    Success = False

                                                Finally
                                                    If srSO IsNot Nothing Then
                                                        srSO.Close()
                                                        srSO = Nothing
                                                    End If
                                                End Try
                                            End If
                                        End If

                                        ' Ends the type scan once an object has loaded; the outer
                                        ' check below does the same for the assembly scan.
                                        If (functionLoaded) Then
                                            Exit For
                                        End If
                                    Next

                                    If (functionLoaded) Then
                                        Exit For
                                    End If
                                Next

                                ' When no installed type matches, or deserialization failed, the
                                ' node is still kept, without a Tag, colored as unavailable.
                                If (Not functionLoaded) Then
                                    CurrentNode.ForeColor = CBoxBase.pTreeNodeColor_DllUnavailable_Color
                                    Dim modName As String
                                    ' The module name comes from the upper-cased string, using
                                    ' "<ACSCRIPTOBJECTS_" and " XMLNS:XS" as the two markers, so
                                    ' it appears upper-case in the tooltip.
                                    modName = TORTERIO_StringPart2(NodeDrawFuncObj_Serialized.ToUpper, 0, "<ACSCRIPTOBJECTS_", " xmlns:xs".ToUpper, False)
                                    If (Not String.IsNullOrEmpty(modName)) Then
                                        ' The tooltip is German when the short language code
                                        ' starts with "DE", and English otherwise.
                                        If (CBoxBase.LanguageCodeShort.ToUpper.StartsWith("DE")) Then
                                            CurrentNode.ToolTipText = "Modul nicht installiert/verfügbar ('" & modName & "')"
                                        Else
                                            CurrentNode.ToolTipText = "Module not installed/available ('" & modName & "')"
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                Success = False

                            End Try
                        End If
                    End If

                Else
                    ' With no serialized object the node only gets a check mark; this covers
                    ' folder entries that were stored in the file.
                    CurrentNode.Checked = True

                End If

                ' Add Icon to Node
                If (CurrentNode IsNot Nothing) Then
                    If (NodeImgSmall IsNot Nothing) Then
                        ' The image list returns one index that is used for both the normal and
                        ' the selected image.
                        Dim imgIdx As Integer = DestTreeView.addToImgList(NodeImgSmall, NodeImgLarge)
                        CurrentNode.ImageIndex = imgIdx
                        CurrentNode.SelectedImageIndex = imgIdx
                    End If

                    ' Add Icon in ToolstripControl
                    If (QCPanel IsNot Nothing) Then
                        ' Takes the button at the stored position in QCPanel.Controls; the order
                        ' of the panel's controls has to match the order it had when the file was
                        ' written.
                        If (Not NodeOnTsItem < 0) Then
                            Dim currentButton As Button = QCPanel.Controls(NodeOnTsItem)
                            If (CurrentNode.ImageIndex < 0) Then
                                ' "X" marks a linked button whose node has no icon.
                                currentButton.Text = "X"
                            Else
                                currentButton.Text = ""
                                ' Reads the image from the tree's ImageList using the index just
                                ' set by addToImgList.
                                currentButton.Image = CurrentNode.TreeView.ImageList.Images(CurrentNode.ImageIndex)
                            End If

                            ' Links the button back to the node. addItem relies on this link to
                            ' find the button index again on the next export.
                            currentButton.Tag = CurrentNode
                        End If
                    End If

                    ' Ribbon aktuell?
                    CBox_CadUserInterface.checkRibbonOutdatedFlag_NodeAdded(CurrentNode)
                End If

                If (runWatch IsNot Nothing) Then
                    runWatch = Nothing
                End If
            End If

            Return Success
        End Function

        ''' <summary>
        ''' Writes the node as XML using its runtime type. The result is one entry of
        ''' DrawFuncNodeConfig.DrawFuncNodes.
        ''' </summary>
        Public Shared Function getSerialized(ByRef Obj As DrawFuncNode) As String
            Dim ObjStr As String = ""

            ' The namespace "TORTERIO.DrawFuncNode" must match the one used in getDeSerialized.
            Dim serializer As System.Xml.Serialization.XmlSerializer = New System.Xml.Serialization.XmlSerializer(Obj.GetType, "TORTERIO.DrawFuncNode")
            Dim tWriter As New System.IO.StringWriter()
            serializer.Serialize(tWriter, Obj)
            ObjStr = tWriter.ToString

            Return ObjStr
        End Function
        ''' <summary>
        ''' Any failure while reading gives Nothing instead of an exception, so a single unreadable
        ''' entry does not stop an import.
        ''' </summary>
        Public Shared Function getDeSerialized(ByVal XmlStr As String) As DrawFuncNode
            Dim Obj As DrawFuncNode = Nothing
            Dim sr As StringReader = New StringReader(XmlStr)
            Try
                Dim serializer As XmlSerializer = New XmlSerializer(GetType(DrawFuncNode), "TORTERIO.DrawFuncNode")
                Obj = CType(serializer.Deserialize(sr), DrawFuncNode)
            Catch ex As Exception
                Obj = Nothing
            Finally
                If (Not sr Is Nothing) Then
                    sr.Close()
                    sr = Nothing
                End If
            End Try

            Return Obj
        End Function

    End Class

    ''' <summary>
    ''' Enthält die Gesamt-Konfiguration
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DrawFuncNodeConfig
        ''' <summary>
        ''' Each entry is a string holding a whole serialized DrawFuncNode, so the node XML sits as
        ''' text inside the config XML; importConfigFromFile reads each entry back with
        ''' DrawFuncNode.getDeSerialized.
        ''' </summary>
        <XmlArray("DrawFuncNodes")> <XmlArrayItem("DrawFuncNode", GetType(String))> Public DrawFuncNodes As New ArrayList
        ''' <summary>
        ''' Path of the template drawing; on import it is used only if that file exists.
        ''' </summary>
        Public TemplateDrawing As String = ""
        ''' <summary>
        ''' Name of the last file passed to importConfigFromFile, shared by all instances. A
        ''' repeated call with the same name, compared without case, skips the import.
        ''' </summary>
        Friend Shared pConfigFileFilledPrev As String = ""

#Region "New"
        Public Sub New()
        End Sub
#End Region

#Region "addItem"

        ''' <summary>
        ''' Returns the index of the new entry in DrawFuncNodes. Before adding it, the method looks
        ''' for a panel button whose Tag is a tree node with the same full path, and stores that
        ''' button's position in Item.NodeOnTsItem.
        ''' </summary>
        Public Function addItem(ByRef Item As DrawFuncNode, ByRef QCPanel As Panel) As Integer
            Dim ctlIndex As Integer

            If (Not QCPanel Is Nothing) Then
                ctlIndex = -1
                ' Every control in the panel must be a Button, since For Each casts each one. ctlIndex
                ' is the control's index in QCPanel.Controls.
                For Each ctl As Button In QCPanel.Controls
                    ctlIndex += 1

                    If (ctl.Tag IsNot Nothing) Then
                        If (TypeOf ctl.Tag Is Windows.Forms.TreeNode) Then
                            Dim tn As TreeNode = CType(ctl.Tag, TreeNode)
                            ' Buttons whose node has been removed from its tree view are skipped.
                            If (tn.TreeView IsNot Nothing) Then
                                ' The first match wins. With no match the item keeps the -1 set by
                                ' the DrawFuncNode constructor.
                                If (tn.FullPath = Item.NodeFullPath) Then
                                    Item.NodeOnTsItem = ctlIndex
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            Return DrawFuncNodes.Add(DrawFuncNode.getSerialized(Item))
        End Function
#End Region

#Region "exportConfigToFileXML / importConfigFromFileXML"

#Disable Warning BC42353

        ''' <summary>
        ''' Runs as a chain of stages, each guarded by futureSuccess: back up the existing file,
        ''' delete it if overWrite is set, make sure the folder exists, then serialize the tree.
        ''' Each failure reports a message and skips the remaining stages. The result is True only
        ''' when the file was written.
        ''' </summary>
        Friend Shared Function exportConfigToFileXML(ByVal FullFileName As String, ByVal overWrite As Boolean, ByRef TreeView As TORTERIO.TORTERIOTreeView, ByRef QCPanel As Panel, ByVal TemplateDrawing As String) As Boolean
            Dim Success As Boolean = False
            Dim futureSuccess As Boolean = True

            If (futureSuccess) Then
                Try
                    If (My.Computer.FileSystem.FileExists(FullFileName)) Then
                        ' The backup name is the full name with the length of CBox_FileExtension
                        ' cut from the end and CBox_FileExtensionBAK appended; this assumes the
                        ' name ends in that extension.
                        Dim bakFile As String = Left(FullFileName, FullFileName.Length - CBoxToolsCAD.CBoxConstants.CBox_FileExtension.Length) & CBoxToolsCAD.CBoxConstants.CBox_FileExtensionBAK
                        If (My.Computer.FileSystem.FileExists(bakFile)) Then
                            ' If a backup already exists, the current file is first copied to the
                            ' same name with "K" appended. Only once that copy exists is the old
                            ' backup deleted and the copy renamed to the backup's name, so a
                            ' failed copy leaves the old backup in place.
                            My.Computer.FileSystem.CopyFile(FullFileName, FullFileName & "K", True)
                            If (My.Computer.FileSystem.FileExists(FullFileName & "K")) Then
                                My.Computer.FileSystem.DeleteFile(bakFile)
                                My.Computer.FileSystem.RenameFile(FullFileName & "K", (My.Computer.FileSystem.GetFileInfo(bakFile)).Name)
                            End If
                        Else
                            My.Computer.FileSystem.CopyFile(FullFileName, bakFile)
                        End If
                    End If

                Catch ex As Exception
                    MessageAdd2("File '" & FullFileName & "' exists, error creating BAK (DRK/DRFK) from that / Datei existiert, es konnte aus dieser Datei keine BAK(DRK/DRFK)-Datei erstellt werden. Function cancelled!", ex, MsgTypes.MsgError, False, Nothing)
                    futureSuccess = False
                End Try
            End If

            If (futureSuccess) Then
                Try
                    If (My.Computer.FileSystem.FileExists(FullFileName)) Then
                        If (overWrite) Then
                            My.Computer.FileSystem.DeleteFile(FullFileName)
                        End If
                    End If

                Catch ex As Exception
                    MessageAdd2("File '" & FullFileName & "' exists, but can not be overwritten / Datei existiert, kann aber nicht überschrieben werden. Function cancelled!", ex, MsgTypes.MsgError, False, Nothing)
                End Try
                ' Re-checked on the file system, so when overWrite is False and the file exists,
                ' or the delete failed, the export stops here.
                futureSuccess = Not My.Computer.FileSystem.FileExists(FullFileName)
            End If

            If (futureSuccess) Then
                Dim newDir As String = ""
                Try
                    newDir = My.Computer.FileSystem.GetParentPath(FullFileName)
                    If (Not My.Computer.FileSystem.DirectoryExists(newDir)) Then
                        My.Computer.FileSystem.CreateDirectory(newDir)
                    End If
                Catch ex As Exception
                    MessageAdd2("Error accessing folder: / Fehler bei Zugriff auf Verzeichnis: '" & newDir & "'. Function cancelled!", ex, MsgTypes.MsgError, False, Nothing)
                Finally
                End Try
                ' If GetParentPath throws, newDir stays "" and this check fails, which ends the
                ' export.
                futureSuccess = My.Computer.FileSystem.DirectoryExists(newDir)
            End If

            If (futureSuccess) Then
                Dim FStream As System.IO.FileStream = Nothing
                Try
                    ' Collects the whole tree depth-first, together with the button links from
                    ' QCPanel.
                    Dim DrawFuncConfig As DrawFuncNodeConfig = DrawFuncNodeConfig.getDrawFuncItemsFromLoadedItems(TreeView.Nodes, TreeView, QCPanel)
                    DrawFuncConfig.TemplateDrawing = TemplateDrawing
                    Dim FileSerializer As XmlSerializer = New XmlSerializer(GetType(DrawFuncNodeConfig))

                    ' CreateNew fails if the file exists; the earlier stages are there to make
                    ' sure it does not.
                    FStream = New System.IO.FileStream(FullFileName, IO.FileMode.CreateNew)
                    FileSerializer.Serialize(FStream, DrawFuncConfig)
                    Success = True
                Catch ex As Exception
                    MessageAdd2("Failed to save configuration to file: / Fehler beim Schreiben der Konfigurationsdatei:" & vbNewLine & FullFileName & vbNewLine & ". Function cancelled!", ex, MsgTypes.MsgError, False, Nothing)
                    Success = False
                Finally
                    If (FStream IsNot Nothing) Then
                        FStream.Close()
                    End If
                End Try
            End If

            Return Success
        End Function

        ''' <summary>
        ''' Replaces the whole tree with the nodes stored in the file and sets the template drawing.
        ''' It does nothing and returns False when the name matches the previous import, compared
        ''' without case. The name is remembered before any check, so calling again with the same
        ''' name after a failure also does nothing. Layout is suspended during the rebuild and
        ''' resumed at the end.
        ''' </summary>
        Friend Shared Function importConfigFromFile(ByVal FullFileName As String, ByRef TreeView As TORTERIO.TORTERIOTreeView, ByRef QCPanel As Panel, ByVal txtTemplateDrawing As TextBox) As Boolean
            Dim Success As Boolean = False

            Dim runDate As DateTime = Now()

            If (Not String.IsNullOrEmpty(FullFileName)) Then
                If (Not FullFileName.ToUpper = pConfigFileFilledPrev.ToUpper) Then
                    pConfigFileFilledPrev = FullFileName
                    If (My.Computer.FileSystem.FileExists(FullFileName)) Then
                        ' The extension check compares the end of the name with CBox_FileExtension
                        ' without case.
                        If (Right(FullFileName, CBoxToolsCAD.CBoxConstants.CBox_FileExtension.Length).ToUpper = CBoxToolsCAD.CBoxConstants.CBox_FileExtension.ToUpper) Then
                            Dim FStream As System.IO.FileStream = Nothing
                            Try
                                Dim FileSerializer As XmlSerializer = New XmlSerializer(GetType(DrawFuncNodeConfig))
                                FStream = New System.IO.FileStream(FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
                                Dim DrawFuncConfig As DrawFuncNodeConfig = CType(FileSerializer.Deserialize(FStream), DrawFuncNodeConfig)
                                If (DrawFuncConfig IsNot Nothing) Then
                                    If (TreeView IsNot Nothing) Then
                                        ' Called before the tree is cleared.
                                        EventTools.myFinalize()

                                        ' vorallem für das Laden einer unveränderten allgemeinen KONFIGURATION aufrufen:
                                        TreeView.SuspendLayout()
                                        TreeView.Nodes.Clear()

                                        ' The nodes are re-added in the stored depth-first order,
                                        ' so a parent's own node exists before its children look
                                        ' for it by key.
                                        For Each nodeXMLStr As String In DrawFuncConfig.DrawFuncNodes
                                            Dim myNode As DrawFuncNode = DrawFuncNode.getDeSerialized(nodeXMLStr)
                                            ' An entry that can't be read is left out.
                                            If myNode IsNot Nothing Then myNode.addNodeToTree(TreeView, QCPanel)
                                        Next

                                        ' Falls back when the stored path is empty or no longer
                                        ' exists.
                                        If (My.Computer.FileSystem.FileExists(DrawFuncConfig.TemplateDrawing)) Then
                                            txtTemplateDrawing.Text = DrawFuncConfig.TemplateDrawing
                                            CBoxToolsCAD.Settings_TemplateDrawing = DrawFuncConfig.TemplateDrawing
                                        Else
                                            ' The fallback looks one folder above the application
                                            ' directory and takes the first "*.dwg" file found at
                                            ' top level. If there are none, the text box and the
                                            ' setting keep their current values.
                                            Dim VorgabeZPath As String = My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "..")
                                            Dim filelist As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(VorgabeZPath, FileIO.SearchOption.SearchTopLevelOnly, "*.dwg")
                                            If (filelist IsNot Nothing) Then
                                                If (filelist.Count > 0) Then
                                                    txtTemplateDrawing.Text = filelist(0)
                                                    CBoxToolsCAD.Settings_TemplateDrawing = filelist(0)
                                                End If
                                            End If
                                        End If

                                        Success = True

                                    Else
                                        ' With no tree view nothing is loaded, yet the import
                                        ' still counts as successful once the file has been read.
                                        Success = True
                                    End If
                                End If

                            Catch ex As Exception
                                MessageAdd2("Error reading File: / Fehler beim Lesen der Datei: '" & FullFileName & "' (for importing Config). Function cancelled!", ex, MsgTypes.MsgError, False, Nothing)
                                Success = False
                            Finally
                                If (Not FStream Is Nothing) Then
                                    FStream.Close()
                                End If
                            End Try

                        Else
                            MessageAdd2("Filename/extension '" & FullFileName & "' is not valid / Dateiname oder Extension nicht gültig (for importing Config). Function cancelled!", Nothing, MsgTypes.MsgError, False, Nothing)
                            Success = False
                        End If

                    Else
                        MessageAdd2("File '" & FullFileName & "' does not exist / Datei existiert nicht (for importing Config). Function cancelled!", Nothing, MsgTypes.MsgError, False, Nothing)
                        Success = False
                    End If
                End If

            Else
                MessageAdd2("No Filename given for importing Config / Kein Dateiname zum Einlesen der Konfiguration angegeben. Function cancelled!", Nothing, MsgTypes.MsgError, False, Nothing)
                Success = False
            End If

            ' vorallem für das Laden einer unveränderten allgemeinen KONFIGURATION aufrufen:
            If (TreeView IsNot Nothing) Then
                TreeView.ResumeLayout()
            End If

            ' Reports the time since runDate only when the load timer is enabled.
            If (CBoxTools.useLoadTimer) Then
                Dim timeMsgStr As String = CBoxTools.getTimeMsgStr("importConfigFromFile", runDate)
                AcSendMessage(timeMsgStr, True, False, True)
            End If

            Return Success
        End Function

#Enable Warning BC42353

#End Region

        ' ===  extract Properties and DrawFuncObj from TreeView ======

        Friend Shared Function getDrawFuncItemsFromLoadedItems(ByRef Nodes As TreeNodeCollection, ByRef SourceTreeView As TORTERIO.TORTERIOTreeView, ByRef QCPanel As Panel) As DrawFuncNodeConfig
            ' A tree that is missing or empty gives an empty config with a blank template path.
            Dim NodeConfig As DrawFuncNodeConfig = New DrawFuncNodeConfig()

            If (Nodes IsNot Nothing AndAlso Nodes.Count > 0) Then
                getNodes(Nodes, SourceTreeView, QCPanel, NodeConfig)
            Else
            End If

            Return NodeConfig
        End Function

        ''' <summary>
        ''' Pre-order depth-first walk: each node is added before its children. Import relies on
        ''' this order so that parents are created before their children.
        ''' </summary>
        Private Shared Sub getNodes(ByRef Nodes As TreeNodeCollection, ByRef SourceTreeView As TORTERIO.TORTERIOTreeView, ByRef QCPanel As Panel, ByRef DestConfig As DrawFuncNodeConfig)
            For Each Node As TreeNode In Nodes
                DestConfig.addItem(New DrawFuncNode(Node, SourceTreeView), QCPanel)

                If (Node.Nodes IsNot Nothing AndAlso Node.Nodes.Count > 0) Then
                    getNodes(Node.Nodes, SourceTreeView, QCPanel, DestConfig)
                End If

            Next
        End Sub

    End Class
#End Region

End Namespace
