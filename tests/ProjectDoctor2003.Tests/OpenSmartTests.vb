Imports System.Linq
Imports ProjectDoctor2003
Imports Xunit

''' <summary>Smart Open: the server's projects, their filters, and opening one in Project.</summary>
Public Class OpenSmartTests

    Public Sub New()
        Harness.Fresh()
    End Sub

    ''' <summary>Project with the add-in, and Smart Open opened from its menu.</summary>
    Private Function StartSmartOpen(ByRef app As Microsoft.Office.Interop.MSProject.Application) As OpenSmart
        app = Harness.StartProject()
        Harness.Click(app, "&Smart Open")
        Return GlobalData.OpenSm
    End Function

    ''' <summary>The grid's data rows as {column 2, column 3, column 4, column 5}, from the UI thread.</summary>
    Private Function GridRows(ByVal f As OpenSmart) As String()()
        Dim rows As String()() = Nothing
        Gui.Run(Sub()
                    Dim grid = f.C1FlexGridOpen
                    rows = Enumerable.Range(1, grid.Rows.Count - 1).Select(
                        Function(i) {CStr(grid(i, 2)), CStr(grid(i, 3)), CStr(grid(i, 4)), CStr(grid(i, 5))}).ToArray()
                End Sub)
        Return rows
    End Function

    ''' <summary>The names (column 2) of the rows left visible.</summary>
    Private Function VisibleNames(ByVal f As OpenSmart) As String()
        Dim names As String() = Nothing
        Gui.Run(Sub()
                    Dim grid = f.C1FlexGridOpen
                    names = Enumerable.Range(1, grid.Rows.Count - 1).Where(Function(i) grid.Rows(i).Visible).
                        Select(Function(i) CStr(grid(i, 2))).OrderBy(Function(n) n).ToArray()
                End Sub)
        Return names
    End Function

    Private Sub SelectRow(ByVal f As OpenSmart, ByVal name As String)
        Gui.Run(Sub()
                    Dim grid = f.C1FlexGridOpen
                    f.C1FlexGridOpen.RowSel = Enumerable.Range(1, grid.Rows.Count - 1).First(Function(i) CStr(grid(i, 2)) = name)
                End Sub)
    End Sub

    <Fact>
    Public Sub ListsThePublishedProjectsAndOpensTheChosenOne()
        Dim app As Microsoft.Office.Interop.MSProject.Application = Nothing
        Dim f = StartSmartOpen(app)
        Dim user = Environment.UserName
        ' Name, manager, checked out, checked out by; the unpublished Enterprise Global is left out.
        Assert.Equal({"Alpha.Published|" & user & "|No|", "Beta.Published|Maria Jensen|Yes|Maria Jensen",
                      "Delta.Published|Maria Jensen|No|", "Gamma.Published|" & user & "|Yes|" & user},
                     GridRows(f).Select(Function(r) String.Join("|", r)).OrderBy(Function(s) s).ToArray())
        ' All are shown at first, the checked-out ones too.
        Assert.Equal({"Alpha.Published", "Beta.Published", "Delta.Published", "Gamma.Published"}, VisibleNames(f))
        SelectRow(f, "Delta.Published")
        Gui.Run(Sub() f.open.PerformClick())
        Assert.Equal("Delta.Published", app.ActiveProject.Name)
        Assert.False(app.ActiveProject.ReadOnly)
        Assert.True(f.IsDisposed)
        Assert.Empty(Gui.Messages)
    End Sub

    <Fact>
    Public Sub ListsTheProjectsWithNoPlanOpen()
        Dim app = Harness.StartProject()
        Gui.Run(Sub() app.FileClose())
        Harness.Click(app, "&Smart Open")
        Assert.Equal({"Alpha.Published", "Beta.Published", "Delta.Published", "Gamma.Published"}, VisibleNames(GlobalData.OpenSm))
    End Sub

    <Fact>
    Public Sub ACheckedOutProjectAsksFirstAndOpensReadOnlyOnOk()
        Dim app As Microsoft.Office.Interop.MSProject.Application = Nothing
        Dim f = StartSmartOpen(app)
        SelectRow(f, "Beta.Published")
        Gui.Answer(Gui.Reply(DialogResult.Cancel), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() f.open.PerformClick())
        Assert.Equal("Project1", app.ActiveProject.Name)
        Assert.False(f.IsDisposed)
        Gui.Run(Sub() f.open.PerformClick())
        Assert.Equal({"The project Beta.Published is checked out. Do you want to open it as read only.",
                      "The project Beta.Published is checked out. Do you want to open it as read only."}, Gui.Messages)
        Assert.Equal("Beta.Published", app.ActiveProject.Name)
        Assert.True(app.ActiveProject.ReadOnly)
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub TheFiltersHideTheRowsThatDoNotMatch()
        ' Gamma checked out by no one known: an empty cell in the checked-out-by column.
        StandIn.Store.Execute("UPDATE MSP_PROJECTS SET PROJ_CHECKOUTBY = NULL WHERE PROJ_ID = 13")
        Dim app As Microsoft.Office.Interop.MSProject.Application = Nothing
        Dim f = StartSmartOpen(app)
        Dim search = Sub(manager As String, byManager As Boolean, checkedOut As Integer, text As String)
                         Gui.Run(Sub()
                                     f.pmList.SelectedIndex = If(manager Is Nothing, 0, f.pmList.Items.IndexOf(manager))
                                     f.RadioButton2.Checked = byManager
                                     f.RadioButton1.Checked = Not byManager
                                     f.CheckedOut.SelectedIndex = checkedOut
                                     f.searchbox.Text = text
                                     f.Button1.PerformClick()
                                 End Sub)
                     End Sub
        ' The managers of security group 4 who can log on, after the heading.
        Dim managers = f.pmList.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
        Assert.Equal("By Project Manager", managers(0))
        Assert.Equal({"Maria Jensen", Environment.UserName}.OrderBy(Function(n) n), managers.Skip(1).OrderBy(Function(n) n))
        search("Maria Jensen", True, 0, "Search Text")
        Assert.Equal({"Beta.Published", "Delta.Published"}, VisibleNames(f))
        ' By the checked-out-by column instead: only what Maria has checked out.
        search("Maria Jensen", False, 0, "Search Text")
        Assert.Equal({"Beta.Published"}, VisibleNames(f))
        search(Nothing, True, 1, "Search Text")
        Assert.Equal({"Beta.Published", "Gamma.Published"}, VisibleNames(f))
        search(Nothing, True, 2, "Search Text")
        Assert.Equal({"Alpha.Published", "Delta.Published"}, VisibleNames(f))
        ' The text matches part of the name, case ignored, on top of the other filters.
        search("Maria Jensen", True, 2, "ELT")
        Assert.Equal({"Delta.Published"}, VisibleNames(f))
        ' Each search starts again from the whole list.
        search(Nothing, True, 0, "Search Text")
        Assert.Equal(4, VisibleNames(f).Length)
        Assert.Empty(Gui.Messages)
    End Sub

    <Fact>
    Public Sub ProjectServerModeListsTheProjectsFromPds()
        Harness.Settings.PDSSetting = True
        Harness.Settings.ProjectUserName = "Maria Jensen"
        ' A password with characters that have a meaning in an address.
        StandIn.Store.Execute("UPDATE MSP_WEB_RESOURCES SET WRES_PASSWORD = 'm&ria+1' WHERE RES_NAME = 'Maria Jensen'")
        Harness.Settings.ProjectPassword = "m&ria+1"
        Dim app As Microsoft.Office.Interop.MSProject.Application = Nothing
        Dim f = StartSmartOpen(app)
        ' Name, read only (Maria may write only her own plans), checked out, checked out by (not available).
        Gui.Run(Sub()
                    Dim grid = f.C1FlexGridOpen
                    Assert.Equal({"Project Name", "Read Only", "Checked Out"}, {CStr(grid(0, 2)), CStr(grid(0, 3)), CStr(grid(0, 4))})
                End Sub)
        Assert.Equal({"Alpha.Published|Yes|No|N/AV", "Beta.Published|No|Yes|N/AV", "Delta.Published|No|No|N/AV", "Gamma.Published|Yes|Yes|N/AV"},
                     GridRows(f).Select(Function(r) String.Join("|", r)).OrderBy(Function(s) s).ToArray())
        ' The checked-out state and the text still filter; the manager filter needs the database.
        Gui.Run(Sub()
                    f.CheckedOut.SelectedIndex = 1
                    f.searchbox.Text = "gam"
                    f.Button1.PerformClick()
                    f.RadioButton1.Checked = True
                End Sub)
        Assert.Equal({"Gamma.Published"}, VisibleNames(f))
        Assert.Equal({"In order to use this function you need to have full access to MS Project Database..."}, Gui.Messages.Distinct())
    End Sub

    <Fact>
    Public Sub AFailedProjectServerLogonShowsWhyAndAnEmptyList()
        Harness.Settings.PDSSetting = True
        Harness.Settings.ProjectUserName = "Maria Jensen"
        Harness.Settings.ProjectPassword = "wrong"
        Dim app As Microsoft.Office.Interop.MSProject.Application = Nothing
        Dim f = StartSmartOpen(app)
        Assert.Equal(1, f.C1FlexGridOpen.Rows.Count)
        Assert.StartsWith("Microsoft Project Server logon failed.", Gui.Messages.Single())
        ' An address whose page is no logon reply fails the same way.
        Dim page As New System.Net.HttpListener
        page.Prefixes.Add("http://127.0.0.1:" & (Harness.HttpPort + 1) & "/")
        page.Start()
        page.BeginGetContext(Sub(r)
                                 Dim answer = page.EndGetContext(r).Response
                                 Dim text = System.Text.Encoding.UTF8.GetBytes("Service unavailable")
                                 answer.OutputStream.Write(text, 0, text.Length)
                                 answer.Close()
                             End Sub, Nothing)
        Harness.Settings.ProjectURL = "http://127.0.0.1:" & (Harness.HttpPort + 1) & "/ProjectServer"
        Try
            Harness.Click(app, "&Smart Open")
        Finally
            page.Close()
        End Try
        Assert.Equal(1, GlobalData.OpenSm.C1FlexGridOpen.Rows.Count)
        Assert.Equal(2, Gui.Messages.Count)
        Assert.StartsWith("Microsoft Project Server logon failed.", Gui.Messages(1))
    End Sub
End Class
