Imports System.Xml.Serialization
Imports System.Drawing.Bitmap

Namespace TORTERIO.CBox
''' <summary>
''' enthält Sammlung von Konfig-Einheiten für die Haubenpläne
''' </summary>
<Serializable()> _
Public Class HMapDrawFuncConfig

  ' Eigenschaften, welche eine DrawFuncUnit genau beschreiben
  <XmlArray("HMapDrawFunctions"), _
  XmlArrayItem("DrawFunction", GetType(HMapDrawFunc))> _
  Public FunctionsList As New ArrayList


  ''' <summary>
  ''' XmlSerializer accepts only HMapLayerFilter objects in this list; any other item type makes
  ''' serialization throw.
  ''' </summary>
  <XmlArray("HMapLayerFilters"), _
  XmlArrayItem("LayerFilter", GetType(HMapLayerFilter))> _
  Public LayerFilterList As New ArrayList

End Class
End Namespace
