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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ConfigurationFileNameLabel = New System.Windows.Forms.Label
        Me.ConfigurationFileNameTextbox = New MedicsRequiredLibrary.RequiredTextboxControl
        Me.ConfigurationFileNameBrowseButton = New System.Windows.Forms.Button
        Me.ServerAddressLabel = New System.Windows.Forms.Label
        Me.ServerAddressTextbox = New MedicsRequiredLibrary.RequiredTextboxControl
        Me.ServerPortLabel = New System.Windows.Forms.Label
        Me.LocalPortLabel = New System.Windows.Forms.Label
        Me.ServerPortNumberbox = New MedicsRequiredLibrary.RequiredIntegerControl
        Me.LocalPortNumberbox = New MedicsRequiredLibrary.RequiredIntegerControl
        Me.SaveButton = New System.Windows.Forms.Button
        Me.ExitButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ConfigurationFileNameLabel
        '
        Me.ConfigurationFileNameLabel.Location = New System.Drawing.Point(12, 9)
        Me.ConfigurationFileNameLabel.Name = "ConfigurationFileNameLabel"
        Me.ConfigurationFileNameLabel.Size = New System.Drawing.Size(124, 20)
        Me.ConfigurationFileNameLabel.TabIndex = 0
        Me.ConfigurationFileNameLabel.Text = "Configuration File Name"
        Me.ConfigurationFileNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ConfigurationFileNameTextbox
        '
        Me.ConfigurationFileNameTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConfigurationFileNameTextbox.AutoselectEnabled = True
        Me.ConfigurationFileNameTextbox.Location = New System.Drawing.Point(142, 9)
        Me.ConfigurationFileNameTextbox.Name = "ConfigurationFileNameTextbox"
        Me.ConfigurationFileNameTextbox.RequiredBackcolor = System.Drawing.Color.Aqua
        Me.ConfigurationFileNameTextbox.RequiredDisplayName = "Configuration File Name"
        Me.ConfigurationFileNameTextbox.RequiredEnabled = True
        Me.ConfigurationFileNameTextbox.Size = New System.Drawing.Size(380, 20)
        Me.ConfigurationFileNameTextbox.TabIndex = 1
        '
        'ConfigurationFileNameBrowseButton
        '
        Me.ConfigurationFileNameBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConfigurationFileNameBrowseButton.Location = New System.Drawing.Point(528, 9)
        Me.ConfigurationFileNameBrowseButton.Name = "ConfigurationFileNameBrowseButton"
        Me.ConfigurationFileNameBrowseButton.Size = New System.Drawing.Size(28, 20)
        Me.ConfigurationFileNameBrowseButton.TabIndex = 2
        Me.ConfigurationFileNameBrowseButton.Text = "..."
        Me.ConfigurationFileNameBrowseButton.UseVisualStyleBackColor = True
        '
        'ServerAddressLabel
        '
        Me.ServerAddressLabel.Location = New System.Drawing.Point(12, 41)
        Me.ServerAddressLabel.Name = "ServerAddressLabel"
        Me.ServerAddressLabel.Size = New System.Drawing.Size(124, 20)
        Me.ServerAddressLabel.TabIndex = 3
        Me.ServerAddressLabel.Text = "Server Address"
        Me.ServerAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ServerAddressTextbox
        '
        Me.ServerAddressTextbox.AutoselectEnabled = True
        Me.ServerAddressTextbox.Location = New System.Drawing.Point(142, 42)
        Me.ServerAddressTextbox.Name = "ServerAddressTextbox"
        Me.ServerAddressTextbox.RequiredBackcolor = System.Drawing.Color.Aqua
        Me.ServerAddressTextbox.RequiredDisplayName = "Server Address"
        Me.ServerAddressTextbox.RequiredEnabled = True
        Me.ServerAddressTextbox.Size = New System.Drawing.Size(166, 20)
        Me.ServerAddressTextbox.TabIndex = 4
        '
        'ServerPortLabel
        '
        Me.ServerPortLabel.Location = New System.Drawing.Point(12, 67)
        Me.ServerPortLabel.Name = "ServerPortLabel"
        Me.ServerPortLabel.Size = New System.Drawing.Size(124, 20)
        Me.ServerPortLabel.TabIndex = 5
        Me.ServerPortLabel.Text = "Server Port"
        Me.ServerPortLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LocalPortLabel
        '
        Me.LocalPortLabel.Location = New System.Drawing.Point(12, 93)
        Me.LocalPortLabel.Name = "LocalPortLabel"
        Me.LocalPortLabel.Size = New System.Drawing.Size(124, 20)
        Me.LocalPortLabel.TabIndex = 7
        Me.LocalPortLabel.Text = "LocalPort"
        Me.LocalPortLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ServerPortNumberbox
        '
        Me.ServerPortNumberbox.AutoselectEnabled = True
        Me.ServerPortNumberbox.Location = New System.Drawing.Point(142, 68)
        Me.ServerPortNumberbox.Name = "ServerPortNumberbox"
        Me.ServerPortNumberbox.RangeMaximum = 65535
        Me.ServerPortNumberbox.RangeMessageEnabled = False
        Me.ServerPortNumberbox.RangeMinimum = 5000
        Me.ServerPortNumberbox.RequiredBackcolor = System.Drawing.Color.Aqua
        Me.ServerPortNumberbox.RequiredDisplayName = "Server Port"
        Me.ServerPortNumberbox.RequiredEnabled = True
        Me.ServerPortNumberbox.Size = New System.Drawing.Size(53, 20)
        Me.ServerPortNumberbox.TabIndex = 6
        Me.ServerPortNumberbox.Text = "5000"
        Me.ServerPortNumberbox.Value = 5000
        '
        'LocalPortNumberbox
        '
        Me.LocalPortNumberbox.AutoselectEnabled = True
        Me.LocalPortNumberbox.Location = New System.Drawing.Point(142, 94)
        Me.LocalPortNumberbox.Name = "LocalPortNumberbox"
        Me.LocalPortNumberbox.RangeMaximum = 65535
        Me.LocalPortNumberbox.RangeMessageEnabled = False
        Me.LocalPortNumberbox.RangeMinimum = 5000
        Me.LocalPortNumberbox.RequiredBackcolor = System.Drawing.Color.Aqua
        Me.LocalPortNumberbox.RequiredDisplayName = "Local Port"
        Me.LocalPortNumberbox.RequiredEnabled = True
        Me.LocalPortNumberbox.Size = New System.Drawing.Size(53, 20)
        Me.LocalPortNumberbox.TabIndex = 8
        Me.LocalPortNumberbox.Text = "5000"
        Me.LocalPortNumberbox.Value = 5000
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Image = My.Resources.ButtonSave
        Me.SaveButton.Location = New System.Drawing.Point(499, 133)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(23, 23)
        Me.SaveButton.TabIndex = 9
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'ExitButton
        '
        Me.ExitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ExitButton.Image = My.Resources.ButtonCancel
        Me.ExitButton.Location = New System.Drawing.Point(533, 133)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(23, 23)
        Me.ExitButton.TabIndex = 10
        Me.ExitButton.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ExitButton
        Me.ClientSize = New System.Drawing.Size(568, 168)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.LocalPortNumberbox)
        Me.Controls.Add(Me.ServerPortNumberbox)
        Me.Controls.Add(Me.LocalPortLabel)
        Me.Controls.Add(Me.ServerPortLabel)
        Me.Controls.Add(Me.ServerAddressTextbox)
        Me.Controls.Add(Me.ServerAddressLabel)
        Me.Controls.Add(Me.ConfigurationFileNameBrowseButton)
        Me.Controls.Add(Me.ConfigurationFileNameTextbox)
        Me.Controls.Add(Me.ConfigurationFileNameLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(362, 162)
        Me.Name = "MainForm"
        Me.Text = "SSL Configuration Utility"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ConfigurationFileNameLabel As System.Windows.Forms.Label
    Friend WithEvents ConfigurationFileNameTextbox As MedicsRequiredLibrary.RequiredTextboxControl
    Friend WithEvents ConfigurationFileNameBrowseButton As System.Windows.Forms.Button
    Friend WithEvents ServerAddressLabel As System.Windows.Forms.Label
    Friend WithEvents ServerAddressTextbox As MedicsRequiredLibrary.RequiredTextboxControl
    Friend WithEvents ServerPortLabel As System.Windows.Forms.Label
    Friend WithEvents LocalPortLabel As System.Windows.Forms.Label
    Friend WithEvents ServerPortNumberbox As MedicsRequiredLibrary.RequiredIntegerControl
    Friend WithEvents LocalPortNumberbox As MedicsRequiredLibrary.RequiredIntegerControl
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button
End Class
