''' <summary>
''' Scans the Microsoft Project plan for inconsistent actual work of four kinds (normal, protected,
''' overtime, protected overtime), comparing each task's own field, its assignments' sum, its
''' timescaled data and the approved PWA hours readLoad loads into ApprovedPWAData. Scan_Load
''' connects, restores the checkbox filter and builds the grid; btnScan_Click then adds one row per
''' task with status images and notes. Ticking a row sets selectedUID for ScanDetail, which shows
''' that task's daily figures, and btnCopyToact_Click writes the daily PWA hours back into the plan.
''' The checkboxes decide the columns, so SetupGrid and btnScan_Click must handle the areas in the
''' same order.
''' </summary>
Public Class Scan
    ''' <summary>
    ''' actualwork and actualworkprotected are reset to zero at the start of each scan in
    ''' btnScan_Click.
    ''' </summary>
    Dim actualwork As Integer = 0
    Dim actualworkprotected As Integer = 0
    Dim actualovertimework As Integer = 0
    Dim actualovertimeworkprotected As Integer = 0
    Dim Ressourceactualwork As Double = 0.0
    Dim Ressourceactualovertimework As Double = 0.0
    Dim Ressourceactualovertimeworkprotected As Double = 0.0
    Dim Ressourceworkprotected As Double = 0.0
    Dim taskactualwork As Double = 0.0
    Dim taskactualovertimework As Double = 0.0
    Dim taskactualovertimeworkprotected As Double = 0.0
    Dim taskworkprotected As Double = 0.0
    Dim tolerance As Double = 0.0
    ''' <summary>
    ''' Stays False until Scan_Load finishes its connected path, so the checkbox handlers do not
    ''' persist the filter while setfilters is restoring it during load.
    ''' </summary>
    Dim FormisLoaded As Boolean = False
    ''' <summary>
    ''' Holds the column 0 value of the row ticked in the Select column. btnScan_Click fills that
    ''' column with the task's 1-based position in ActiveProject.Tasks, so ScanDetail and the copy
    ''' routines use it as a Tasks index, not as a UniqueID.
    ''' </summary>
    Dim selectedUID As Integer = 0
    ''' <summary>
    ''' Approved PWA time-phased rows for the whole project span, loaded once by readLoad.
    ''' getTotalForTask, getPMForAssignmet and addPWAData filter it in memory by task_UID and by
    ''' WWORK_TYPE, which is 1 for normal work and 2 for overtime.
    ''' </summary>
    Dim ApprovedPWAData As DataTable

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Compares one kind of actual work for a task three ways and returns the messages found; an
    ''' empty string means no problem. tp_data is the timescaled total, task the task-level field
    ''' and res the sum over assignments, all in hours. errorType is written only when a problem is
    ''' found: 1 for hours on a summary or milestone, 2 for a mismatch. btnScan_Click uses that
    ''' value as the status image index.
    ''' </summary>
    Private Function ErrorCheck(ByRef errorType As Integer, ByVal tp_data As Double, ByVal task As Double, ByVal res As Double, ByVal ts As Microsoft.Office.Interop.MSProject.Task, ByVal whichAreas As String, Optional ByVal pwa As Double = 0) As String
        Dim errtxt As String = ""
        Try

            ' For summary tasks only the PWA figure matters. Exit Try leaves before the milestone
            ' and mismatch checks, so a summary without PWA hours returns an empty string.
            If ts.Summary Then
                If pwa > 0 Then
                    errorType = 1
                    errtxt += "Summary task has hours in PWA" & vbCrLf

                End If

                Exit Try
            End If

            ' Any hours on a milestone are reported, but the checks below still run and overwrite
            ' errorType with 2 when the sums also disagree.
            If ts.Milestone And (tp_data > 0 Or task > 0 Or res > 0) Then
                errorType = 1

                errtxt += "Milestone task has hours in " & whichAreas & vbCrLf

            End If


            ' Values are compared after rounding to two decimals. So 7.996 and 8.004 hours both
            ' become 8.00 and pass, while 8.00 and 8.01 are reported.
            If Math.Round(tp_data, 2) <> Math.Round(res, 2) Then
                errorType = 2
                errtxt += "There is a diffrence between time phasedata sum and Resource Sum " & vbCrLf

            End If

            If Math.Round(tp_data, 2) <> Math.Round(task, 2) Then
                errorType = 2
                errtxt += "There is a diffrence between  time phasedata Data sum and task Sum " & vbCrLf

            End If

        Catch ex As Exception

        End Try
        Return errtxt
    End Function

    ''' <summary>
    ''' Sums the approved PWA hours for one task UniqueID from ApprovedPWAData, using work type 2
    ''' rows when overwork is True and type 1 rows otherwise. dataupdated reports the assignment
    ''' state: 0 when WASSN_UPDATE_STATUS is not 1; otherwise 2 when WASSN_ACTUALS_PENDING is 1, and
    ''' 1 if not. Each row overwrites dataupdated, so the last matching row decides.
    ''' </summary>
    Private Function getTotalForTask(ByVal TaskUID As Integer, ByVal overwork As Boolean, ByRef dataupdated As Integer) As Double
        Dim total As Double = 0.0
        Dim x As Integer = 0

        Dim rows As DataRow()
        Dim row As DataRow
        Try
            ' Builds a DataTable.Select filter such as task_UID=42 and WWORK_TYPE=2. With no
            ' matching rows the loop is skipped and 0 is returned.
            rows = ApprovedPWAData.Select("task_UID=" & TaskUID & " and WWORK_TYPE=" & CInt(IIf(overwork, 2, 1)))
            ' x marks that the Select succeeded, so the error message shows pos1 when reading a
            ' row failed and pos0 when the filter itself failed.
            x = 1
            For Each row In rows
                dataupdated = IIf(CInt(row("WASSN_UPDATE_STATUS")) = 1, IIf(CInt(row("WASSN_ACTUALS_PENDING")) = 1, CInt(row("WASSN_ACTUALS_PENDING")) + 1, 1), 0)

                ' Each value is rounded before it is added, so rows of 1.234 and 2.346 add up to
                ' 1.23 + 2.35 = 3.58.
                total += Math.Round(CDbl(row("WWORK_VALUE")), 2)
            Next
        Catch ex As Exception
            MsgBox("getTotalForTask" & ": pos" & x & " Err:" & ex.Message)
        End Try

        Return total

    End Function

    ''' <summary>
    ''' Returns False, with the PWA manager's name in PMNAMEIFERROR, when the manager on the task's
    ''' first approved PWA row differs from the project manager. PWRESEUID is the project manager's
    ''' id from the PM table; GlobalData translates it to a WRES_ID before the comparison. A task
    ''' with no approved rows, or any exception, leaves the result True.
    ''' </summary>
    Private Function getPMForAssignmet(ByVal TaskUID As Integer, ByVal PWRESEUID As Integer, ByRef PMNAMEIFERROR As String) As Boolean
        Dim errormessage As Boolean = True
        Dim rows As DataRow()
        Dim strSelect As String
        Try
            strSelect = "task_UID=" & TaskUID
            rows = ApprovedPWAData.Select(strSelect)
            If rows.Length > 0 Then

                Dim PMWRESEID As Integer
                PMWRESEID = CInt(GlobalData.RunScalar(GlobalData.getWRES_IDBYRES_EUID(PWRESEUID), "", ""))
                ' Only rows(0) is consulted for the manager, whatever the other rows of the task
                ' hold.
                Dim PWAPM As Integer = CInt(rows(0)("WRES_ID_MGR"))

                If PWAPM <> PMWRESEID Then
                    PMNAMEIFERROR = CStr(GlobalData.RunScalar(GlobalData.getResNameBYWRES_ID(PWAPM), "", ""))
                    errormessage = False
                End If

            End If
            ' Runs after the lookups on both the matching and the mismatching path, but is skipped
            ' when a lookup raises.
            GlobalData.CloseConnection()
        Catch ex As Exception
            MsgBox("getPMForAssignmet:" & ex.Message)
        End Try

        Return errormessage
    End Function

    ''' <summary>
    ''' Runs the full scan. SetupGrid rebuilds the grid first. Then each task in ActiveProject.Tasks
    ''' gets one row: its position, name, type, status image, Select flag, hidden error text, the
    ''' two PWA totals, and three figures per checked area. Last, a project summary row is inserted
    ''' under the headers. The values written here must follow the column order SetupGrid creates
    ''' from the same checkboxes.
    ''' </summary>
    Private Sub btnScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScan.Click
        Try
            ' A True PDSSetting stops the scan and closes the form before anything is read.
            If My.Settings.PDSSetting = True Then
                MsgBox("You do not have full right to perform this function." & vbCrLf & "Please go to Setting and setup the database information.")
                Me.Close()
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            Me.SplitContainer1.Panel2Collapsed = True
            ' .NET shows the other panel when one collapses; Mono's SplitContainer needs telling.
            Me.SplitContainer1.Panel1Collapsed = False

            ProgressBar1.Visible = False

            PictureBox1.Visible = False
            PictureBox2.Visible = False
            btnCopyToact.Visible = False
            SetupGrid() ' Prepare the grid
            Dim iRow As Integer = 0
            ' Sized by dynamic, which SetupGrid has just set to the number of columns, so the
            ' array has room for every cell of a task row.
            Dim taskArr(dynamic) As Object
            ' Holds the project row: index 1 the project name, 2 the type label, 3 the status
            ' image and 5 the collected project messages.
            Dim taskArryPropArea(dynamic) As Object
            Dim bhaveproblem As Boolean = True
            ' Turns True when the project row has something to show, either a PM table or a date
            ' problem, and decides whether that row gets a cell note.
            Dim projectrow As Boolean = False
            Aworktaskprogress.Maximum = 0
            Aworktaskprogress.Maximum = GlobalData.objmsp.CurrProject.ActiveProject.Tasks.Count
            Aworktaskprogress.Minimum = 0
            actualwork = 0
            actualworkprotected = 0


            ' An empty plan is reported, and Exit Try jumps to the cursor reset and cancel-flag
            ' clear after the Try.
            If GlobalData.objmsp.CurrProject.ActiveProject.Tasks.Count = 0 Then
                MsgBox("There is no tasks in this project to scan!", MsgBoxStyle.Exclamation)
                Exit Try
            End If
            Dim propAreaInt As Integer = 0
            Dim PropValText As String = ""
            iRow = 0
            Dim startsdate As Date
            Dim finishdate As Date
            Dim rowInt As Integer
            Dim workperiod As Integer
            Dim failedDimensions As String
            Dim ttrows As DataRow()
            Dim projectManagerID As Integer

            ' Index 3 starts as image 0. It may be replaced by image 3 when a PM table exists, and
            ' by image 1 when any task date lies outside the project dates.
            taskArryPropArea(iRow) = " "
            iRow = iRow + 1
            taskArryPropArea(iRow) = GlobalData.objmsp.CurrProject.ActiveProject.Name
            iRow = iRow + 1
            taskArryPropArea(iRow) = "Project"
            iRow = iRow + 1
            ' Project start and finish are read once, and every task is checked against them in
            ' the loop.
            startsdate = GlobalData.objmsp.CurrProject.ActiveProject.ProjectStart
            finishdate = GlobalData.objmsp.CurrProject.ActiveProject.ProjectFinish
            taskArryPropArea(3) = ImageList1.Images(0)
            ttrows = Nothing
            projectManagerID = 0

            ' PM is the table readLoad loads: column 0 of its first row is the manager id and
            ' column 1 the name. With no rows the name stays TBD and projectManagerID stays 0,
            ' which turns off the per-task manager check below.
            If Not IsNothing(PM) Then
                ttrows = PM.Select()
                ProjMan = If(ttrows.Length > 0, ttrows(0)(1), "TBD")
                projectManagerID = If(ttrows.Length > 0, ttrows(0)(0), 0)
                PropValText = PropValText & "Project Manager:" & ProjMan & vbCrLf & vbCrLf
                taskArryPropArea(3) = ImageList1.Images(3)
                projectrow = True

            End If
            ' Tasks are visited by 1-based position. rowInt goes into column 0 and later becomes
            ' selectedUID, so ScanDetail finds the same task by position.
            For rowInt = 1 To GlobalData.objmsp.CurrProject.ActiveProject.Tasks.Count
                Dim ts As Microsoft.Office.Interop.MSProject.Task
                ts = GlobalData.objmsp.CurrProject.ActiveProject.Tasks(rowInt)

                ' iRow and propAreaInt are reset for each task, so each task row starts at column
                ' 0 with status 0 (no problem) unless a check raises it.
                iRow = 0
                propAreaInt = 0
                ' DateDiff(Day, task start, project start) is positive when the task starts
                ' earlier. A task starting on the 1st in a project starting on the 3rd gives 2.
                ' The message goes to the project row, not the task row.
                If DateDiff(DateInterval.Day, ts.Start, startsdate) > 0 Then
                    PropValText = PropValText & "The task " & rowInt & ") " & ts.Name & " startsdate " & CStr(ts.Start) & " is before project startsdate " & startsdate & ". this can cause an error in PWA." & vbCrLf & vbCrLf

                    taskArryPropArea(3) = ImageList1.Images(1)
                    projectrow = True

                End If

                ' The difference is negative when the task finishes after the project finish; this
                ' message also goes to the project row and sets its image to 1.
                If DateDiff(DateInterval.Day, ts.Finish, finishdate) < 0 Then
                    taskArryPropArea(3) = ImageList1.Images(1)
                    projectrow = True

                    PropValText = PropValText & "The task " & rowInt & ") " & ts.Name & " finishsdate " & CStr(ts.Finish) & " is after project endsdate " & finishdate & ". this can cause an error in PWA." & vbCrLf & vbCrLf

                End If

                Aworktaskprogress.Increment(1)
                progressLable.Text = "Checking task: " & ts.Name

                ' DoEvents lets a click on the Cancel button set cancelRun while the loop runs.
                ' The check below then throws, the empty Catch ends the scan, and rows already
                ' added stay in the grid.
                Application.DoEvents()
                failedDimensions = ""
                ' failedDimensions collects every message for this task and ends up in the hidden
                ' ErrorText column; bhaveproblem decides whether a cell note is attached.
                bhaveproblem = False
                If cancelRun = True Then
                    Throw New System.ArgumentException("Canceled by user.")
                End If
                Dim taskwork_ra As Double = 0.0
                Dim resourcework_ra As Double = 0.0
                Dim restimescaledata_ra As Double = 0.0

                ' Fixed part of the row: position, name, type, a placeholder for the status image
                ' (filled at the end), 0 for the Select checkbox, and a placeholder for the error
                ' text.
                taskArr(iRow) = rowInt
                iRow = iRow + 1
                taskArr(iRow) = ts.Name
                iRow = iRow + 1
                ' Summary takes precedence over Milestone when both flags are set.
                taskArr(iRow) = IIf((ts.Summary), "Summary", IIf(ts.Milestone, "Milestone", "Task"))
                iRow = iRow + 1

                taskArr(iRow) = " "
                iRow = iRow + 1
                taskArr(iRow) = 0
                iRow = iRow + 1
                taskArr(iRow) = " "
                iRow = iRow + 1
                ' workperiod ends as 5, the index of the hidden ErrorText column, which receives
                ' failedDimensions once all checks are done.
                workperiod = iRow - 1

                ' Get total work in pwa for the task
                Dim resourcework_pwa As Double = -1
                ' -1 marks a PWA total that was not fetched, because its area was unchecked or
                ' there is no connection. The comparisons below treat -1 separately from a real 0.
                Dim taskwork_pwa As Double = -1
                ' Check to see if the pm is valid for this project
                If projectManagerID <> 0 Then
                    Dim PMNAMEIFERROR As String = ""
                    If getPMForAssignmet(ts.UniqueID, projectManagerID, PMNAMEIFERROR) = False Then
                        bhaveproblem = True
                        ' Status 1 is set directly here; later ErrorCheck calls or comparisons can
                        ' still replace it.
                        propAreaInt = 1
                        failedDimensions = failedDimensions & "The PM for this task " & PMNAMEIFERROR & " is different then the project's PM: " & ProjMan & ". This means " & ProjMan & " can not approve this task in (Update Project progress)." & vbCrLf
                    End If
                End If


                'check for info in pwa
                Dim resworkdataupdated As Integer = 0
                Dim taskwokdataupdated As Integer = 0

                ' The PWA normal-work column is filled whenever either normal-work area is
                ' checked, because both compare against it. It shows #ERR without a server
                ' connection and - when neither area is checked.
                If chbaw.Checked Or chbawp.Checked Then
                    If Not GlobalData.BConnected Then
                        taskArr(iRow) = "#ERR"
                        iRow = iRow + 1

                    Else
                        ' resworkdataupdated receives the status code from getTotalForTask and is
                        ' used to explain a mismatch further down.
                        resourcework_pwa = Math.Round(getTotalForTask(ts.UniqueID, False, resworkdataupdated), 2)
                        taskArr(iRow) = resourcework_pwa

                        iRow = iRow + 1
                    End If
                Else
                    taskArr(iRow) = "-"
                    iRow = iRow + 1
                End If

                ' Same handling for the overtime PWA column, driven by the two overtime
                ' checkboxes.
                If chbaow.Checked Or chbaowp.Checked Then
                    If Not GlobalData.BConnected Then
                        taskArr(iRow) = "#ERR"
                        iRow = iRow + 1

                    Else
                        taskwork_pwa = Math.Round(getTotalForTask(ts.UniqueID, True, taskwokdataupdated), 2)
                        taskArr(iRow) = taskwork_pwa
                        iRow = iRow + 1
                    End If
                Else
                    taskArr(iRow) = "-"
                    iRow = iRow + 1
                End If

                ' check if task or resource actual work works

                Dim taskACWork_pd As Double = 0.0
                ' These are ByRef outputs of checkTaskForActual, which adds to the task and
                ' resource figures instead of assigning them, so they must start at zero. The
                ' later blocks reset their own variables for the same reason.
                Dim ACWork_pd As Double = 0.0
                Dim restimescaledata_pd As Double = 0.0

                If chbaw.Checked Then
                    ' checkTaskForActual returns the timescaled total, the task field and the
                    ' assignment sum, in hours. They are written in the Task, Resour., Timescale
                    ' order of the header row, not in argument order.
                    checkTaskForActual(ts, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork, taskACWork_pd, ACWork_pd, restimescaledata_pd)

                    taskArr(iRow) = Math.Round(ACWork_pd, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(restimescaledata_pd, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(taskACWork_pd, 2)
                    iRow = iRow + 1

                    ' resourcework_pwa is passed so that a summary task is flagged when PWA holds
                    ' normal hours for it.
                    Dim ErrorsText As String = ErrorCheck(propAreaInt, taskACWork_pd, ACWork_pd, restimescaledata_pd, ts, "Act. Work", resourcework_pwa)
                    If ErrorsText.Length > 0 Then
                        bhaveproblem = True
                        failedDimensions = failedDimensions & ErrorsText & vbCrLf
                    End If
                End If

                ' Reset before the protected check because checkTaskForActual accumulates into its
                ' second and third arguments.
                taskwork_ra = 0.0
                resourcework_ra = 0.0
                restimescaledata_ra = 0.0

                If chbawp.Checked Then
                    checkTaskForActual(ts, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected, taskwork_ra, resourcework_ra, restimescaledata_ra)

                    taskArr(iRow) = Math.Round(resourcework_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(restimescaledata_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(taskwork_ra, 2)
                    iRow = iRow + 1

                    Dim ErrorsText As String = ErrorCheck(propAreaInt, taskwork_ra, resourcework_ra, restimescaledata_ra, ts, "Act. Work Prot", resourcework_pwa)
                    If ErrorsText.Length > 0 Then
                        bhaveproblem = True
                        failedDimensions = failedDimensions & ErrorsText & vbCrLf
                    End If
                End If

                ' With both normal areas checked, the task-level Act. Work and Act. Work Prot must
                ' match exactly, with no rounding. Here resourcework_ra still holds the protected
                ' task value and ACWork_pd the unprotected one.
                If chbawp.Checked And chbaw.Checked Then
                    If resourcework_ra <> ACWork_pd Then
                        bhaveproblem = True
                        If propAreaInt = 0 Then propAreaInt = 1
                        failedDimensions = failedDimensions & "There is a difference between Act. Work and Act. Work Prot" + vbCrLf
                    End If
                End If

                ' Compares the task's actual work with the PWA normal total plus the overtime
                ' total, where an unfetched overtime total counts as 0. For example, 30 h normal
                ' and 5 h overtime in PWA match a task actual work of 35 h. A task actual of 34.5
                ' h is reported with status 2, unless a status was already set.
                If chbaw.Checked Then
                    If taskwork_pwa = -1 Then
                        taskwork_pwa = 0

                    End If

                    If Not (ACWork_pd = resourcework_pwa + taskwork_pwa) And GlobalData.BConnected Then
                        bhaveproblem = True
                        If propAreaInt = 0 Then propAreaInt = 2


                        failedDimensions = failedDimensions & "There is a difference between Act. Work and PWA hours." & CStr(IIf(resworkdataupdated > 0, " Ress. Hours in PWA have been changed and an update is needed", "")) & vbCrLf

                        ' Status codes from getTotalForTask select an explanation of the PWA
                        ' state; 0 adds nothing.
                        Select Case resworkdataupdated
                            Case 1
                                failedDimensions = failedDimensions & "The resource has saved the data but has not sent the data for approval."
                            Case 2
                                failedDimensions = failedDimensions & "PWA hours are pending and waiting to be approved. Please approve PWA Hours and then run scan again."
                            Case 3
                                failedDimensions = failedDimensions & "PWA hours have been rejected by PM and need to be updated by the user."
                        End Select
                        failedDimensions = failedDimensions & vbCrLf
                    End If
                End If

                taskwork_ra = 0.0
                resourcework_ra = 0.0
                restimescaledata_ra = 0.0

                If chbaow.Checked Then
                    checkTaskForActual(ts, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork, taskwork_ra, resourcework_ra, restimescaledata_ra)

                    taskArr(iRow) = Math.Round(resourcework_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(restimescaledata_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(taskwork_ra, 2)
                    iRow = iRow + 1

                    Dim ErrorsText As String = ErrorCheck(propAreaInt, taskwork_ra, resourcework_ra, restimescaledata_ra, ts, "Act. ovt. Work", taskwork_pwa)
                    If ErrorsText.Length > 0 Then
                        bhaveproblem = True
                        failedDimensions = failedDimensions & ErrorsText & vbCrLf
                    End If
                End If

                ' Keeps the task-level actual overtime, or 0 when that area is unchecked, for the
                ' comparison with protected overtime below, because resourcework_ra is reset next.
                ACWork_pd = resourcework_ra

                taskwork_ra = 0.0
                resourcework_ra = 0.0
                restimescaledata_ra = 0.0

                If chbaowp.Checked Then
                    checkTaskForActual(ts, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected, taskwork_ra, resourcework_ra, restimescaledata_ra)

                    taskArr(iRow) = Math.Round(resourcework_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(restimescaledata_ra, 2)
                    iRow = iRow + 1
                    taskArr(iRow) = Math.Round(taskwork_ra, 2)
                    iRow = iRow + 1
                    Dim ErrorsText As String = ErrorCheck(propAreaInt, taskwork_ra, resourcework_ra, restimescaledata_ra, ts, "Act. ovt. Work prot", taskwork_pwa)
                    If ErrorsText.Length > 0 Then
                        bhaveproblem = True
                        failedDimensions = failedDimensions & ErrorsText & vbCrLf
                    End If
                End If

                ' With both overtime areas checked, task-level overtime and protected overtime
                ' must be equal.
                If chbaow.Checked And chbaowp.Checked Then
                    If resourcework_ra <> ACWork_pd Then
                        bhaveproblem = True
                        If propAreaInt = 0 Then propAreaInt = 1


                        failedDimensions = failedDimensions & "There is a difference between Act. ovt Work and Act. ovt Work Prot" + vbCrLf
                    End If
                End If

                If chbaow.Checked Then
                    ' Overtime is compared with the PWA overtime total only when that total was
                    ' fetched (not -1) and the server is connected.
                    If Not (resourcework_ra = taskwork_pwa) And taskwork_pwa > -1 And GlobalData.BConnected Then
                        bhaveproblem = True
                        If propAreaInt = 0 Then propAreaInt = 2


                        failedDimensions = failedDimensions & "There is a difference between Act. ovt Work and PWA ovt hours." & CStr(IIf(taskwokdataupdated > 0, " Ress. Hours in OVT PWA have been changed and an update is needed", "")) & vbCrLf
                        Select Case taskwokdataupdated
                            Case 1
                                failedDimensions = failedDimensions & "The resource has saved the OVT hours but has not sent the data for approval."
                            Case 2
                                failedDimensions = failedDimensions & "OVT PWA hours are pending and waiting to be approved. Please approve PWA Hours and then run scan again."
                            Case 3
                                failedDimensions = failedDimensions & " OVT PWA hours have been rejected by PM and need to be updated by the user."
                        End Select
                        failedDimensions = failedDimensions & vbCrLf
                    End If
                End If
                ' The collected messages go into the hidden ErrorText column. propAreaInt picks
                ' the status image: 0 for none, or 1 or 2 from the checks above.
                taskArr(workperiod) = failedDimensions
                taskArr(3) = ImageList1.Images(propAreaInt)
                'Then Adding the line to the grid
                Dim row As C1.Win.C1FlexGrid.Row
                ' AddItem appends the row after the two header rows and any earlier task rows; the
                ' returned Row gives the index used for the note.
                row = C1FlexGridScan.AddItem(taskArr)

                If bhaveproblem Then

                    'Add a cell note
                    Dim noteAddress As New CellNote(Me.C1FlexGridScan(row.Index, workperiod))
                    Dim noteCR As C1.Win.C1FlexGrid.CellRange

                    noteCR = Me.C1FlexGridScan.GetCellRange(row.Index, 3)
                    noteCR.UserData = noteAddress
                End If

            Next rowInt

            ' The project row is assembled after the loop because PropValText collects date
            ' messages from every task. AddItem with row 2 and column 0 inserts it directly under
            ' the headers, above all task rows.
            taskArryPropArea(5) = PropValText
            Dim Row1 As C1.Win.C1FlexGrid.Row
            Row1 = C1FlexGridScan.AddItem(taskArryPropArea, 2, 0)

            ' Like task rows, the project row gets a note built from its text in column 5 and
            ' attached to its image cell.
            If projectrow Then
                'Add a cell note
                Dim noteAddress1 As New CellNote(Me.C1FlexGridScan(Row1.Index, 5))
                Dim noteCR1 As C1.Win.C1FlexGrid.CellRange

                noteCR1 = Me.C1FlexGridScan.GetCellRange(Row1.Index, 3)
                noteCR1.UserData = noteAddress1
            End If
        Catch ex As Exception
        End Try

        ' Reached after normal completion, an empty plan, or any exception including a user
        ' cancel, so the cursor and cancelRun are restored in each of those cases.
        Me.Cursor = Cursors.Default
        cancelRun = False

    End Sub

    ''' <summary>
    ''' Checks that Project has an active project and counts runs for the registration prompt.
    ''' readLoad then connects and loads the PWA data. Only when connected does the method restore
    ''' the checkbox filter, build the grid, set the title and set FormisLoaded to True.
    ''' </summary>
    Private Sub Scan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not IsNothing(GlobalData.objmsp) Then
                If IsNothing(GlobalData.objmsp.CurrProject.ActiveProject) Then
                    MsgBox("Please select a project.")
                    Me.Close()
                    Exit Sub
                End If

                ' Register part
                If My.Settings.GUID.Equals("") Then
                    ' not register yet
                    ' if the scanCount = registerCount then ask the user to register today
                    If My.Settings.RegisterCount = My.Settings.ScanCount Then
                        ' The prompt shows only on the load where ScanCount equals RegisterCount;
                        ' ScanCount is incremented and saved on every unregistered load.
                        MsgBox("You have been using this software freqently, Please register so you will be the first one who gets the updates.")
                        Dim reg As register
                        reg = New register()
                        If reg.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' cool he registerd
                        End If
                    End If
                    My.Settings.ScanCount = My.Settings.ScanCount + 1
                    My.Settings.Save()

                End If

                ' readLoad sets GlobalData.BConnected. A failed connection ends the load here: the
                ' filters are not restored, the grid is not built, and FormisLoaded stays False.
                readLoad()
                If Not GlobalData.BConnected Then
                    Exit Sub
                End If

                ' setfilters runs before SetupGrid because the grid's columns depend on which
                ' boxes are ticked. It also runs before FormisLoaded is set, so the restored
                ' values are not saved again.
                setfilters()

                SetupGrid()
                Me.Text = "Msproject Doctor 2003, V. " & GlobalData.versionNumber & "  A product by vendor.example, author: Alex Sample - " & CStr(IIf(GlobalData.BConnected, "Connected to Project Server", "NOT Connected to Project Server (Not fully functioned.)"))

                Me.GroupBox1.Text = "Scan Project: " & GlobalData.objmsp.CurrProject.ActiveProject.Name
            End If
            ' The note manager is attached to the scan grid once per load; SetupGridDeatil
            ' attaches another to the detail grid each time it rebuilds.
            Dim CN As CellNoteManager
            CN = New CellNoteManager(C1FlexGridScan)

            FormisLoaded = True
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the server connection and loads two tables that the rest of the form reads:
    ''' ApprovedPWAData for the whole project date span, and PM for the project manager. Without a
    ''' connection it reports the problem, may open the Settings dialog and close the form, and
    ''' clears GlobalData.BConnected.
    ''' </summary>
    Private Sub readLoad()
        Try
            'get overwork and actuals
            If GlobalData.OpenConnection() Then

                ' Fetched once for ActiveProject.Start to Finish, so later per-task lookups are
                ' in-memory DataTable selects rather than server queries.
                ApprovedPWAData = GlobalData.GetDataTable(GlobalData.getTimephasedataApproved(GlobalData.objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID, CDate(GlobalData.objmsp.CurrProject.ActiveProject.Start), CDate(GlobalData.objmsp.CurrProject.ActiveProject.Finish), 0, 0), "", "Scan_Load")

                ' Set only after the fetch returned. If the fetch raises, the catch shows the error
                ' and leaves BConnected as it was.
                GlobalData.BConnected = True
                GlobalData.cleanUpDataTable(ApprovedPWAData)
                ' Kept for the timephased query in getTotalResourceWorkDetail.
                DatabaseProjectUniqueID = GlobalData.objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID
                'get the ressourconinfo
                PM = GlobalData.GetDataTable(GlobalData.getPM(GlobalData.objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID), "", "Scan_Load")

            Else

                MsgBox("I order to use the system it must be connected to Project database server.")

                ' When DontShow is set, the Settings dialog opens and the form closes once the
                ' dialog is dismissed.
                If My.Settings.DontShow Then
                    Dim setti As New Settings
                    setti.ShowDialog()
                    Me.Close()
                End If

                GlobalData.BConnected = False

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Set by the Cancel button and polled between tasks in btnScan_Click and between assignments
    ''' in ScanDetail; both clear it when they finish.
    ''' </summary>
    Dim cancelRun As Boolean = False

    ''' <summary>
    ''' Gathers three figures, in hours, for one kind of actual work on a task. w1 is the timescaled
    ''' total over its assignments, w2 the task's own field, and w3 the sum of the assignments'
    ''' fields. w2 and w3 are added to, not assigned, so callers zero them first. The function
    ''' returns True even after an error message was shown.
    ''' </summary>
    Private Function checkTaskForActual(ByVal ts As Microsoft.Office.Interop.MSProject.Task, ByVal type As Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData, ByRef w1 As Double, ByRef w2 As Double, ByRef w3 As Double) As Boolean
        Dim returnvalue As Boolean = True
        Try
            'Work
            w1 = getTotalResourceWork(ts, type, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleYears, w3)

            Select Case type
                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork
                    ' Project reports work in minutes, so each value is divided by 60, and a
                    ' non-numeric value counts as 0. For example, 2,700 minutes gives 45 hours.
                    w2 = w2 + CDbl(IIf(IsNumeric(ts.ActualWork), ts.ActualWork, 0)) / 60

                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected
                    w2 = w2 + CDbl(IIf(IsNumeric(ts.ActualWorkProtected), ts.ActualWorkProtected, 0)) / 60

                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork
                    w2 = w2 + CDbl(IIf(IsNumeric(ts.ActualOvertimeWork), ts.ActualOvertimeWork, 0)) / 60

                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected
                    w2 = w2 + CDbl(IIf(IsNumeric(ts.ActualOvertimeWorkProtected), ts.ActualOvertimeWorkProtected, 0)) / 60

            End Select

        Catch ex As Exception
            MsgBox("checkTaskForActual:" & ex.Message)
        End Try
        Return returnvalue
    End Function

    ''' <summary>
    ''' Walks every assignment of the task. It adds each assignment's field for the chosen kind of
    ''' work to resHours in hours, and sums the assignment's timescaled values from its start to its
    ''' finish in the given unit. It returns that timescaled sum in hours. Cells reading 0 or blank
    ''' are skipped, so cells of 480, 0 and blank minutes give 480 and a result of 8.
    ''' </summary>
    Private Function getTotalResourceWork(ByVal task As Microsoft.Office.Interop.MSProject.Task, ByVal type As Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData, ByVal scale As Microsoft.Office.Interop.MSProject.PjTimescaleUnit, ByRef resHours As Double) As Double
        Dim total As Double = 0.0
        Dim curAssignment As Microsoft.Office.Interop.MSProject.Assignment
        Dim value As String = ""

        Dim timeScaleCell As Microsoft.Office.Interop.MSProject.TimeScaleValue
        Dim timeScaleValues As Microsoft.Office.Interop.MSProject.TimeScaleValues
        Dim trycount As Integer
        Dim goagain As Boolean
        Try

            ' A task without assignments leaves resHours unchanged and returns 0.
            For Each curAssignment In task.Assignments

                Select Case type
                    Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork
                        resHours = resHours + (CDbl(IIf(IsNumeric(curAssignment.ActualWork), curAssignment.ActualWork, 0)) / 60)
                    Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected
                        resHours = resHours + (CDbl(IIf(IsNumeric(curAssignment.ActualWorkProtected), curAssignment.ActualWorkProtected, 0)) / 60)
                    Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork
                        resHours = resHours + (CDbl(IIf(IsNumeric(curAssignment.ActualOvertimeWork), curAssignment.ActualOvertimeWork, 0)) / 60)
                    Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected
                        resHours = resHours + (CDbl(IIf(IsNumeric(curAssignment.ActualOvtWorkProtected), curAssignment.ActualOvtWorkProtected, 0)) / 60)
                End Select

                ' The range covers the assignment's own start and finish, so with yearly units a
                ' few cells cover the whole assignment.
                timeScaleValues = curAssignment.TimeScaleData(CDate(curAssignment.Start), CDate(curAssignment.Finish), type, scale)

                For Each timeScaleCell In timeScaleValues

                    goagain = True
                    trycount = 0
                    ' Each cell read is tried up to 10 times, with a garbage collection and a 5 ms
                    ' pause after each failure.
                    Do While goagain And trycount < 10
                        trycount = trycount + 1
                        Try
                            value = timeScaleCell.Value.ToString()
                            goagain = False
                        Catch ex As Exception
                            ' an instance of a Hung process is interfering with my communication with MSProject by trying to grab the value simulatiously.
                            ' lest give it some time and try again
                            System.GC.Collect()
                            System.Threading.Thread.Sleep(TimeSpan.FromMilliseconds(5))
                        End Try
                    Loop

                    ' Zero is turned into blank so only non-empty strings are added; the addition
                    ' converts the string to Double.
                    If value = "0" Then value = ""
                    If value <> "" Then
                        total = total + value
                    End If

                Next

                ' A short pause after a garbage collection between assignments.
                System.GC.Collect()
                System.Threading.Thread.Sleep(TimeSpan.FromMilliseconds(5))

            Next curAssignment
        Catch ex As Exception
            MsgBox("getTotalResourceWork:" & ex.Message)
        End Try

        ' Division by 60 turns the summed minutes into hours.
        Return total / 60
    End Function
    ''' <summary>
    ''' Stores the four checkboxes as a four-character string of 1 and 0, in the order normal,
    ''' normal protected, overtime, overtime protected. For example, 1100 means both normal-work
    ''' areas are ticked. setfilters reads the same positions.
    ''' </summary>
    Private Sub savefilter()
        Try
            'Savefilter
            Dim st As String = ""

            If chbaw.Checked = True Then
                st = "1"
            Else
                st = "0"
            End If
            If chbawp.Checked = True Then
                st = st & "1"
            Else
                st = st & "0"

            End If
            If chbaow.Checked = True Then
                st = st & "1"
            Else
                st = st & "0"
            End If
            If chbaowp.Checked = True Then
                st = st & "1"
            Else
                st = st & "0"
            End If

            My.Settings.ScanFilter = st
            My.Settings.Save()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each character is converted to Boolean implicitly, 1 to True and 0 to False. A shorter or
    ''' empty setting makes the conversion raise; the Catch swallows it and the remaining boxes keep
    ''' their state. Setting a box also sets its partner through the CheckedChanged handlers, so
    ''' within each pair the second character decides both boxes.
    ''' </summary>
    Private Sub setfilters()
        Try
            ' set filters
            Dim value As String
            value = My.Settings.ScanFilter
            chbaw.Checked = Mid(value, 1, 1)
            chbawp.Checked = Mid(value, 2, 1)
            chbaow.Checked = Mid(value, 3, 1)
            chbaowp.Checked = Mid(value, 4, 1)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overtime and protected overtime are kept in step: setting one sets the other. The partner's
    ''' handler sets this box back to the value it already has, which raises no further
    ''' CheckedChanged, so the pair settles after two calls. Once the form is loaded, savefilter
    ''' runs in each call.
    ''' </summary>
    Private Sub chbaow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbaow.CheckedChanged
        If FormisLoaded Then
            savefilter()
        End If
        chbaowp.Checked = chbaow.Checked

    End Sub

    ''' <summary>
    ''' Same pairing for normal work and its protected variant. The first savefilter call still sees
    ''' the partner's old state; the partner's handler then saves again with both boxes updated.
    ''' </summary>
    Private Sub chbawp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbawp.CheckedChanged
        If FormisLoaded Then
            savefilter()
        End If
        chbaw.Checked = chbawp.Checked
    End Sub

    ''' <summary>
    ''' Mirrors chbawp_CheckedChanged from the other side of the pair.
    ''' </summary>
    Private Sub chbaw_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbaw.CheckedChanged
        If FormisLoaded Then
            savefilter()
        End If
        chbawp.Checked = chbaw.Checked
    End Sub

    ''' <summary>
    ''' Mirrors chbaow_CheckedChanged from the other side of the pair.
    ''' </summary>
    Private Sub chbaowp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbaowp.CheckedChanged
        If FormisLoaded Then
            savefilter()
        End If
        chbaow.Checked = chbaowp.Checked
    End Sub

    ''' <summary>
    ''' Keeps the three group boxes 35 pixels narrower than the form and the results box 200 pixels
    ''' shorter than it. The progress label goes 10 pixels below the results box, and both progress
    ''' bars are 15 pixels narrower than it.
    ''' </summary>
    Private Sub Scan_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            Dim p As Point
            GroupBox2.Width = Me.Width - 35
            GroupBox1.Width = Me.Width - 35
            GroupBox3.Width = Me.Width - 35
            p.Y = Me.Height - 200
            p.X = GroupBox1.Location.X
            GroupBox1.Height = Me.Height - 200
            p.Y = GroupBox1.Location.Y + GroupBox1.Height + 10
            p.X = GroupBox1.Location.X
            progressLable.Location = p
            progressLable.Width = GroupBox1.Width
            Aworktaskprogress.Width = GroupBox1.Width - 15
            ProgressBar1.Width = GroupBox1.Width - 15
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' After the Select checkbox is edited, the detail panel is hidden. The detail button is
    ''' enabled only if the edited row is now ticked, and that row's column 0 value, the task's
    ''' position, becomes selectedUID. Unticking leaves selectedUID at 0.
    ''' </summary>
    Private Sub C1FlexGridScan_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexGridScan.AfterEdit
        Try
            Me.SplitContainer1.Panel2Collapsed = True
            btnScanDetai.Enabled = False
            selectedUID = 0
            If CBool(C1FlexGridScan.GetData(e.Row, "Select")) Then
                btnScanDetai.Enabled = True
                selectedUID = C1FlexGridScan(e.Row, 0)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Before any edit, clears the Select column (4) on every data row except the one being edited,
    ''' starting at row 2 past the two header rows, so only the edited row can remain ticked.
    ''' </summary>
    Private Sub C1FlexGridScan_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles C1FlexGridScan.BeforeEdit
        Try

            Dim i As Integer

            For i = 2 To C1FlexGridScan.Rows.Count - 1

                If i <> e.Row Then
                    C1FlexGridScan.Rows(i)(4) = 0
                End If

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the detail grid for one task. It has three header rows and eight fixed columns:
    ''' resource id, name, start, finish, row label, total, a hidden message column, and the daily
    ''' total. After them comes one 28-pixel column per day for the whole weeks spanning the task.
    ''' </summary>
    Private Sub SetupGridDeatil(ByVal task As Microsoft.Office.Interop.MSProject.Task, ByVal whicharea As Integer)
        Try

            ' Stops only when neither value is a date; one valid date is enough to continue.
            If Not (IsDate(task.Start) Or IsDate(task.Finish)) Then
                MsgBox("Task startdate " & CStr(task.Start) & " or Task finishdate " & CStr(task.Finish) & " is no a date format.", MsgBoxStyle.Critical)
                Exit Sub

            End If

            Dim tempstartsdate As Date
            Dim tempendsdate As Date
            Dim CN As CellNoteManager

            Dim dif As Long

            ' Day columns run from the week start found for the task start to the one found for a
            ' date a week past the finish. For example, if those week starts are 14 days apart,
            ' dif is 14, the grid gets 8 + 14 = 22 columns, and the outer loop below runs for
            ' offsets 0 and 7.
            tempstartsdate = GlobalData.FindMonday(task.Start)
            tempendsdate = DateAdd(DateInterval.Day, 7, task.Finish)
            tempendsdate = GlobalData.FindMonday(tempendsdate)
            dif = DateDiff(DateInterval.Day, tempstartsdate, tempendsdate)
            With C1FlexGridDetail
                .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell

                .Clear(C1.Win.C1FlexGrid.ClearFlags.All, 0, 0)

                ' add columns to the grid
                .Cols.Count = 8 + dif
                ' Rows 0 to 2 are headers: the week range, the day of month, and the weekday name.
                ' Data rows are appended after them.
                .Rows.Count = 3

                .Cols(0).AllowMerging = True
                .Cols(1).AllowMerging = True
                .Cols(2).AllowMerging = True
                .Cols(3).AllowMerging = True
                .Cols(4).AllowMerging = True
                .Cols(5).AllowMerging = True
                .Cols(6).AllowMerging = True
                .Cols(7).AllowMerging = True
                C1FlexGridScan.Rows(0).AllowMerging = True
                C1FlexGridScan.Rows(1).AllowMerging = True
                C1FlexGridScan.Rows(3).AllowMerging = True

                .Cols(2).Width = 80
                .Cols(3).Width = 80
                .Cols(4).Width = 120
                .Cols(5).Width = 80
                ' Width 0 hides column 6, which carries the out-of-range text that addPWAData
                ' turns into a cell note on column 7.
                .Cols(6).Width = 0

                C1FlexGridDetail(0, 0) = " "
                C1FlexGridDetail(1, 0) = " "
                C1FlexGridDetail(2, 0) = " "

                C1FlexGridDetail(0, 1) = "Name"
                C1FlexGridDetail(1, 1) = "Name"
                C1FlexGridDetail(2, 1) = " "

                C1FlexGridDetail(0, 2) = "Start"
                C1FlexGridDetail(1, 2) = "Start"
                C1FlexGridDetail(2, 2) = " "

                C1FlexGridDetail(0, 3) = "Finish"
                C1FlexGridDetail(1, 3) = "Finish"
                C1FlexGridDetail(2, 3) = " "

                C1FlexGridDetail(0, 4) = "Detail"
                C1FlexGridDetail(1, 4) = "Detail"
                C1FlexGridDetail(2, 4) = " "

                C1FlexGridDetail(0, 5) = "Total"
                C1FlexGridDetail(1, 5) = "Total"
                C1FlexGridDetail(2, 5) = " "

                C1FlexGridDetail(0, 6) = "msg"
                C1FlexGridDetail(1, 6) = "msg"
                C1FlexGridDetail(2, 6) = "msg"


                C1FlexGridDetail(0, 7) = "Total"
                C1FlexGridDetail(1, 7) = "Total"
                C1FlexGridDetail(2, 7) = " "

                Dim pos As Integer = 8


                ' Row 2, from column 1 to the last column, gets the maroon header style, including
                ' the day-name cells.
                Dim cr As C1.Win.C1FlexGrid.CellRange
                cr = C1FlexGridDetail.GetCellRange(2, 1, 2, C1FlexGridDetail.Cols.Count - 1)
                cr.StyleNew.BackColor = Color.Maroon
                cr.StyleNew.ForeColor = Color.LightYellow

                Dim weekdaynumber As Integer
                Dim correctDate As Date
                Dim WeekStart As Date
                ' Step 7 with an upper bound of dif - 2 visits each week offset once (0, 7, 14 and
                ' so on below dif). Each week's seven columns all receive the same week-range text
                ' in row 0, which addHourstoArray and FixCopyFromPwatoTimeScale parse back.
                For step1 As Integer = 0 To dif - 2 Step 7
                    For step2 As Integer = 0 To 6
                        'add name of day
                        WeekStart = DateAdd(DateInterval.Day, step1, tempstartsdate)

                        C1FlexGridDetail(0, (pos + (step1) + step2)) = WeekStart.ToShortDateString & "    -    " & DateAdd(DateInterval.Day, step1 + 6, tempstartsdate).ToShortDateString
                        correctDate = DateAdd(DateInterval.Day, step1 + step2, tempstartsdate)
                        ' DatePart Weekday counts Sunday as day 1 by default, so 1 and 7 are
                        ' Sunday and Saturday, which get a grey column background.
                        weekdaynumber = DatePart(DateInterval.Weekday, correctDate)
                        C1FlexGridDetail(2, (pos + (step1) + step2)) = GlobalData.getDaybynumber(weekdaynumber)
                        C1FlexGridDetail(1, (pos + (step1) + step2)) = DatePart(DateInterval.Day, correctDate)


                        .Cols(pos + (step1) + step2).Width = 28
                        .Cols(pos + (step1) + step2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        .Cols(pos + (step1) + step2).TextAlignFixed = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                        If weekdaynumber = 1 Or weekdaynumber = 7 Then
                            .Cols(pos + (step1) + step2).Style.BackColor = Color.LightGray
                        End If

                    Next

                Next

                .AutoResize = True
            End With

            CN = New CellNoteManager(C1FlexGridDetail)
        Catch ex As Exception
            MsgBox("SetupGridDeatil" & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the scan grid and builds its two header rows. There are eight fixed columns:
    ''' position, name, type, status image, Select checkbox, hidden ErrorText, PWA work and PWA
    ''' overtime. Each checked area then adds three columns (Task, Resour., Timescale), in the order
    ''' normal, protected, overtime, protected overtime. dynamic ends equal to the column count,
    ''' which btnScan_Click uses to size its row array.
    ''' </summary>
    Private Sub SetupGrid()
        Try

            SplitContainer1.Panel2Collapsed = True
            dynamic = 0
            dynamicNext = 0
            Dim cellpos As Integer = 0
            Dim width As Integer = 55


            With C1FlexGridScan

                .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell


                ' Clears data, styles and user data, including notes attached as UserData, before
                ' the column count is set again.
                .Clear(C1.Win.C1FlexGrid.ClearFlags.All, 0, 0)

                ' add columns to the grid
                .Cols.Count = 8

                C1FlexGridScan.Cols(0).AllowMerging = True
                C1FlexGridScan.Cols(1).AllowMerging = True
                C1FlexGridScan.Cols(2).AllowMerging = True
                C1FlexGridScan.Cols(3).AllowMerging = True
                C1FlexGridScan.Cols(4).AllowMerging = True
                C1FlexGridScan.Cols(5).AllowMerging = True
                C1FlexGridScan.Cols(6).AllowMerging = True
                C1FlexGridScan.Rows(0).AllowMerging = True
                C1FlexGridScan.Rows(1).AllowMerging = True

                ' Two fixed header rows; task rows are added below them by AddItem.
                C1FlexGridScan.Rows.Count = 2

                .Cols(cellpos).Width = 30
                cellpos = cellpos + 1
                C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False

                .Cols(cellpos).Width = 150
                cellpos = cellpos + 1
                C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False

                .Cols(cellpos).Width = 60
                cellpos = cellpos + 1

                .Cols(cellpos).Width = 50
                cellpos = cellpos + 1
                .Cols(cellpos - 1).Name = "Picture"

                Dim Col As C1.Win.C1FlexGrid.Column
                ' The Picture column is typed as Image so the ImageList images stored in it are
                ' drawn, centred.
                Col = .Cols("Picture")
                Col.DataType = GetType(System.Drawing.Image)
                Col.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                .Cols(cellpos).Width = 50
                cellpos = cellpos + 1
                .Cols(cellpos - 1).Name = "Select"
                C1FlexGridScan.Cols(cellpos - 1).AllowEditing = True

                ' A Boolean column shows as a checkbox; AfterEdit and BeforeEdit react to edits in
                ' it.
                C1FlexGridScan.Cols("Select").DataType = GetType(Boolean)
                C1FlexGridScan.Cols("Select").ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                ' Width 0 hides the ErrorText column; its text is still shown through the cell
                ' note.
                .Cols(cellpos).Width = 0
                cellpos = cellpos + 1

                .Cols(cellpos).Width = width
                cellpos = cellpos + 1
                .Cols(cellpos).Width = width
                cellpos = cellpos + 1



                'TSData Work

                If chbaw.Checked Then
                    ' Each checked area widens the grid by three columns. The order of these four
                    ' blocks must match the order in which btnScan_Click fills its row array.
                    .Cols.Count = .Cols.Count + 3
                    ' add columns to the grid
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                End If

                'TSDataProtection

                If chbawp.Checked Then
                    .Cols.Count = .Cols.Count + 3
                    ' add columns to the grid
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                End If

                'TS OverWork
                If chbaow.Checked Then
                    .Cols.Count = .Cols.Count + 3
                    ' add columns to the grid
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False

                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                End If

                ' TS OverWorkProtection
                If chbaowp.Checked Then
                    .Cols.Count = .Cols.Count + 3
                    ' add columns to the grid
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False

                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                    .Cols(cellpos).Width = width
                    cellpos = cellpos + 1
                    C1FlexGridScan.Cols(cellpos - 1).AllowEditing = False
                End If

                'put the labels
                C1FlexGridScan(0, dynamic) = " "
                ' dynamic counts the labels in row 0 and dynamicNext those in row 1. Both reach 8
                ' after the fixed part and grow by three per checked area.
                dynamic = dynamic + 1

                C1FlexGridScan(1, dynamicNext) = " "
                dynamicNext = dynamicNext + 1

                C1FlexGridScan(0, dynamic) = "Name"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "Type"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "Status"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "Check"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "ErrorText"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "PWA"
                dynamic = dynamic + 1
                C1FlexGridScan(0, dynamic) = "PWA"
                dynamic = dynamic + 1

                C1FlexGridScan(1, dynamicNext) = "Name"
                dynamicNext = dynamicNext + 1
                C1FlexGridScan(1, dynamicNext) = "Type"
                dynamicNext = dynamicNext + 1
                C1FlexGridScan(1, dynamicNext) = "Status"
                dynamicNext = dynamicNext + 1
                C1FlexGridScan(1, dynamicNext) = "Check"
                dynamicNext = dynamicNext + 1
                C1FlexGridScan(1, dynamicNext) = "ErrorText"
                dynamicNext = dynamicNext + 1
                C1FlexGridScan(1, dynamicNext) = "Work"
                dynamicNext = dynamicNext + 1

                C1FlexGridScan(1, dynamicNext) = "Work Ovt."
                dynamicNext = dynamicNext + 1


                ' Row-0 area titles are repeated across the three columns of each area, so equal
                ' adjacent cells can merge into one heading.
                If chbaw.Checked Then
                    C1FlexGridScan(0, dynamic) = "Actual Work"
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Work"
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Work"
                    dynamic = dynamic + 1

                End If

                If chbawp.Checked Then
                    C1FlexGridScan(0, dynamic) = "Actual Work Protected"
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Work Protected"
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Work Protected"
                    dynamic = dynamic + 1

                End If

                If chbaow.Checked Then

                    C1FlexGridScan(0, dynamic) = "Actual Overwork "
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Overwork "
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Overwork "
                    dynamic = dynamic + 1
                End If

                If chbaowp.Checked Then
                    C1FlexGridScan(0, dynamic) = "Actual Overwork Protected"
                    dynamic = dynamic + 1
                    C1FlexGridScan(0, dynamic) = "Actual Overwork Protected"
                    dynamic = dynamic + 1

                    C1FlexGridScan(0, dynamic) = "Actual Overwork Protected"
                    dynamic = dynamic + 1
                End If

                'second row

                If chbaw.Checked Then
                    ' Row-1 sub-headings follow the order Task, Resour., Timescale, matching the
                    ' values that btnScan_Click writes.
                    C1FlexGridScan(1, dynamicNext) = "Task"
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Resour."
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Timescale"
                    dynamicNext = dynamicNext + 1

                End If

                If chbawp.Checked Then
                    C1FlexGridScan(1, dynamicNext) = "Task"
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Resour."
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Timescale"
                    dynamicNext = dynamicNext + 1

                End If

                If chbaow.Checked Then
                    C1FlexGridScan(1, dynamicNext) = "Task"
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Resour."
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Timescale"
                    dynamicNext = dynamicNext + 1


                End If
                If chbaowp.Checked Then
                    C1FlexGridScan(1, dynamicNext) = "Task"
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Resour."
                    dynamicNext = dynamicNext + 1

                    C1FlexGridScan(1, dynamicNext) = "Timescale"
                    dynamicNext = dynamicNext + 1
                End If

                ' The named styles LeftAlign and WordWrap are added to the grid's style collection
                ' on every rebuild.
                Dim cellstyle1 As C1.Win.C1FlexGrid.CellStyle
                cellstyle1 = .Styles.Add("LeftAlign")
                cellstyle1.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter

                Dim cellstyle As C1.Win.C1FlexGrid.CellStyle

                cellstyle = .Styles.Add("WordWrap")
                cellstyle.WordWrap = True
                .AutoResize = True
            End With
        Catch ex As Exception
            MsgBox("SetupGrid" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loaded by readLoad. Its first row supplies the project manager id and name used by
    ''' btnScan_Click.
    ''' </summary>
    Dim PM As DataTable = Nothing
    Dim DatabaseProjectUniqueID As Integer = 0
    ''' <summary>
    ''' Stays TBD unless the PM table has a row.
    ''' </summary>
    Dim ProjMan As String = "TBD"
    ''' <summary>
    ''' Column counters set by SetupGrid; btnScan_Click reads dynamic to size its row array.
    ''' </summary>
    Dim dynamic As Integer = 0
    Dim dynamicNext As Integer = 0

    ''' <summary>
    ''' Adds one detail row of approved PWA hours for an assignment. It holds resource id, name and
    ''' dates, the label PWA or PWA ovt. in column 4, each day's hours in its date column, messages
    ''' for hours outside the displayed weeks in hidden column 6, and the total in column 7. taskUID
    ''' must be the task's UniqueID, since ApprovedPWAData is keyed by it.
    ''' </summary>
    Private Sub addPWAData(ByVal curAssignment As Microsoft.Office.Interop.MSProject.Assignment, ByVal taskUID As Integer, Optional ByVal ovt As Boolean = False)
        Try
            Dim aryRow(C1FlexGridDetail.Cols.Count) As Object
            Dim row As DataRow
            Dim rows As DataRow()
            Dim rowho As String
            Dim totalPWAHours As Double

            aryRow(0) = curAssignment.ResourceUniqueID
            aryRow(1) = curAssignment.ResourceName
            aryRow(2) = CDate(curAssignment.Start).ToShortDateString
            aryRow(3) = CDate(curAssignment.Finish).ToShortDateString

            aryRow(4) = IIf(ovt, "PWA ovt.", "PWA")

            ' Rows are matched by resource name, with single quotes doubled so a name containing
            ' an apostrophe stays a valid filter literal.
            rows = ApprovedPWAData.Select("Task_UID=" & taskUID & " and  RES_Name='" & curAssignment.ResourceName.Replace("'", "''") & "' and WWORK_TYPE =" & CInt(IIf(ovt, 2, 1)))
            totalPWAHours = 0
            rowho = ""
            For Each row In rows

                ' Values are turned into minutes here and back into hours by addHourstoArray. The
                ' total is kept in minutes and divided by 60 at the end, so 2.5 and 1.25 hours
                ' give 225 minutes and a total of 3.75.
                totalPWAHours = totalPWAHours + CDbl(row("WWORK_VALUE")) * 60
                ' A return of 0 means no week column matched the date; positive hours on such a
                ' day are listed in the message instead.
                If addHourstoArray(CDate(row("WWORK_START")), CDbl(row("WWORK_VALUE")) * 60, aryRow) = 0 Then
                    If CDbl(row("WWORK_VALUE")) > 0 Then
                        ' The heading line is added once, before the first listed date.
                        If Not rowho.StartsWith("Hours in") Then
                            rowho = rowho & "Hours in pwa is out of rang. " & vbCrLf
                        End If
                        rowho = rowho & "Date:" & CStr(row("WWORK_START")) & " Hours: " & Math.Round(CDbl(row("WWORK_VALUE")), 2) & vbCrLf
                    End If

                End If

            Next

            'Finaly puts the total work in pwa
            aryRow(6) = rowho

            aryRow(7) = Math.Round(totalPWAHours / 60, 2)

            'Then Adding the line to the grid
            Dim row1 As C1.Win.C1FlexGrid.Row
            row1 = C1FlexGridDetail.AddItem(aryRow)
            ' Only rows with out-of-range hours get a note, built from hidden column 6 and
            ' attached to the total cell in column 7.
            If rowho.Length > 0 Then
                'Add a cell note
                Dim noteAddress As New CellNote(Me.C1FlexGridDetail(row1.Index, 6))
                Dim noteCR As C1.Win.C1FlexGrid.CellRange

                noteCR = Me.C1FlexGridDetail.GetCellRange(row1.Index, 7)
                noteCR.UserData = noteAddress
            End If

        Catch ex As Exception
            MsgBox("addPWAData" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the detail panel for the ticked task and fills it. First comes one row per checked
    ''' area with the task's own total in column 5. Then, per assignment, come rows of daily
    ''' database values for each checked area, plus rows of daily PWA hours for the normal and the
    ''' overtime side. Finally cleanup colours the task rows and the assignment rows.
    ''' </summary>
    Private Sub ScanDetail()
        Me.SplitContainer1.Panel1Collapsed = True
        Me.SplitContainer1.Panel2Collapsed = False

        ProgressBar1.Visible = True
        Try
            Dim i As Integer
            Dim curAssignment As Microsoft.Office.Interop.MSProject.Assignment
            Dim task As Microsoft.Office.Interop.MSProject.Task
            ' selectedUID is the task's position in Tasks, as stored in column 0 of the scan grid.
            task = GlobalData.objmsp.CurrProject.ActiveProject.Tasks(selectedUID)
            SetupGridDeatil(task, 0)
            ProgressBar1.Maximum = 0
            ProgressBar1.Maximum = task.Assignments.Count

            ProgressBar1.Minimum = 0
            i = 0
            ' The same array is reused for the four task rows. Only the label and total change,
            ' and each AddItem puts the current values into a new grid row.
            Dim aryRow(C1FlexGridDetail.Cols.Count) As Object
            aryRow(0) = " "

            aryRow(1) = task.Name

            aryRow(2) = CDate(task.Start).ToShortDateString
            aryRow(3) = CDate(task.Finish).ToShortDateString

            ' Project values are in minutes; dividing by 60 shows hours, so 2,700 becomes 45.
            aryRow(5) = CDbl(task.ActualWork) / 60
            If chbaw.Checked Then
                aryRow(4) = "Act. Work"
                ' add the new row to the grid
                C1FlexGridDetail.AddItem(aryRow)

            End If

            aryRow(1) = task.Name
            aryRow(2) = CDate(task.Start).ToShortDateString
            aryRow(3) = CDate(task.Finish).ToShortDateString

            aryRow(5) = CDbl(task.ActualWorkProtected) / 60
            If chbawp.Checked Then
                aryRow(4) = "Act. Work prot"
                ' add the new row to the grid
                C1FlexGridDetail.AddItem(aryRow)

            End If

            aryRow(1) = task.Name
            aryRow(2) = CDate(task.Start).ToShortDateString
            aryRow(3) = CDate(task.Finish).ToShortDateString

            aryRow(5) = CDbl(task.ActualOvertimeWork) / 60

            If chbaow.Checked Then
                aryRow(4) = "Act. Ovt. Work"
                ' add the new row to the grid
                C1FlexGridDetail.AddItem(aryRow)

            End If
            aryRow(1) = task.Name
            aryRow(2) = CDate(task.Start).ToShortDateString
            aryRow(3) = CDate(task.Finish).ToShortDateString
            aryRow(5) = CDbl(task.ActualOvertimeWorkProtected) / 60

            If chbaowp.Checked Then
                aryRow(4) = "Act. Ovt. Work prot"
                ' add the new row to the grid
                C1FlexGridDetail.AddItem(aryRow)

            End If

            ' For each assignment the detail rows of the checked areas come first, then the PWA
            ' rows, so PWA hours sit directly under the figures they are compared with.
            For Each curAssignment In task.Assignments

                i = i + 1
                ProgressBar1.Increment(1)
                Application.DoEvents()
                If chbaw.Checked Then
                    getTotalResourceWorkDetail(i, curAssignment, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays, task)

                End If

                ' Cancel is polled once per assignment, between the normal-work row and the
                ' protected row. Throwing jumps to the Catch, which shows Canceled by user.
                If cancelRun = True Then
                    Throw New System.ArgumentException("Canceled by user.")
                End If

                If chbawp.Checked Then
                    aryRow(5) = getTotalResourceWorkDetail(i, curAssignment, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays, task)

                End If

                If chbaw.Checked Or chbawp.Checked Then
                    ' The PWA lookup needs the task's UniqueID rather than its position, so the
                    ' task is fetched again to read it.
                    addPWAData(curAssignment, GlobalData.objmsp.CurrProject.ActiveProject.Tasks(selectedUID).UniqueID)
                End If


                If chbaow.Checked Then
                    aryRow(5) = getTotalResourceWorkDetail(i, curAssignment, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays, task)

                End If

                If chbaowp.Checked Then
                    aryRow(5) = getTotalResourceWorkDetail(i, curAssignment, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays, task)
                End If

                If chbaowp.Checked Or chbaow.Checked Then
                    addPWAData(curAssignment, GlobalData.objmsp.CurrProject.ActiveProject.Tasks(selectedUID).UniqueID, True)

                End If

            Next curAssignment

            ' The task name lets cleanup find the task-level rows just added.
            cleanup(task.Name)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        ' Cleared after success, cancel or error, so the next run starts uncancelled.
        cancelRun = False
    End Sub
    ''' <summary>
    ''' Colours the detail grid. Rows whose column 1 equals the task name (the task-level rows) get
    ''' a salmon background in columns 1 to 5. Every row after the last of them, the assignment and
    ''' PWA rows, gets yellow. For example, with headers in rows 0 to 2 and four task rows in 3 to
    ''' 6, rows 7 onward turn yellow.
    ''' </summary>
    Private Sub cleanup(ByVal name As String)
        Try
            Dim i As Double
            Dim currentRow As Integer = 0
            C1FlexGridDetail.Cols(0).AllowMerging = True
            C1FlexGridDetail.Cols(1).AllowMerging = True
            C1FlexGridDetail.Cols(2).AllowMerging = True
            C1FlexGridDetail.Cols(3).AllowMerging = True
            C1FlexGridDetail.Cols(4).AllowMerging = True
            C1FlexGridDetail.Cols(5).AllowMerging = True

            For j As Integer = 0 To C1FlexGridDetail.Rows.Count - 1
                i = 0
                For k As Integer = 6 To C1FlexGridDetail.Cols.Count - 1

                    If CStr(C1FlexGridDetail.Rows(j)(1)).Equals(name) Then
                        Dim cr As C1.Win.C1FlexGrid.CellRange
                        cr = C1FlexGridDetail.GetCellRange(j, 1, j, 5)
                        cr.StyleNew.BackColor = Color.LightSalmon
                        currentRow = j
                    End If

                Next k
                ' Every row is allowed to merge, so equal adjacent cells such as repeated resource
                ' names can merge where merging applies.
                C1FlexGridDetail.Rows(j).AllowMerging = True
            Next j


            Dim cr2 As C1.Win.C1FlexGrid.CellRange
            ' If no row matched the name, currentRow stays 0 and the yellow range starts at row 1.
            cr2 = C1FlexGridDetail.GetCellRange(currentRow + 1, 1, C1FlexGridDetail.Rows.Count - 1, 5)
            cr2.StyleNew.BackColor = Color.Yellow

            C1FlexGridDetail.Redraw = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the week column for workDate by parsing the week-range text in header row 0 from
    ''' column 8 on. It stores the value divided by 60 and rounded to two decimals in that week's
    ''' column plus the day offset, and returns what it stored; 0 means no week matched. Callers
    ''' therefore pass minutes. For example, 150 minutes two days after the week start, in a week
    ''' starting at column 15, lands as 2.5 in column 17.
    ''' </summary>
    Private Function addHourstoArray(ByVal workDate As Date, ByVal hours As Double, ByRef arr() As Object) As Double
        Try
            Dim tickerstr As String
            Dim i As Integer
            Dim holdeDate As Date
            Dim startWeekDate As Date
            Dim posinarray As Integer
            startWeekDate = GlobalData.FindMonday(workDate)

            ' Every column of a week has the same row-0 text, so the first match is the week's
            ' first column, and adding the day offset gives the right day.
            For i = 8 To C1FlexGridDetail.Cols.Count - 1
                tickerstr = C1FlexGridDetail(0, i)
                ' Headers start with the short date, so this parse depends on the same culture
                ' format that wrote them.
                tickerstr = tickerstr.Substring(0, 10)
                holdeDate = CType(tickerstr, Date)

                If holdeDate.Year = startWeekDate.Year And holdeDate.Month = startWeekDate.Month And holdeDate.Day = startWeekDate.Day Then
                    posinarray = DateDiff(DateInterval.Day, startWeekDate, workDate)
                    arr(i + posinarray) = Math.Round(hours / 60, 2)
                    Return arr(i + posinarray)
                End If
            Next
        Catch ex As Exception
            MsgBox("addHourstoArray" & ex.Message)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Builds one detail row for an assignment and one kind of actual work. It holds the
    ''' assignment's own total in column 5, a label in column 4, and the per-day values read from
    ''' the database through GlobalData.getTimephasedatainMSP, placed by addHourstoArray. It returns
    ''' the sum of the placed hours, which is also shown in column 7.
    ''' </summary>
    Private Function getTotalResourceWorkDetail(ByVal idx As Integer, ByVal curAssignment As Microsoft.Office.Interop.MSProject.Assignment, ByVal type As Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData, ByVal scale As Microsoft.Office.Interop.MSProject.PjTimescaleUnit, ByVal curtask As Microsoft.Office.Interop.MSProject.Task) As Double

        Dim resHours As Double = 0.0
        Dim aryRow(C1FlexGridDetail.Cols.Count) As Object
        Dim rowINPH As Integer
        Dim Datestr As String
        Dim projM As DataTable
        Dim row As DataRow
        Dim rows As DataRow()

        Try

            System.Windows.Forms.Application.DoEvents()

            aryRow(0) = curAssignment.ResourceUniqueID
            aryRow(1) = curAssignment.ResourceName
            aryRow(2) = CDate(curAssignment.Start).ToShortDateString
            aryRow(3) = CDate(curAssignment.Finish).ToShortDateString
            Dim strin As String
            strin = ""
            ' Each case chooses the assignment field for column 5 (minutes divided by 60) and the
            ' database column expression that the query returns as its first column. The
            ' expression's isnull maps missing values to 0.
            Select Case type
                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork
                    aryRow(5) = Math.Round(CDbl(IIf(IsNumeric(curAssignment.ActualWork), curAssignment.ActualWork, 0)) / 60, 2)
                    aryRow(4) = "Act. Work"
                    strin = " isnull(AssignmentTimeActualWork,0) as AssignmentTimeActualWork "
                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected
                    aryRow(5) = Math.Round(CDbl(IIf(IsNumeric(curAssignment.ActualWorkProtected), curAssignment.ActualWorkProtected, 0)) / 60, 2)
                    aryRow(4) = "Act. Work prot"

                    strin = " isnull(AssignmentTimeActualWorkProtected,0) as AssignmentTimeActualWorkProtected "
                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork
                    aryRow(5) = Math.Round(CDbl(IIf(IsNumeric(curAssignment.ActualOvertimeWork), curAssignment.ActualOvertimeWork, 0)) / 60, 2)
                    aryRow(4) = "Act. Ovt. Work"
                    strin = "isnull(AssignmentTimeActualovertimeWork,0) as AssignmentTimeActualovertimeWork "
                Case Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected
                    aryRow(4) = "Act. Ovt. Work prot"
                    aryRow(5) = Math.Round(CDbl(IIf(IsNumeric(curAssignment.ActualOvtWorkProtected), curAssignment.ActualOvtWorkProtected, 0)) / 60, 2)
                    strin = "isnull(AssignmentTimeActualovertimeWorkProtected , 0) as AssignmentTimeActualovertimeWorkProtected "

            End Select
            ' The task progress bar is reused to track the rows of this query.
            Aworktaskprogress.Maximum = 0

            rowINPH = 0
            Dim sqlstring As String
            ' The query is scoped to this project, the selected task's UniqueID, the assignment's
            ' ResourceID and the task's date span.
            sqlstring = GlobalData.getTimephasedatainMSP(strin, DatabaseProjectUniqueID, GlobalData.objmsp.CurrProject.ActiveProject.Tasks(selectedUID).UniqueID, curAssignment.ResourceID, CDate(curtask.Start), CDate(curtask.Finish))

            projM = GlobalData.GetDataTable(sqlstring, "scan", "scan")

            rows = projM.Select()
            If rows.Length > 0 Then
                Aworktaskprogress.Maximum = rows.Length - 1
            End If

            Aworktaskprogress.Minimum = 0
            For Each row In rows
                rowINPH = rowINPH + 1
                Aworktaskprogress.Increment(1)

                System.Windows.Forms.Application.DoEvents()

                ' Going through ToShortDateString drops the time of day before the date is placed.
                Datestr = CDate(row("AssignmentTimeStart")).ToShortDateString
                Dim holdeDate As Date

                holdeDate = CType(Datestr, Date)
                progressLable.Text = curAssignment.ResourceName & " " & holdeDate
                ' Only positive values are placed. The database figure is divided by 1000 here and
                ' by 60 in addHourstoArray, and the rounded hours it returns are added to the row
                ' total.
                If CInt(row(0)) > 0 Then
                    resHours = resHours + addHourstoArray(holdeDate, CDbl(row(0)) / 1000, aryRow)

                End If

            Next

            aryRow(7) = Math.Round(resHours, 2)
            ' Add the new row to the grid
            C1FlexGridDetail.AddItem(aryRow)
            System.Windows.Forms.Application.DoEvents()
            ' Closes the connection after each assignment's query.
            GlobalData.CloseConnection()
        Catch ex As Exception
            MsgBox("getTotalResourceWork:" & ex.Message)
        End Try
        Return resHours
    End Function


    ''' <summary>
    ''' Writes one day's value, given in hours, into the assignment's daily timescaled field of the
    ''' given kind as minutes (value * 60, so 7.5 becomes 450). Failed writes are retried, up to six
    ''' tries, with pauses of 100, 200, 300 ms and so on. Only an exception outside the retry loop
    ''' returns False.
    ''' </summary>
    Private Function CopyToTimeScaleData(ByVal curAssignment As Microsoft.Office.Interop.MSProject.Assignment, ByVal wDate As Date, ByVal value As Double, ByVal type As Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData) As Boolean
        Dim timeScaleCell As Microsoft.Office.Interop.MSProject.TimeScaleValue
        Dim timeScaleValues As Microsoft.Office.Interop.MSProject.TimeScaleValues
        Dim cc As Double
        Dim goagain As Boolean
        Dim trycount As Integer = 100
        Try

            ' The range from wDate to the next day yields the cell for wDate, and the StartDate
            ' test below writes only into that cell.
            timeScaleValues = curAssignment.TimeScaleData(wDate, DateAdd(DateInterval.Day, 1, wDate), type, Microsoft.Office.Interop.MSProject.PjTimescaleUnit.pjTimescaleDays)
            cc = 0

            goagain = True
            For Each timeScaleCell In timeScaleValues
                If DateDiff(DateInterval.Day, timeScaleCell.StartDate, wDate) = 0 Then
                    Do While goagain And cc < 6
                        cc = cc + 1
                        Try
                            System.Windows.Forms.Application.DoEvents()
                            timeScaleCell.Value = value * 60
                            goagain = False
                        Catch ex As Exception
                            'Try again
                            System.GC.Collect()
                            System.Threading.Thread.Sleep(TimeSpan.FromMilliseconds(trycount))
                            trycount = trycount + 100

                        End Try
                    Loop
                End If

            Next
        Catch ex As Exception
            MsgBox("Cant  copy to Actual:" & ex.Message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Copies the daily values of every detail row labelled type (PWA or PWA ovt.) into the
    ''' matching assignment's actual work or actual overtime, or their protected variants when prot
    ''' is True. The assignment is found by the resource unique id in column 0. Each week's start is
    ''' read from row 0 and its seven day cells are copied, blank cells as 0, so days without PWA
    ''' hours are written as zero. Returns True when all rows are done; otherwise it returns the
    ''' default False.
    ''' </summary>
    Private Function FixCopyFromPwatoTimeScale(ByVal type As String, Optional ByVal prot As Boolean = False) As Boolean

        Dim FixesSuccesfull As Boolean
        Dim curAssignment As Microsoft.Office.Interop.MSProject.Assignment
        Dim i As Integer
        Dim curtask As Microsoft.Office.Interop.MSProject.Task
        Dim resuid As Integer
        Dim datestr As String
        Dim useinPWA As Double
        Dim copyDate As Date

        Try
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = 0

            ProgressBar1.Maximum = C1FlexGridDetail.Rows.Count - 1

            Dim value As String
            ' Starting at row 2 skips the first two header rows; row 2 holds a blank label, so it
            ' does not match either type.
            For i = 2 To C1FlexGridDetail.Rows.Count - 1
                ProgressBar1.Increment(i)

                If CStr(C1FlexGridDetail.Rows(i)(4)).Equals(type) Then

                    resuid = Me.C1FlexGridDetail.Rows(i)(0)
                    curtask = GlobalData.objmsp.CurrProject.ActiveProject.Tasks(selectedUID)

                    For Each curAssignment In curtask.Assignments
                        If curAssignment.ResourceUniqueID = resuid Then
                            Exit For
                        End If
                    Next
                    Aworktaskprogress.Minimum = 0
                    Aworktaskprogress.Maximum = 0
                    Aworktaskprogress.Maximum = C1FlexGridDetail.Cols.Count

                    For step2 As Integer = 8 To C1FlexGridDetail.Cols.Count - 1 Step 7
                        useinPWA = 0
                        ' The first 10 characters of the week-range text are its start date, as in
                        ' addHourstoArray, so this parse depends on the culture that wrote the
                        ' header.
                        datestr = CStr(C1FlexGridDetail.Rows(0)(step2)).Substring(0, 10)

                        For step1 As Integer = 0 To 6
                            copyDate = DateAdd(DateInterval.Day, step1, CDate(datestr))
                            Aworktaskprogress.Increment(step2 + step1)

                            value = C1FlexGridDetail.Rows(i)(step1 + step2)
                            ' An empty cell is copied as 0.
                            If IsNothing(value) Then value = "0"
                            value = IIf(value.Length = 0, "0", value)

                            progressLable.Text = "Coping " & curAssignment.ResourceName & " " & type & " hours at " & CStr(curAssignment.Start) & " to ACT. " & CStr(IIf(prot, " protected", ""))

                            System.Windows.Forms.Application.DoEvents()
                            FixesSuccesfull = True
                            Select Case type
                                Case "PWA"
                                    useinPWA = useinPWA + value
                                    If Not prot Then
                                        FixesSuccesfull = CopyToTimeScaleData(curAssignment, copyDate, value, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork)
                                    Else
                                        FixesSuccesfull = CopyToTimeScaleData(curAssignment, copyDate, value, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected)

                                    End If
                                Case "PWA ovt."
                                    If Not prot Then
                                        FixesSuccesfull = CopyToTimeScaleData(curAssignment, copyDate, value, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork)
                                    Else
                                        FixesSuccesfull = CopyToTimeScaleData(curAssignment, copyDate, value, Microsoft.Office.Interop.MSProject.PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected)

                                    End If
                                    ' A failed overtime write abandons the whole copy, and end1
                                    ' returns the default False.
                                    If Not FixesSuccesfull Then GoTo end1

                            End Select

                        Next
                    Next
                End If
            Next
            Return True
        Catch ex As Exception
            MsgBox("Cant  copy to Actual:" & ex.Message)
        End Try

end1:
    End Function
    ''' <summary>
    ''' Locks both scan buttons while the detail scan runs; afterwards the copy button is shown only
    ''' when a server connection exists.
    ''' </summary>
    Private Sub btnScanDetai_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScanDetai.Click

        Me.Cursor = Cursors.WaitCursor
        PictureBox1.Visible = True
        PictureBox2.Visible = True
        btnScanDetai.Enabled = False
        btnScan.Enabled = False
        ScanDetail()
        btnScanDetai.Enabled = True
        btnScan.Enabled = True
        btnCopyToact.Visible = GlobalData.BConnected
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns from the detail view to the scan grid.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        Me.SplitContainer1.Panel2Collapsed = True
        Me.SplitContainer1.Panel1Collapsed = False
    End Sub

    ''' <summary>
    ''' Switches back to the detail view without rescanning.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.SplitContainer1.Panel1Collapsed = True
        Me.SplitContainer1.Panel2Collapsed = False
    End Sub

    ''' <summary>
    ''' Only sets the flag; a running loop notices it after its next DoEvents pass.
    ''' </summary>
    Private Sub Cancel_Button_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        cancelRun = True
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    ''' <summary>
    ''' After confirmation, copies PWA normal hours when the normal-work box is ticked and PWA
    ''' overtime when the overtime box is ticked, into the unprotected fields in both cases. And
    ''' does not short-circuit, so the overtime copy runs even after the normal copy failed, and
    ''' copied stays True only if every attempted copy returned True.
    ''' </summary>
    Private Sub btnCopyToact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyToact.Click

        If MsgBox("""Before using this function Try to Update progress first."" " & vbCrLf & " Attempting to copy all the PWA/PWA OVT. Work data will be copied to actual Work and actual OVT Work., are you sure you want to continiue.", MsgBoxStyle.YesNo, "Copy Pwa resource hours to ACT./ACT. OVT. Work") = MsgBoxResult.Yes Then
            btnCopyToact.Enabled = False
            btnScanDetai.Enabled = False
            btnScan.Enabled = False
            Me.Cursor = Cursors.WaitCursor


            Dim copied As Boolean = True
            If chbaw.Checked Then copied = FixCopyFromPwatoTimeScale("PWA")
            If chbaow.Checked Then copied = FixCopyFromPwatoTimeScale("PWA ovt.") And copied
            Me.Cursor = Cursors.Default
            ' The copied hours live only in the open plan until the project is saved, which the
            ' message asks the user to do.
            If copied Then MsgBox("All hours have been copied from PWA to ACT./ACT. OVT Work. In order the changes take affect you must save the poject. (ATT:PWA could have been changed by the resources in the mean time)")
            btnScanDetai.Enabled = True
            btnCopyToact.Enabled = True
            btnScan.Enabled = True

        End If
    End Sub

End Class
