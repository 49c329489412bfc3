<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateSelectionForm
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
        Me.OKButton = New System.Windows.Forms.Button
        Me.CancelFormButton = New System.Windows.Forms.Button
        Me.DateSelectionPanel = New System.Windows.Forms.Panel
        Me.DateSelectionCalendar = New System.Windows.Forms.MonthCalendar
        Me.DateSelectionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'OKButton
        '
        Me.OKButton.Image = My.Resources.Resources.ButtonOK
        Me.OKButton.Location = New System.Drawing.Point(124, 157)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(24, 24)
        Me.OKButton.TabIndex = 1
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'CancelFormButton
        '
        Me.CancelFormButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelFormButton.Image = My.Resources.Resources.ButtonCancel
        Me.CancelFormButton.Location = New System.Drawing.Point(154, 157)
        Me.CancelFormButton.Name = "CancelFormButton"
        Me.CancelFormButton.Size = New System.Drawing.Size(24, 24)
        Me.CancelFormButton.TabIndex = 2
        Me.CancelFormButton.UseVisualStyleBackColor = True
        '
        'DateSelectionPanel
        '
        Me.DateSelectionPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DateSelectionPanel.Controls.Add(Me.OKButton)
        Me.DateSelectionPanel.Controls.Add(Me.CancelFormButton)
        Me.DateSelectionPanel.Controls.Add(Me.DateSelectionCalendar)
        Me.DateSelectionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DateSelectionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DateSelectionPanel.Name = "DateSelectionPanel"
        Me.DateSelectionPanel.Size = New System.Drawing.Size(180, 184)
        Me.DateSelectionPanel.TabIndex = 0
        '
        'DateSelectionCalendar
        '
        Me.DateSelectionCalendar.Dock = System.Windows.Forms.DockStyle.Top
        Me.DateSelectionCalendar.Location = New System.Drawing.Point(0, 0)
        Me.DateSelectionCalendar.Name = "DateSelectionCalendar"
        Me.DateSelectionCalendar.TabIndex = 0
        '
        'DateSelectionForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CancelFormButton
        Me.ClientSize = New System.Drawing.Size(180, 184)
        Me.Controls.Add(Me.DateSelectionPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "DateSelectionForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.DateSelectionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DateSelectionPanel As System.Windows.Forms.Panel
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelFormButton As System.Windows.Forms.Button
    Friend WithEvents DateSelectionCalendar As System.Windows.Forms.MonthCalendar

End Class
