Namespace TORTERIO.CBox
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_SaveConfigTree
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
    Me.TXT_Message = New System.Windows.Forms.TextBox()
    Me.CMD_SavePartialTree = New System.Windows.Forms.Button()
    Me.CMD_SaveFullConfig = New System.Windows.Forms.Button()
    Me.CMD_Cancel = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.SuspendLayout()
    '
    'TXT_Message
    '
    Me.TXT_Message.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TXT_Message.BackColor = System.Drawing.SystemColors.Control
    Me.TXT_Message.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.TXT_Message.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.TXT_Message.Location = New System.Drawing.Point(124, 2)
    Me.TXT_Message.Name = "TXT_Message"
    Me.TXT_Message.ReadOnly = True
    Me.TXT_Message.Size = New System.Drawing.Size(463, 21)
    Me.TXT_Message.TabIndex = 0
    Me.TXT_Message.TabStop = False
    Me.TXT_Message.WordWrap = False
    '
    'CMD_SavePartialTree
    '
    Me.CMD_SavePartialTree.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CMD_SavePartialTree.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.CMD_SavePartialTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_SavePartialTree.Location = New System.Drawing.Point(186, 30)
    Me.CMD_SavePartialTree.Name = "CMD_SavePartialTree"
    Me.CMD_SavePartialTree.Size = New System.Drawing.Size(200, 24)
    Me.CMD_SavePartialTree.TabIndex = 1
    Me.CMD_SavePartialTree.TabStop = False
    Me.CMD_SavePartialTree.Text = "Save selected Item"
    Me.CMD_SavePartialTree.UseVisualStyleBackColor = True
    '
    'CMD_SaveFullConfig
    '
    Me.CMD_SaveFullConfig.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CMD_SaveFullConfig.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.CMD_SaveFullConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_SaveFullConfig.Location = New System.Drawing.Point(387, 30)
    Me.CMD_SaveFullConfig.Name = "CMD_SaveFullConfig"
    Me.CMD_SaveFullConfig.Size = New System.Drawing.Size(200, 24)
    Me.CMD_SaveFullConfig.TabIndex = 2
    Me.CMD_SaveFullConfig.TabStop = False
    Me.CMD_SaveFullConfig.Text = "Save ALL"
    Me.CMD_SaveFullConfig.UseVisualStyleBackColor = True
    '
    'CMD_Cancel
    '
    Me.CMD_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_Cancel.Location = New System.Drawing.Point(2, 30)
    Me.CMD_Cancel.Name = "CMD_Cancel"
    Me.CMD_Cancel.Size = New System.Drawing.Size(100, 24)
    Me.CMD_Cancel.TabIndex = 3
    Me.CMD_Cancel.TabStop = False
    Me.CMD_Cancel.Text = "Cancel"
    Me.CMD_Cancel.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.Location = New System.Drawing.Point(-1, 6)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(150, 15)
    Me.Label1.TabIndex = 4
    Me.Label1.Text = "Selected Item:"
    '
    'F_SaveConfigTree
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(588, 55)
    Me.Controls.Add(Me.TXT_Message)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.CMD_Cancel)
    Me.Controls.Add(Me.CMD_SaveFullConfig)
    Me.Controls.Add(Me.CMD_SavePartialTree)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.MinimumSize = New System.Drawing.Size(521, 94)
    Me.Name = "F_SaveConfigTree"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "F_SaveConfigTree"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents TXT_Message As System.Windows.Forms.TextBox
  Friend WithEvents CMD_SavePartialTree As System.Windows.Forms.Button
  Friend WithEvents CMD_SaveFullConfig As System.Windows.Forms.Button
  Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
