<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StartInLabel = New System.Windows.Forms.Label
        Me.StartNowButton = New System.Windows.Forms.Button
        Me.LogDisplayListBox = New System.Windows.Forms.ListBox
        Me.ConfigButton = New System.Windows.Forms.Button
        Me.CountdownTimer1 = New System.Windows.Forms.Timer(Me.components)
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.CountdownTimer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ProcessChannelsBackgroundWorker = New System.ComponentModel.BackgroundWorker
        Me.PassVarsTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StartTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'StartInLabel
        '
        Me.StartInLabel.AutoSize = True
        Me.StartInLabel.Location = New System.Drawing.Point(2, 14)
        Me.StartInLabel.Name = "StartInLabel"
        Me.StartInLabel.Size = New System.Drawing.Size(0, 13)
        Me.StartInLabel.TabIndex = 5
        '
        'StartNowButton
        '
        Me.StartNowButton.Enabled = False
        Me.StartNowButton.Location = New System.Drawing.Point(79, 7)
        Me.StartNowButton.Name = "StartNowButton"
        Me.StartNowButton.Size = New System.Drawing.Size(75, 27)
        Me.StartNowButton.TabIndex = 6
        Me.StartNowButton.Text = "Start Now"
        Me.StartNowButton.UseVisualStyleBackColor = True
        '
        'LogDisplayListBox
        '
        Me.LogDisplayListBox.FormattingEnabled = True
        Me.LogDisplayListBox.ItemHeight = 15
        Me.LogDisplayListBox.Location = New System.Drawing.Point(0, 41)
        Me.LogDisplayListBox.Name = "LogDisplayListBox"
        Me.LogDisplayListBox.Size = New System.Drawing.Size(471, 664)
        Me.LogDisplayListBox.TabIndex = 7
        '
        'ConfigButton
        '
        Me.ConfigButton.Enabled = False
        Me.ConfigButton.Location = New System.Drawing.Point(155, 7)
        Me.ConfigButton.Name = "ConfigButton"
        Me.ConfigButton.Size = New System.Drawing.Size(75, 27)
        Me.ConfigButton.TabIndex = 10
        Me.ConfigButton.Text = "Config"
        Me.ConfigButton.UseVisualStyleBackColor = True
        '
        'CountdownTimer1
        '
        Me.CountdownTimer1.Interval = 1000
        '
        'VersionLabel
        '
        Me.VersionLabel.Location = New System.Drawing.Point(236, 9)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(142, 13)
        Me.VersionLabel.TabIndex = 44
        Me.VersionLabel.Text = "Version"
        '
        'CountdownTimer2
        '
        Me.CountdownTimer2.Interval = 1000
        '
        'PassVarsTimer
        '
        Me.PassVarsTimer.Enabled = True
        Me.PassVarsTimer.Interval = 500
        '
        'StartTimer
        '
        Me.StartTimer.Interval = 1000
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 666)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.ConfigButton)
        Me.Controls.Add(Me.LogDisplayListBox)
        Me.Controls.Add(Me.StartNowButton)
        Me.Controls.Add(Me.StartInLabel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "STSnzXML"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StartInLabel As System.Windows.Forms.Label
    Friend WithEvents StartNowButton As System.Windows.Forms.Button
    Friend WithEvents LogDisplayListBox As System.Windows.Forms.ListBox
    Friend WithEvents ConfigButton As System.Windows.Forms.Button
    Friend WithEvents CountdownTimer1 As System.Windows.Forms.Timer
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents CountdownTimer2 As System.Windows.Forms.Timer
    Friend WithEvents ProcessChannelsBackgroundWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents PassVarsTimer As System.Windows.Forms.Timer
    Friend WithEvents StartTimer As System.Windows.Forms.Timer


End Class
