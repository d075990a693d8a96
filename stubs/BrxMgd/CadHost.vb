' STAND-IN of the CAD program's host (not the real CAD program): loads a plug-in, registers its
' commands and runs typed lines as commands, the way the CAD program's command line does.
Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime

Namespace StandIn
    Public Class CadHost
        Inherits MarshalByRefObject

        Friend Shared ReadOnly Queue As New Queue(Of String)
        Friend Shared RunningCommand As String = ""
        ''' <summary>The rest of the running command's macro, its answers not read yet; Nothing when none is left.</summary>
        Private Shared pPending As String = Nothing
        Private Shared ReadOnly pTyped As New BlockingCollection(Of String)
        Private Shared ReadOnly pCommands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly pApps As New List(Of IExtensionApplication)
        Private Shared pInteractive As Boolean = False

        Friend Shared Sub Write(message As String)
            Console.Write(message.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine))
        End Sub

        ''' <summary>Loads the plug-in, then runs typed lines until the end of input.</summary>
        Public Sub Run(pluginPath As String, drawingPath As String)
            OpenDocument(drawingPath)
            pInteractive = True
            Dim reader As New Thread(Sub()
                                         Dim line As String = Console.ReadLine()
                                         While line IsNot Nothing
                                             pTyped.Add(line)
                                             line = Console.ReadLine()
                                         End While
                                         pTyped.CompleteAdding()
                                     End Sub) With {.IsBackground = True}
            reader.Start()

            Write("Loading " & pluginPath & vbLf)
            Dim asm As Assembly = Assembly.LoadFrom(pluginPath)
            RegisterCommands(asm)
            For Each t As Type In asm.GetTypes.Where(Function(x) GetType(IExtensionApplication).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
                Try
                    Dim app As IExtensionApplication = DirectCast(Activator.CreateInstance(t), IExtensionApplication)
                    pApps.Add(app)
                    app.Initialize()
                Catch ex As System.Exception
                    Write(vbLf & "Failed to load '" & pluginPath & "': " & ex.Message & vbLf)
                End Try
            Next

            Do
                Write(vbLf & "Command: ")
                Dim line As String = ReadTyped(True)
                If line Is Nothing Then Exit Do
                Write(line & vbLf)
                RunCommand(line)
            Loop

            Quit()
        End Sub

        ''' <summary>Ends the CAD program: BeginQuit, then each plug-in's Terminate.</summary>
        Public Shared Sub Quit()
            Write(vbLf & "Quit" & vbLf)
            Application.RaiseBeginQuit()
            For Each app As IExtensionApplication In pApps
                app.Terminate()
            Next
        End Sub

        ''' <summary>The drawing (stand-in text form) as the current document; a new one without a path.</summary>
        Public Shared Function OpenDocument(drawingPath As String) As Document
            Dim db As New Database(False, True)
            Dim docName As String = "Drawing1.dwg"
            If Not String.IsNullOrEmpty(drawingPath) Then
                db.ReadDwgFile(drawingPath, FileOpenMode.OpenForReadAndAllShare, True, Nothing)
                docName = db.Filename
            End If
            Application.DocumentManager.MdiActiveDocument = New Document(db, docName)
            Return Application.DocumentManager.MdiActiveDocument
        End Function

        ''' <summary>Registers every command method of the assembly by its name.</summary>
        Public Shared Sub RegisterCommands(asm As Assembly)
            For Each t As Type In asm.GetTypes
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                    For Each attr As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        pCommands(attr.GlobalName) = m
                    Next
                Next
            Next
        End Sub

        ''' <summary>Lines typed ahead for the next prompts.</summary>
        Public Shared Sub TypeAhead(ParamArray lines() As String)
            For Each line As String In lines
                pTyped.Add(line)
            Next
        End Sub

        ''' <summary>
        ''' The next answer for a prompt: the rest of the running macro first, up to ";" or a line
        ''' end (Enter), or a space outside quotes unless the prompt allows spaces; then a typed line.
        ''' </summary>
        Friend Shared Function ReadInput(allowSpaces As Boolean) As String
            If pPending IsNot Nothing Then
                Dim inQuotes As Boolean = False
                Dim cut As Integer = 0
                While cut < pPending.Length
                    Dim c As Char = pPending(cut)
                    If c = """"c Then inQuotes = Not inQuotes
                    If c = ";"c OrElse c = vbCr(0) OrElse c = vbLf(0) OrElse (c = " "c AndAlso Not inQuotes AndAlso Not allowSpaces) Then Exit While
                    cut += 1
                End While
                Dim answer As String = pPending.Substring(0, cut)
                pPending = If(cut < pPending.Length, pPending.Substring(cut + 1), Nothing)
                Write(answer & vbLf)
                Return answer
            End If
            Dim line As String = ReadTyped(False)
            If line IsNot Nothing Then Write(line & vbLf)
            Return line
        End Function

        ''' <summary>Waits for a typed line while the windows stay responsive; Nothing at the end of input.</summary>
        Private Shared Function ReadTyped(atCommandPrompt As Boolean) As String
            Dim line As String = Nothing
            Do
                If pTyped.TryTake(line, 20) Then Return line
                If pTyped.IsCompleted OrElse Not pInteractive Then Return Nothing
                System.Windows.Forms.Application.DoEvents()
                If atCommandPrompt Then RunQueued()
            Loop
        End Function

        ''' <summary>
        ''' Runs a command line: a registered command with the rest as its answers (read by
        ''' ReadInput), the runner's SELECT (the pickfirst selection by
        ''' handles), or else echoes it as executed. Then what the command queued runs.
        ''' </summary>
        Public Shared Sub RunCommand(macro As String)
            Dim text As String = macro.TrimStart
            Dim cut As Integer = text.IndexOfAny({" "c, ";"c, vbCr(0), vbLf(0)})
            Dim name As String = If(cut < 0, text, text.Substring(0, cut)).TrimStart("_"c, "."c, "-"c)
            Dim rest As String = If(cut < 0, "", text.Substring(cut + 1))
            If name.Equals("SELECT", StringComparison.OrdinalIgnoreCase) Then
                Application.DocumentManager.MdiActiveDocument.Editor.SetImpliedSelection(rest)
            ElseIf pCommands.ContainsKey(name) Then
                pPending = rest.TrimEnd(vbCr(0), vbLf(0), ";"c)
                If pPending.Length = 0 Then pPending = Nothing
                RunningCommand = name
                Try
                    pCommands(name).Invoke(Nothing, Nothing)
                Catch ex As TargetInvocationException
                    Write(vbLf & "Exception in command " & name & ": " & ex.InnerException.ToString & vbLf)
                Finally
                    RunningCommand = ""
                    pPending = Nothing
                End Try
                Application.DocumentManager.MdiActiveDocument.RaiseCommandEnded(name)
            ElseIf text.Trim.Length > 0 Then
                Write(vbLf & "Executed: " & text.Replace(vbCr, "\r").Replace(vbLf, "\n") & vbLf)
            End If
            RunQueued()
        End Sub

        ''' <summary>Runs what SendStringToExecute queued; with the queue empty the drawing is quiescent and idle.</summary>
        Private Shared Sub RunQueued()
            If RunningCommand.Length > 0 OrElse Application.DocumentManager.MdiActiveDocument Is Nothing Then Return
            If Queue.Count > 0 Then
                RunCommand(Queue.Dequeue)
                Return
            End If
            Try
                Application.DocumentManager.MdiActiveDocument.Editor.RaiseQuiescent()
                Application.RaiseIdle()
            Catch ex As System.Exception
                ' as the CAD program does, an exception of a plug-in's event handler is reported
                Write(vbLf & "Exception in an event handler: " & ex.ToString & vbLf)
            End Try
            If Queue.Count > 0 Then RunCommand(Queue.Dequeue)
        End Sub
    End Class
End Namespace
