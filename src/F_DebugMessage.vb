' Shows debug messages in one shared top-most window, recreating it after it was closed, with the
' newest message above older ones.
Imports System.Windows.Forms

Namespace TORTERIO.CBox
Public Class F_DebugMessage

  Private Shared pForm As F_DebugMessage = Nothing
  Private Shared pAllText As String = ""
  '
  Friend Shared Sub addMessage(ByVal MsgStr As String)
    If pForm Is Nothing OrElse pForm.IsDisposed Then
      pForm = New F_DebugMessage
      pForm.Show()
      pForm.TopMost = True
      pAllText = "Start: " & Format(Now, "hh:mm:ss")
    End If
    pAllText = MsgStr & vbNewLine & pAllText
    pForm.TXT_Debug.Text = pAllText
    ' Lets the window repaint while the caller keeps working.
    Application.DoEvents()
  End Sub

End Class
End Namespace
