<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form))
        Me.SigPlusNET1 = New Topaz.SigPlusNET()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'SigPlusNET1
        '
        Me.SigPlusNET1.Location = New System.Drawing.Point(4, 8)
        Me.SigPlusNET1.Margin = New System.Windows.Forms.Padding(4)
        Me.SigPlusNET1.Name = "SigPlusNET1"
        Me.SigPlusNET1.Size = New System.Drawing.Size(427, 136)
        Me.SigPlusNET1.TabIndex = 0
        Me.SigPlusNET1.Text = "SigPlusNET1"
        '
        'Timer1
        '
        '
        'cmdExit
        '
        Me.cmdExit.Location = New System.Drawing.Point(332, 152)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(100, 28)
        Me.cmdExit.TabIndex = 2
        Me.cmdExit.Text = "Exit"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 185)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.SigPlusNET1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Topaz Signature Pad"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SigPlusNET1 As Topaz.SigPlusNET
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdExit As System.Windows.Forms.Button

End Class
