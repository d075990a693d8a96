Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization

Namespace TORTERIO.CBox
''' <summary>
''' Base class of every CBox module (drawing function). A module is listed, put into the function
''' tree, edited in the property grid, saved as XML (namespace "TORTERIO.TORTERIOAcScript") and run.
''' </summary>
Public MustInherit Class CBoxBase

    Friend Const XmlNamespace As String = "TORTERIO.TORTERIOAcScript"

    ''' <summary>Set when the advanced licence is active.</summary>
    Public Shared pIsActivated_CBoxAdvanced As Boolean = False
    ''' <summary>Colour of a tree node whose module is not installed.</summary>
    Public Shared pTreeNodeColor_DllUnavailable_Color As Color = Color.Gray

    Private pFunctionName As String = Nothing
    Private pFunctionEnabled As Boolean = True

    ''' <summary>Two-letter name of the installed UI culture, upper case ("DE", "EN", ...).</summary>
    Public Shared ReadOnly Property LanguageCodeShort As String
        Get
            Return CultureInfo.InstalledUICulture.TwoLetterISOLanguageName.ToUpper
        End Get
    End Property

#Region "Module description (read only, not saved)"
    Public MustOverride ReadOnly Property AcScriptItemName As String
    Public MustOverride ReadOnly Property AcScriptItemName_DISPLAY As String
    Public MustOverride ReadOnly Property AcScriptItemGroupName As String
    Public MustOverride ReadOnly Property AcScriptItemDescription As String
    Public MustOverride ReadOnly Property AcScriptItemDescriptionsLong As String
    Public MustOverride ReadOnly Property DateFunctionIntroduction As String
    Public MustOverride ReadOnly Property DateFunctionLastUpdate As String

    <Browsable(False)> Public Overridable ReadOnly Property AcScriptItemEnabled As Boolean = True
    <Browsable(False)> Public Overridable ReadOnly Property isFree As Boolean = True
    <Browsable(False)> Public Overridable ReadOnly Property isOutdated As Boolean = False
    ''' <summary>Customers (registration numbers, ? and * allowed) the module is limited to; "" or "*": everyone.</summary>
    <Browsable(False)> Public Overridable ReadOnly Property ModuleLimitedToCompanies As String = ""
    ''' <summary>An IF: when it returns False the nodes below its path are skipped.</summary>
    <Browsable(False)> Public Overridable ReadOnly Property isDevFunction_IF As Boolean = False
    <Browsable(False)> Public Overridable ReadOnly Property isMissingBaseSoftware As Boolean = False
    <Browsable(False)> Public Overridable ReadOnly Property missingBaseSoftwareName As String = ""
    ''' <summary>True while the function still waits (for input); the run holds back until it ends.</summary>
    <Browsable(False)> Public Overridable ReadOnly Property isActive As Boolean = False

    <Browsable(False), XmlIgnore> Public ReadOnly Property TreeNodeColor As Color = Color.Black

    <Browsable(False), XmlIgnore> Public ReadOnly Property TreeNodeBackgroundColor As Color
        Get
            Return If(UserDef_FunctionEnabled, Color.White, Color.LightGray)
        End Get
    End Property

    Public Function TreeNodeTooltip(ByVal ModuleAssembly As Assembly) As String
        Return AcScriptItemDescription & vbCrLf & "(" & ModuleAssembly.GetName.Name & " " & ModuleAssembly.GetName.Version.ToString & ")"
    End Function
#End Region

#Region "Settings of the user (saved)"
    <Category("Global"), DisplayName("01 Function Name")>
    Public Property UserDef_FunctionName As String
        Get
            Return If(pFunctionName, AcScriptItemName_DISPLAY)
        End Get
        Set(value As String)
            pFunctionName = If(value, "").Trim
        End Set
    End Property

    <Category("Global"), DisplayName("02 Active")>
    Public Property UserDef_FunctionEnabled As Boolean
        Get
            Return pFunctionEnabled
        End Get
        Set(value As Boolean)
            pFunctionEnabled = value
        End Set
    End Property

    <Category("Global"), DisplayName("Function Tree-IconImage (small)"), XmlIgnore>
    Public Property UserDef_FunctionTreeIconImageSmall As Image

    <Category("Global"), DisplayName("Function Tree-IconImage (large)"), XmlIgnore>
    Public Property UserDef_FunctionTreeIconImageLarge As Image

    <Browsable(False)> Public Property UserDef_FunctionTreeIconImageSmallBytes As Byte()
        Get
            Return ImageToBytes(UserDef_FunctionTreeIconImageSmall)
        End Get
        Set(value As Byte())
            UserDef_FunctionTreeIconImageSmall = BytesToImage(value)
        End Set
    End Property

    <Browsable(False)> Public Property UserDef_FunctionTreeIconImageLargeBytes As Byte()
        Get
            Return ImageToBytes(UserDef_FunctionTreeIconImageLarge)
        End Get
        Set(value As Byte())
            UserDef_FunctionTreeIconImageLarge = BytesToImage(value)
        End Set
    End Property

    <Category("Global"), DisplayName("Ribbon Icon Filename")>
    Public Property UserDef_RibbonIconFilename As String = ""

    <Category("Global"), DisplayName("Ribbon Icon Large")>
    Public Property UserDef_RibbonIconSizeLarge As Boolean = True

    Private Shared Function ImageToBytes(img As Image) As Byte()
        If img Is Nothing Then Return Nothing
        Using ms As New MemoryStream
            img.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function

    Private Shared Function BytesToImage(bytes As Byte()) As Image
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return Nothing
        ' A Bitmap built from a stream needs the stream for its lifetime.
        Return New Bitmap(New MemoryStream(bytes))
    End Function
#End Region

#Region "Running"
    ''' <summary>Milliseconds it took to load the node (with the load timer on).</summary>
    <Browsable(False), XmlIgnore> Public Property LoadTimeNODE As Long

    <Browsable(False), XmlIgnore> Public Property AssemblyPath As String = ""

    ''' <summary>Called before every run with the add-in folder.</summary>
    Public Sub initAssembly(ByVal AddInPath As String)
        AssemblyPath = AddInPath
    End Sub

    ''' <summary>Runs the function in the document; False when it failed.</summary>
    Public MustOverride Function executeFunction(ByVal Doc As Bricscad.ApplicationServices.Document) As Boolean
#End Region

#Region "XML"
    Public Shared Function getSerialized(ByRef Obj As Object) As String
        Dim serializer As New XmlSerializer(Obj.GetType, XmlNamespace)
        Using writer As New StringWriter
            serializer.Serialize(writer, Obj)
            Return writer.ToString
        End Using
    End Function

    ''' <summary>The module whose class names the XML's root element, read with that class; Nothing when none can.</summary>
    Public Shared Function getDeSerialized(ByVal XmlStr As String, ByVal Assemblies As List(Of Assembly)) As Object
        If String.IsNullOrEmpty(XmlStr) OrElse Assemblies Is Nothing Then Return Nothing
        For Each asm As Assembly In Assemblies
            For Each typ As Type In asm.GetExportedTypes
                If typ.IsClass AndAlso Not typ.IsAbstract AndAlso GetType(CBoxBase).IsAssignableFrom(typ) AndAlso XmlStr.Contains("<" & typ.Name & " xmlns:xs") Then
                    Try
                        Using reader As New StringReader(XmlStr)
                            Return New XmlSerializer(typ, XmlNamespace).Deserialize(reader)
                        End Using
                    Catch ex As Exception
                        Return Nothing
                    End Try
                End If
            Next
        Next
        Return Nothing
    End Function
#End Region

End Class

''' <summary>A module that listens to events of its tree node while it is in the tree.</summary>
Public MustInherit Class CBoxEventsBase
    Inherits CBoxBase

    <Browsable(False), XmlIgnore> Public Property EventNode As TreeNode

    Public Overridable Sub EventHandlerActivate(ByVal Node As TreeNode)
        EventNode = Node
        EventTools.register(Me)
    End Sub

    Public Overridable Sub EventHandlerDeactivate()
        EventNode = Nothing
    End Sub
End Class

Public Class EventTools
    Private Shared ReadOnly pActive As New List(Of CBoxEventsBase)

    Friend Shared Sub register(ByVal Obj As CBoxEventsBase)
        If Not pActive.Contains(Obj) Then pActive.Add(Obj)
    End Sub

    ''' <summary>Ends the event handling of every module that started it.</summary>
    Public Shared Sub myFinalize()
        For Each obj As CBoxEventsBase In pActive
            obj.EventHandlerDeactivate()
        Next
        pActive.Clear()
    End Sub
End Class

Public Class CBoxTools
    ''' <summary>Measures load times of tree nodes; off unless set.</summary>
    Public Shared useLoadTimer As Boolean = False

    Public Shared Function getTimeMsgStr(ByVal FunctionName As String, ByVal StartTime As DateTime) As String
        Return FunctionName & ": " & CLng((DateTime.Now - StartTime).TotalMilliseconds).ToString & " " & getNodeTimeUnits()
    End Function

    Public Shared Function getNodeTime(ByVal Watch As Stopwatch) As Long
        Return Watch.ElapsedMilliseconds
    End Function

    Public Shared Function getNodeTimeUnits() As String
        Return "ms"
    End Function
End Class
End Namespace
