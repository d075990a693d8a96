' STAND-IN of the CAD program's Bricscad.* API (not the real CAD program): documents, the command
' line (prompts read typed lines through CadHost), system variables, the palette window, the drop
' target and plain ribbon objects, with the members CBox calls.
Imports System.Drawing
Imports System.Windows.Forms
Imports Teigha.DatabaseServices

Namespace Bricscad.ApplicationServices
    Public Class CommandEventArgs
        Inherits EventArgs
        Public ReadOnly Property GlobalCommandName As String
        Public Sub New(name As String)
            GlobalCommandName = name
        End Sub
    End Class
    Public Delegate Sub CommandEventHandler(sender As Object, e As CommandEventArgs)

    Public Class DocumentLock
        Implements IDisposable
        ''' <summary>
        ''' Does nothing in this stub, so nothing is released; the real document lock frees the
        ''' document for other callers when disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Bricscad.EditorInput.Editor
        Public ReadOnly Property Name As String
        Public ReadOnly Property IsDisposed As Boolean
        Public Event CommandEnded As CommandEventHandler

        Friend Sub New(db As Database, name As String)
            Database = db
            Me.Name = name
            Editor = New Bricscad.EditorInput.Editor(Me)
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property

        ''' <summary>The name of the running command, "" when none runs.</summary>
        Public ReadOnly Property CommandInProgress As String
            Get
                Return StandIn.CadHost.RunningCommand
            End Get
        End Property

        ''' <summary>
        ''' Hands out a new lock object without locking anything.
        ''' </summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function

        ''' <summary>Queued; the host runs it after the current command returns.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            ' Only the command text is queued here; the activate, wrapUpInactiveDoc and
            ' echoCommand flags are ignored, unlike the real call, which honours them.
            StandIn.CadHost.Queue.Enqueue(command)
        End Sub

        Friend Sub RaiseCommandEnded(name As String)
            RaiseEvent CommandEnded(Me, New CommandEventArgs(name))
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>
        ''' A fixed value in this stub rather than the version of the running program.
        ''' </summary>
        Public Shared ReadOnly Property Version As New Version(25, 1)
        Public Shared Event Idle As EventHandler
        Public Shared Event BeginQuit As EventHandler
        ''' <summary>
        ''' Only these ten variables exist here, so reading or setting any other name throws, while
        ''' the real program knows many more.
        ''' </summary>
        Friend Shared ReadOnly SystemVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"USERS1", ""}, {"DYNMODE", 3}, {"ATTDIA", 0}, {"ATTREQ", 1}, {"CLAYER", "0"}, {"CECOLOR", "BYLAYER"},
            {"CELTYPE", "BYLAYER"}, {"CELWEIGHT", -1}, {"TEXTSTYLE", "Standard"}, {"INSUNITS", 4}}

        Public Shared Function GetSystemVariable(name As String) As Object
            If Not SystemVariables.ContainsKey(name) Then Throw New ArgumentException("eInvalidInput: " & name)
            Return SystemVariables(name)
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            If Not SystemVariables.ContainsKey(name) Then Throw New ArgumentException("eInvalidInput: " & name)
            ' Stores any value with no type or range check, where the real program rejects values
            ' that do not fit the variable.
            SystemVariables(name) = value
        End Sub

        ''' <summary>The drag ends on the drawing at once: the target's OnDrop is called with the data.</summary>
        Public Shared Function DoDragDrop(dragSource As Object, data As Object, allowedEffects As DragDropEffects, target As Bricscad.Windows.DropTarget) As DragDropEffects
            ' The dragSource argument is ignored.
            Dim dataObj As IDataObject = If(TryCast(data, IDataObject), New DataObject(data))
            target.OnDrop(New DragEventArgs(dataObj, 0, 0, 0, allowedEffects, DragDropEffects.Copy))
            ' Always reports Copy, whatever allowedEffects permits or the target does.
            Return DragDropEffects.Copy
        End Function

        Friend Shared Sub RaiseIdle()
            RaiseEvent Idle(Nothing, EventArgs.Empty)
        End Sub

        Friend Shared Sub RaiseBeginQuit()
            RaiseEvent BeginQuit(Nothing, EventArgs.Empty)
        End Sub
    End Class
End Namespace

Namespace Bricscad.EditorInput
    Public Enum PromptStatus
        [Error] = -5002
        Cancel = -5002 + 1
        None = 5000
        OK = 5100
        Keyword = -5005
        Other = 5028
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Public Property AllowNone As Boolean
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Property AllowSpaces As Boolean
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptOptions
        Public Property AllowArbitraryInput As Boolean
        Public Property AllowNegative As Boolean = True
        Public Property AllowZero As Boolean = True
        Public Property DefaultValue As Integer
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptSelectionOptions
        Public Property AllowDuplicates As Boolean
        Public Property MessageForAdding As String = "Select objects: "
        Public Property MessageForRemoval As String = "Remove objects: "
    End Class

    Public Class PromptResult
        Public Property Status As PromptStatus
        Public Property StringResult As String = ""
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Public Property Value As Integer
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptNestedEntityResult
        Inherits PromptEntityResult
    End Class

    Public Class SelectionSet
        Private ReadOnly pIds() As ObjectId
        Friend Sub New(ids() As ObjectId)
            pIds = ids
        End Sub
        Public Function GetObjectIds() As ObjectId()
            Return pIds
        End Function
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Public Property Value As SelectionSet
    End Class

    ''' <summary>Prompts read the next typed line (Enter alone: None); entities are named by handle.</summary>
    Public Class Editor
        Private ReadOnly pDoc As Bricscad.ApplicationServices.Document
        Public Event EnteringQuiescentState As EventHandler
        Friend Property ImpliedSelection As ObjectId()

        Friend Sub New(doc As Bricscad.ApplicationServices.Document)
            pDoc = doc
        End Sub

        Public Sub WriteMessage(message As String)
            StandIn.CadHost.Write(message)
        End Sub

        Friend Sub RaiseQuiescent()
            RaiseEvent EnteringQuiescentState(Me, EventArgs.Empty)
        End Sub

        Private Function Ask(message As String, Optional allowSpaces As Boolean = False) As String
            WriteMessage(vbLf & message)
            Return StandIn.CadHost.ReadInput(allowSpaces)
        End Function

        Public Function GetString(options As PromptStringOptions) As PromptResult
            Dim answer As String = Ask(options.Message, options.AllowSpaces)
            If answer Is Nothing Then Return New PromptResult With {.Status = PromptStatus.Cancel}
            Return New PromptResult With {.Status = PromptStatus.OK, .StringResult = answer}
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            ' AllowNone and AllowArbitraryInput are ignored, and the default is always shown in
            ' angle brackets.
            Dim answer As String = Ask(options.Message & " <" & options.DefaultValue & ">")
            If answer Is Nothing Then Return New PromptIntegerResult With {.Status = PromptStatus.Cancel}
            If answer.Trim.Length = 0 Then Return New PromptIntegerResult With {.Status = PromptStatus.OK, .Value = options.DefaultValue}
            Dim value As Integer
            ' Bad input ends the prompt with Error here, while the real editor prints a message
            ' and asks again.
            If Not Integer.TryParse(answer.Trim, value) OrElse (value < 0 AndAlso Not options.AllowNegative) OrElse (value = 0 AndAlso Not options.AllowZero) Then
                Return New PromptIntegerResult With {.Status = PromptStatus.Error}
            End If
            Return New PromptIntegerResult With {.Status = PromptStatus.OK, .Value = value}
        End Function

        Public Function GetEntity(message As String) As PromptEntityResult
            Return GetEntity(New PromptEntityOptions(message))
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Return PickEntity(options.Message, False)
        End Function

        ''' <summary>Also finds entities inside block definitions and attributes.</summary>
        Public Function GetNestedEntity(message As String) As PromptNestedEntityResult
            Return PickEntity(message, True)
        End Function

        Private Function PickEntity(message As String, nested As Boolean) As PromptNestedEntityResult
            Dim answer As String = Ask(message)
            If answer Is Nothing Then Return New PromptNestedEntityResult With {.Status = PromptStatus.Cancel}
            If answer.Trim.Length = 0 Then Return New PromptNestedEntityResult With {.Status = PromptStatus.None}
            Dim id As ObjectId = FindByHandle(answer.Trim)
            If Not id.IsValid OrElse (Not nested AndAlso Not IsInModelSpace(id)) Then
                WriteMessage(vbLf & "Nothing selected.")
                Return New PromptNestedEntityResult With {.Status = PromptStatus.Error}
            End If
            Return New PromptNestedEntityResult With {.Status = PromptStatus.OK, .ObjectId = id}
        End Function

        Private Function IsInModelSpace(id As ObjectId) As Boolean
            Return DirectCast(pDoc.Database.CurrentSpaceId.Obj, BlockTableRecord).Entities.Contains(TryCast(id.Obj, Entity))
        End Function

        Private Function FindByHandle(text As String) As ObjectId
            Dim handle As Long
            Try
                handle = Convert.ToInt64(text, 16)
            Catch ex As Exception
                Return ObjectId.Null
            End Try
            Return pDoc.Database.GetObjectId(handle)
        End Function

        ''' <summary>Handles separated by spaces or commas.</summary>
        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            ' MessageForRemoval is never shown, and there is no way to remove objects from the
            ' set.
            Dim answer As String = Ask(options.MessageForAdding)
            If answer Is Nothing Then Return New PromptSelectionResult With {.Status = PromptStatus.Cancel}
            Dim ids As New List(Of ObjectId)
            For Each part As String In answer.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                Dim id As ObjectId = FindByHandle(part)
                If id.IsValid AndAlso IsInModelSpace(id) AndAlso (options.AllowDuplicates OrElse Not ids.Contains(id)) Then ids.Add(id)
            Next
            If ids.Count = 0 Then Return New PromptSelectionResult With {.Status = PromptStatus.Error}
            Return New PromptSelectionResult With {.Status = PromptStatus.OK, .Value = New SelectionSet(ids.ToArray)}
        End Function

        ''' <summary>The pickfirst selection, set by the runner's SELECT command.</summary>
        Public Function SelectImplied() As PromptSelectionResult
            If ImpliedSelection Is Nothing OrElse ImpliedSelection.Length = 0 Then Return New PromptSelectionResult With {.Status = PromptStatus.Error}
            Return New PromptSelectionResult With {.Status = PromptStatus.OK, .Value = New SelectionSet(ImpliedSelection)}
        End Function

        Friend Sub SetImpliedSelection(text As String)
            ImpliedSelection = text.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(AddressOf FindByHandle).Where(Function(id) id.IsValid).ToArray
        End Sub
    End Class
End Namespace

Namespace Bricscad.Internal
    Public NotInheritable Class Utils
        ''' <summary>
        ''' An empty body: focus stays where it is, while the real call moves keyboard focus to the
        ''' drawing view.
        ''' </summary>
        Public Shared Sub SetFocusToDwgView()
        End Sub
    End Class
End Namespace

Namespace Bricscad.Windows
    <Flags> Public Enum DockSides
        None = 0
        Left = &H1000
        Right = &H2000
        Top = &H4000
        Bottom = &H8000
    End Enum

    Public Class PaletteSetStateEventArgs
        Inherits EventArgs
    End Class
    Public Delegate Sub PaletteSetStateEventHandler(sender As Object, e As PaletteSetStateEventArgs)

    Public MustInherit Class DropTarget
        Public Overridable Sub OnDrop(e As DragEventArgs)
        End Sub
    End Class

    ''' <summary>Kept for the declarations that name it; not used by the stand-in.</summary>
    Public Class DockingTemplate
    End Class

    Public Class Panel
    End Class

    ''' <summary>A real window holding the added controls.</summary>
    Public Class PaletteSet
        Implements IDisposable
        Private ReadOnly pForm As New Form
        ''' <summary>
        ''' Dock and DockEnabled are only stored here; the window never docks.
        ''' </summary>
        Public Property Dock As DockSides
        Public Property DockEnabled As DockSides = DockSides.Left Or DockSides.Right Or DockSides.Top Or DockSides.Bottom
        ''' <summary>
        ''' Never raised by this stub.
        ''' </summary>
        Public Event StateChanged As PaletteSetStateEventHandler

        ''' <summary>
        ''' The toolId argument is ignored, and no size or position is remembered between sessions.
        ''' </summary>
        Public Sub New(name As String, toolId As Guid)
            pForm.Text = name
            pForm.Size = New Size(420, 640)
            pForm.StartPosition = FormStartPosition.Manual
            AddHandler pForm.FormClosing, Sub(s, e)
                                              If e.CloseReason = CloseReason.UserClosing Then
                                                  e.Cancel = True
                                                  pForm.Hide()
                                              End If
                                          End Sub
        End Sub

        ''' <summary>
        ''' The name is ignored and every control fills the single window, so later controls cover
        ''' earlier ones; the real palette set gives each added control its own tab.
        ''' </summary>
        Public Sub Add(name As String, control As Control)
            control.Dock = DockStyle.Fill
            pForm.Controls.Add(control)
        End Sub

        Public Property Visible As Boolean
            Get
                Return pForm.Visible
            End Get
            Set(value As Boolean)
                pForm.Visible = value
            End Set
        End Property

        Public Property Size As Size
            Get
                Return pForm.Size
            End Get
            Set(value As Size)
                pForm.Size = value
            End Set
        End Property

        Public Property MinimumSize As Size
            Get
                Return pForm.MinimumSize
            End Get
            Set(value As Size)
                pForm.MinimumSize = value
            End Set
        End Property

        Public Property Location As Point
            Get
                Return pForm.Location
            End Get
            Set(value As Point)
                pForm.Location = value
            End Set
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return pForm.IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The index is ignored because there are no tabs; this call only shows the window and
        ''' brings it to the front.
        ''' </summary>
        Public Sub Activate(index As Integer)
            pForm.Show()
            pForm.Activate()
        End Sub

        Public Sub Close()
            pForm.Hide()
        End Sub

        ''' <summary>The added controls stay their owner's: they are taken out before the window goes.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            pForm.Controls.Clear()
            pForm.Dispose()
        End Sub
    End Class

    Public Enum RibbonButtonStyle
        LargeWithText
        LargeWithoutText
        LargeWithHorizontalText
        SmallWithText
        SmallWithoutText
    End Enum

    Public Class RibbonItem
        Public Property Id As String = ""
    End Class

    ''' <summary>A plain object; Image and LargeImage hold what the caller gives (WPF images in the real program).</summary>
    Public Class RibbonButton
        Inherits RibbonItem
        Public Property ButtonStyle As RibbonButtonStyle
        Public Property ImagePath As String = ""
        Public Property Image As Object
        Public Property LargeImage As Object
        Public Property CommandParameter As Object
        ''' <summary>
        ''' Nothing in this stub ever runs the handler; the buttons are never shown or clicked.
        ''' </summary>
        Public Property CommandHandler As System.Windows.Input.ICommand
    End Class

    Public Class RibbonPanelSource
        Public Property Id As String = ""
        Public Property Title As String = ""
        Public ReadOnly Property Items As New List(Of RibbonItem)
        Public Function FindItem(id As String) As RibbonItem
            Return Items.FirstOrDefault(Function(i) i.Id = id)
        End Function
    End Class

    Public Class RibbonPanel
        Public Property Source As RibbonPanelSource
    End Class

    Public Class RibbonTab
        Public Property Id As String = ""
        Public Property Title As String = ""
        Public ReadOnly Property Panels As New List(Of RibbonPanel)
        Public Function FindPanel(id As String) As RibbonPanel
            Return Panels.FirstOrDefault(Function(p) p.Source IsNot Nothing AndAlso p.Source.Id = id)
        End Function
    End Class

    Public Class RibbonControl
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property ActiveTab As RibbonTab
    End Class

    Public NotInheritable Class ComponentManager
        Public Shared ReadOnly Property Ribbon As New RibbonControl
    End Class
End Namespace
