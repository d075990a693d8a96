' Holds a list of script strings that XML serialization writes as AcScriptItems with AcScriptItem
' entries.
Imports System.Xml.Serialization
Imports System.Drawing.Bitmap


Namespace TORTERIO.CBox
<Serializable()> _
Public Class AcScriptConfig

  <XmlArray("AcScriptItems"), _
  XmlArrayItem("AcScriptItem", GetType(String))> _
  Public AcScriptItems As New ArrayList

End Class
End Namespace
