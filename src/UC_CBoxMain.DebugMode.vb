' Exposes a debug-mode flag that mirrors the debug-output checkbox and is refreshed whenever its
' checked state changes.
Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Read-only and Friend, so other code in this assembly can read the flag but not set it.
  ''' </summary>
  Friend ReadOnly Property isDebugMode() As Boolean
    Get
      Return pIsDebugMode
    End Get
  End Property

  Private Sub CHK_DebugOut_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_DebugOut.CheckedChanged
    pIsDebugMode = Me.CHK_DebugOut.Checked
  End Sub

End Class
End Namespace
