' Stands in for Project 2003's File > Open dialog on Project Server ("Open from Microsoft Office
' Project Server"): asks for a plan's name and whether to open it read-only.
Namespace StandIn.ProjectApp

    Public Class OpenPlanDialog
        Inherits Form

        ''' <summary>
        ''' The plan's name is typed into this box, whereas Project's own dialog lists the projects
        ''' on the server to choose from.
        ''' </summary>
        Private ReadOnly nameBox As New TextBox()
        Private ReadOnly readOnlyBox As New CheckBox()

        Public Sub New()
            Text = "Open from Project Server"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(380, 130)
            ShowInTaskbar = False

            Dim prompt As New Label() With {.Text = "Project name (e.g. Alpha.Published):", .AutoSize = True, .Location = New Point(12, 14)}
            nameBox.Name = "PlanName"
            nameBox.SetBounds(12, 36, 356, 22)
            readOnlyBox.Name = "ReadOnly"
            readOnlyBox.Text = "Read only"
            readOnlyBox.AutoSize = True
            readOnlyBox.Location = New Point(12, 66)
            Dim ok As New Button() With {.Text = "Open", .DialogResult = DialogResult.OK}
            ok.SetBounds(212, 96, 75, 26)
            Dim cancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            cancel.SetBounds(293, 96, 75, 26)
            Controls.AddRange(New Control() {prompt, nameBox, readOnlyBox, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Public ReadOnly Property PlanName As String
            Get
                Return nameBox.Text.Trim()
            End Get
        End Property

        Public ReadOnly Property OpenReadOnly As Boolean
            Get
                Return readOnlyBox.Checked
            End Get
        End Property
    End Class

End Namespace
