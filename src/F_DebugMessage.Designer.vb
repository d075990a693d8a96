Namespace TORTERIO.CBox
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_DebugMessage
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.TXT_Debug = New System.Windows.Forms.TextBox()
    Me.SuspendLayout()
    '
    'TXT_Debug
    '
    Me.TXT_Debug.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TXT_Debug.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TXT_Debug.Location = New System.Drawing.Point(0, 0)
    Me.TXT_Debug.Multiline = True
    Me.TXT_Debug.Name = "TXT_Debug"
    Me.TXT_Debug.Size = New System.Drawing.Size(800, 450)
    Me.TXT_Debug.TabIndex = 0
    '
    'F_DebugMessage
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(800, 450)
    Me.Controls.Add(Me.TXT_Debug)
    Me.Name = "F_DebugMessage"
    Me.Text = "F_DebugMessage"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TXT_Debug As System.Windows.Forms.TextBox
End Class
End Namespace
