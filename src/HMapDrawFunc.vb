' Describes one drawing function entry for a function tree: its name, tree position, function
' name, layer, block, Lisp text and preview icon, edited in a property grid and stored as XML.
' Text setters trim their input. The drop-down of function names comes from the shared name list,
' and isReadyForSave checks entries against that same list. The icon is a Bitmap for the grid and
' the tree but is serialized through TreeIconImageBytes, and setTreeNodeImage shares it with a
' tree ImageList keyed by the upper-cased block name.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Drawing.Bitmap
Imports System.IO
Imports System.ComponentModel ' für Deklarationen zur Einflussnahme auf Properties Grid

Namespace TORTERIO.CBox
''' <summary>
''' stellt eine Einheit zum Starten einer Zeichnungsfunktion bereit
''' </summary>
<Serializable()> _
Public Class HMapDrawFunc

  Private pTreePosition As String = ""
  Private pName As String = ""
  Private pFunctionName As String = ""
  Private pTreeIconFileName As String = ""
  Private pLayerName As String = ""
  Private pBlockName As String = ""
  Private pLispStr As String = ""
  Private pTreeIconImage As Bitmap = Nothing

  Friend Const pTreeNodeIconImg_EmptyKey As String = "TORTERIO_HMapEmptyIcon"

  ' Eigenschaften, welche das Property-Grid verändern --------------------------------
  Private Class TORTERIOTypeConv_DrawFuncNames
    Inherits StringConverter

    ''' <summary>
    ''' Copied from the shared name list when the converter is created, so the grid offers these
    ''' names as a drop-down; typed values outside the list still reach the property but fail
    ''' isReadyForSave.
    ''' </summary>
    Dim pArr() As String = pDrawFuncNames

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
      Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
      Return New StandardValuesCollection(pArr)
    End Function
  End Class

  ''' <summary>
  ''' Exact spellings matter: isReadyForSave compares against these entries case-sensitively and
  ''' picks extra checks by the upper-cased prefixes BLOCK, DKM-ELEMENT-LÖSCHEN and LISP.
  ''' </summary>
  Friend Shared pDrawFuncNames() As String = _
      {"Block einfügen", _
       "Polylinie", _
       "Linie", "Kreis", "Bogen", "Band", "Lisp-Funktion", _
       "DKM_to_ÖCAD", "DKM_to_BERNEGGER", "DKM-Element-Löschen", _
       "Trennstück-Rahmen", "Trennstück-Block", "Trennstück-Export", "Kreuzende L brechen", "Fernziel Einf Dreh", _
       "Block ersetzen"}

  ' Properties
  <DisplayName("01 Bezeichnung")> _
  <Description("Bezeichnung des Objekts")> _
  <CategoryAttribute("Basis")> _
   Public Property Name As String
    Get
      Return pName
    End Get
    Set(ByVal value As String)
      ' A Nothing value throws here because Trim is called on it; the other trimming setters
      ' behave the same way.
      pName = value.Trim
    End Set
  End Property
  <DisplayName("02 Position in Tree")> _
  <Description("Position in Zeichnungsfunktions-Tree, jeder '\' steht für eine Untergruppoierung")> _
  <CategoryAttribute("Basis")> _
  Public Property TreePosition As String
    Get
      Return pTreePosition
    End Get
    Set(ByVal value As String)
      pTreePosition = value.Trim
    End Set
  End Property
  ''' <summary>
  ''' Excluded from XML, so the image is persisted only through TreeIconImageBytes.
  ''' </summary>
  <Browsable(True)> _
  <XmlIgnoreAttribute()> _
  <DisplayName("03 BlockPreview")> _
  <Description("Bild Voransicht des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)")> _
  <CategoryAttribute("Basis")> _
  Public Property TreeIconImage As Bitmap
    Get
      Return pTreeIconImage
    End Get
    Set(ByVal value As Bitmap)
      pTreeIconImage = value
    End Set
  End Property
  <Browsable(False)> _
  Public Property TreeIconImageBytes As Byte()
    Get
      ' An empty array whose type tells the converter to produce Byte(); it is replaced before it
      ' is returned.
      Dim pImageBytes(-1) As Byte
      If pTreeIconImage IsNot Nothing Then
        ' Serializable macht Probleme beim Speichern der Image: XML-Daten haben die 5-fache Menge an 
        ' beanspruchem Platz, wenn als XML gespeichert wird. deshalb: im Byte-Format speichern
        Dim pTypeDesc As System.ComponentModel.TypeConverter = System.ComponentModel.TypeDescriptor.GetConverter(pTreeIconImage.GetType)
        ' The Bitmap's TypeConverter encodes the image into a byte array, which XmlSerializer
        ' writes as base64 text.
        pImageBytes = CType(pTypeDesc.ConvertTo(pTreeIconImage, pImageBytes.GetType), Byte())
      Else
        pImageBytes = Nothing
      End If
      Return pImageBytes
    End Get
    Set(ByVal value As Byte())
      If value IsNot Nothing Then
        ' Serializable macht Probleme beim Speichern der Image: XML-Daten haben die 5-fache Menge an 
        ' beanspruchem Platz, wenn als XML gespeichert wird. deshalb: im Byte-Format speichern
        Dim pInMemoryStream = New MemoryStream(value)
        Dim pImage = New Bitmap(pInMemoryStream)
        pTreeIconImage = pImage
      Else
        pTreeIconImage = Nothing
      End If
    End Set
  End Property
  <Browsable(False)> _
  <DisplayName("04 Icon-Dateiname")> _
  <Description("Name der Datei für das Icon im Funktionstree, aktuell noch nicht genutzt")> _
  <CategoryAttribute("Basis")> _
  Public Property TreeIconFileName As String
    Get
      Return pTreeIconFileName
    End Get
    Set(ByVal value As String)
      pTreeIconFileName = value.Trim
    End Set
  End Property

  <DisplayName("01 Funktionsname")> _
  <Description("Zeichnungsfunktion, die gestartet werden soll")> _
  <CategoryAttribute("Details")> _
  <TypeConverter(GetType(TORTERIOTypeConv_DrawFuncNames))> _
  Public Property FunctionName As String
    Get
      Return pFunctionName
    End Get
    Set(ByVal value As String)
      pFunctionName = value.Trim
    End Set
  End Property
  <DisplayName("02 Layername")> _
  <Description("Name des Layers, auf welchem gezeichnet wird. Ist kein Layer angegeben, wird auf dem aktuellen Layer gearbeitet")> _
  <CategoryAttribute("Details")> _
  Public Property LayerName As String
    Get
      Return pLayerName
    End Get
    Set(ByVal value As String)
      pLayerName = value.Trim
    End Set
  End Property
  <DisplayName("03 Lisp-Funktion")> _
  <Description("auszuführende Lisp-Funktion")> _
  <CategoryAttribute("Details")> _
  Public Property LispString As String
    Get
      Return pLispStr
    End Get
    Set(ByVal value As String)
      pLispStr = value.Trim
    End Set
  End Property
  <DisplayName("04 Blockname")> _
  <Description("Name des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)")> _
  <CategoryAttribute("Details")> _
  Public Property BlockName As String
    Get
      Return pBlockName
    End Get
    Set(ByVal value As String)
      pBlockName = value.Trim
    End Set
  End Property

  ''' <summary>
  ''' Hidden from the grid but still serialized as public properties; they start as an empty path
  ''' and index -1 until set.
  ''' </summary>
  <Browsable(False)> _
  <DisplayName("TreeNode_FullPath")> _
  <Description("Tree: Position as Fullpath")> _
  <CategoryAttribute("internal")> _
  Public Property TreeNodeFullPath As String = ""

  <Browsable(False)> _
  <DisplayName("TreeNode_Index")> _
  <Description("Tree: Position within the current Nodes")> _
  <CategoryAttribute("internal")> _
  Public Property TreeNodeIndex As Integer = -1

  ''' <summary>
  ''' Joins tree position and name, e.g. TreePosition Plan\Grenzen and Name Linie give
  ''' \Plan\Grenzen\Linie.
  ''' </summary>
  Friend ReadOnly Property Key() As String
    Get
      Return "\" & pTreePosition & "\" & pName
    End Get
  End Property

  ''' <summary>
  ''' Requires name, tree position and function name, then an exact match with one list entry, then,
  ''' depending on the function kind, a block name or Lisp text; each check runs only while the
  ''' previous ones passed.
  ''' </summary>
  Friend Function isReadyForSave() As Boolean
    ' prüft die Daten auf Vollständigkeit
    Dim pOK As Boolean = True
    If pOK Then pOK = pOK And pName.Trim.Length > 0
    If pOK Then pOK = pOK And pTreePosition.Trim.Length > 0
    If pOK Then pOK = pOK And pFunctionName.Trim.Length > 0
    ' Wrapping both sides in semicolons forces a whole-entry match: Linie becomes ;Linie; and is
    ' found, while Lin or linie is not.
    If pOK Then pOK = pOK And (";" & Join(pDrawFuncNames, ";") & ";").Contains(";" & pFunctionName & ";")
    ' Matches both Block einfügen and Block ersetzen, which need a block name.
    If pOK AndAlso pFunctionName.ToUpper.StartsWith("BLOCK") Then pOK = pBlockName.Trim.Length > 0
    If pOK AndAlso pFunctionName.ToUpper.StartsWith("DKM-ELEMENT-LÖSCHEN") Then pOK = pBlockName.Trim.Length > 0
    ' Only Lisp-Funktion starts with LISP, so only it requires Lisp text.
    If pOK AndAlso pFunctionName.ToUpper.StartsWith("LISP") Then pOK = pLispStr.Trim.Length > 0
    Return pOK
  End Function

  ''' <summary>
  ''' Returns True only when the node ends up with an image key; the image list is shared across
  ''' nodes, so each block's icon is added once and then reused by key.
  ''' </summary>
  Friend Function setTreeNodeImage(ByRef TreeNode As TreeNode, ByRef TreeImgLst As ImageList) As Boolean
    ' jetzt noch das Bild suchen und ggf. in die Map übernehmen
    Dim pOK As Boolean = False
    If Not TreeImgLst.Images.ContainsKey(BlockName.ToUpper()) Then
      If pTreeIconImage Is Nothing Then
        ' Fetches a 16x16 preview of the block from the current drawing and keeps it in this
        ' entry, so it is saved with the configuration.
        Dim pImg = TORTERIOAcadConn.TORTERIOAcBlockPreview.getImage(TORTERIOAcadConn.TORTERIOAcConn.AcadDocument_Current, BlockName, New Drawing.Size(16, 16), False)
        If pImg IsNot Nothing Then
          pTreeIconImage = pImg
          TreeImgLst.Images.Add(pBlockName.ToUpper, pImg)
        End If
      Else
        ' Es gibt bereits eine Pic
        TreeImgLst.Images.Add(pBlockName.ToUpper, pTreeIconImage)
      End If
    End If
    ' Still missing when no preview could be obtained, which leaves the node's image keys
    ' unchanged.
    If TreeImgLst.Images.ContainsKey(pBlockName.ToUpper) Then
      TreeNode.ImageKey = pBlockName.ToUpper
      TreeNode.SelectedImageKey = pBlockName.ToUpper
      pOK = True
    End If
    Return pOK
  End Function

  ''' <summary>
  ''' MemberwiseClone is shallow, so the copy shares the same Bitmap instance as the original.
  ''' </summary>
  Friend Function Clone() As HMapDrawFunc
    ' Erzeugt ein neues Objekt, 
    Return Me.MemberwiseClone()
  End Function

  ''' <summary>
  ''' Uses the runtime type and namespace "TORTERIO.HMapDrawFunc"; the icon is written as base64
  ''' through TreeIconImageBytes.
  ''' </summary>
  Public Shared Function getSerialized(ByRef Obj As HMapDrawFunc) As String
    Dim pSerializeString As String = ""
    ' Writing to a StringWriter makes the XML declaration state UTF-16 encoding.
    Dim mySerializer As XmlSerializer = New XmlSerializer(Obj.GetType, "TORTERIO.HMapDrawFunc")
    Dim writer As New StringWriter()
    mySerializer.Serialize(writer, Obj)
    pSerializeString = writer.ToString
    Return pSerializeString
  End Function

End Class
End Namespace
