' Asks whether to save the whole configuration or only the selected tree node, with German or
' English button texts chosen by the language code. ShowForm disposes any earlier dialog, shows a
' fresh one modally, and returns the code that the clicked save button stored on that instance.
Namespace TORTERIO.CBox
Public Class F_SaveConfigTree

  Private Shared pAppForm As F_SaveConfigTree

  Private Sub F_SaveConfigTree_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Any language code starting with DE, in any letter case, gets the German texts.
    If CBoxBase.LanguageCodeShort.ToUpper().StartsWith("DE") Then
      Label1.Text = "Selektierter Knoten:"
      CMD_SaveFullConfig.Text = "Speichern ALLES"
      CMD_SavePartialTree.Text = "Speichern selektierter Knoten"
      CMD_Cancel.Text = "Abbruch"
    Else
      Label1.Text = "Selected item:"
      CMD_SaveFullConfig.Text = "Save ALL"
      CMD_SavePartialTree.Text = "Save selected Item"
      CMD_Cancel.Text = "Cancel"
    End If
  End Sub

  ''' <summary>
  ''' Returns 1 for save all, 2 for the selected node, and -1 when the dialog closes with any result
  ''' other than OK.
  ''' </summary>
  Public Shared Function ShowForm(ByVal NodeSelectedText As String) As Integer
    ' zeigt den Dialog an
    Dim pSelectedButton As Integer = -1
    If pAppForm IsNot Nothing Then
      If Not pAppForm.IsDisposed Then pAppForm.Dispose()
    End If
    pAppForm = New F_SaveConfigTree
    pAppForm.TXT_Message.Text = NodeSelectedText
    pAppForm.pSelectedButton = -1     ' Nothing gewählt

    If pAppForm.ShowDialog() = DialogResult.OK Then
      pSelectedButton = pAppForm.pSelectedButton
    End If

    Return pSelectedButton

  End Function

  Private pSelectedButton As Integer = -1

  Private Sub CMD_SavePartialTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_SavePartialTree.Click
    pSelectedButton = 2
  End Sub
  Private Sub CMD_SaveFullConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_SaveFullConfig.Click
    pSelectedButton = 1
  End Sub
End Class
End Namespace
