' STAND-IN of the maker's library TORTERIOAcadConn (connection to the CAD program), written from
' CBox's calls: not the maker's code.
Imports System.Drawing
Imports System.IO
Imports System.Xml.Serialization
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Namespace TORTERIO.TORTERIOAcadConn
    Public Class TORTERIOAcConn
        Private Shared pConnected As Boolean = False

        Public Shared ReadOnly Property AcadDocument_Current As Document
            Get
                Return Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        Public Shared ReadOnly Property AcadDocEditor_Current As Editor
            Get
                Return AcadDocument_Current?.Editor
            End Get
        End Property

        Public Shared ReadOnly Property AcadApp_VersionDouble As Double
            Get
                Return Application.Version.Major + Application.Version.Minor / 10
            End Get
        End Property

        Public Shared Function AcConnect() As Boolean
            pConnected = AcadDocument_Current IsNot Nothing
            Return pConnected
        End Function

        Public Shared Sub AcDisConnect()
            pConnected = False
        End Sub

        Public Shared Sub AcSendMessage(Msg As String, NewLineBefore As Boolean, NewLineAfter As Boolean, ToCommandLine As Boolean)
            Dim ed As Editor = AcadDocEditor_Current
            Dim text As String = If(NewLineBefore, vbLf, "") & Msg & If(NewLineAfter, vbLf, "")
            If ed IsNot Nothing Then ed.WriteMessage(text) Else Console.Write(text)
        End Sub

        Public Shared Sub AcSendCommandPrompt()
            AcadDocEditor_Current?.WriteMessage(vbLf)
        End Sub

        ''' <summary>The stand-in has no drawing window to focus.</summary>
        Public Shared Sub AcSetFocusApp()
        End Sub

        Public Shared Sub PaletteSetUnDock(PalSet As Bricscad.Windows.PaletteSet)
            If PalSet IsNot Nothing Then PalSet.Dock = Bricscad.Windows.DockSides.None
        End Sub
    End Class

    Public Class TORTERIOAcTools
        Public Shared Function getBlockDef(Tr As Transaction, Db As Database, BlockName As String, Mode As OpenMode) As BlockTableRecord
            Dim bt As BlockTable = DirectCast(Tr.GetObject(Db.BlockTableId, OpenMode.ForRead), BlockTable)
            If String.IsNullOrEmpty(BlockName) OrElse Not bt.Has(BlockName) Then Return Nothing
            Return DirectCast(Tr.GetObject(bt(BlockName), Mode), BlockTableRecord)
        End Function

        ''' <summary>The block's name; a dynamic block's through its own record, not the anonymous one.</summary>
        Public Shared Function getBlockName(Tr As Transaction, BlkRef As BlockReference, IsDynamicBlock As Boolean) As String
            If IsDynamicBlock Then Return DirectCast(Tr.GetObject(BlkRef.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
            Return BlkRef.Name
        End Function

        Public Shared Function getModelSpace(Tr As Transaction, Db As Database, Mode As OpenMode) As BlockTableRecord
            Return getBlockDef(Tr, Db, BlockTableRecord.ModelSpace, Mode)
        End Function
    End Class

    Public Class TORTERIOAcBlockPreview
        ''' <summary>A blank image of that size for a block the drawing defines (a renderer is not rebuilt), else Nothing.</summary>
        Public Shared Function getImage(Doc As Document, BlockName As String, ImgSize As Size, Transparent As Boolean) As Image
            If Doc Is Nothing OrElse String.IsNullOrEmpty(BlockName) Then Return Nothing
            Using tr As Transaction = Doc.Database.TransactionManager.StartOpenCloseTransaction
                If TORTERIOAcTools.getBlockDef(tr, Doc.Database, BlockName, OpenMode.ForRead) Is Nothing Then Return Nothing
            End Using
            Return New Bitmap(ImgSize.Width, ImgSize.Height)
        End Function
    End Class

    ''' <summary>Reads an exported tool palette (.xtp XML).</summary>
    Public Class AcToolPalettes
        Public Shared Function readXTP(FileName As String) As ToolPaletteExport
            Using reader As New StreamReader(FileName)
                Return DirectCast(New XmlSerializer(GetType(ToolPaletteExport)).Deserialize(reader), ToolPaletteExport)
            End Using
        End Function

        Public Class ToolPaletteExport
            Public DependentFilesPath As String = ""
            Public PaletteSets As PaletteSets
        End Class
        Public Class PaletteSets
            Public PaletteSetData As PaletteSetData
        End Class
        Public Class PaletteSetData
            Public PaletteSetContent As PaletteSetContent
        End Class
        Public Class PaletteSetContent
            Public Palettes As Palettes
        End Class
        Public Class Palettes
            Public PaletteData As PaletteData
        End Class
        Public Class PaletteData
            Public PaletteContent As PaletteContent
        End Class
        Public Class PaletteContent
            Public Palette As Palette
        End Class
        Public Class Palette
            Public Properties As ItemProperties
            <XmlArrayItem("Tool")> Public Tools As PaletteTool()
        End Class
        Public Class ItemProperties
            Public ItemName As String = ""
            Public Images As PaletteToolImages
        End Class
        Public Class PaletteToolImages
            <XmlElement("Image")> Public Image As PaletteToolImagesImage()
        End Class
        Public Class PaletteToolImagesImage
            <XmlAttribute> Public src As String = ""
            <XmlAttribute> Public IsDark As Boolean
        End Class
        Public Class PaletteTool
            Public Properties As ItemProperties
            Public Data As ToolData
        End Class
        Public Class ToolData
            Public Block As BlockTool
            Public Command As CommandTool
            Public GeneralProperties As GeneralProperties
        End Class
        Public Class BlockTool
            Public BlockName As String = ""
            Public SourceFile As String = ""
            Public Rotation As Double
            Public PromptRotation As Integer
            Public Scale As Double = 1
            Public Explode As Integer
            Public AuxiliaryScale As String = "None"
        End Class
        Public Class CommandTool
            Public Macro As String = ""
        End Class
        Public Class GeneralProperties
            Public Layer As GeneralProperty
            Public Color As GeneralProperty
            Public LineWeight As GeneralProperty
            Public Linetype As GeneralProperty
            Public Transparency As GeneralProperty
        End Class
        Public Class GeneralProperty
            Public BasicPropInfo As BasicPropInfo
        End Class
        Public Class BasicPropInfo
            Public PropValue As PropValue
        End Class
        Public Class PropValue
            <XmlAttribute> Public unspecified As String = "TRUE"
            <XmlAttribute> Public value As String = ""
        End Class
    End Class
End Namespace
