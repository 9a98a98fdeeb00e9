Imports System.Linq
Imports ProjectDoctor2003
Imports Xunit
Imports Grid = C1.Win.C1FlexGrid.C1FlexGrid

''' <summary>Scan, Scan Detail and Copy from PWA to ACT. on the seeded plan Alpha.</summary>
Public Class ScanTests
    ' Rows of the scan grid: two header rows, the project row, then the tasks in plan order.
    Private Const ProjectRow As Integer = 2
    ''' <summary>
    ''' Row 5 counts on from the project row at 2: Design is 3, Specification 4 and Review 5, so
    ''' ReviewRow - 1 is Specification and ProjectRow + n is the plan's n-th task.
    ''' </summary>
    Private Const ReviewRow As Integer = 5

    ''' <summary>
    ''' OpenScan sets both fields, and every helper and test reads them afterwards, so each test has
    ''' to call OpenScan or OpenReviewDetail first.
    ''' </summary>
    Private app As Microsoft.Office.Interop.MSProject.Application
    Private scan As Scan

    Public Sub New()
        ' xUnit builds a new ScanTests for each Fact, so this constructor resets the harness
        ' before every test and no test sees another's changes.
        Harness.Fresh()
    End Sub

    ''' <summary>Alpha open, Scan Project clicked and, when asked, Scan pressed.</summary>
    Private Function OpenScan(Optional ByVal run As Boolean = True) As Grid
        app = Harness.StartWithAlpha()
        Harness.Click(app, "&Scan Project")
        ' The Scan form is found as the open window of that type after the menu click; its buttons
        ' and private fields are reached through it.
        scan = Harness.Window(Of Scan)()
        If run Then Gui.Run(Sub() scan.btnScan.PerformClick())
        ' With run False the grid is returned as the form first shows it, so a test can change
        ' settings or call private methods before any scan.
        Return ScanGrid()
    End Function

    ''' <summary>Scan run, Review checked and Scan Detail pressed.</summary>
    Private Sub OpenReviewDetail()
        ' Column 4 is where a task row is checked, and Scan Detail works on the checked task, so
        ' this click has to come before the Detail button.
        Harness.ClickCell(OpenScan(), ReviewRow, 4)
        Gui.Run(Sub() scan.btnScanDetai.PerformClick())
    End Sub

    Private Function ScanGrid() As Grid
        ' The grid is read from Scan's private field by its name, so renaming _C1FlexGridScan or
        ' _C1FlexGridDetail in Scan breaks these helpers.
        Return CType(Harness.Field(scan, "_C1FlexGridScan"), Grid)
    End Function

    Private Function Detail() As Grid
        Return CType(Harness.Field(scan, "_C1FlexGridDetail"), Grid)
    End Function

    ''' <summary>The note on a row's status cell, "" when it has none.</summary>
    Private Shared Function Note(ByVal grid As Grid, ByVal row As Integer) As String
        ' A note is kept as a CellNote in the UserData of column 3; TryCast gives Nothing for a
        ' cell with no note or other data, and that becomes "".
        Dim cellNote = TryCast(grid.GetCellRange(row, 3).UserData, CellNote)
        Return If(cellNote Is Nothing, "", cellNote.Text)
    End Function

    Private Shared Function Cells(ByVal grid As Grid, ByVal row As Integer, ByVal first As Integer, ByVal last As Integer) As Object()
        ' The range is inclusive: first 6 and last 13 give 13 - 6 + 1 = 8 cells, the eight values
        ' compared for Review below.
        Return Enumerable.Range(first, last - first + 1).Select(Function(c) grid(row, c)).ToArray()
    End Function

    <Fact>
    Public Sub ScanComparesThePlanWithPwaTaskByTask()
        Dim grid = OpenScan()
        ' The 11 rows are the 2 header rows, the project row and 8 tasks.
        Assert.Equal(11, grid.Rows.Count)
        Assert.Equal({"Alpha.Published", "Design", "Specification", "Review", "Sign-off", "Build", "Early prep", "Deploy", "Handover"},
                     Enumerable.Range(ProjectRow, 9).Select(Function(r) CStr(grid(r, 1))).ToArray())
        ' Review: PWA 24 h regular, no overtime; the plan's task, assignment and timescaled actuals
        ' are 16 h, its protected actuals 24 h.
        Assert.Equal(New Object() {24.0, 0.0, 16.0, 16.0, 16.0, 24.0, 24.0, 24.0}, Cells(grid, ReviewRow, 6, 13))
        ' A note joins its messages with CRLF and ends on an empty line; the comparison is exact,
        ' so any change of wording or order fails here.
        Assert.Equal("There is a difference between Act. Work and Act. Work Prot" & vbCrLf & "There is a difference between Act. Work and PWA hours." & vbCrLf & vbCrLf, Note(grid, ReviewRow))
        Assert.Equal("", Note(grid, ReviewRow - 1))
        ' ProjectRow + 1 is Design, a summary task; + 4 is Sign-off, a milestone; + 5 is Build; +
        ' 7 is Deploy.
        Assert.Contains("Summary task has hours in PWA", Note(grid, ProjectRow + 1))
        Assert.StartsWith("Milestone task has hours in Act. Work", Note(grid, ProjectRow + 4))
        Dim build = Note(grid, ProjectRow + 5)
        Assert.Contains("The PM for this task Maria Jensen is different then the project's PM: " & Environment.UserName, build)
        Assert.Contains("There is a diffrence between time phasedata sum and Resource Sum", build)
        Assert.Contains("PWA hours are pending and waiting to be approved.", Note(grid, ProjectRow + 7))
        ' The project row gathers plan-level findings: the manager first, then messages that name
        ' a task by its number, counting Design as 1, so Early prep is 6 and Handover 8.
        Dim project = Note(grid, ProjectRow)
        Assert.StartsWith("Project Manager:" & Environment.UserName, project)
        Assert.Contains("The task 6) Early prep startsdate", project)
        Assert.Contains("The task 8) Handover finishsdate", project)
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub APlanWithNoManagerOnTheServerIsScannedAsTbd()
        ' PROJ_ID 11 is the seeded plan's project; with its manager id set to 0 the scan still
        ' fills every row but shows the manager as TBD.
        StandIn.Store.Execute("UPDATE MSP_WEB_PROJECTS SET WRES_ID = 0 WHERE PROJ_ID = 11")
        Dim grid = OpenScan()
        Assert.Equal(11, grid.Rows.Count)
        Assert.StartsWith("Project Manager:TBD", Note(grid, ProjectRow))
    End Sub

    <Fact>
    Public Sub ScanDetailShowsTheSelectedTaskDayByDay()
        OpenScan()
        ' Actuals on Thursday, after Review's finish, stay out of its detail.
        StandIn.Store.Execute("INSERT INTO MSP_VIEW_PROJ_ASSN_TP_BY_DAY VALUES (11, 2, '2026-03-12 08:00:00', '2026-03-12 17:00:00', 480000, 480000, 0, 0)")
        Harness.ClickCell(ScanGrid(), ReviewRow, 4)
        ' In a culture whose dates have no leading zeros.
        Gui.Run(Sub()
                    Dim culture = Threading.Thread.CurrentThread.CurrentCulture
                    ' en-US writes month/day/year without leading zeros, and the header and date
                    ' assertions below rely on that.
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                    Try
                        scan.btnScanDetai.PerformClick()
                    Finally
                        ' The culture is restored in Finally so that a failing click does not
                        ' leave this thread in en-US for later tests.
                        Threading.Thread.CurrentThread.CurrentCulture = culture
                    End Try
                End Sub)
        Dim grid = Detail()
        ' One week from the task's Monday, 9 March; then the task rows and Sofie Berg's rows.
        Assert.Equal(15, grid.Cols.Count)
        ' Row 0, column 8 heads the week with its Monday and Sunday joined by a spaced dash;
        ' column 2 of the resource's first row repeats the Monday.
        Assert.Equal("3/9/2026    -    3/15/2026", grid(0, 8))
        Assert.Equal("3/9/2026", grid(7, 2))
        ' Rows 3 to 6 carry the task's four labels and rows 7 to 12 the resource's six, so row 7
        ' is the resource's Act. Work, row 8 its protected actuals and row 9 its PWA hours.
        Assert.Equal({"Act. Work", "Act. Work prot", "Act. Ovt. Work", "Act. Ovt. Work prot", "Act. Work", "Act. Work prot", "PWA", "Act. Ovt. Work", "Act. Ovt. Work prot", "PWA ovt."},
                     Enumerable.Range(3, 10).Select(Function(r) CStr(grid(r, 4))).ToArray())
        ' The plan's timephased actual work from the database against the PWA hours.
        Assert.Equal(New Object() {"Sofie Berg", 16.0, Nothing, 16.0, 8.0, 8.0, Nothing}, New Object() {grid(7, 1), grid(7, 5), grid(7, 6), grid(7, 7), grid(7, 8), grid(7, 9), grid(7, 10)})
        ' Protected actuals and PWA each hold 8 on Monday, Tuesday and Wednesday, 24 in all, the
        ' same 24 h the scan row showed.
        Assert.Equal(New Object() {24.0, 8.0, 8.0, 8.0}, Cells(grid, 8, 7, 10))
        Assert.Equal(New Object() {24.0, 8.0, 8.0, 8.0}, Cells(grid, 9, 7, 10))
        ' Scan Detail shows the copy button that the next tests press.
        Assert.True(scan.btnCopyToact.Visible)
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub CopyFromPwaWritesThePwaHoursIntoThePlansActuals()
        OpenReviewDetail()
        ' The first reply answers the confirmation and the second the closing message, in the
        ' order the copy shows them.
        Gui.Answer(Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() scan.btnCopyToact.PerformClick())
        Assert.StartsWith("All hours have been copied from PWA to ACT.", Gui.Messages.Last())
        ' Project's Tasks collection is 1-based and in plan order, so 3 is Review, after Design
        ' and Specification.
        Dim review = app.ActiveProject.Tasks(3).Assignments(1)
        ' Project keeps work in minutes, so 24 h is 24 * 60 = 1440.
        Assert.Equal(24 * 60.0, CDbl(review.ActualWork))
        ' Wednesday, empty in the plan before the copy, now holds 480 minutes, that is 8 h, as PWA
        ' had.
        Assert.Equal(480.0, CDbl(review.TimeScaleData(#3/11/2026#, #3/11/2026#, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays)(1).Value))
        ' Scanning again finds nothing wrong with Review.
        Gui.Run(Sub() scan.btnScan.PerformClick())
        ' Once the actuals equal the PWA hours, Review's note is empty again.
        Assert.Equal("", Note(ScanGrid(), ReviewRow))
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub ACopyThatFailsDoesNotSayAllWasCopied()
        OpenReviewDetail()
        ' The plan is closed in Project before the copy.
        Gui.Run(Sub() app.FileClose())
        ' Yes confirms the copy; each of the two failure messages takes one OK.
        Gui.Answer(Gui.Reply(DialogResult.Yes), Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK))
        Gui.Run(Sub() scan.btnCopyToact.PerformClick())
        ' There are three messages: the confirmation at index 0, then the two failures.
        Assert.Equal(3, Gui.Messages.Count)
        Assert.StartsWith("Cant  copy to Actual:", Gui.Messages(1))
        Assert.StartsWith("Cant  copy to Actual:", Gui.Messages(2))
    End Sub

    <Fact>
    Public Sub TheFilterBoxesAreSavedAndCancelStopsAScan()
        OpenScan(run:=False)
        ' The overtime pair goes off together and is saved.
        Gui.Run(Sub() scan.chbaow.Checked = False)
        Assert.Equal("1100", Harness.Settings.ScanFilter)
        ' Closing and reopening the form shows that the boxes are read back from the saved filter.
        Gui.Run(Sub() scan.Close())
        Harness.Click(app, "&Scan Project")
        scan = Harness.Window(Of Scan)()
        Assert.Equal({True, True, False, False}, {scan.chbaw.Checked, scan.chbawp.Checked, scan.chbaow.Checked, scan.chbaowp.Checked})
        ' Cancel before Scan stops it at the first task, and only that run.
        Dim grid = ScanGrid()
        Gui.Run(Sub()
                    ' Cancel pressed while no scan runs still applies to the next scan, which
                    ' stops at once and leaves only the two header rows.
                    scan.Cancel_Button.PerformClick()
                    scan.btnScan.PerformClick()
                End Sub)
        Assert.Equal(2, grid.Rows.Count)
        ' The following scan runs to the end with 11 rows and 14 columns, so the cancel stopped
        ' only one run.
        Gui.Run(Sub() scan.btnScan.PerformClick())
        Assert.Equal(11, grid.Rows.Count)
        Assert.Equal(14, grid.Cols.Count)
    End Sub

    <Fact>
    Public Sub ErrorCheckRules()
        OpenScan(run:=False)
        Dim tasks = app.ActiveProject.Tasks
        ' The arguments, in order, are the result level, the timephased sum, the task sum, the
        ' resource sum, the task, the label used in messages and the PWA hours.
        Dim check = Function(task As Object, tp As Double, taskSum As Double, res As Double, pwa As Double) As Object()
                        Dim args = New Object() {0, tp, taskSum, res, task, "Act. Work", pwa}
                        ' CallPrivate passes args, so the value ErrorCheck writes into its first
                        ' argument can be read back from args(0); the asserts show 1 for summary
                        ' and milestone findings and 2 for differing sums.
                        Dim text = CStr(Harness.CallPrivate(scan, "ErrorCheck", args))
                        Return New Object() {args(0), text}
                    End Function
        ' A summary task is only checked for PWA hours.
        Assert.Equal(New Object() {1, "Summary task has hours in PWA" & vbCrLf}, check(tasks(1), 1, 2, 3, 2))
        ' With no PWA hours a summary task gets no finding, even though its sums of 1, 2 and 3
        ' disagree.
        Assert.Equal(New Object() {0, ""}, check(tasks(1), 1, 2, 3, 0))
        ' tasks(4) is Sign-off, a milestone, and any actual work on it is reported.
        Assert.Equal(New Object() {1, "Milestone task has hours in Act. Work" & vbCrLf}, check(tasks(4), 2, 2, 2, 0))
        ' Sums are compared at two decimals.
        Assert.Equal(New Object() {0, ""}, check(tasks(2), 7.996, 8.004, 8.0, 0))
        ' A resource sum of 7.5 against a timephased sum of 8 gives the resource message; a task
        ' sum of 7.5 on the next line gives the task message.
        Assert.Equal(New Object() {2, "There is a diffrence between time phasedata sum and Resource Sum " & vbCrLf}, check(tasks(2), 8, 8, 7.5, 0))
        Assert.Equal(New Object() {2, "There is a diffrence between  time phasedata Data sum and task Sum " & vbCrLf}, check(tasks(2), 8, 7.5, 8, 0))
    End Sub

    <Fact>
    Public Sub PwaTotalsAddRegularOrOvertimeHoursAndTellTheUpdateStatus()
        ' Review waits for approval (status 1, pending), Deploy's hours were saved but not sent.
        StandIn.Store.Execute("UPDATE MSP_WEB_ASSIGNMENTS SET WASSN_UPDATE_STATUS = 1, WASSN_ACTUALS_PENDING = 1 WHERE WASSN_ID = 303")
        StandIn.Store.Execute("UPDATE MSP_WEB_ASSIGNMENTS SET WASSN_ACTUALS_PENDING = 0 WHERE WASSN_ID = 306")
        ' This row for assignment 303 is read back below as the 1.5 h overtime total of task UID
        ' 5.
        StandIn.Store.Execute("INSERT INTO MSP_WEB_WORK VALUES (20, 303, 2, '2026-03-10 00:00:00', '2026-03-10 00:00:00', 90000)")
        OpenScan(run:=False)
        Dim total = Function(taskUid As Integer, overtime As Boolean) As Object()
                        ' The third argument starts at -1 and comes back with the update status
                        ' that the totals found.
                        Dim args = New Object() {taskUid, overtime, -1}
                        Return New Object() {Harness.CallPrivate(scan, "getTotalForTask", args), args(2)}
                    End Function
        ' From the asserts: task UID 2 comes back with status 0, task UID 5 with its pending
        ' assignment with 2, and task UID 6, changed above, with 1.
        Assert.Equal(New Object() {40.0, 0}, total(2, False))
        Assert.Equal(New Object() {24.0, 2}, total(5, False))
        ' The overtime total counts only overtime hours, here just the row added above.
        Assert.Equal(New Object() {1.5, 2}, total(5, True))
        Assert.Equal(New Object() {16.0, 1}, total(6, False))
        ' No rows: nothing added and the status left as it was.
        Assert.Equal(New Object() {0.0, -1}, total(2, True))
    End Sub

    <Fact>
    Public Sub HoursLandInTheDayColumnOfTheirWeek()
        OpenReviewDetail()
        ' Dim row(15) makes 16 slots, 0 to 15, one for each grid column index.
        Dim row(15) As Object
        Dim args = New Object() {#3/11/2026#, 450.0, row}
        ' 450 minutes / 60 = 7.5 h; the value is returned and put in slot 10, Wednesday's column.
        Assert.Equal(7.5, Harness.CallPrivate(scan, "addHourstoArray", args))
        Assert.Equal(7.5, CType(args(2), Object())(10))
        ' A day in a week the grid does not show is not placed.
        args = New Object() {#3/16/2026#, 450.0, New Object(15) {}}
        ' The day after the shown week's Sunday gets 0 and leaves all 16 slots Nothing.
        Assert.Equal(0.0, CDbl(Harness.CallPrivate(scan, "addHourstoArray", args)))
        Assert.True(CType(args(2), Object()).All(Function(v) v Is Nothing))
    End Sub

    <Fact>
    Public Sub PwaRowsOverSeveralDaysAreSplitIntoDays()
        ' For project 11 and task 2 the approved PWA rows in this window are one row spanning five
        ' working days; a window with no hours gives no rows.
        Dim pwa = GlobalData.GetDataTable(GlobalData.getTimephasedataApproved(11, #3/2/2026#, #3/20/2026#, 2, 0))
        Assert.Equal(1, pwa.Rows.Count)
        Assert.Equal(0, GlobalData.GetDataTable(GlobalData.getTimephasedataApproved(11, #4/1/2026#, #4/30/2026#, 2, 0)).Rows.Count)
        Assert.Equal(5, pwa.Rows(0)("wd"))
        ' cleanUpDataTable replaces that row in the same table with one row per day.
        GlobalData.cleanUpDataTable(pwa)
        Assert.Equal({#3/2/2026#, #3/3/2026#, #3/4/2026#, #3/5/2026#, #3/6/2026#}, pwa.Select("", "WWORK_START").Select(Function(r) CDate(r("WWORK_START"))).ToArray())
        ' Each new row covers one working day, holds 8 hours, starts and ends on the same day and
        ' keeps task UID 2.
        Assert.True(pwa.Select().All(Function(r) CInt(r("wd")) = 1 And CDbl(r("WWORK_VALUE")) = 8 And CDate(r("WWORK_FINISH")) = CDate(r("WWORK_START")) And CInt(r("task_UID")) = 2))
    End Sub

    <Fact>
    Public Sub FindMondayGoesBackToTheWeeksMonday()
        ' Weeks run from Monday to Sunday: a Wednesday, the Monday itself and the Sunday after it
        ' all map to that Monday.
        Assert.Equal(#3/9/2026#, GlobalData.FindMonday(#3/11/2026#))
        Assert.Equal(#3/9/2026#, GlobalData.FindMonday(#3/9/2026#))
        Assert.Equal(#3/9/2026#, GlobalData.FindMonday(#3/15/2026#))
    End Sub
End Class
