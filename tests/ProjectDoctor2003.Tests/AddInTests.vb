Imports System.IO
Imports System.Linq
Imports Microsoft.Office.Core
Imports ProjectDoctor2003
Imports Xunit

''' <summary>The add-in in Project: its menu, the delete alerts, the About dialogs, updates.</summary>
Public Class AddInTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this constructor gives every test a fresh
    ''' store, fresh settings and no open windows before it starts.
    ''' </summary>
    Public Sub New()
        Harness.Fresh()
    End Sub

    <Fact>
    Public Sub FirstLoadShowsTheMenuAsksToRegisterOnceAndReportsTheInstall()
        ' Fresh sets RegisterCount and Installed so that loads skip the Register dialog and the
        ' install report; clearing both here makes this load act as a first load.
        Harness.Settings.RegisterCount = 0
        Harness.Settings.Installed = False
        ' This answer is queued before the load so that it can take the Register dialog. Any other
        ' window that shows instead is closed and recorded in Gui.Unexpected, and the test checks
        ' that list.
        Gui.Answer(Gui.Dialog(Of register)(Sub(r) r.Cancel_Button.PerformClick()))
        Dim app = Harness.StartProject()

        ' CommandBarControls is indexed from 1, so the range runs from 1 to Count.
        Dim captions = Function(controls As CommandBarControls) Enumerable.Range(1, controls.Count).Select(Function(i) controls(i).Caption).ToArray()
        ' Assert.Equal on arrays compares order too, so a reordered or extra menu item fails the
        ' test.
        Assert.Equal({"&Donate", "&Smart Open", "&Scan Project", "&Tools", "&Check for Updates", "&Settings", "&Register", "&About"},
                     captions(CType(Harness.MenuItem(app), CommandBarPopup).Controls))
        Assert.Equal({"&Tell a Friend", "A&bout the author", "&About MSP Doctor"}, captions(CType(Harness.MenuItem(app, "&About"), CommandBarPopup).Controls))
        Assert.Empty(Gui.Unexpected)
        ' The install report goes to the vendor service in the background.
        Dim deadline = DateTime.Now.AddSeconds(20)
        ' The report finishes on another thread, so the test polls every 100 ms for up to 20
        ' seconds. The plain And evaluates both sides each time, which does no harm here.
        While Not Harness.Settings.Installed And DateTime.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.True(Harness.Settings.Installed)
        ' The user is the Project Server resource with this login's name.
        Assert.Equal(Environment.UserName, GlobalData.UserName)
        ' The expected resource ID depends on the rows that Store.Reset seeds.
        Assert.Equal(2, GlobalData.UserResEUID)
        ' Maybe Later put the count 20 further on; the next load neither asks nor reports again.
        Assert.Equal(50, Harness.Settings.RegisterCount)
        ' The second load starts with Installed set to True and RegisterCount at 50. An empty
        ' Unexpected list shows that no Register dialog opened.
        Harness.StartProject()
        Assert.Empty(Gui.Unexpected)
        ' Exactly one Installed row shows that the second load did not report again.
        Assert.Equal(1, CInt(StandIn.Store.Scalar("SELECT count(*) FROM INSTALLATIONS WHERE EVENT = 'Installed'")))
    End Sub

    <Fact>
    Public Sub ARegisteredCopyHasNoRegisterItem()
        ' A non-empty GUID counts as a registered copy, so the menu drops Register and keeps
        ' Settings.
        Harness.Settings.GUID = "6f1c2d3e-0000-4000-8000-000000000001"
        Dim app = Harness.StartProject()
        Assert.NotNull(Harness.MenuItem(app, "&Settings"))
        Assert.Null(Harness.MenuItem(app, "&Register"))
    End Sub

    <Fact>
    Public Sub UnloadingRemovesTheMenu()
        Dim app = Harness.StartProject()
        Assert.NotNull(Harness.MenuItem(app))
        ' StopAll runs on the UI thread, the same way the add-in is shut down. MenuItem then
        ' returns Nothing because the top-level entry is gone.
        Gui.Run(Sub() Harness.Host.StopAll())
        Assert.Null(Harness.MenuItem(app))
    End Sub

    <Fact>
    Public Sub DeletingATaskWithPwaHoursAsksFirstAndNoKeepsIt()
        Dim app = Harness.StartWithAlpha()
        Dim deploy = app.ActiveProject.Tasks(7)
        ' The No reply is queued before the call because DeleteTask opens its confirmation as a
        ' modal box.
        Gui.Answer(Gui.Reply(DialogResult.No))
        ' The flag starts as True, so a False afterwards can only come from DeleteTask's own
        ' return value.
        Dim deleted As Boolean = True
        Gui.Run(Sub() deleted = app.DeleteTask(deploy))
        Assert.False(deleted)
        ' The text must match exactly, trailing space included.
        Assert.Equal({"The task Deploy has hours in PWA, are you sure you want to delete ? "}, Gui.Messages)
        Assert.Equal("Deploy", app.ActiveProject.Tasks(7).Name)
        ' Yes lets the delete go ahead.
        Gui.Answer(Gui.Reply(DialogResult.Yes))
        Gui.Run(Sub() deleted = app.DeleteTask(deploy))
        Assert.True(deleted)
        Assert.Equal(7, app.ActiveProject.Tasks.Count)
    End Sub

    <Fact>
    Public Sub DeletingAResourceOrAssignmentWithPwaHoursAsksFirst()
        Dim app = Harness.StartWithAlpha()
        Dim sofie = app.ActiveProject.Resources.Cast(Of Microsoft.Office.Interop.MSProject.Resource)().First(Function(r) r.Name = "Sofie Berg")
        Dim deployAssignment = app.ActiveProject.Tasks(7).Assignments(1)
        ' Two replies are queued because Or, unlike OrElse, runs both calls. That gives two
        ' prompts, and the assignment's prompt names the resource it belongs to.
        Gui.Answer(Gui.Reply(DialogResult.No), Gui.Reply(DialogResult.No))
        Dim deleted As Boolean = True
        Gui.Run(Sub() deleted = app.DeleteResource(sofie) Or app.DeleteAssignment(deployAssignment))
        Assert.False(deleted)
        Assert.Equal({"The Ressource Sofie Berg has hours in PWA, are you sure you want to delete ?",
                      "The Ressource Sofie Berg has hours in PWA, are you sure you want to delete ?"}, Gui.Messages)
        ' An assignment with actual work in the plan is deleted without asking.
        Gui.Run(Sub() deleted = app.DeleteAssignment(app.ActiveProject.Tasks(2).Assignments(1)))
        Assert.True(deleted)
        ' The count stays at 2, which proves that deleting task 2's assignment opened no prompt.
        Assert.Equal(2, Gui.Messages.Count)
    End Sub

    <Fact>
    Public Sub CheckForUpdatesComparesTheVersionWithTheVendorService()
        Dim app = Harness.StartProject()
        ' On the first click the latest version equals the running one. Raising it before the
        ' second click makes that click report a newer version. The messages are read back in
        ' click order.
        Harness.Click(app, "&Check for Updates")
        Harness.Options.LatestVersion = "1.0.0.6"
        Harness.Click(app, "&Check for Updates")
        Assert.Equal("Your software is UpToDate.", Gui.Messages(0))
        Assert.StartsWith("There is a newer software please, download it", Gui.Messages(1))
    End Sub

    <Fact>
    Public Sub AboutTheAuthorShowsTheAuthor()
        Dim app = Harness.StartProject()
        Dim text As String = ""
        ' The answer runs on the UI thread while Execute is blocked on the modal dialog, so text
        ' has been set by the time Click returns.
        Gui.Answer(Gui.Dialog(Of abouttheautor)(Sub(f)
                                                     text = f.abouttext.Text
                                                     f.OK_Button.PerformClick()
                                                 End Sub))
        Harness.Click(app, "&About", "A&bout the author")
        Assert.StartsWith("Alex Morgan is senior software engineer", text)
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub AboutMspDoctorShowsTheVersionAndOpensTheTerms()
        Dim app = Harness.StartProject()
        Dim text As String = ""
        Dim terms As String = ""
        ' Pressing Button1 inside the About answer opens the license window on top of it. The
        ' second queued answer handles that window, so the order of the two answers matters, and
        ' OK then closes About.
        Gui.Answer(Gui.Dialog(Of about)(Sub(f)
                                             text = f.abouttext.Text
                                             f.Button1.PerformClick()
                                             f.OK_Button.PerformClick()
                                         End Sub),
                   Gui.Dialog(Of LicenseAgreement)(Sub(f)
                                                       terms = f.licensetext.Text
                                                       f.OK_Button.PerformClick()
                                                   End Sub))
        Harness.Click(app, "&About", "&About MSP Doctor")
        Assert.Contains("Version:1.0.0.5", text)
        ' A non-empty terms string shows that the license window opened and had its text filled
        ' in.
        Assert.NotEqual("", terms)
        Assert.Empty(Gui.Unexpected)
    End Sub
End Class
