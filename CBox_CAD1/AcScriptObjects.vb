Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Xml.Serialization
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Namespace TORTERIO.CBox
''' <summary>
''' Runs a command string: sets the given layer, colour, linetype, lineweight and text style as
''' current, then sends the command, ";" separating its parts (each one an Enter).
''' </summary>
Public Class AcScriptObjects_AcadCommandExtended
    Inherits CBoxBase

    ''' <summary>
    ''' The XML reader chooses the class to deserialize by finding this class's name in the root
    ''' element, so renaming the class stops saved trees from loading as this module.
    ''' </summary>
    Public Overrides ReadOnly Property AcScriptItemName As String = "AcadCommandExtended"
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Command (extended)"
    Public Overrides ReadOnly Property AcScriptItemGroupName As String = "CAD"
    Public Overrides ReadOnly Property AcScriptItemDescription As String = "Runs a command with layer, colour, linetype, lineweight and text style set first."
    Public Overrides ReadOnly Property AcScriptItemDescriptionsLong As String = "Runs the command string (parts separated by semicolons) after setting the given layer, colour, linetype, lineweight and text style as current."
    Public Overrides ReadOnly Property DateFunctionIntroduction As String = "2008-11-05"
    Public Overrides ReadOnly Property DateFunctionLastUpdate As String = "2026-12-15"

    ''' <summary>
    ''' Every ";" becomes an Enter when the command is sent, and a final Enter is added if one is
    ''' missing.
    ''' </summary>
    <Category("Function"), DisplayName("01 Command")>
    Public Property CommandStr As String = ""

    <Category("Function"), DisplayName("02 Layer")>
    Public Property LayerName As String = ""

    <Category("Function"), DisplayName("03 Colour"), XmlIgnore>
    Public Property EntColor As Teigha.Colors.Color

    ''' <summary>EntColor for the XML: -1 none, 256 by layer, 0 by block, else the colour index.</summary>
    <Browsable(False)> Public Property EntColorIndex As Short
        Get
            ' -1 stands for "no colour" because the setter turns any negative value back into
            ' Nothing, so an unset colour survives saving and loading.
            Return If(EntColor Is Nothing, -1S, EntColor.ColorIndex)
        End Get
        Set(value As Short)
            If value < 0 Then
                EntColor = Nothing
            Else
                ' 256 becomes ByLayer and every other non-negative value becomes an ACI colour
                ' with that index; 1 gives ACI colour 1, for example.
                EntColor = Teigha.Colors.Color.FromColorIndex(If(value = 256, Teigha.Colors.ColorMethod.ByLayer, Teigha.Colors.ColorMethod.ByAci), value)
            End If
        End Set
    End Property

    <Category("Function"), DisplayName("04 Linetype")>
    Public Property EntLinetypeName As String = ""

    ''' <summary>
    ''' Unlike the other settings, this one has no "empty" state, so it is written to CELWEIGHT on
    ''' every run.
    ''' </summary>
    <Category("Function"), DisplayName("05 Lineweight")>
    Public Property EntLineweight As LineWeight = LineWeight.ByLayer

    <Category("Function"), DisplayName("06 Text Style")>
    Public Property TextStyleName As String = ""

    ''' <summary>
    ''' The command is queued after the current system variables are set, and the result reports
    ''' only whether it was queued, not whether the command succeeded.
    ''' </summary>
    Public Overrides Function executeFunction(ByVal Doc As Document) As Boolean
        If String.IsNullOrWhiteSpace(CommandStr) Then
            MessageAdd2("No command given for '" & UserDef_FunctionName & "'", Nothing, MsgTypes.All, False, Nothing)
            Return False
        End If
        Try
            ' The string settings are applied only when they are not blank after trimming. If any
            ' assignment throws, the command is not sent, but variables set before the failure
            ' keep their new values.
            If LayerName.Trim.Length > 0 Then Application.SetSystemVariable("CLAYER", LayerName.Trim)
            If EntColor IsNot Nothing Then Application.SetSystemVariable("CECOLOR", EntColor.ToString)
            If EntLinetypeName.Trim.Length > 0 Then Application.SetSystemVariable("CELTYPE", EntLinetypeName.Trim)
            ' CInt gives the enum's numeric lineweight value, which is what CELWEIGHT takes.
            Application.SetSystemVariable("CELWEIGHT", CInt(EntLineweight))
            If TextStyleName.Trim.Length > 0 Then Application.SetSystemVariable("TEXTSTYLE", TextStyleName.Trim)
        Catch ex As Exception
            MessageAdd2("Error setting the current properties for '" & UserDef_FunctionName & "'", ex, MsgTypes.All, False, Nothing)
            Return False
        End Try
        ' "_LINE;0,0;10,0;" becomes "_LINE", CR, "0,0", CR, "10,0", CR. "_ZOOM;E" becomes "_ZOOM",
        ' CR, "E" and then gets its closing CR on the next line.
        Dim cmd As String = CommandStr.Replace(";", vbCr)
        If Not cmd.EndsWith(vbCr) Then cmd &= vbCr
        ' SendStringToExecute only queues the string, so the command runs after this method has
        ' returned.
        Doc.SendStringToExecute(cmd, True, False, True)
        Return True
    End Function
End Class

''' <summary>
''' Inserts a block: its definition is brought into the drawing (from BlockSourceDwgFile, a block
''' file of the block folders, or the template drawing), then it is inserted on DestBlkLayer with
''' its scale and rotation, asking for them where ScaleRequest/RotationRequest are set.
''' </summary>
Public Class AcScriptObjects_CADBLOCK_BlockInsert
    Inherits CBoxBase

    Public Overrides ReadOnly Property AcScriptItemName As String = "CADBLOCK_BlockInsert"
    Public Overrides ReadOnly Property AcScriptItemName_DISPLAY As String = "Insert Block"
    Public Overrides ReadOnly Property AcScriptItemGroupName As String = "CAD"
    Public Overrides ReadOnly Property AcScriptItemDescription As String = "Inserts a block, taking its definition over where the drawing lacks it."
    Public Overrides ReadOnly Property AcScriptItemDescriptionsLong As String = "Inserts the block on its layer with its scale and rotation. A block the drawing lacks is taken from its source drawing, a block file of the block folders or the template drawing."
    Public Overrides ReadOnly Property DateFunctionIntroduction As String = "2008-11-05"
    Public Overrides ReadOnly Property DateFunctionLastUpdate As String = "2026-12-15"

    ''' <summary>
    ''' This can also be a .dwg path, in which case executeFunction uses the file name as the block
    ''' name.
    ''' </summary>
    <Category("Function"), DisplayName("01 Block Name")>
    Public Property BlockName As String = ""
    <Category("Function"), DisplayName("02 Source Drawing")>
    Public Property BlockSourceDwgFile As String = ""
    <Category("Function"), DisplayName("03 Layer")>
    Public Property DestBlkLayer As String = ""
    <Category("Function"), DisplayName("04 Scale")>
    Public Property Scale As Double = 1
    <Category("Function"), DisplayName("05 Ask for Scale")>
    Public Property ScaleRequest As Boolean = True
    <Category("Function"), DisplayName("06 Rotation (degrees)")>
    Public Property Rotation As Double = 0
    <Category("Function"), DisplayName("07 Ask for Rotation")>
    Public Property RotationRequest As Boolean = True
    <Category("Function"), DisplayName("08 Attribute Dialog")>
    Public Property AttDia As Boolean = True
    <Category("Function"), DisplayName("09 Attribute Request")>
    Public Property AttReq As Boolean = True

    Public Overrides Function executeFunction(ByVal Doc As Document) As Boolean
        ' A block file's path names the block by the file's name.
        Dim name As String = BlockName.Trim
        Dim sourceFile As String = BlockSourceDwgFile.Trim
        ' "Blocks\Valve.dwg" with an empty source drawing sets sourceFile to that path and name to
        ' "Valve".
        If name.ToUpper.EndsWith(".DWG") Then
            If sourceFile.Length = 0 Then sourceFile = name
            name = Path.GetFileNameWithoutExtension(name)
        End If
        Dim defined As Boolean = False
        Try
            Using lock As DocumentLock = Doc.LockDocument, tr As Transaction = Doc.Database.TransactionManager.StartTransaction
                ' The source drawing is read only when the drawing lacks the block and the file
                ' exists. An empty sourceFile fails File.Exists, so this step is skipped.
                If TORTERIOAcTools.getBlockDef(tr, Doc.Database, name, OpenMode.ForRead) Is Nothing AndAlso File.Exists(sourceFile) Then
                    Using sourceDb As New Database(False, True)
                        sourceDb.ReadDwgFile(sourceFile, FileOpenMode.OpenForReadAndAllShare, True, Nothing)
                        ' If the source drawing defines a block with this name, only that
                        ' definition is copied. Otherwise the whole source drawing becomes the
                        ' block.
                        If CBoxToolsCAD.definesBlock(sourceDb, name) Then
                            Doc.Database.Insert(name, name, sourceDb, False)
                        Else
                            Doc.Database.Insert(name, sourceDb, False)
                        End If
                    End Using
                End If
                ' This call finds the definition inserted above, or else falls back to the
                ' template drawing and then the block folders. An invalid (null) id means none of
                ' them has the block.
                defined = CBoxToolsCAD.getBlockDefByBlockName(name, True, True, Doc.Database, tr).IsValid
                ' Without Commit, disposing the transaction would abort its work.
                tr.Commit()
            End Using
        Catch ex As Exception
            MessageAdd2("Error taking over the block '" & name & "'", ex, MsgTypes.All, False, Nothing)
            Return False
        End Try
        ' defined is only set inside the Try; an exception there has already returned False.
        If Not defined Then
            MessageAdd2("Block '" & name & "' not found", Nothing, MsgTypes.All, False, Nothing)
            Return False
        End If

        ' Both are set before the string is queued, so they control the attribute prompts of the
        ' INSERT below.
        Application.SetSystemVariable("ATTDIA", If(AttDia, 1, 0))
        Application.SetSystemVariable("ATTREQ", If(AttReq, 1, 0))
        If DestBlkLayer.Trim.Length > 0 Then Application.SetSystemVariable("CLAYER", DestBlkLayer.Trim)
        ' -INSERT asks for the point, the X scale, the Y scale (Enter: as X) and the rotation.
        Dim scaleArg As String = If(ScaleRequest, "pause", """" & Scale.ToString(CultureInfo.InvariantCulture) & """")
        Dim rotationArg As String = If(RotationRequest, "pause", """" & Rotation.ToString(CultureInfo.InvariantCulture) & """")
        ' With Scale 2.5 and Rotation 0, this builds (command "_.-INSERT" "Valve" pause "2.5" ""
        ' "0"). The insertion point is always asked for, and "" answers the Y scale with Enter so
        ' it equals X.
        Doc.SendStringToExecute("(command ""_.-INSERT"" """ & name & """ pause " & scaleArg & " """" " & rotationArg & ")" & vbCr, True, False, True)
        Return True
    End Function
End Class
End Namespace
