<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfigForm))
        Me.SearchLabel = New System.Windows.Forms.Label
        Me.SearchTextBox = New System.Windows.Forms.TextBox
        Me.SaveButton = New System.Windows.Forms.Button
        Me.VersionLabel = New System.Windows.Forms.Label
        Me.MainWebLinkLabel = New System.Windows.Forms.LinkLabel
        Me.IconTextBox = New System.Windows.Forms.TextBox
        Me.IconLabel = New System.Windows.Forms.Label
        Me.NameTextBox = New System.Windows.Forms.TextBox
        Me.IDTextBox = New System.Windows.Forms.TextBox
        Me.CustomHeaderLabel = New System.Windows.Forms.Label
        Me.IDLabel = New System.Windows.Forms.Label
        Me.NameLabel = New System.Windows.Forms.Label
        Me.SelectedLabel = New System.Windows.Forms.Label
        Me.AvailableLabel = New System.Windows.Forms.Label
        Me.daysComboBox = New System.Windows.Forms.ComboBox
        Me.DaysLabel = New System.Windows.Forms.Label
        Me.typeComboBox = New System.Windows.Forms.ComboBox
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.ChannelsAvailableListBox = New System.Windows.Forms.ListBox
        Me.ChannelsSelectedListBox = New System.Windows.Forms.ListBox
        Me.SourceLabel = New System.Windows.Forms.Label
        Me.SourceComboBox = New System.Windows.Forms.ComboBox
        Me.ViewCodeButton = New System.Windows.Forms.Button
        Me.ShortMessageLabel = New System.Windows.Forms.Label
        Me.ShortMessageTimer = New System.Windows.Forms.Timer(Me.components)
        Me.NewButton = New System.Windows.Forms.Button
        Me.DelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'SearchLabel
        '
        Me.SearchLabel.AutoSize = True
        Me.SearchLabel.Location = New System.Drawing.Point(84, 415)
        Me.SearchLabel.Name = "SearchLabel"
        Me.SearchLabel.Size = New System.Drawing.Size(44, 13)
        Me.SearchLabel.TabIndex = 47
        Me.SearchLabel.Text = "Search:"
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Location = New System.Drawing.Point(136, 411)
        Me.SearchTextBox.Name = "SearchTextBox"
        Me.SearchTextBox.Size = New System.Drawing.Size(141, 20)
        Me.SearchTextBox.TabIndex = 46
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(219, 472)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(58, 23)
        Me.SaveButton.TabIndex = 45
        Me.SaveButton.Text = "Save"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.Location = New System.Drawing.Point(232, 33)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(14, 13)
        Me.VersionLabel.TabIndex = 43
        Me.VersionLabel.Text = "V"
        '
        'MainWebLinkLabel
        '
        Me.MainWebLinkLabel.AutoSize = True
        Me.MainWebLinkLabel.Location = New System.Drawing.Point(15, 477)
        Me.MainWebLinkLabel.Name = "MainWebLinkLabel"
        Me.MainWebLinkLabel.Size = New System.Drawing.Size(120, 13)
        Me.MainWebLinkLabel.TabIndex = 42
        Me.MainWebLinkLabel.TabStop = True
        Me.MainWebLinkLabel.Text = "http://www.google.com"
        '
        'IconTextBox
        '
        Me.IconTextBox.Location = New System.Drawing.Point(47, 386)
        Me.IconTextBox.Name = "IconTextBox"
        Me.IconTextBox.Size = New System.Drawing.Size(230, 20)
        Me.IconTextBox.TabIndex = 41
        '
        'IconLabel
        '
        Me.IconLabel.AutoSize = True
        Me.IconLabel.Location = New System.Drawing.Point(15, 389)
        Me.IconLabel.Name = "IconLabel"
        Me.IconLabel.Size = New System.Drawing.Size(31, 13)
        Me.IconLabel.TabIndex = 40
        Me.IconLabel.Text = "Icon:"
        '
        'NameTextBox
        '
        Me.NameTextBox.Location = New System.Drawing.Point(131, 360)
        Me.NameTextBox.Name = "NameTextBox"
        Me.NameTextBox.Size = New System.Drawing.Size(146, 20)
        Me.NameTextBox.TabIndex = 39
        '
        'IDTextBox
        '
        Me.IDTextBox.Location = New System.Drawing.Point(47, 412)
        Me.IDTextBox.Name = "IDTextBox"
        Me.IDTextBox.Size = New System.Drawing.Size(31, 20)
        Me.IDTextBox.TabIndex = 38
        '
        'CustomHeaderLabel
        '
        Me.CustomHeaderLabel.AutoSize = True
        Me.CustomHeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.CustomHeaderLabel.Location = New System.Drawing.Point(49, 337)
        Me.CustomHeaderLabel.Name = "CustomHeaderLabel"
        Me.CustomHeaderLabel.Size = New System.Drawing.Size(190, 20)
        Me.CustomHeaderLabel.TabIndex = 37
        Me.CustomHeaderLabel.Text = "Custom Channel Settings"
        '
        'IDLabel
        '
        Me.IDLabel.AutoSize = True
        Me.IDLabel.Location = New System.Drawing.Point(23, 415)
        Me.IDLabel.Name = "IDLabel"
        Me.IDLabel.Size = New System.Drawing.Size(21, 13)
        Me.IDLabel.TabIndex = 36
        Me.IDLabel.Text = "ID:"
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Location = New System.Drawing.Point(92, 361)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Size = New System.Drawing.Size(38, 13)
        Me.NameLabel.TabIndex = 35
        Me.NameLabel.Text = "Name:"
        '
        'SelectedLabel
        '
        Me.SelectedLabel.AutoSize = True
        Me.SelectedLabel.Location = New System.Drawing.Point(145, 33)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Size = New System.Drawing.Size(49, 13)
        Me.SelectedLabel.TabIndex = 34
        Me.SelectedLabel.Text = "Selected"
        '
        'AvailableLabel
        '
        Me.AvailableLabel.AutoSize = True
        Me.AvailableLabel.Location = New System.Drawing.Point(10, 33)
        Me.AvailableLabel.Name = "AvailableLabel"
        Me.AvailableLabel.Size = New System.Drawing.Size(50, 13)
        Me.AvailableLabel.TabIndex = 33
        Me.AvailableLabel.Text = "Available"
        '
        'daysComboBox
        '
        Me.daysComboBox.FormattingEnabled = True
        Me.daysComboBox.Location = New System.Drawing.Point(240, 5)
        Me.daysComboBox.Name = "daysComboBox"
        Me.daysComboBox.Size = New System.Drawing.Size(40, 21)
        Me.daysComboBox.TabIndex = 30
        '
        'DaysLabel
        '
        Me.DaysLabel.AutoSize = True
        Me.DaysLabel.Location = New System.Drawing.Point(200, 8)
        Me.DaysLabel.Name = "DaysLabel"
        Me.DaysLabel.Size = New System.Drawing.Size(34, 13)
        Me.DaysLabel.TabIndex = 29
        Me.DaysLabel.Text = "Days:"
        '
        'typeComboBox
        '
        Me.typeComboBox.FormattingEnabled = True
        Me.typeComboBox.Location = New System.Drawing.Point(75, 5)
        Me.typeComboBox.Name = "typeComboBox"
        Me.typeComboBox.Size = New System.Drawing.Size(119, 21)
        Me.typeComboBox.TabIndex = 28
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Location = New System.Drawing.Point(10, 8)
        Me.TypeLabel.Name = "TypeLabel"
        Me.TypeLabel.Size = New System.Drawing.Size(59, 13)
        Me.TypeLabel.TabIndex = 27
        Me.TypeLabel.Text = "PVR Type:"
        '
        'ChannelsAvailableListBox
        '
        Me.ChannelsAvailableListBox.FormattingEnabled = True
        Me.ChannelsAvailableListBox.Location = New System.Drawing.Point(6, 51)
        Me.ChannelsAvailableListBox.Name = "ChannelsAvailableListBox"
        Me.ChannelsAvailableListBox.Size = New System.Drawing.Size(136, 277)
        Me.ChannelsAvailableListBox.Sorted = True
        Me.ChannelsAvailableListBox.TabIndex = 31
        '
        'ChannelsSelectedListBox
        '
        Me.ChannelsSelectedListBox.FormattingEnabled = True
        Me.ChannelsSelectedListBox.Location = New System.Drawing.Point(148, 51)
        Me.ChannelsSelectedListBox.Name = "ChannelsSelectedListBox"
        Me.ChannelsSelectedListBox.Size = New System.Drawing.Size(132, 277)
        Me.ChannelsSelectedListBox.Sorted = True
        Me.ChannelsSelectedListBox.TabIndex = 32
        '
        'SourceLabel
        '
        Me.SourceLabel.AutoSize = True
        Me.SourceLabel.Location = New System.Drawing.Point(15, 444)
        Me.SourceLabel.Name = "SourceLabel"
        Me.SourceLabel.Size = New System.Drawing.Size(44, 13)
        Me.SourceLabel.TabIndex = 48
        Me.SourceLabel.Text = "Source:"
        '
        'SourceComboBox
        '
        Me.SourceComboBox.FormattingEnabled = True
        Me.SourceComboBox.Location = New System.Drawing.Point(65, 441)
        Me.SourceComboBox.Name = "SourceComboBox"
        Me.SourceComboBox.Size = New System.Drawing.Size(119, 21)
        Me.SourceComboBox.TabIndex = 49
        '
        'ViewCodeButton
        '
        Me.ViewCodeButton.Location = New System.Drawing.Point(202, 439)
        Me.ViewCodeButton.Name = "ViewCodeButton"
        Me.ViewCodeButton.Size = New System.Drawing.Size(75, 23)
        Me.ViewCodeButton.TabIndex = 50
        Me.ViewCodeButton.Text = "View Code"
        Me.ViewCodeButton.UseVisualStyleBackColor = True
        '
        'ShortMessageLabel
        '
        Me.ShortMessageLabel.AutoSize = True
        Me.ShortMessageLabel.Location = New System.Drawing.Point(148, 476)
        Me.ShortMessageLabel.Name = "ShortMessageLabel"
        Me.ShortMessageLabel.Size = New System.Drawing.Size(75, 13)
        Me.ShortMessageLabel.TabIndex = 51
        Me.ShortMessageLabel.Text = "ShortMessage"
        '
        'ShortMessageTimer
        '
        Me.ShortMessageTimer.Interval = 1000
        '
        'NewButton
        '
        Me.NewButton.Location = New System.Drawing.Point(12, 357)
        Me.NewButton.Name = "NewButton"
        Me.NewButton.Size = New System.Drawing.Size(37, 23)
        Me.NewButton.TabIndex = 52
        Me.NewButton.Text = "Add"
        Me.NewButton.UseVisualStyleBackColor = True
        '
        'DelButton
        '
        Me.DelButton.Location = New System.Drawing.Point(54, 357)
        Me.DelButton.Name = "DelButton"
        Me.DelButton.Size = New System.Drawing.Size(37, 23)
        Me.DelButton.TabIndex = 53
        Me.DelButton.Text = "Del"
        Me.DelButton.UseVisualStyleBackColor = True
        '
        'ConfigForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(290, 504)
        Me.Controls.Add(Me.DelButton)
        Me.Controls.Add(Me.NewButton)
        Me.Controls.Add(Me.ViewCodeButton)
        Me.Controls.Add(Me.SourceComboBox)
        Me.Controls.Add(Me.SourceLabel)
        Me.Controls.Add(Me.SearchLabel)
        Me.Controls.Add(Me.SearchTextBox)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.MainWebLinkLabel)
        Me.Controls.Add(Me.IconTextBox)
        Me.Controls.Add(Me.IconLabel)
        Me.Controls.Add(Me.NameTextBox)
        Me.Controls.Add(Me.IDTextBox)
        Me.Controls.Add(Me.CustomHeaderLabel)
        Me.Controls.Add(Me.IDLabel)
        Me.Controls.Add(Me.NameLabel)
        Me.Controls.Add(Me.SelectedLabel)
        Me.Controls.Add(Me.AvailableLabel)
        Me.Controls.Add(Me.daysComboBox)
        Me.Controls.Add(Me.DaysLabel)
        Me.Controls.Add(Me.typeComboBox)
        Me.Controls.Add(Me.TypeLabel)
        Me.Controls.Add(Me.ChannelsAvailableListBox)
        Me.Controls.Add(Me.ChannelsSelectedListBox)
        Me.Controls.Add(Me.ShortMessageLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ConfigForm"
        Me.Text = "Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SearchLabel As System.Windows.Forms.Label
    Friend WithEvents SearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents MainWebLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents IconTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IconLabel As System.Windows.Forms.Label
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents IDTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CustomHeaderLabel As System.Windows.Forms.Label
    Friend WithEvents IDLabel As System.Windows.Forms.Label
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedLabel As System.Windows.Forms.Label
    Friend WithEvents AvailableLabel As System.Windows.Forms.Label
    Friend WithEvents daysComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DaysLabel As System.Windows.Forms.Label
    Friend WithEvents typeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents ChannelsAvailableListBox As System.Windows.Forms.ListBox
    Friend WithEvents ChannelsSelectedListBox As System.Windows.Forms.ListBox
    Friend WithEvents SourceLabel As System.Windows.Forms.Label
    Friend WithEvents SourceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ViewCodeButton As System.Windows.Forms.Button
    Friend WithEvents ShortMessageLabel As System.Windows.Forms.Label
    Friend WithEvents ShortMessageTimer As System.Windows.Forms.Timer
    Friend WithEvents NewButton As System.Windows.Forms.Button
    Friend WithEvents DelButton As System.Windows.Forms.Button
End Class
