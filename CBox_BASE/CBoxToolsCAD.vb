Imports System.IO
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOAcadConn

Namespace TORTERIO.CBox
''' <summary>CBox's CAD tools: the template drawing, the block folders and finding blocks.</summary>
Public Class CBoxToolsCAD

    Public Class CBoxConstants
        Public Const CBox_FileExtension As String = "DRF"
        Public Const CBox_FileExtensionBAK As String = "DRK"
        Public Const CBox_FileExtensionDescription As String = "DrawFunctionsConfig"
        ''' <summary>Names of the tree's ribbon root nodes, each enclosed by ";".</summary>
        Public Const CBox_TreeNodeRibbonName As String = ";RIBBON;"
        Public Const TORTERIOHotlineEMail As String = "hotline@example.com"
        Public Const TORTERIOActivationEMail As String = "activation@example.com"
    End Class

    ''' <summary>The drawing that block definitions can be taken over from.</summary>
    Public Shared Property Settings_TemplateDrawing As String = ""
    ''' <summary>Block folders separated by ";"; a folder ending in "\..." includes its subfolders.</summary>
    Public Shared Property Settings_PathsToBlocks As String = ""

    ''' <summary>The block file BlockName.dwg in the block folders, "" when there is none.</summary>
    Private Shared Function findBlockFile(ByVal BlockName As String) As String
        For Each folder As String In Settings_PathsToBlocks.Split(";"c)
            Dim folderName As String = folder.Trim
            Dim subFolders As Boolean = folderName.EndsWith("\...") OrElse folderName.EndsWith("/...")
            If subFolders Then folderName = folderName.Substring(0, folderName.Length - 4)
            If folderName.Length > 0 AndAlso Directory.Exists(folderName) Then
                For Each file As String In Directory.GetFiles(folderName, BlockName & ".*", If(subFolders, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                    If file.EndsWith(".dwg", StringComparison.OrdinalIgnoreCase) Then Return file
                Next
            End If
        Next
        Return ""
    End Function

    Public Shared Function definesBlock(ByVal Db As Database, ByVal BlockName As String) As Boolean
        Using tr As Transaction = Db.TransactionManager.StartOpenCloseTransaction
            Return TORTERIOAcTools.getBlockDef(tr, Db, BlockName, OpenMode.ForRead) IsNot Nothing
        End Using
    End Function

    Private Shared Function templateDefines(ByVal BlockName As String) As Boolean
        If Not File.Exists(Settings_TemplateDrawing) Then Return False
        Using db As New Database(False, True)
            db.ReadDwgFile(Settings_TemplateDrawing, FileOpenMode.OpenForReadAndAllShare, True, Nothing)
            Return definesBlock(db, BlockName)
        End Using
    End Function

    ''' <summary>
    ''' Where a block is: its name when the current drawing defines it, the block file's path when
    ''' a block folder holds it (SearchBlockPaths), ";template;name;" when only the template
    ''' drawing defines it (SearchTemplate), else NotFoundValue.
    ''' </summary>
    Public Shared Function findBlockByName(ByVal BlockName As String, ByVal SearchBlockPaths As Boolean, ByVal SearchTemplate As Boolean, ByVal NotFoundValue As String) As String
        Dim doc As Bricscad.ApplicationServices.Document = TORTERIOAcConn.AcadDocument_Current
        If doc IsNot Nothing Then
            Using tr As Transaction = doc.Database.TransactionManager.StartOpenCloseTransaction
                If TORTERIOAcTools.getBlockDef(tr, doc.Database, BlockName, OpenMode.ForRead) IsNot Nothing Then Return BlockName
            End Using
        End If
        If SearchBlockPaths Then
            Dim file As String = findBlockFile(BlockName)
            If file.Length > 0 Then Return file
        End If
        If SearchTemplate AndAlso templateDefines(BlockName) Then Return ";" & Settings_TemplateDrawing & ";" & BlockName & ";"
        Return NotFoundValue
    End Function

    ''' <summary>
    ''' The definition of BlockName in Db; when Db lacks it, taken over from the template drawing
    ''' (FromTemplate) or from a block file of the block folders (FromBlockPaths). Null when none has it.
    ''' </summary>
    Public Shared Function getBlockDefByBlockName(ByVal BlockName As String, ByVal FromTemplate As Boolean, ByVal FromBlockPaths As Boolean,
                                                  ByVal Db As Database, ByVal Tr As Transaction) As ObjectId
        Dim rec As BlockTableRecord = TORTERIOAcTools.getBlockDef(Tr, Db, BlockName, OpenMode.ForRead)
        If rec IsNot Nothing Then Return rec.ObjectId
        If FromTemplate AndAlso File.Exists(Settings_TemplateDrawing) Then
            Using template As New Database(False, True)
                template.ReadDwgFile(Settings_TemplateDrawing, FileOpenMode.OpenForReadAndAllShare, True, Nothing)
                If definesBlock(template, BlockName) Then Return Db.Insert(BlockName, BlockName, template, False)
            End Using
        End If
        Dim blockFile As String = If(FromBlockPaths, findBlockFile(BlockName), "")
        If blockFile.Length = 0 Then Return ObjectId.Null
        ' a block file is the block itself
        Using sourceDb As New Database(False, True)
            sourceDb.ReadDwgFile(blockFile, FileOpenMode.OpenForReadAndAllShare, True, Nothing)
            Return Db.Insert(BlockName, sourceDb, False)
        End Using
    End Function
End Class
End Namespace
