' STAND-IN of the maker's library TORTERIOTools (TORTERIOMessaging, TORTERIOString,
' TORTERIOTypeDescriptor), written from CBox's calls: not the maker's code.
Namespace TORTERIO.TORTERIOTools

    ''' <summary>A list of messages with rising ids, shown on the CAD command line.</summary>
    Public Class TORTERIOMessaging
        Public Enum MsgTypes
            All
            Standard
            Warning
            WarningAll
            MsgError
            Err
            Critical
            CriticalIgnored
            MsgArea_UC_main
        End Enum

        Private Class Message
            Public ID As Long
            Public Text As String
            Public Ex As Exception
            Public MsgType As MsgTypes
        End Class

        Private Shared ReadOnly pMessages As New List(Of Message)
        Private Shared pLastID As Long = 0

        Public Shared Function MessageAdd2(ByVal Msg As String, Optional ByVal Ex As Exception = Nothing, Optional ByVal MsgType As MsgTypes = MsgTypes.All,
                                           Optional ByVal ShowImmediately As Boolean = False, Optional ByVal Owner As Object = Nothing) As Long
            pLastID += 1
            pMessages.Add(New Message With {.ID = pLastID, .Text = Msg, .Ex = Ex, .MsgType = MsgType})
            If ShowImmediately Then MessagesShow(pLastID - 1, MsgType, Owner, False, False, False)
            Return pLastID
        End Function

        Private Shared Function Matches(m As Message, MsgType As MsgTypes) As Boolean
            Return MsgType = MsgTypes.All OrElse m.MsgType = MsgType
        End Function

        ''' <summary>The id of the newest message of that type (All: of any type), 0 when there is none.</summary>
        Public Shared Function MessagesLastID(ByVal MsgType As MsgTypes) As Long
            Dim last As Message = pMessages.LastOrDefault(Function(m) Matches(m, MsgType))
            Return If(last Is Nothing, 0, last.ID)
        End Function

        ''' <summary>True when an error (not a warning, not an ignored one) came after SinceID.</summary>
        Public Shared Function MessagesErrOccured(ByVal SinceID As Long) As Boolean
            Return pMessages.Any(Function(m) m.ID > SinceID AndAlso m.MsgType <> MsgTypes.Warning AndAlso m.MsgType <> MsgTypes.WarningAll AndAlso m.MsgType <> MsgTypes.CriticalIgnored)
        End Function

        ''' <summary>Writes the messages after SinceID of that type, with their exception's text, to the command line.</summary>
        Public Shared Sub MessagesShow(ByVal SinceID As Long, ByVal MsgType As MsgTypes, ByVal Owner As Object, ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean)
            For Each m As Message In pMessages.Where(Function(x) x.ID > SinceID AndAlso Matches(x, MsgType))
                Dim text As String = m.Text
                If m.Ex IsNot Nothing Then text &= vbLf & "  " & m.Ex.Message
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(text, True, True, False)
            Next
        End Sub
    End Class

    Public Class TORTERIOString
        ''' <summary>The Index-th part of Text split at Separator (-1: the last part); "" when there is none.</summary>
        Public Shared Function TORTERIO_StringPart(ByVal Text As String, ByVal Index As Integer, ByVal Separator As String) As String
            If Text Is Nothing Then Return ""
            Dim parts() As String = Split(Text, Separator)
            If Index = -1 Then Index = parts.Length - 1
            If Index < 0 OrElse Index >= parts.Length Then Return ""
            Return parts(Index)
        End Function

        ''' <summary>The text between the Index-th StartMark and the EndMark after it (with the marks when IncludeMarks); "" when not found.</summary>
        Public Shared Function TORTERIO_StringPart2(ByVal Text As String, ByVal Index As Integer, ByVal StartMark As String, ByVal EndMark As String, ByVal IncludeMarks As Boolean) As String
            Dim pos As Integer = -1
            For i As Integer = 0 To Index
                pos = Text.IndexOf(StartMark, pos + 1, StringComparison.Ordinal)
                If pos < 0 Then Return ""
            Next
            Dim start As Integer = pos + StartMark.Length
            Dim ending As Integer = Text.IndexOf(EndMark, start, StringComparison.Ordinal)
            If ending < 0 Then Return ""
            If IncludeMarks Then Return Text.Substring(pos, ending + EndMark.Length - pos)
            Return Text.Substring(start, ending - start)
        End Function
    End Class

    Public Class TORTERIOTypeDescriptor
        ''' <summary>Named by CBox only to find this library's assembly.</summary>
        Public Class TORTERIOTypeDesc
        End Class
    End Class
End Namespace

Namespace TORTERIO
    ' Named by CBox's assembly resolver only to find their libraries' assemblies.
    Public Class TORTERIOGisConn
    End Class
    Public Class TORTERIOAcadTextLesbar
    End Class
    Public Class MapOleDb
    End Class
End Namespace

Namespace TORTERIO.GeomKernel
    Public Class TORTERIOPoint
    End Class
End Namespace

Namespace TORTERIO.RegUpdate
    ''' <summary>Named by CBox's assembly resolver only.</summary>
    Public Class CodeInfo
    End Class
End Namespace

Namespace TORTERIO.RegUpdate.Registration
    ''' <summary>STAND-IN of the licence check: it always refuses; there is no key.</summary>
    Public Class Registration
        Public Shared Function TORTERIO_isregistered(AppName As String, AppID As String, FileVer As String, FileDate As String,
                                                     ShowDialog As Boolean, Online As Boolean, CadVersion As String, Advanced As Boolean) As Boolean
            Return False
        End Function

        Public Shared Function GetRegisteredCustomer(AppName As String, AppID As String, FileVer As String) As String
            Return ""
        End Function
    End Class
End Namespace

Namespace TORTERIO.RegUpdate.Update
    ''' <summary>STAND-IN of the update service: there is never an update.</summary>
    Public Class Update
        Public Shared Function DoUpdate_TORTERIOAcadAppsBaseNET(AppPath As String, Caller As System.Reflection.Assembly, FilePattern As String, Silent As Boolean,
                                                                SplashScreen As Boolean, AppID As String, AppName As String, FileVer As String, Extra As String) As Boolean
            Return False
        End Function
    End Class
End Namespace

Namespace TORTERIO.Lib.Forms
    Public Class Fernwartung
        ''' <summary>Starts the remote-support program from the add-in folder; throws when it is missing.</summary>
        Public Shared Sub StartFernwartung(Arguments As String, ProgramName As String)
            Dim program As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Fernwartung).Assembly.Location), ProgramName)
            If Not IO.File.Exists(program) Then Throw New IO.FileNotFoundException("Remote support program not found: " & program, program)
            Process.Start(program, Arguments)
        End Sub
    End Class
End Namespace
