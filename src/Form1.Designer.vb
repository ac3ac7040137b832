<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PhotographierToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AuPremierPlanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ALarrièrePlanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AideProportionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(38, 18)
        Me.PictureBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(60, 54)
        Me.PictureBox2.TabIndex = 8
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(570, 282)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PhotographierToolStripMenuItem, Me.ToolStripSeparator1, Me.AuPremierPlanToolStripMenuItem, Me.ALarrièrePlanToolStripMenuItem, Me.ToolStripSeparator2, Me.AideProportionsToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(219, 120)
        '
        'PhotographierToolStripMenuItem
        '
        Me.PhotographierToolStripMenuItem.Image = My.Resources.Resources.photo
        Me.PhotographierToolStripMenuItem.Name = "PhotographierToolStripMenuItem"
        Me.PhotographierToolStripMenuItem.Size = New System.Drawing.Size(218, 26)
        Me.PhotographierToolStripMenuItem.Text = "Photographier"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(215, 6)
        '
        'AuPremierPlanToolStripMenuItem
        '
        Me.AuPremierPlanToolStripMenuItem.Checked = True
        Me.AuPremierPlanToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AuPremierPlanToolStripMenuItem.Name = "AuPremierPlanToolStripMenuItem"
        Me.AuPremierPlanToolStripMenuItem.Size = New System.Drawing.Size(218, 26)
        Me.AuPremierPlanToolStripMenuItem.Text = "Au premier plan"
        '
        'ALarrièrePlanToolStripMenuItem
        '
        Me.ALarrièrePlanToolStripMenuItem.Checked = True
        Me.ALarrièrePlanToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ALarrièrePlanToolStripMenuItem.Name = "ALarrièrePlanToolStripMenuItem"
        Me.ALarrièrePlanToolStripMenuItem.Size = New System.Drawing.Size(218, 26)
        Me.ALarrièrePlanToolStripMenuItem.Text = "A l'arrière plan"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(215, 6)
        '
        'AideProportionsToolStripMenuItem
        '
        Me.AideProportionsToolStripMenuItem.Image = CType(resources.GetObject("AideProportionsToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AideProportionsToolStripMenuItem.Name = "AideProportionsToolStripMenuItem"
        Me.AideProportionsToolStripMenuItem.Size = New System.Drawing.Size(218, 26)
        Me.AideProportionsToolStripMenuItem.Text = "Aide : Proportions"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 282)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = " Webcam"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PhotographierToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AuPremierPlanToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ALarrièrePlanToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AideProportionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
