<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ViewCodeForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ViewCodeForm))
        Me.displayHTMLListBox = New System.Windows.Forms.ListBox
        Me.InstructionsLabel = New System.Windows.Forms.Label
        Me.LoadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'displayHTMLListBox
        '
        Me.displayHTMLListBox.FormattingEnabled = True
        Me.displayHTMLListBox.Location = New System.Drawing.Point(-1, 38)
        Me.displayHTMLListBox.Name = "displayHTMLListBox"
        Me.displayHTMLListBox.Size = New System.Drawing.Size(732, 446)
        Me.displayHTMLListBox.TabIndex = 1
        '
        'InstructionsLabel
        '
        Me.InstructionsLabel.AutoSize = True
        Me.InstructionsLabel.Location = New System.Drawing.Point(12, 9)
        Me.InstructionsLabel.Name = "InstructionsLabel"
        Me.InstructionsLabel.Size = New System.Drawing.Size(61, 13)
        Me.InstructionsLabel.TabIndex = 2
        Me.InstructionsLabel.Text = "Instructions"
        '
        'LoadTimer
        '
        Me.LoadTimer.Enabled = True
        Me.LoadTimer.Interval = 1000
        '
        'ViewCodeForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(731, 499)
        Me.Controls.Add(Me.InstructionsLabel)
        Me.Controls.Add(Me.displayHTMLListBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ViewCodeForm"
        Me.Text = "View HTML Code"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents displayHTMLListBox As System.Windows.Forms.ListBox
    Friend WithEvents InstructionsLabel As System.Windows.Forms.Label
    Friend WithEvents LoadTimer As System.Windows.Forms.Timer
End Class
