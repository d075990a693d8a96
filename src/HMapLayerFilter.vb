' Holds one named layer filter string, trimming both values on assignment.
Imports System.Xml.Serialization
Imports System.Drawing.Bitmap

Namespace TORTERIO.CBox
''' <summary>
''' stellt einen LayerFilter für selektieren von diversen Filters bereit
''' </summary>
<Serializable()> _
Public Class HMapLayerFilter

  ' Eigene Typenspeicherung für DataGrid im CadDesigner
  Private pGridItem As DataGridViewRow = Nothing
  Private pFilterName As String = ""
  Private pFilterStr As String = ""

  ''' <summary>
  ''' XmlSerializer needs this parameterless constructor to recreate filters.
  ''' </summary>
  Public Sub New()
  End Sub
  ''' <summary>
  ''' Goes through the properties so that name and filter are trimmed here too.
  ''' </summary>
  Public Sub New(ByVal Name As String, ByVal Filter As String)
    Me.FilterName = Name
    Me.FilterString = Filter
  End Sub

  Public Property FilterName As String
    Get
      Return pFilterName
    End Get
    Set(ByVal value As String)
      pFilterName = value.Trim
    End Set
  End Property

  ''' <summary>
  ''' A Nothing value throws, since Trim is called on it.
  ''' </summary>
  Public Property FilterString As String
    Get
      Return pFilterStr
    End Get
    Set(ByVal value As String)
      pFilterStr = value.Trim
    End Set
  End Property

End Class
End Namespace
