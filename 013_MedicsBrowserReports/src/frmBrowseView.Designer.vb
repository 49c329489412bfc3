<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowseView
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBrowseView))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.WB = New System.Windows.Forms.WebBrowser
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmdTools = New System.Windows.Forms.Button
        Me.mnuSettings = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPremMaxNumber = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuPremLocation = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdDebug = New System.Windows.Forms.Button
        Me.cmdPreview = New System.Windows.Forms.Button
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdExit = New System.Windows.Forms.Button
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.mnuSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.WB)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(524, 283)
        Me.Panel1.TabIndex = 1
        '
        'WB
        '
        Me.WB.Location = New System.Drawing.Point(108, 13)
        Me.WB.Margin = New System.Windows.Forms.Padding(2)
        Me.WB.MinimumSize = New System.Drawing.Size(15, 16)
        Me.WB.Name = "WB"
        Me.WB.Size = New System.Drawing.Size(282, 203)
        Me.WB.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.cmdTools)
        Me.Panel2.Controls.Add(Me.cmdDebug)
        Me.Panel2.Controls.Add(Me.cmdPreview)
        Me.Panel2.Controls.Add(Me.cmdPrint)
        Me.Panel2.Controls.Add(Me.cmdExit)
        Me.Panel2.Location = New System.Drawing.Point(3, 292)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(524, 32)
        Me.Panel2.TabIndex = 4
        '
        'cmdTools
        '
        Me.cmdTools.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTools.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdTools.ContextMenuStrip = Me.mnuSettings
        Me.cmdTools.Image = My.Resources.Resources.Tools2
        Me.cmdTools.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdTools.Location = New System.Drawing.Point(9, 6)
        Me.cmdTools.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdTools.Name = "cmdTools"
        Me.cmdTools.Size = New System.Drawing.Size(21, 23)
        Me.cmdTools.TabIndex = 10
        Me.ToolTips.SetToolTip(Me.cmdTools, "Settings and Preferences")
        Me.cmdTools.UseVisualStyleBackColor = False
        '
        'mnuSettings
        '
        Me.mnuSettings.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPremMaxNumber, Me.mnuPremLocation})
        Me.mnuSettings.Name = "ContextMenuStrip1"
        Me.mnuSettings.Size = New System.Drawing.Size(267, 48)
        '
        'mnuPremMaxNumber
        '
        Me.mnuPremMaxNumber.Name = "mnuPremMaxNumber"
        Me.mnuPremMaxNumber.Size = New System.Drawing.Size(266, 22)
        Me.mnuPremMaxNumber.Text = "Max number of Premier modules allowed"
        '
        'mnuPremLocation
        '
        Me.mnuPremLocation.Name = "mnuPremLocation"
        Me.mnuPremLocation.Size = New System.Drawing.Size(266, 22)
        Me.mnuPremLocation.Text = "Locate Premier"
        '
        'cmdDebug
        '
        Me.cmdDebug.BackColor = System.Drawing.Color.LightGoldenrodYellow
        Me.cmdDebug.Location = New System.Drawing.Point(57, 8)
        Me.cmdDebug.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdDebug.Name = "cmdDebug"
        Me.cmdDebug.Size = New System.Drawing.Size(39, 20)
        Me.cmdDebug.TabIndex = 9
        Me.cmdDebug.Text = "DBG"
        Me.ToolTips.SetToolTip(Me.cmdDebug, "DEBUG mode only")
        Me.cmdDebug.UseVisualStyleBackColor = False
        '
        'cmdPreview
        '
        Me.cmdPreview.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPreview.Location = New System.Drawing.Point(236, 6)
        Me.cmdPreview.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(87, 23)
        Me.cmdPreview.TabIndex = 8
        Me.cmdPreview.Text = "Print Preview"
        Me.cmdPreview.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Location = New System.Drawing.Point(334, 6)
        Me.cmdPrint.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(87, 23)
        Me.cmdPrint.TabIndex = 7
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.Location = New System.Drawing.Point(431, 6)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(87, 23)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'frmBrowseView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(529, 325)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmBrowseView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Medics Report"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.mnuSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents WB As System.Windows.Forms.WebBrowser
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents cmdDebug As System.Windows.Forms.Button
    Friend WithEvents cmdTools As System.Windows.Forms.Button
    Friend WithEvents mnuSettings As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuPremLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPremMaxNumber As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
End Class
