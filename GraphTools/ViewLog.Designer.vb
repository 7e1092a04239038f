<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ViewLog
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
        Me.Graph = New ZedGraph.ZedGraphControl
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.ch_showpoints = New System.Windows.Forms.CheckBox
        Me.btn_save = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.chk_show_line = New System.Windows.Forms.CheckBox
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Graph
        '
        Me.Graph.Location = New System.Drawing.Point(0, 0)
        Me.Graph.Name = "Graph"
        Me.Graph.ScrollGrace = 0
        Me.Graph.ScrollMaxX = 0
        Me.Graph.ScrollMaxY = 0
        Me.Graph.ScrollMaxY2 = 0
        Me.Graph.ScrollMinX = 0
        Me.Graph.ScrollMinY = 0
        Me.Graph.ScrollMinY2 = 0
        Me.Graph.Size = New System.Drawing.Size(544, 300)
        Me.Graph.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.TextBox1.Location = New System.Drawing.Point(550, 0)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(284, 357)
        Me.TextBox1.TabIndex = 1
        '
        'ch_showpoints
        '
        Me.ch_showpoints.AutoSize = True
        Me.ch_showpoints.Location = New System.Drawing.Point(12, 306)
        Me.ch_showpoints.Name = "ch_showpoints"
        Me.ch_showpoints.Size = New System.Drawing.Size(85, 17)
        Me.ch_showpoints.TabIndex = 2
        Me.ch_showpoints.Text = "Show Points"
        Me.ch_showpoints.UseVisualStyleBackColor = True
        '
        'btn_save
        '
        Me.btn_save.Location = New System.Drawing.Point(474, 306)
        Me.btn_save.Name = "btn_save"
        Me.btn_save.Size = New System.Drawing.Size(70, 25)
        Me.btn_save.TabIndex = 3
        Me.btn_save.Text = "Save"
        Me.btn_save.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(393, 308)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Customize"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 335)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(550, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(101, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusXY"
        '
        'chk_show_line
        '
        Me.chk_show_line.AutoSize = True
        Me.chk_show_line.Location = New System.Drawing.Point(103, 306)
        Me.chk_show_line.Name = "chk_show_line"
        Me.chk_show_line.Size = New System.Drawing.Size(76, 17)
        Me.chk_show_line.TabIndex = 6
        Me.chk_show_line.Text = "Show Line"
        Me.chk_show_line.UseVisualStyleBackColor = True
        '
        'ViewLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(834, 357)
        Me.Controls.Add(Me.chk_show_line)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btn_save)
        Me.Controls.Add(Me.ch_showpoints)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Graph)
        Me.Name = "ViewLog"
        Me.Text = "ViewLog"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Graph As ZedGraph.ZedGraphControl
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ch_showpoints As System.Windows.Forms.CheckBox
    Friend WithEvents btn_save As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents chk_show_line As System.Windows.Forms.CheckBox
End Class
