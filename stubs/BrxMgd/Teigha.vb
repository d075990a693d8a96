' STAND-IN of the CAD program's Teigha.* API (not the real CAD program): an in-memory drawing
' database with the members CBox calls. Drawings are read from a plain text form of this
' stand-in's own (the real DWG/DXF formats are not read), one object a line:
'
'   # comment
'   THUMBNAIL                        the file has a preview image
'   LAYER <name>
'   BLOCK <name> [dynamic=1]         starts a block definition, up to ENDBLOCK
'   ENDBLOCK
'   <KIND> key=value ...             an entity: LINE, CIRCLE, TEXT, MTEXT, HATCH, INSERT, ATTRIB
'     common keys: handle=<hex> layer= color=<index> linetype= lineweight=<int>
'     TEXT/MTEXT: style= height=      HATCH: pattern= scale= angle=
'     INSERT: block= scale= rotation=<radians> [anonymous=<name of the anonymous record>]
'     ATTRIB: tag=   (an attribute of the INSERT before it)
Imports System.IO
Imports System.Drawing

Namespace Teigha.Runtime
    <Flags> Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Session = &H200000
    End Enum

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Class RXClass
        Public ReadOnly Property DxfName As String
        Friend Sub New(dxfName As String)
            Me.DxfName = dxfName
        End Sub
    End Class
End Namespace

Namespace Teigha.Colors
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
        None = 200
    End Enum

    <Serializable> Public Class Color
        Public ReadOnly Property ColorMethod As ColorMethod
        Public ReadOnly Property ColorIndex As Short
        Private Sub New(method As ColorMethod, index As Short)
            ColorMethod = method
            ColorIndex = index
        End Sub
        Public Shared Function FromColorIndex(method As ColorMethod, index As Short) As Color
            Return New Color(method, index)
        End Function
        Public ReadOnly Property IsByLayer As Boolean
            Get
                Return ColorMethod = ColorMethod.ByLayer OrElse ColorIndex = 256
            End Get
        End Property
        Public Overrides Function ToString() As String
            If IsByLayer Then Return "BYLAYER"
            If ColorIndex = 0 Then Return "BYBLOCK"
            Return ColorIndex.ToString
        End Function
    End Class
End Namespace

Namespace Teigha.Geometry
    Public Structure Scale3d
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
        Public Sub New(factor As Double)
            Me.New(factor, factor, factor)
        End Sub
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace Teigha.DatabaseServices
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    Public Enum FileOpenMode
        OpenForReadAndReadShare = 1
        OpenForReadAndWriteNoShare = 2
        OpenForReadAndAllShare = 3
        OpenTryForReadShare = 4
    End Enum

    Public Enum LineWeight
        ByLineWeightDefault = -3
        ByBlock = -2
        ByLayer = -1
        LineWeight000 = 0
        LineWeight005 = 5
        LineWeight009 = 9
        LineWeight013 = 13
        LineWeight015 = 15
        LineWeight018 = 18
        LineWeight020 = 20
        LineWeight025 = 25
        LineWeight030 = 30
        LineWeight035 = 35
        LineWeight040 = 40
        LineWeight050 = 50
        LineWeight053 = 53
        LineWeight060 = 60
        LineWeight070 = 70
        LineWeight080 = 80
        LineWeight090 = 90
        LineWeight100 = 100
        LineWeight106 = 106
        LineWeight120 = 120
        LineWeight140 = 140
        LineWeight158 = 158
        LineWeight200 = 200
        LineWeight211 = 211
    End Enum

    Public Structure Transparency
        Public ReadOnly Property Alpha As Byte
        Public Sub New(alpha As Byte)
            Me.Alpha = alpha
        End Sub
        Public Overrides Function ToString() As String
            Return Alpha.ToString
        End Function
    End Structure

    Public Class HostApplicationServices
        Public Shared ReadOnly Property Current As New HostApplicationServices
        ''' <summary>
        ''' Product is a fixed text in this stub, while the real property reports the name of the
        ''' host product that is running.
        ''' </summary>
        Public ReadOnly Property Product As String = "CAD stand-in"
    End Class

    Public Structure ObjectId
        Friend ReadOnly Obj As DBObject
        Friend Sub New(obj As DBObject)
            Me.Obj = obj
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
        Public ReadOnly Property IsValid As Boolean
            Get
                Return Obj IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property IsErased As Boolean
            Get
                Return Obj IsNot Nothing AndAlso Obj.IsErased
            End Get
        End Property
        Public ReadOnly Property ObjectClass As Teigha.Runtime.RXClass
            Get
                Return Obj.RxClass
            End Get
        End Property
        Public ReadOnly Property Handle As Long
            Get
                Return If(Obj Is Nothing, 0, Obj.Handle)
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Hex(Handle)
        End Function
    End Structure

    Public Class DBObject
        Implements IDisposable
        Public Property Database As Database
        Public Property Handle As Long
        Public Property IsErased As Boolean
        ''' <summary>
        ''' Always False in this stub, so no object ever counts as a proxy; the real property is
        ''' True for objects whose defining application is not loaded.
        ''' </summary>
        Public Overridable ReadOnly Property IsAProxy As Boolean
            Get
                Return False
            End Get
        End Property
        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return New ObjectId(Me)
            End Get
        End Property
        Friend Overridable ReadOnly Property RxClass As Teigha.Runtime.RXClass
            Get
                Return New Teigha.Runtime.RXClass(Me.GetType.Name.ToUpper)
            End Get
        End Property
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
        Public Property Layer As String = "0"
        Public Property Color As Teigha.Colors.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
        Public Property Linetype As String = "ByLayer"
        Public Property LineWeight As LineWeight = LineWeight.ByLayer
        Public Property Transparency As New Transparency(0)
        Friend Property DxfName As String = ""
        Friend Overrides ReadOnly Property RxClass As Teigha.Runtime.RXClass
            Get
                Return New Teigha.Runtime.RXClass(DxfName)
            End Get
        End Property
    End Class

    Public Class Line
        Inherits Entity
        Public Sub New()
            DxfName = "LINE"
        End Sub
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Radius As Double = 1
        Public Sub New()
            DxfName = "CIRCLE"
        End Sub
    End Class

    Public Class DBText
        Inherits Entity
        Public Property Height As Double = 2.5
        Public Property TextStyleName As String = "Standard"
        Public Sub New()
            DxfName = "TEXT"
        End Sub
    End Class

    Public Class MText
        Inherits Entity
        Public Property TextHeight As Double = 2.5
        Public Property TextStyleName As String = "Standard"
        Public Sub New()
            DxfName = "MTEXT"
        End Sub
    End Class

    Public Class Hatch
        Inherits Entity
        Public Property PatternName As String = "SOLID"
        Public Property PatternScale As Double = 1
        Public Property PatternAngle As Double = 0
        Public Sub New()
            DxfName = "HATCH"
        End Sub
    End Class

    Public Class AttributeReference
        Inherits Entity
        Public Property Tag As String = ""
        Public Sub New()
            DxfName = "ATTRIB"
        End Sub
    End Class

    Public Class BlockReference
        Inherits Entity
        ''' <summary>
        ''' In this stub BlockTableRecord always holds the dynamic block's own definition, and the
        ''' anonymous record sits only in AnonymousBlockTableRecord. In the real API,
        ''' BlockTableRecord of a changed dynamic block reference is the anonymous record, and only
        ''' DynamicBlockTableRecord gives the definition.
        ''' </summary>
        Public Property BlockTableRecord As ObjectId
        ''' <summary>The record of a dynamic block's anonymous representation, else Null.</summary>
        Public Property AnonymousBlockTableRecord As ObjectId
        Public Property ScaleFactors As New Teigha.Geometry.Scale3d(1)
        Public Property Rotation As Double
        Public ReadOnly Property AttributeCollection As New List(Of ObjectId)
        Public Sub New()
            DxfName = "INSERT"
        End Sub
        Public ReadOnly Property Name As String
            Get
                Dim rec As ObjectId = If(AnonymousBlockTableRecord.IsValid, AnonymousBlockTableRecord, BlockTableRecord)
                Return If(rec.IsValid, DirectCast(rec.Obj, BlockTableRecord).Name, "")
            End Get
        End Property
        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                Return BlockTableRecord.IsValid AndAlso DirectCast(BlockTableRecord.Obj, BlockTableRecord).IsDynamicBlock
            End Get
        End Property
        ''' <summary>The record of the dynamic block itself, holding its real name.</summary>
        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return BlockTableRecord
            End Get
        End Property
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Property Name As String = ""
        Public Property IsDynamicBlock As Boolean
        Friend ReadOnly Entities As New List(Of Entity)
        ''' <summary>
        ''' Appends without the record being open for write, which the real API requires. An entity
        ''' that is already in a database is added again here, where the real call refuses it.
        ''' </summary>
        Public Function AppendEntity(ent As Entity) As ObjectId
            Database.AddObject(ent)
            Entities.Add(ent)
            Return ent.ObjectId
        End Function
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Entities.Select(Function(e) e.ObjectId).ToList.GetEnumerator
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        Friend ReadOnly Records As New Dictionary(Of String, BlockTableRecord)(StringComparer.OrdinalIgnoreCase)
        Public Function Has(name As String) As Boolean
            Return Records.ContainsKey(name)
        End Function
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                ' A missing name throws KeyNotFoundException here, where the real indexer throws
                ' the runtime exception eKeyNotFound.
                Return Records(name).ObjectId
            End Get
        End Property
    End Class

    Public Class Transaction
        Implements IDisposable
        Public ReadOnly Property IsDisposed As Boolean
        ''' <summary>
        ''' The mode is ignored and the live object is returned even when it is erased, so an object
        ''' opened ForRead can be changed here. The real call refuses writes to objects not opened
        ''' ForWrite and fails on erased ones. A null id throws InvalidOperationException here
        ''' rather than the runtime exception.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If Not id.IsValid Then Throw New InvalidOperationException("eNullObjectId")
            Return id.Obj
        End Function
        ''' <summary>
        ''' Commit does nothing, and Dispose without Commit undoes nothing: changes land on the
        ''' objects at once, while a real transaction rolls back what was not committed.
        ''' </summary>
        Public Sub Commit()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _IsDisposed = True
        End Sub
    End Class

    Public Class TransactionManager
        Public Function StartTransaction() As Transaction
            Return New Transaction
        End Function
        Public Function StartOpenCloseTransaction() As Transaction
            Return New Transaction
        End Function
    End Class

    Public Class Database
        Implements IDisposable

        Private pNextHandle As Long = &H100
        Friend ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Friend ReadOnly BlockTableObj As New BlockTable
        Public ReadOnly Property Layers As New List(Of String) From {"0"}
        Public ReadOnly Property TransactionManager As New TransactionManager
        Public Property Filename As String = ""
        Public ReadOnly Property IsDisposed As Boolean
        Public Property ThumbnailBitmap As Bitmap

        ''' <summary>
        ''' Both arguments are ignored, so every database starts with a block table and a model
        ''' space. The real constructor with buildDefaultDrawing False leaves the database empty
        ''' until a drawing is read into it.
        ''' </summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            AddObject(BlockTableObj)
            AddBlock(BlockTableRecord.ModelSpace)
        End Sub

        Friend Sub AddObject(obj As DBObject)
            obj.Database = Me
            If obj.Handle = 0 Then
                obj.Handle = pNextHandle
            End If
            pNextHandle = Math.Max(pNextHandle, obj.Handle) + 1
            Objects(obj.Handle) = obj
        End Sub

        Friend Function AddBlock(name As String) As BlockTableRecord
            Dim rec As New BlockTableRecord With {.Name = name}
            AddObject(rec)
            BlockTableObj.Records(name) = rec
            Return rec
        End Function

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return BlockTableObj.ObjectId
            End Get
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                Return BlockTableObj.Records(BlockTableRecord.ModelSpace).ObjectId
            End Get
        End Property

        ''' <summary>The object with this handle, or Null.</summary>
        Public Function GetObjectId(handle As Long) As ObjectId
            Dim obj As DBObject = Nothing
            If Objects.TryGetValue(handle, obj) Then Return obj.ObjectId
            Return ObjectId.Null
        End Function

        Public Sub ReadDwgFile(fileName As String, share As FileShare, allowCPConversion As Boolean, password As String)
            ReadTextDrawing(fileName)
        End Sub

        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            ReadTextDrawing(fileName)
        End Sub

        Public Sub DxfIn(fileName As String, logFilename As String)
            ReadTextDrawing(fileName)
        End Sub

        Public Sub CloseInput(closeFile As Boolean)
        End Sub

        ''' <summary>Copies the model space of Source into this drawing as a block named BlockName (a drawing inserted as a block).</summary>
        Public Function Insert(blockName As String, source As Database, preserveSourceDatabase As Boolean) As ObjectId
            Return CopyBlock(source.BlockTableObj.Records(BlockTableRecord.ModelSpace), blockName, source)
        End Function

        ''' <summary>Copies the block SourceBlockName of Source into this drawing as a block named DestinationBlockName.</summary>
        Public Function Insert(sourceBlockName As String, destinationBlockName As String, source As Database, preserveSourceDatabase As Boolean) As ObjectId
            Return CopyBlock(source.BlockTableObj.Records(sourceBlockName), destinationBlockName, source)
        End Function

        Private Function CopyBlock(src As BlockTableRecord, blockName As String, source As Database) As ObjectId
            If BlockTableObj.Records.ContainsKey(blockName) Then Return BlockTableObj.Records(blockName).ObjectId
            Dim rec As BlockTableRecord = AddBlock(blockName)
            rec.IsDynamicBlock = src.IsDynamicBlock
            For Each ent As Entity In src.Entities
                Dim copy As Entity = DirectCast(Activator.CreateInstance(ent.GetType), Entity)
                For Each p In ent.GetType.GetProperties.Where(Function(pi) pi.CanWrite AndAlso pi.DeclaringType IsNot GetType(DBObject))
                    p.SetValue(copy, p.GetValue(ent))
                Next
                rec.AppendEntity(copy)
            Next
            For Each layer As String In source.Layers
                If Not Layers.Contains(layer, StringComparer.OrdinalIgnoreCase) Then Layers.Add(layer)
            Next
            Return rec.ObjectId
        End Function

        Private Sub ReadTextDrawing(fileName As String)
            If Not File.Exists(fileName) Then Throw New FileNotFoundException("eFileNotFound", fileName)
            Me.Filename = Path.GetFullPath(fileName)
            Dim current As BlockTableRecord = BlockTableObj.Records(BlockTableRecord.ModelSpace)
            Dim lastInsert As BlockReference = Nothing
            Dim lineNo As Integer = 0
            For Each raw As String In File.ReadAllLines(fileName)
                lineNo += 1
                Dim text As String = raw.Trim
                If text.Length = 0 OrElse text.StartsWith("#") Then Continue For
                Dim parts() As String = text.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
                Dim kind As String = parts(0).ToUpper
                Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each part As String In parts.Skip(1)
                    Dim eq As Integer = part.IndexOf("="c)
                    If eq > 0 Then values(part.Substring(0, eq)) = part.Substring(eq + 1)
                Next
                Select Case kind
                    Case "THUMBNAIL"
                        ' Any THUMBNAIL line gives a blank 32 by 32 bitmap rather than a stored
                        ' preview image.
                        ThumbnailBitmap = New Bitmap(32, 32)
                    Case "LAYER"
                        If Not Layers.Contains(parts(1), StringComparer.OrdinalIgnoreCase) Then Layers.Add(parts(1))
                    Case "BLOCK"
                        current = AddBlock(parts(1))
                        current.IsDynamicBlock = values.ContainsKey("dynamic")
                    Case "ENDBLOCK"
                        current = BlockTableObj.Records(BlockTableRecord.ModelSpace)
                    Case Else
                        Dim ent As Entity = NewEntity(kind, values, lastInsert)
                        If ent Is Nothing Then Throw New InvalidDataException("eBadDwgHeader: " & fileName & " line " & lineNo)
                        If values.ContainsKey("handle") Then ent.Handle = Convert.ToInt64(values("handle"), 16)
                        If values.ContainsKey("layer") Then ent.Layer = values("layer")
                        If values.ContainsKey("color") Then ent.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByAci, CShort(values("color")))
                        If values.ContainsKey("linetype") Then ent.Linetype = values("linetype")
                        If values.ContainsKey("lineweight") Then ent.LineWeight = CType(CInt(values("lineweight")), LineWeight)
                        If TypeOf ent Is AttributeReference Then
                            AddObject(ent)
                            lastInsert?.AttributeCollection.Add(ent.ObjectId)
                        Else
                            current.AppendEntity(ent)
                        End If
                        If TypeOf ent Is BlockReference Then lastInsert = DirectCast(ent, BlockReference)
                        If Not Layers.Contains(ent.Layer, StringComparer.OrdinalIgnoreCase) Then Layers.Add(ent.Layer)
                End Select
            Next
        End Sub

        Private Function NewEntity(kind As String, v As Dictionary(Of String, String), lastInsert As BlockReference) As Entity
            Dim num = Function(key As String, def As Double) If(v.ContainsKey(key), Double.Parse(v(key), Globalization.CultureInfo.InvariantCulture), def)
            Select Case kind
                Case "LINE" : Return New Line
                Case "CIRCLE" : Return New Circle With {.Radius = num("radius", 1)}
                Case "TEXT" : Return New DBText With {.Height = num("height", 2.5), .TextStyleName = If(v.ContainsKey("style"), v("style"), "Standard")}
                Case "MTEXT" : Return New MText With {.TextHeight = num("height", 2.5), .TextStyleName = If(v.ContainsKey("style"), v("style"), "Standard")}
                Case "HATCH" : Return New Hatch With {.PatternName = If(v.ContainsKey("pattern"), v("pattern"), "SOLID"), .PatternScale = num("scale", 1), .PatternAngle = num("angle", 0)}
                Case "ATTRIB" : Return New AttributeReference With {.Tag = If(v.ContainsKey("tag"), v("tag"), "")}
                Case "INSERT"
                    Dim name As String = If(v.ContainsKey("block"), v("block"), "")
                    If Not BlockTableObj.Records.ContainsKey(name) Then Return Nothing
                    Dim ref As New BlockReference With {.BlockTableRecord = BlockTableObj.Records(name).ObjectId,
                                                        .ScaleFactors = New Teigha.Geometry.Scale3d(num("scale", 1)), .Rotation = num("rotation", 0)}
                    If v.ContainsKey("anonymous") Then
                        If Not BlockTableObj.Records.ContainsKey(v("anonymous")) Then AddBlock(v("anonymous"))
                        ref.AnonymousBlockTableRecord = BlockTableObj.Records(v("anonymous")).ObjectId
                    End If
                    Return ref
            End Select
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _IsDisposed = True
        End Sub
    End Class
End Namespace
