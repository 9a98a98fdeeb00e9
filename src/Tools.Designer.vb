<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tools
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tools))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.checkallprojets = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.pmList = New System.Windows.Forms.ComboBox
        Me.fixpm = New System.Windows.Forms.Button
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.AssDelAlarm = New System.Windows.Forms.CheckBox
        Me.ResDelAlarm = New System.Windows.Forms.CheckBox
        Me.TaskDelAlaram = New System.Windows.Forms.CheckBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.btnRename = New System.Windows.Forms.Button
        Me.renameBox = New System.Windows.Forms.GroupBox
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.txtRename = New System.Windows.Forms.TextBox
        Me.lblPublished = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ProjectList = New System.Windows.Forms.ComboBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.renameBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(637, 159)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.checkallprojets)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.pmList)
        Me.TabPage1.Controls.Add(Me.fixpm)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(629, 133)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Project Manager"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'checkallprojets
        '
        Me.checkallprojets.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.checkallprojets.BackColor = System.Drawing.SystemColors.Control
        Me.checkallprojets.Location = New System.Drawing.Point(20, 90)
        Me.checkallprojets.Name = "checkallprojets"
        Me.checkallprojets.Size = New System.Drawing.Size(373, 23)
        Me.checkallprojets.TabIndex = 26
        Me.checkallprojets.Text = "Check in all projects in PWA"
        Me.checkallprojets.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Button1.BackColor = System.Drawing.SystemColors.Control
        Me.Button1.Location = New System.Drawing.Point(147, 34)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(71, 23)
        Me.Button1.TabIndex = 23
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Change Project Manager:"
        '
        'pmList
        '
        Me.pmList.FormattingEnabled = True
        Me.pmList.Items.AddRange(New Object() {"Select"})
        Me.pmList.Location = New System.Drawing.Point(20, 34)
        Me.pmList.Name = "pmList"
        Me.pmList.Size = New System.Drawing.Size(121, 21)
        Me.pmList.TabIndex = 21
        '
        'fixpm
        '
        Me.fixpm.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.fixpm.BackColor = System.Drawing.SystemColors.Control
        Me.fixpm.Location = New System.Drawing.Point(20, 61)
        Me.fixpm.Name = "fixpm"
        Me.fixpm.Size = New System.Drawing.Size(373, 23)
        Me.fixpm.TabIndex = 20
        Me.fixpm.Text = "&Make me Project Manger/Apporver for all Asignments"
        Me.fixpm.UseVisualStyleBackColor = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.AssDelAlarm)
        Me.TabPage2.Controls.Add(Me.ResDelAlarm)
        Me.TabPage2.Controls.Add(Me.TaskDelAlaram)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(629, 133)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Alerts"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'AssDelAlarm
        '
        Me.AssDelAlarm.AutoSize = True
        Me.AssDelAlarm.Location = New System.Drawing.Point(12, 61)
        Me.AssDelAlarm.Name = "AssDelAlarm"
        Me.AssDelAlarm.Size = New System.Drawing.Size(308, 17)
        Me.AssDelAlarm.TabIndex = 2
        Me.AssDelAlarm.Text = "Alert when deleting assignments with pending hours in PWA"
        Me.AssDelAlarm.UseVisualStyleBackColor = True
        '
        'ResDelAlarm
        '
        Me.ResDelAlarm.AutoSize = True
        Me.ResDelAlarm.Location = New System.Drawing.Point(12, 38)
        Me.ResDelAlarm.Name = "ResDelAlarm"
        Me.ResDelAlarm.Size = New System.Drawing.Size(293, 17)
        Me.ResDelAlarm.TabIndex = 1
        Me.ResDelAlarm.Text = "Alert when deleting Resouce with pending hours in PWA"
        Me.ResDelAlarm.UseVisualStyleBackColor = True
        '
        'TaskDelAlaram
        '
        Me.TaskDelAlaram.AutoSize = True
        Me.TaskDelAlaram.Location = New System.Drawing.Point(12, 15)
        Me.TaskDelAlaram.Name = "TaskDelAlaram"
        Me.TaskDelAlaram.Size = New System.Drawing.Size(274, 17)
        Me.TaskDelAlaram.TabIndex = 0
        Me.TaskDelAlaram.Text = "Alert when deleting Task with pending hours in PWA"
        Me.TaskDelAlaram.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnRename)
        Me.TabPage3.Controls.Add(Me.renameBox)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.ProjectList)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(629, 133)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Rename"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnRename
        '
        Me.btnRename.Enabled = False
        Me.btnRename.Location = New System.Drawing.Point(15, 46)
        Me.btnRename.Name = "btnRename"
        Me.btnRename.Size = New System.Drawing.Size(75, 23)
        Me.btnRename.TabIndex = 29
        Me.btnRename.Text = "Rename"
        Me.btnRename.UseVisualStyleBackColor = True
        '
        'renameBox
        '
        Me.renameBox.Controls.Add(Me.RichTextBox1)
        Me.renameBox.Controls.Add(Me.txtRename)
        Me.renameBox.Controls.Add(Me.lblPublished)
        Me.renameBox.Location = New System.Drawing.Point(282, 3)
        Me.renameBox.Name = "renameBox"
        Me.renameBox.Size = New System.Drawing.Size(330, 127)
        Me.renameBox.TabIndex = 28
        Me.renameBox.TabStop = False
        Me.renameBox.Text = "Rename to:"
        Me.renameBox.Visible = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Location = New System.Drawing.Point(7, 39)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(317, 82)
        Me.RichTextBox1.TabIndex = 28
        Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
        '
        'txtRename
        '
        Me.txtRename.Location = New System.Drawing.Point(7, 16)
        Me.txtRename.Name = "txtRename"
        Me.txtRename.Size = New System.Drawing.Size(254, 20)
        Me.txtRename.TabIndex = 25
        '
        'lblPublished
        '
        Me.lblPublished.AutoSize = True
        Me.lblPublished.Location = New System.Drawing.Point(258, 23)
        Me.lblPublished.Name = "lblPublished"
        Me.lblPublished.Size = New System.Drawing.Size(56, 13)
        Me.lblPublished.TabIndex = 27
        Me.lblPublished.Text = ".Published"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Change Project Manager:"
        '
        'ProjectList
        '
        Me.ProjectList.FormattingEnabled = True
        Me.ProjectList.Items.AddRange(New Object() {"Select"})
        Me.ProjectList.Location = New System.Drawing.Point(15, 19)
        Me.ProjectList.Name = "ProjectList"
        Me.ProjectList.Size = New System.Drawing.Size(261, 21)
        Me.ProjectList.TabIndex = 23
        '
        'Tools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 183)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "Tools"
        Me.Text = "Tools"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.renameBox.ResumeLayout(False)
        Me.renameBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents pmList As System.Windows.Forms.ComboBox
    Friend WithEvents fixpm As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents checkallprojets As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TaskDelAlaram As System.Windows.Forms.CheckBox
    Friend WithEvents ResDelAlarm As System.Windows.Forms.CheckBox
    Friend WithEvents AssDelAlarm As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ProjectList As System.Windows.Forms.ComboBox
    Friend WithEvents lblPublished As System.Windows.Forms.Label
    Friend WithEvents txtRename As System.Windows.Forms.TextBox
    Friend WithEvents renameBox As System.Windows.Forms.GroupBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents btnRename As System.Windows.Forms.Button
End Class
