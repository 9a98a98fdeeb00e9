' Stands in for Project 2003's main window: the "Menu Bar" command bar drawn as a MenuStrip (with
' the File menu Project itself puts there and whatever add-ins add), and the active plan's tasks,
' assignments and resources, with a Delete button that deletes through Project's delete events.
Imports System.Globalization
Imports Microsoft.Office.Core
Imports MSProject = Microsoft.Office.Interop.MSProject

Namespace StandIn.ProjectApp

    Public Class ProjectWindow
        Inherits Form

        Private WithEvents app As MSProject.Application
        Private WithEvents bars As CommandBars
        Private WithEvents fileOpenButton As CommandBarButton
        Private WithEvents fileCloseButton As CommandBarButton
        Private WithEvents fileExitButton As CommandBarButton
        Private WithEvents addIns As New AddInManager()

        Private ReadOnly menuBar As New MenuStrip()
        Private ReadOnly planLabel As New Label()
        Private ReadOnly taskList As ListView
        Private ReadOnly assignmentList As ListView
        Private ReadOnly resourceList As ListView
        Private ReadOnly deleteButton As New Button()
        Private ReadOnly statusLabel As New ToolStripStatusLabel()

        Private ReadOnly openName As String
        Private ReadOnly openReadOnly As Boolean
        Private activeList As ListView
        Private menuPending As Boolean
        Private planPending As Boolean
        Private selecting As Boolean
        Private shutDown As Boolean

        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

        Public Sub New(ByVal app As MSProject.Application, ByVal openName As String, ByVal openReadOnly As Boolean)
            Me.app = app
            Me.openName = openName
            Me.openReadOnly = openReadOnly
            bars = app.CommandBars

            Text = "Project stand-in"
            Name = "ProjectWindow"
            ClientSize = New Size(1100, 720)
            StartPosition = FormStartPosition.CenterScreen

            taskList = MakeList("Tasks", "ID", "UniqueID", "Name", "Summary", "Milestone", "Start", "Finish",
                                "Act. Work (h)", "Act. Work Prot. (h)", "Act. Ovt. Work (h)", "Act. Ovt. Work Prot. (h)")
            assignmentList = MakeList("Assignments", "Task ID", "Task UID", "Task", "Res. ID", "Res. UID", "Resource", "Start", "Finish",
                                      "Act. Work (h)", "Act. Work Prot. (h)", "Act. Ovt. Work (h)", "Act. Ovt. Work Prot. (h)")
            resourceList = MakeList("Resources", "ID", "UniqueID", "Name", "Enterprise UID")

            Dim body As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3}
            body.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            body.RowStyles.Add(New RowStyle(SizeType.Percent, 42))
            body.RowStyles.Add(New RowStyle(SizeType.Percent, 34))
            body.RowStyles.Add(New RowStyle(SizeType.Percent, 24))
            body.Controls.Add(Group("Tasks", taskList), 0, 0)
            body.Controls.Add(Group("Assignments", assignmentList), 0, 1)
            body.Controls.Add(Group("Resources", resourceList), 0, 2)

            Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 38, .Padding = New Padding(6, 4, 6, 4)}
            deleteButton.Name = "Delete"
            deleteButton.Text = "Delete"
            deleteButton.Size = New Size(340, 28)
            deleteButton.Enabled = False
            AddHandler deleteButton.Click, Sub() DeleteSelected()
            Dim refreshButton As New Button() With {.Name = "Refresh", .Text = "Refresh", .Size = New Size(90, 28)}
            AddHandler refreshButton.Click, Sub() RefreshPlan()
            buttons.Controls.Add(deleteButton)
            buttons.Controls.Add(refreshButton)

            planLabel.Dock = DockStyle.Top
            planLabel.Height = 26
            planLabel.TextAlign = ContentAlignment.MiddleLeft
            planLabel.Padding = New Padding(6, 0, 0, 0)
            planLabel.Font = New Font(Font, FontStyle.Bold)

            Dim statusStrip As New StatusStrip()
            statusLabel.Spring = True
            statusLabel.TextAlign = ContentAlignment.MiddleLeft
            statusStrip.Items.Add(statusLabel)

            menuBar.Name = "Menu Bar"
            ' Docking runs from the last control added to the first: the status bar and the menu
            ' take the edges, the plan fills what is left.
            Controls.Add(body)
            Controls.Add(buttons)
            Controls.Add(planLabel)
            Controls.Add(menuBar)
            Controls.Add(statusStrip)
            MainMenuStrip = menuBar

            ' Project's own File menu comes first on the Menu Bar; add-ins add after it.
            Dim file As CommandBarPopup = CType(bars("Menu Bar").Controls.Add(MsoControlType.msoControlPopup), CommandBarPopup)
            file.Caption = "&File"
            ' Project 2003's real Menu Bar carries many built-in menus besides File, and a much
            ' longer File menu; this stub builds only File, with Open, Close and Exit.
            fileOpenButton = AddButton(file, "&Open...", "Open a project from Project Server")
            fileCloseButton = AddButton(file, "&Close", "Close the active project")
            fileExitButton = AddButton(file, "E&xit", "Quit Project")
            fileExitButton.BeginGroup = True

            RebuildMenu()
            RefreshPlan()
        End Sub

        Private Shared Function AddButton(ByVal popup As CommandBarPopup, ByVal caption As String, ByVal description As String) As CommandBarButton
            Dim button As CommandBarButton = CType(popup.Controls.Add(MsoControlType.msoControlButton), CommandBarButton)
            button.Caption = caption
            button.DescriptionText = description
            Return button
        End Function

        Private Function MakeList(ByVal name As String, ByVal ParamArray columns() As String) As ListView
            Dim list As New ListView() With {.Name = name, .View = View.Details, .FullRowSelect = True, .GridLines = True,
                                             .HideSelection = False, .MultiSelect = False, .Dock = DockStyle.Fill}
            For Each column As String In columns
                list.Columns.Add(column, -2)
            Next
            AddHandler list.SelectedIndexChanged, AddressOf ListSelectionChanged
            AddHandler list.KeyDown, Sub(sender As Object, e As KeyEventArgs)
                                         If e.KeyCode = Keys.Delete Then DeleteSelected()
                                     End Sub
            Return list
        End Function

        Private Shared Function Group(ByVal caption As String, ByVal list As ListView) As GroupBox
            Dim box As New GroupBox() With {.Text = caption, .Dock = DockStyle.Fill}
            box.Controls.Add(list)
            Return box
        End Function

        ' ---- the add-ins ----

        Protected Overrides Sub OnShown(ByVal e As EventArgs)
            MyBase.OnShown(e)
            addIns.StartAll(app)
            If openName IsNot Nothing Then OpenPlan(openName, openReadOnly)
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If e.Cancel OrElse shutDown Then Return
            shutDown = True
            addIns.StopAll()
        End Sub

        Private Sub addIns_Message(ByVal text As String) Handles addIns.Message
            statusLabel.Text = text.Replace(Environment.NewLine, " ").Replace(vbLf, " ")
        End Sub

        ' ---- the Menu Bar ----

        Private Sub bars_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles bars.Changed
            ' Many changes come at once (a control added, then its caption, …): redraw once after them.
            If menuPending Then Return
            If Not IsHandleCreated OrElse IsDisposed Then Return
            menuPending = True
            BeginInvoke(New MethodInvoker(AddressOf RebuildMenu))
        End Sub

        Private Sub RebuildMenu()
            menuPending = False
            If IsDisposed Then Return
            menuBar.SuspendLayout()
            menuBar.Items.Clear()
            AddMenuItems(menuBar.Items, bars("Menu Bar").Controls, True)
            menuBar.ResumeLayout()
        End Sub

        Private Sub AddMenuItems(ByVal items As ToolStripItemCollection, ByVal controls As CommandBarControls, ByVal topLevel As Boolean)
            For Each control As CommandBarControl In controls
                If Not control.Visible Then Continue For
                If control.BeginGroup AndAlso Not topLevel AndAlso items.Count > 0 Then items.Add(New ToolStripSeparator())
                Dim item As New ToolStripMenuItem(control.Caption) With {.Name = control.Caption.Replace("&", ""), .Enabled = control.Enabled,
                                                                         .ToolTipText = control.DescriptionText, .Tag = control}
                Dim popup As CommandBarPopup = TryCast(control, CommandBarPopup)
                If popup IsNot Nothing Then
                    AddMenuItems(item.DropDownItems, popup.Controls, False)
                Else
                    AddHandler item.Click, AddressOf MenuItemClick
                End If
                items.Add(item)
            Next
        End Sub

        Private Sub MenuItemClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim control As CommandBarControl = DirectCast(DirectCast(sender, ToolStripItem).Tag, CommandBarControl)
            Try
                control.Execute()
            Catch ex As Exception
                ' Project carries on when an add-in's Click handler fails.
                Report("The command " & control.Caption.Replace("&", "") & " failed: " & ex.Message)
                Console.Error.WriteLine(ex.ToString())
            End Try
        End Sub

        ' ---- File ----

        Private Sub fileOpenButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles fileOpenButton.Click
            Using dialog As New OpenPlanDialog()
                If dialog.ShowDialog(Me) <> DialogResult.OK OrElse dialog.PlanName = "" Then Return
                OpenPlan(dialog.PlanName, dialog.OpenReadOnly)
            End Using
        End Sub

        Private Sub OpenPlan(ByVal name As String, ByVal asReadOnly As Boolean)
            Try
                Cursor = Cursors.WaitCursor
                app.FileOpen("<>\" & name, asReadOnly)
                Report("Opened " & name & If(asReadOnly, " (read-only)", ""))
            Catch ex As Exception
                Report("Could not open " & name & ": " & ex.Message)
                MessageBox.Show(Me, "Project could not open ""<>\" & name & """." & Environment.NewLine & Environment.NewLine & ex.Message,
                                "Microsoft Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub

        Private Sub fileCloseButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles fileCloseButton.Click
            Dim plan As MSProject.Project = app.ActiveProject
            If plan Is Nothing Then
                Report("No project is open.")
                Return
            End If
            app.FileClose()
            Report("Closed " & plan.Name)
        End Sub

        Private Sub fileExitButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles fileExitButton.Click
            ' Exit here only closes this window, which stops the add-ins in OnFormClosing; unlike
            ' Project's own Exit, it does not ask about unsaved plans and does not quit the
            ' application object.
            Close()
        End Sub

        ' ---- the plan ----

        Private Sub app_PlanChanged(ByVal sender As Object, ByVal e As EventArgs) Handles app.PlanChanged
            If planPending Then Return
            If Not IsHandleCreated OrElse IsDisposed Then
                RefreshPlan()
                Return
            End If
            planPending = True
            BeginInvoke(New MethodInvoker(AddressOf RefreshPlan))
        End Sub

        Private Sub RefreshPlan()
            planPending = False
            If IsDisposed Then Return
            Dim selected As Object = Nothing
            If activeList IsNot Nothing AndAlso activeList.SelectedItems.Count > 0 Then selected = activeList.SelectedItems(0).Tag
            Dim plan As MSProject.Project = app.ActiveProject

            selecting = True
            For Each list As ListView In New ListView() {taskList, assignmentList, resourceList}
                list.BeginUpdate()
                list.Items.Clear()
            Next
            If plan Is Nothing Then
                Text = "Project stand-in"
                planLabel.Text = "No project is open."
            Else
                Text = "Project stand-in - " & plan.Name
                planLabel.Text = plan.Name & "    DatabaseProjectUniqueID " & plan.DatabaseProjectUniqueID.ToString(Invariant) &
                                 "    " & Stamp(plan.Start) & " – " & Stamp(plan.Finish) & If(plan.ReadOnly, "    (read-only)", "")
                For Each tsk As MSProject.Task In plan.Tasks
                    AddRow(taskList, tsk, tsk.ID.ToString(Invariant), tsk.UniqueID.ToString(Invariant), tsk.Name, YesNo(tsk.Summary), YesNo(tsk.Milestone),
                           Stamp(tsk.Start), Stamp(tsk.Finish), Hours(tsk.ActualWork), Hours(tsk.ActualWorkProtected),
                           Hours(tsk.ActualOvertimeWork), Hours(tsk.ActualOvertimeWorkProtected))
                    For Each asg As MSProject.Assignment In tsk.Assignments
                        AddRow(assignmentList, asg, tsk.ID.ToString(Invariant), tsk.UniqueID.ToString(Invariant), tsk.Name,
                               asg.ResourceID.ToString(Invariant), asg.ResourceUniqueID.ToString(Invariant), asg.ResourceName,
                               Stamp(asg.Start), Stamp(asg.Finish), Hours(asg.ActualWork), Hours(asg.ActualWorkProtected),
                               Hours(asg.ActualOvertimeWork), Hours(asg.ActualOvtWorkProtected))
                    Next
                Next
                For Each res As MSProject.Resource In plan.Resources
                    AddRow(resourceList, res, res.ID.ToString(Invariant), res.UniqueID.ToString(Invariant), res.Name, res.EnterpriseUniqueID.ToString(Invariant))
                Next
            End If
            For Each list As ListView In New ListView() {taskList, assignmentList, resourceList}
                For Each column As ColumnHeader In list.Columns
                    column.Width = -2
                Next
                list.EndUpdate()
            Next

            ' Keep the selection on the same object if it is still there.
            Dim reselected As Boolean = False
            If selected IsNot Nothing AndAlso activeList IsNot Nothing Then
                For Each item As ListViewItem In activeList.Items
                    If item.Tag Is selected Then
                        item.Selected = True
                        reselected = True
                        Exit For
                    End If
                Next
            End If
            selecting = False
            If Not reselected Then activeList = Nothing
            UpdateDeleteButton()
        End Sub

        Private Shared Sub AddRow(ByVal list As ListView, ByVal tag As Object, ByVal ParamArray cells() As String)
            Dim item As New ListViewItem(cells) With {.Tag = tag}
            list.Items.Add(item)
        End Sub

        Private Shared Function Stamp(ByVal value As Object) As String
            If value Is Nothing OrElse Not IsDate(value) Then Return ""
            Return CDate(value).ToString("yyyy-MM-dd HH:mm", Invariant)
        End Function

        Private Shared Function Hours(ByVal minutes As Object) As String
            If minutes Is Nothing OrElse Not IsNumeric(minutes) Then Return ""
            Return (CDbl(minutes) / 60).ToString("0.##", Invariant)
        End Function

        Private Shared Function YesNo(ByVal value As Boolean) As String
            Return If(value, "Yes", "No")
        End Function

        ' ---- selection and Delete ----

        Private Sub ListSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If selecting Then Return
            Dim list As ListView = DirectCast(sender, ListView)
            If list.SelectedItems.Count > 0 Then
                ' One selection across the three lists: the one clicked last is what Delete deletes.
                activeList = list
                selecting = True
                For Each other As ListView In New ListView() {taskList, assignmentList, resourceList}
                    If other IsNot list Then other.SelectedItems.Clear()
                Next
                selecting = False
            ElseIf list Is activeList Then
                activeList = Nothing
            End If
            UpdateDeleteButton()
        End Sub

        Private Function SelectedObject() As Object
            If activeList Is Nothing OrElse activeList.SelectedItems.Count = 0 Then Return Nothing
            Return activeList.SelectedItems(0).Tag
        End Function

        Private Sub UpdateDeleteButton()
            Dim selected As Object = SelectedObject()
            deleteButton.Enabled = selected IsNot Nothing
            deleteButton.Text = If(selected Is Nothing, "Delete", "Delete " & Describe(selected))
        End Sub

        Private Shared Function Describe(ByVal target As Object) As String
            If TypeOf target Is MSProject.Task Then
                Dim tsk As MSProject.Task = DirectCast(target, MSProject.Task)
                Return "task " & tsk.ID & " " & tsk.Name
            ElseIf TypeOf target Is MSProject.Assignment Then
                Dim asg As MSProject.Assignment = DirectCast(target, MSProject.Assignment)
                Return "assignment " & asg.ResourceName & " on task " & asg.TaskID & " " & asg.TaskName
            ElseIf TypeOf target Is MSProject.Resource Then
                Dim res As MSProject.Resource = DirectCast(target, MSProject.Resource)
                Return "resource " & res.ID & " " & res.Name
            End If
            Return ""
        End Function

        Private Sub DeleteSelected()
            Dim target As Object = SelectedObject()
            If target Is Nothing Then
                Report("Select a task, an assignment or a resource to delete.")
                Return
            End If
            Dim what As String = Describe(target)
            Try
                Dim deleted As Boolean
                If TypeOf target Is MSProject.Task Then
                    deleted = app.DeleteTask(DirectCast(target, MSProject.Task))
                ElseIf TypeOf target Is MSProject.Assignment Then
                    deleted = app.DeleteAssignment(DirectCast(target, MSProject.Assignment))
                Else
                    deleted = app.DeleteResource(DirectCast(target, MSProject.Resource))
                End If
                Dim line As String = If(deleted, "Deleted " & what, "Cancelled: delete " & what)
                Console.WriteLine("Project stand-in: " & line)
                Report(line)
            Catch ex As Exception
                Report("Could not delete " & what & ": " & ex.Message)
            End Try
            RefreshPlan()
        End Sub

        Private Sub Report(ByVal text As String)
            statusLabel.Text = text.Replace(Environment.NewLine, " ").Replace(vbLf, " ")
        End Sub
    End Class

End Namespace
