' STAND-IN of the maker's tree control TORTERIOTreeView, written from CBox's calls: not the
' maker's code. A TreeView with a small and a large image list, an edit mode (new, rename, copy,
' delete, moving nodes by drag) and drops of nodes, files and other data.
Imports System.Drawing
Imports System.Windows.Forms

Namespace TORTERIO
    Public Class TORTERIOTreeView
        Inherits TreeView

        Public ReadOnly Property IMGLSTsmall As ImageList
        Public ReadOnly Property IMGLSTlarge As ImageList
        ''' <summary>The control's own pictures: the arrows "ArrowRight", "ArrowLeft", "ArrowUp", "ArrowDown" (blank placeholders).</summary>
        Public ReadOnly Property IMGLST As New ImageList With {.ImageSize = New Size(16, 16)}

        Public Property EditModeEnable As Boolean = True
        Private pEditMode As Boolean
        Public Property allowedDropSourceControlNames As String = ";;"
        Public Property DragDropIsActive As Boolean
        Public Property DragPreviewObjectsColor As Color = Color.DarkBlue
        Public Property TestMode As Boolean
        Private pDropPreviewNode As TreeNode
        Private pDropPreviewColor As Color

        Public Event UCMouseDown(sender As Object, e As MouseEventArgs)
        Public Event UCMouseMove(sender As Object, e As MouseEventArgs)
        Public Event UCCreateNode()
        Public Event UCNodeAfterSelect(sender As Object, e As TreeViewEventArgs)
        Public Event UCNodeAfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs)
        Public Event UCNodeAfterCheck(sender As Object, e As TreeViewEventArgs)
        Public Event UCItemsChanged(sender As Object, e As EventArgs)
        Public Event UCDragDrop(sender As Object, e As DragEventArgs)
        Public Event UCDragDrop_FromFileSystem(ByRef DestNode As TreeNode, FileSystemNamesStr() As String)

        Public Sub New(ImagesSmall As ImageList, ImagesLarge As ImageList)
            IMGLSTsmall = If(ImagesSmall, New ImageList With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit})
            IMGLSTlarge = If(ImagesLarge, New ImageList With {.ImageSize = New Size(32, 32), .ColorDepth = ColorDepth.Depth32Bit})
            ImageList = IMGLSTsmall
            For Each name As String In {"ArrowRight", "ArrowLeft", "ArrowUp", "ArrowDown"}
                IMGLST.Images.Add(name, New Bitmap(16, 16))
            Next
        End Sub

        Public Property ShowTreeIconsLarge As Boolean
            Get
                Return ImageList Is IMGLSTlarge
            End Get
            Set(value As Boolean)
                ImageList = If(value, IMGLSTlarge, IMGLSTsmall)
            End Set
        End Property

        ''' <summary>Only while EditModeEnable is set.</summary>
        Public Property EditMode As Boolean
            Get
                Return pEditMode
            End Get
            Set(value As Boolean)
                pEditMode = value AndAlso EditModeEnable
            End Set
        End Property

        Public Property LabelEditAllowed As Boolean
            Get
                Return LabelEdit
            End Get
            Set(value As Boolean)
                LabelEdit = value
            End Set
        End Property

        ''' <summary>Adds the pair at one index of both lists; -1 when there is no image.</summary>
        Public Function addToImgList(ImgSmall As Image, ImgLarge As Image) As Integer
            If ImgSmall Is Nothing Then ImgSmall = ImgLarge
            If ImgSmall Is Nothing Then Return -1
            IMGLSTsmall.Images.Add(ImgSmall)
            IMGLSTlarge.Images.Add(If(ImgLarge, ImgSmall))
            Return IMGLSTsmall.Images.Count - 1
        End Function

        Public Function getImagesSmall(Index As Integer) As Image
            Return If(Index >= 0 AndAlso Index < IMGLSTsmall.Images.Count, IMGLSTsmall.Images(Index), Nothing)
        End Function

        Public Function getImagesLarge(Index As Integer) As Image
            Return If(Index >= 0 AndAlso Index < IMGLSTlarge.Images.Count, IMGLSTlarge.Images(Index), Nothing)
        End Function

        Public Function getNodeAt(pt As Point) As TreeNode
            Return MyBase.GetNodeAt(pt)
        End Function

        Private Sub ItemsChanged()
            RaiseEvent UCItemsChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Asks the owner for a new node (UCCreateNode), which it hands to addNewNodeAtCurrentPos.</summary>
        Public Sub newNode(sender As Object, e As EventArgs)
            If EditMode Then RaiseEvent UCCreateNode()
        End Sub

        ''' <summary>Adds the node below the selected node (or at the top) and starts editing its text.</summary>
        Public Sub addNewNodeAtCurrentPos(Node As TreeNode)
            If SelectedNode Is Nothing Then Nodes.Add(Node) Else SelectedNode.Nodes.Add(Node)
            SelectedNode = Node
            ItemsChanged()
            editLabel(Node)
        End Sub

        Public Sub editLabel(Node As TreeNode)
            If Not EditMode Then Return
            LabelEdit = True
            Node.BeginEdit()
        End Sub

        ''' <summary>A copy of the node and its subtree, beside it; each copied node gets its own copy of its function.</summary>
        Public Sub copyNode(Node As TreeNode)
            If Not EditMode Then Return
            Dim copy As TreeNode = DirectCast(Node.Clone, TreeNode)
            copyTags(copy)
            Dim siblings As TreeNodeCollection = If(Node.Parent Is Nothing, Nodes, Node.Parent.Nodes)
            siblings.Insert(Node.Index + 1, copy)
            SelectedNode = copy
            ItemsChanged()
        End Sub

        ''' <summary>Each Tag of the subtree replaced by a copy, read back through an XmlSerializer of its own type as a saved configuration is.</summary>
        Private Shared Sub copyTags(Node As TreeNode)
            If Node.Tag IsNot Nothing Then
                Dim serializer As New Xml.Serialization.XmlSerializer(Node.Tag.GetType)
                Dim text As New IO.StringWriter
                serializer.Serialize(text, Node.Tag)
                Node.Tag = serializer.Deserialize(New IO.StringReader(text.ToString))
            End If
            For Each child As TreeNode In Node.Nodes
                copyTags(child)
            Next
        End Sub

        Public Sub delNode(Node As TreeNode)
            If Not EditMode Then Return
            Node.Remove()
            ItemsChanged()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            RaiseEvent UCMouseDown(Me, e)
        End Sub

        ''' <summary>In edit mode a drag moves nodes inside the tree, so the owner gets no move then.</summary>
        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not EditMode Then RaiseEvent UCMouseMove(Me, e)
        End Sub

        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent UCNodeAfterSelect(Me, e)
        End Sub

        Protected Overrides Sub OnAfterLabelEdit(e As NodeLabelEditEventArgs)
            MyBase.OnAfterLabelEdit(e)
            LabelEdit = False
            If e.Label Is Nothing OrElse e.CancelEdit Then Return
            ' the node's text takes the label only after this event
            e.Node.Text = e.Label
            RaiseEvent UCNodeAfterLabelEdit(Me, e)
            ItemsChanged()
        End Sub

        Protected Overrides Sub OnAfterCheck(e As TreeViewEventArgs)
            MyBase.OnAfterCheck(e)
            RaiseEvent UCNodeAfterCheck(Me, e)
        End Sub

        Protected Overrides Sub OnItemDrag(e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If EditMode AndAlso e.Button = MouseButtons.Left Then
                DragDropIsActive = True
                allowedDropSourceControlNames = ";;"
                DoDragDrop(e.Item, DragDropEffects.Move)
                DragDropIsActive = False
            End If
        End Sub

        Private Function isTreeNodeDrop(data As IDataObject) As Boolean
            Return data.GetDataPresent(GetType(TreeNode))
        End Function

        Protected Overrides Sub OnDragEnter(e As DragEventArgs)
            e.Effect = If(isTreeNodeDrop(e.Data), DragDropEffects.Move, DragDropEffects.Copy)
            MyBase.OnDragEnter(e)
        End Sub

        Protected Overrides Sub OnDragOver(e As DragEventArgs)
            MyBase.OnDragOver(e)
            Dim target As TreeNode = GetNodeAt(PointToClient(New Point(e.X, e.Y)))
            If target IsNot pDropPreviewNode Then
                ClearDropPreview()
                If target IsNot Nothing Then
                    pDropPreviewNode = target
                    pDropPreviewColor = target.ForeColor
                    target.ForeColor = DragPreviewObjectsColor
                End If
            End If
        End Sub

        Protected Overrides Sub OnDragLeave(e As EventArgs)
            MyBase.OnDragLeave(e)
            ClearDropPreview()
        End Sub

        Private Sub ClearDropPreview()
            If pDropPreviewNode IsNot Nothing Then pDropPreviewNode.ForeColor = pDropPreviewColor
            pDropPreviewNode = Nothing
        End Sub

        ''' <summary>
        ''' Nodes of this tree are moved (edit mode), nodes from a control named in
        ''' allowedDropSourceControlNames are copied, dropped files and folders go to
        ''' UCDragDrop_FromFileSystem, any other data to UCDragDrop.
        ''' </summary>
        Protected Overrides Sub OnDragDrop(e As DragEventArgs)
            ClearDropPreview()
            MyBase.OnDragDrop(e)
            Dim target As TreeNode = GetNodeAt(PointToClient(New Point(e.X, e.Y)))
            If isTreeNodeDrop(e.Data) Then
                Dim node As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
                Dim destNodes As TreeNodeCollection = If(target Is Nothing, Nodes, target.Nodes)
                If node.TreeView Is Me Then
                    If Not EditMode Then Return
                    ' a node can't go below itself
                    Dim up As TreeNode = target
                    While up IsNot Nothing
                        If up Is node Then Return
                        up = up.Parent
                    End While
                    node.Remove()
                    destNodes.Add(node)
                ElseIf node.TreeView IsNot Nothing AndAlso allowedDropSourceControlNames.Contains(";" & node.TreeView.Name & ";") OrElse
                       node.TreeView IsNot Nothing AndAlso allowedDropSourceControlNames = node.TreeView.Name Then
                    node = DirectCast(node.Clone, TreeNode)
                    destNodes.Add(node)
                Else
                    Return
                End If
                target?.Expand()
                SelectedNode = node
                ItemsChanged()
            ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
                RaiseEvent UCDragDrop_FromFileSystem(target, DirectCast(e.Data.GetData(DataFormats.FileDrop), String()))
                ItemsChanged()
            Else
                RaiseEvent UCDragDrop(Me, e)
                ItemsChanged()
            End If
        End Sub
    End Class
End Namespace
