Imports System.Reflection
Imports TORTERIO.CBox

''' <summary>
''' Test helper: the CAD stand-in with CBox's commands registered and its modules scanned, behind
''' the licence check (Initialize is not called; its private steps are called by reflection).
''' </summary>
Public Module Cad
    Private pStarted As Boolean = False

    ''' <summary>The add-in folder: where CBox.dll lies.</summary>
    Public ReadOnly Property AddInFolder As String
        Get
            Return Path.GetDirectoryName(GetType(CBoxLoad).Assembly.Location)
        End Get
    End Property

    Public ReadOnly Property DataFolder As String
        Get
            Return Path.Combine(AddInFolder, "data")
        End Get
    End Property

    ''' <summary>A fresh drawing (a data file's name, or Nothing), CBox's commands and modules.</summary>
    Public Sub Start(Optional ByVal Drawing As String = Nothing)
        CadHost.OpenDocument(If(Drawing Is Nothing, Nothing, Path.Combine(DataFolder, Drawing)))
        If pStarted Then Return
        pStarted = True
        CadHost.RegisterCommands(GetType(CBoxLoad).Assembly)
        ' the first configuration the palette finds: the first *.drf above the add-in folder
        File.Copy(Path.Combine(DataFolder, "Start.DRF"), Path.Combine(AddInFolder, "..", "Start.DRF"), True)
        CallPrivate(GetType(CBoxLoad.CBoxInitialize), "InitializeValues_getAssembliesInstalled")
    End Sub

    ''' <summary>Calls a private method: a shared one of a type, or one of an object.</summary>
    Public Function CallPrivate(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object) As Object
        Dim t As Type = If(TryCast(Target, Type), Target.GetType)
        Return t.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.Public).Invoke(If(TypeOf Target Is Type, Nothing, Target), Args)
    End Function

    ''' <summary>A fresh copy of a data configuration loaded into the palette's tree (one file name loads only once).</summary>
    Public Function LoadTree(Optional ByVal DataFile As String = "Start.DRF") As String
        Dim ui As UC_CBoxMain = Palette()
        Dim copy As String = Path.Combine(Path.GetTempPath, "CBox_" & Guid.NewGuid.ToString("N") & ".DRF")
        File.Copy(Path.Combine(DataFolder, DataFile), copy)
        Assert.True(DrawFuncNodeConfig.importConfigFromFile(copy, ui.TREE_DrawFunctions, ui.PAN_QuickCommands, ui.TXT_TemplateDrawing))
        ui.TREE_DrawFunctions.ExpandAll()
        Return copy
    End Function

    ''' <summary>Runs a typed command line with the answers typed ahead; returns the command line's output.</summary>
    Public Function Run(ByVal CommandLine As String, ParamArray Answers() As String) As String
        Return Capture(Sub()
                           CadHost.TypeAhead(Answers)
                           CadHost.RunCommand(CommandLine)
                       End Sub)
    End Function

    ''' <summary>What the action writes to the command line.</summary>
    Public Function Capture(ByVal Action As Action) As String
        Dim previous As TextWriter = Console.Out
        Dim output As New StringWriter
        Console.SetOut(output)
        Try
            Action()
        Finally
            Console.SetOut(previous)
        End Try
        Return output.ToString
    End Function

    ''' <summary>
    ''' Runs the action and answers the modal windows it opens, one answer each in turn: a file
    ''' dialog gets the answer typed in as the file name, any other window gets the button with the
    ''' answer's text clicked; without an answer a window is cancelled. Returns what each showed.
    ''' </summary>
    Public Function Answering(ByVal Action As Action, ParamArray Answers() As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim pending As New Queue(Of String)(Answers)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible).ToList
                                       ' a message box draws its text itself: it is read from the window's fields
                                       Dim drawn = f.GetType.GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(fi) fi.FieldType Is GetType(String)).Select(Function(fi) fi.GetValue(f))
                                       seen.Add(f.Text & ": " & String.Join(" | ", Texts(f).Concat(drawn)))
                                       Dim answer As String = If(pending.Count > 0, pending.Dequeue, Nothing)
                                       Dim fileBox As Control = Controls(f).FirstOrDefault(Function(c) TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown AndAlso c.Visible)
                                       Dim button As IButtonControl = TryCast(Controls(f).FirstOrDefault(Function(c) TypeOf c Is Button AndAlso c.Text = answer), IButtonControl)
                                       If answer IsNot Nothing AndAlso button Is Nothing AndAlso fileBox IsNot Nothing Then
                                           fileBox.Text = answer
                                           button = f.AcceptButton
                                       End If
                                       If button IsNot Nothing Then button.PerformClick() Else f.DialogResult = DialogResult.Cancel
                                   Next
                               End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Stop()
        End Try
        Return seen
    End Function

    Private Function Controls(ByVal Parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In Parent.Controls
            all.Add(c)
            all.AddRange(Controls(c))
        Next
        Return all
    End Function

    Private Function Texts(ByVal Parent As Control) As IEnumerable(Of Object)
        Return Controls(Parent).Where(Function(c) c.Text.Length > 0).Select(Function(c) c.Text)
    End Function

    ''' <summary>The messages that the action adds, as they are shown on the command line.</summary>
    Public Function Messages(ByVal Action As Action) As String
        Dim since As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Action()
        Return Capture(Sub() TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(since, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False, False))
    End Function

    ''' <summary>The node at the path of texts below the collection.</summary>
    Public Function At(ByVal Nodes As TreeNodeCollection, ParamArray Path() As String) As TreeNode
        Dim found As TreeNode = Nothing
        For Each text As String In Path
            found = Nodes.Cast(Of TreeNode).First(Function(n) n.Text = text)
            Nodes = found.Nodes
        Next
        Return found
    End Function

    ''' <summary>The palette, opened by CBox_Load.</summary>
    Public Function Palette() As UC_CBoxMain
        If CBoxLoad.pCBoxMainUI Is Nothing OrElse CBoxLoad.pCBoxMainUI.IsDisposed Then Run("CBox_Load")
        Return CBoxLoad.pCBoxMainUI
    End Function
End Module
