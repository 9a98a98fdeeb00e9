Imports System.Linq
Imports ProjectDoctor2003
Imports StandIn
Imports Xunit
Imports MSProject = Microsoft.Office.Interop.MSProject

''' <summary>Tools: the project manager, the deletion alerts and renaming a published project.</summary>
Public Class ToolsTests

    Public Sub New()
        ' xUnit creates a new instance for each Fact, so each test starts from a fresh harness.
        Harness.Fresh()
    End Sub

    Private Function OpenTools(ByVal app As MSProject.Application) As Tools
        Harness.Click(app, "&Tools")
        ' The Tools form is read from GlobalData.tool, which is set when the menu click opens it.
        Return GlobalData.tool
    End Function

    Private Sub CloseAllPlans(ByVal app As MSProject.Application)
        Gui.Run(Sub()
                    ' FileClose closes the active plan and the next one becomes active; the loop
                    ' ends when no plan is left.
                    While app.ActiveProject IsNot Nothing
                        app.FileClose()
                    End While
                End Sub)
    End Sub

    Private Sub Rename(ByVal f As Tools, ByVal project As String, ByVal newName As String)
        Gui.Run(Sub()
                    ' Selects the rename tab, picks the project by its list text, types the new
                    ' name and presses Rename, all in one Gui.Run.
                    f.TabControl1.SelectedTab = f.TabPage3
                    f.ProjectList.SelectedItem = project
                    f.txtRename.Text = newName
                    f.btnRename.PerformClick()
                End Sub)
    End Sub

    Private Function Manager(ByVal projectId As Integer) As Integer
        ' The manager is stored as a resource id for each project.
        Return CInt(Store.Scalar("SELECT WRES_ID FROM MSP_WEB_PROJECTS WHERE PROJ_ID = @id", "@id", projectId))
    End Function

    <Fact>
    Public Sub ChangingTheProjectManagerWritesTheChosenManager()
        Dim f = OpenTools(Harness.StartWithAlpha())
        ' The list starts at the plan's manager.
        Assert.Equal(Environment.UserName, CStr(f.pmList.SelectedItem))
        ' Yes confirms the change and OK answers the result message.
        Gui.Answer(Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub()
                    f.pmList.SelectedItem = "Maria Jensen"
                    f.Button1.PerformClick()
                End Sub)
        Assert.Equal({"Are you sure you want to change the project manager to Maria Jensen ?",
                      "You have changed the project manager of this project."}, Gui.Messages)
        ' Project 11 gets the chosen manager's id 103, and project 13 keeps 102, so only the open
        ' plan's project changes.
        Assert.Equal(103, Manager(11))
        Assert.Equal(102, Manager(13))
    End Sub

    <Fact>
    Public Sub ChangingTheManagerNeedsASavedPlanAChosenManagerAndAYes()
        Dim app = Harness.StartProject()
        Dim f = OpenTools(app)
        Dim press = Sub() Gui.Run(Sub() f.Button1.PerformClick())
        ' One reply for each message, in order: OK, OK, No to the confirmation, OK.
        Gui.Answer(Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.No), Gui.Reply(DialogResult.OK))
        ' The blank Project1 was never saved to the server.
        press()
        Gui.Run(Sub() app.FileOpen("<>\Alpha.Published", False))
        ' Index 0 counts as no manager chosen.
        Gui.Run(Sub() f.pmList.SelectedIndex = 0)
        press()
        Gui.Run(Sub() f.pmList.SelectedItem = "Maria Jensen")
        ' This press is answered No, so nothing is written.
        press()
        CloseAllPlans(app)
        ' With no plan open, the button asks for a project.
        press()
        Assert.Equal({"You must save your project in order to use this function.",
                      "Please select a Project Manager from the list.",
                      "Are you sure you want to change the project manager to Maria Jensen ?",
                      "You must select a project first."}, Gui.Messages)
        Assert.Empty(Gui.Unexpected)
        ' Project 11 still has manager 102 after all four presses.
        Assert.Equal(102, Manager(11))
    End Sub

    <Fact>
    Public Sub MakeMeManagerRepublishesTheAssignmentsWithMeAsTheirManager()
        Dim f = OpenTools(Harness.StartWithAlpha())
        ' group_concat over the ordered subquery lists the managers of project 201's assignments
        ' in WASSN_ID order.
        Dim managers = Function() CStr(Store.Scalar("SELECT group_concat(WRES_ID_MGR) FROM (SELECT WRES_ID_MGR FROM MSP_WEB_ASSIGNMENTS WHERE WPROJ_ID = 201 ORDER BY WASSN_ID)"))
        ' No, then OK, answer the first press; Yes, then OK, answer the second.
        Gui.Answer(Gui.Reply(DialogResult.No), Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() f.fixpm.PerformClick())
        ' No changes nothing: Build's approver is still Maria.
        Assert.Equal("102,102,102,102,102,103,102,102", managers())
        Gui.Run(Sub() f.fixpm.PerformClick())
        ' After Yes, every assignment of the plan has 102, the current user's id.
        Assert.Equal("102,102,102,102,102,102,102,102", managers())
        ' Assignment 310 lies outside WPROJ_ID 201 and keeps 103.
        Assert.Equal(103, CInt(Store.Scalar("SELECT WRES_ID_MGR FROM MSP_WEB_ASSIGNMENTS WHERE WASSN_ID = 310")))
        Assert.Equal({"Assigning yourself as project Manager. This action republishes your data to PWA. want to continiue ?", "Acton Canceled.",
                      "Assigning yourself as project Manager. This action republishes your data to PWA. want to continiue ?", "PM assigned to all assignments."},
                     Gui.Messages)
        Assert.Empty(Gui.Unexpected)
    End Sub

    Private Function CheckedOut() As String
        ' Lists the names of projects whose PROJ_CHECKEDOUT is not zero, in PROJ_ID order.
        Return CStr(Store.Scalar("SELECT group_concat(PROJ_NAME) FROM (SELECT PROJ_NAME FROM MSP_PROJECTS WHERE PROJ_CHECKEDOUT <> 0 ORDER BY PROJ_ID)"))
    End Function

    <Fact>
    Public Sub CheckInAllChecksInMyProjectsOnly()
        Dim f = OpenTools(Harness.StartProject())
        Dim user = Environment.UserName
        ' Yes confirms and OK answers the result.
        Gui.Answer(Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() f.checkallprojets.PerformClick())
        Assert.Equal({"Are you sure that you want to check in all " & user & "'s in PWA ?",
                      "All " & user & "'s  projects are checked in."}, Gui.Messages)
        ' Beta stays checked out because it belongs to another user.
        Assert.Equal("Beta.Published", CheckedOut())
    End Sub

    <Fact>
    Public Sub CheckInAllInProjectServerModeGoesThroughPds()
        ' Logged on to Project Server as Maria, the database out of reach (limited functionality):
        ' PDS checks in what she has checked out, Beta, where the database statement would have
        ' checked in this login's Gamma.
        StandIn.Program.StopSql()
        ' Project-server mode with that user's logon, while SQL is stopped by the line above.
        Harness.Settings.PDSSetting = True
        Harness.Settings.ProjectUserName = "Maria Jensen"
        Harness.Settings.ProjectPassword = "maria"
        Dim f = OpenTools(Harness.StartProject())
        Gui.Answer(Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() f.checkallprojets.PerformClick())
        ' There are only the confirmation and one more message.
        Assert.Equal(2, Gui.Messages.Count)
        Assert.Equal("Are you sure that you want to check in all Maria Jensen's in PWA ?", Gui.Messages(0))
        ' Beta is checked in through PDS, and Gamma is left checked out.
        Assert.Equal("Gamma.Published", CheckedOut())
    End Sub

    <Fact>
    Public Sub UntickingTheAlertsSavesThemAndDeletingNoLongerAsks()
        Dim app = Harness.StartWithAlpha()
        Dim f = OpenTools(app)
        ' All three alerts start ticked.
        Assert.True(f.TaskDelAlaram.Checked And f.ResDelAlarm.Checked And f.AssDelAlarm.Checked)
        ' Each unticked box saves at once and shows one "Alarm Saved".
        Gui.Answer(Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub()
                    f.TaskDelAlaram.Checked = False
                    f.ResDelAlarm.Checked = False
                    f.AssDelAlarm.Checked = False
                End Sub)
        Assert.Equal({"Alarm Saved", "Alarm Saved", "Alarm Saved"}, Gui.Messages)
        Harness.Settings.Reload()
        ' After Reload, all three alerts read as saved off.
        Assert.False(Harness.Settings.TaskDelAlaram Or Harness.Settings.ResDelAlarm Or Harness.Settings.AssDelAlarm)
        ' Deploy, its assignment and Sofie Berg have hours in PWA, and nothing asks.
        Dim plan = app.ActiveProject
        ' Cast turns the COM Resources collection into a typed sequence for LINQ.
        Dim sofie = plan.Resources.Cast(Of MSProject.Resource)().First(Function(r) r.Name = "Sofie Berg")
        Dim deleted As New List(Of Boolean)
        Gui.Run(Sub()
                    ' Tasks(7) is Deploy in plan order; its first assignment is removed before the
                    ' task itself.
                    deleted.Add(app.DeleteAssignment(plan.Tasks(7).Assignments(1)))
                    deleted.Add(app.DeleteTask(plan.Tasks(7)))
                    deleted.Add(app.DeleteResource(sofie))
                End Sub)
        ' Each delete went through without a question.
        Assert.Equal({True, True, True}, deleted)
        ' The only messages are still the three from the saves.
        Assert.Equal(3, Gui.Messages.Count)
    End Sub

    <Fact>
    Public Sub InProjectServerModeTheAlertsCannotBeChanged()
        Harness.Settings.PDSSetting = True
        Dim f = OpenTools(Harness.StartProject())
        ' In project-server mode the change is refused with one message and is not saved.
        Gui.Run(Sub() f.TaskDelAlaram.Checked = False)
        Assert.Equal({"In order to use this function you must have full access to the project server database"}, Gui.Messages)
        Harness.Settings.Reload()
        Assert.True(Harness.Settings.TaskDelAlaram)
    End Sub

    <Fact>
    Public Sub RenamingAPublishedProjectRenamesItEverywhere()
        Dim app = Harness.StartProject()
        ' Renaming needs every plan closed.
        CloseAllPlans(app)
        Dim f = OpenTools(app)
        ' One OK answers "Project Renamed.".
        Gui.Answer(Gui.Reply(DialogResult.OK))
        Rename(f, "Alpha.Published", "Omega")
        Assert.Equal({"Project Renamed."}, Gui.Messages)
        ' Checks eight places for project 11: the project name with its .Published suffix, its
        ' title, its path, the web project name and local path, the view title, and task UID 0,
        ' the project summary task, in both the task view and the web assignments.
        Assert.Equal("Omega.Published|Omega|<>\Omega|Omega|<>\Omega.Published|Omega|Omega|Omega", CStr(Store.Scalar(
            "SELECT p.PROJ_NAME || '|' || p.PROJ_PROP_TITLE || '|' || p.PROJ_PROJECT || '|' || w.PROJ_NAME || '|' || w.WLOCAL_PATH || '|' || v.ProjectTitle || '|' || t.TaskName || '|' || a.TASK_NAME" &
            " FROM MSP_PROJECTS p JOIN MSP_WEB_PROJECTS w ON w.PROJ_ID = p.PROJ_ID JOIN MSP_VIEW_PROJ_PROJECTS_STD v ON v.ProjectUniqueID = p.PROJ_ID" &
            " JOIN MSP_VIEW_PROJ_TASKS_STD t ON t.ProjectUniqueID = p.PROJ_ID AND t.TaskUniqueID = 0 JOIN MSP_WEB_ASSIGNMENTS a ON a.WPROJ_ID = w.WPROJ_ID AND a.TASK_UID = 0" &
            " WHERE p.PROJ_ID = 11")))
        ' Nothing else took the name.
        Assert.Equal(5L, CLng(Store.Scalar(
            "SELECT (SELECT count(*) FROM MSP_PROJECTS WHERE PROJ_PROP_TITLE = 'Omega') + (SELECT count(*) FROM MSP_WEB_PROJECTS WHERE PROJ_NAME = 'Omega')" &
            " + (SELECT count(*) FROM MSP_VIEW_PROJ_PROJECTS_STD WHERE ProjectTitle = 'Omega') + (SELECT count(*) FROM MSP_VIEW_PROJ_TASKS_STD WHERE TaskName = 'Omega')" &
            " + (SELECT count(*) FROM MSP_WEB_ASSIGNMENTS WHERE TASK_NAME = 'Omega')")))
        ' The list is refreshed with the new name in place of the old one.
        Assert.Contains("Omega.Published", f.ProjectList.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
        Assert.DoesNotContain("Alpha.Published", f.ProjectList.Items.Cast(Of Object)().Select(Function(o) CStr(o)))
    End Sub

    Private Function ProjectNames() As String
        Return CStr(Store.Scalar("SELECT group_concat(PROJ_NAME) FROM (SELECT PROJ_NAME FROM MSP_PROJECTS ORDER BY PROJ_ID)"))
    End Function

    <Fact>
    Public Sub RenamingIsRefusedWhileAPlanIsOpenForATakenOrForbiddenNameAndForACheckedOutProject()
        Dim app = Harness.StartProject()
        ' The names are taken before any attempt and compared at the end.
        Dim names = ProjectNames()
        Dim f = OpenTools(app)
        ' Refused while a plan is open, since StartProject leaves the blank plan open.
        Rename(f, "Delta.Published", "Epsilon")
        CloseAllPlans(app)
        ' "beta" matches the existing Beta regardless of case and is refused as taken.
        Rename(f, "Delta.Published", "beta")
        ' A name with a slash gets the forbidden-characters message.
        Rename(f, "Delta.Published", "Del/ta")
        ' Beta is checked out by another user, so the rename is refused and the message names that
        ' user.
        Rename(f, "Beta.Published", "Bravo")
        Assert.Equal({"You must close all projects in orer to rename.", "Name already exists...",
                      "Name must not contain: " & vbCrLf & ".(priod) \ "" : ; | ? ' < > * ",
                      "Can not rename, This project is checked out by Maria Jensen."}, Gui.Messages)
        ' None of the refusals changed any project name.
        Assert.Equal(names, ProjectNames())
    End Sub

    <Fact>
    Public Sub AFailingStatementRollsTheRenameBack()
        ' Dropping the task view table makes one rename statement fail after others have already
        ' run.
        Store.Execute("DROP TABLE MSP_VIEW_PROJ_TASKS_STD")
        Dim app = Harness.StartProject()
        CloseAllPlans(app)
        Dim f = OpenTools(app)
        Dim names = ProjectNames()
        Rename(f, "Alpha.Published", "Omega")
        Assert.Equal({"An error occured please try again."}, Gui.Messages)
        ' Every name is back, the web project name included, so the earlier updates were rolled
        ' back.
        Assert.Equal(names, ProjectNames())
        Assert.Equal("Alpha", CStr(Store.Scalar("SELECT PROJ_NAME FROM MSP_WEB_PROJECTS WHERE PROJ_ID = 11")))
    End Sub
End Class
