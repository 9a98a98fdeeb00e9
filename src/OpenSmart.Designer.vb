<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenSmart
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.C1FlexGridOpen = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.open = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CheckedOut = New System.Windows.Forms.ComboBox
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.pmList = New System.Windows.Forms.ComboBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.searchbox = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        CType(Me.C1FlexGridOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.C1FlexGridOpen)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 76)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(823, 401)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        '
        'C1FlexGridOpen
        '
        Me.C1FlexGridOpen.AllowEditing = False
        Me.C1FlexGridOpen.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.C1FlexGridOpen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1FlexGridOpen.Location = New System.Drawing.Point(3, 16)
        Me.C1FlexGridOpen.Name = "C1FlexGridOpen"
        Me.C1FlexGridOpen.Rows.DefaultSize = 17
        Me.C1FlexGridOpen.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.C1FlexGridOpen.ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always
        Me.C1FlexGridOpen.Size = New System.Drawing.Size(817, 382)
        Me.C1FlexGridOpen.TabIndex = 0
        '
        'open
        '
        Me.open.Location = New System.Drawing.Point(15, 484)
        Me.open.Name = "open"
        Me.open.Size = New System.Drawing.Size(75, 23)
        Me.open.TabIndex = 14
        Me.open.Text = "&Open"
        Me.open.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.CheckedOut)
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        Me.GroupBox3.Controls.Add(Me.pmList)
        Me.GroupBox3.Controls.Add(Me.Button1)
        Me.GroupBox3.Controls.Add(Me.searchbox)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox3.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(823, 58)
        Me.GroupBox3.TabIndex = 13
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Search"
        '
        'CheckedOut
        '
        Me.CheckedOut.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CheckedOut.FormattingEnabled = True
        Me.CheckedOut.Items.AddRange(New Object() {"All", "Checked out", "Checked in"})
        Me.CheckedOut.Location = New System.Drawing.Point(630, 23)
        Me.CheckedOut.Name = "CheckedOut"
        Me.CheckedOut.Size = New System.Drawing.Size(106, 21)
        Me.CheckedOut.TabIndex = 25
        '
        'RadioButton2
        '
        Me.RadioButton2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(379, 27)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(118, 17)
        Me.RadioButton2.TabIndex = 24
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Project Manager"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(250, 26)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(114, 17)
        Me.RadioButton1.TabIndex = 23
        Me.RadioButton1.Text = "Checked out by"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'pmList
        '
        Me.pmList.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.pmList.FormattingEnabled = True
        Me.pmList.Items.AddRange(New Object() {"By Project Manager"})
        Me.pmList.Location = New System.Drawing.Point(503, 22)
        Me.pmList.Name = "pmList"
        Me.pmList.Size = New System.Drawing.Size(121, 21)
        Me.pmList.TabIndex = 22
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Button1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Button1.Location = New System.Drawing.Point(742, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "&Search"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'searchbox
        '
        Me.searchbox.Location = New System.Drawing.Point(6, 24)
        Me.searchbox.Name = "searchbox"
        Me.searchbox.Size = New System.Drawing.Size(238, 20)
        Me.searchbox.TabIndex = 0
        Me.searchbox.Text = "Search Text"
        '
        'OpenSmart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(847, 544)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.open)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "OpenSmart"
        Me.Text = "Open Project from ProjectServer"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.C1FlexGridOpen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents C1FlexGridOpen As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents open As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents searchbox As System.Windows.Forms.TextBox
    Friend WithEvents pmList As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckedOut As System.Windows.Forms.ComboBox
End Class
