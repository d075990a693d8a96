' STAND-IN of the CAD program (not the real CAD program): "CadRunner <plug-in dll> [drawing]".
' The plug-in runs in an AppDomain of its own whose base is the plug-in's folder, as in the CAD
' program, where the plug-in's application info names its own folder and version.
Imports System.IO

Namespace StandIn
    Public Module CadRunner
        <STAThread>
        Public Function Main(args() As String) As Integer
            If args.Length < 1 Then
                Console.Error.WriteLine("usage: CadRunner <plug-in dll> [drawing]")
                Return 2
            End If
            Dim plugin As String = Path.GetFullPath(args(0))
            Dim setup As New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(plugin)}
            Dim domain As AppDomain = AppDomain.CreateDomain("CAD", Nothing, setup)
            Dim host As CadHost = DirectCast(domain.CreateInstanceFromAndUnwrap(Path.Combine(setup.ApplicationBase, "BrxMgd.dll"), GetType(CadHost).FullName), CadHost)
            host.Run(plugin, If(args.Length > 1, Path.GetFullPath(args(1)), ""))
            Return 0
        End Function
    End Module
End Namespace
