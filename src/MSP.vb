' Builds a top-level popup menu in the project application's menu bar and responds both to its
' buttons and to the application's before-delete events. SetCommandBar must run after CurrProject
' is set, because it copies that application into projApp, which wires the three delete handlers.
' It then stores each new button in a WithEvents field so that the matching Click handler fires.
' The Tools and Smart Open handlers share single form instances through GlobalData. The delete
' handlers query approved timephased data for the active project and ask the user to confirm when
' rows come back; ResetCommandBar removes the menu again by caption.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports System.Reflection

''' <summary>
''' Class to support the Smart Open which override the default msproject Open
''' </summary>
''' <remarks>
''' </remarks>

Public Class Msp

    ''' <summary>
    ''' Set by outside code before SetCommandBar is called, because SetCommandBar reads its command
    ''' bars and hands it to projApp; the delete handlers also read ActiveProject from it.
    ''' </summary>
    Friend CurrProject As Microsoft.Office.Interop.MSProject.Application

    ''' <summary>
    ''' Assigning this WithEvents field subscribes the ProjectBefore*Delete handlers below, so those
    ''' checks are active only after SetCommandBar has run.
    ''' </summary>
    Private WithEvents projApp As Microsoft.Office.Interop.MSProject.Application 'Current application (msproject)

    ''' <summary>
    ''' Each control is held in a WithEvents field because the Handles clauses bind to the fields,
    ''' so a button stays wired only while its field refers to it.
    ''' </summary>
    Private WithEvents btnAboutButtons As Microsoft.Office.Core.CommandBarPopup
    Private WithEvents btnToolButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnUpdates As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnOpenSmart As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnAboutProductButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnAboutAutorButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnRegisterButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnDynamicButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnTellaFriendButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnDonate As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnProjectDoctorButtons As Microsoft.Office.Core.CommandBarButton
    Private WithEvents btnProjectSettingsButtons As Microsoft.Office.Core.CommandBarButton


    Private c, s As CommandBarControl

    ''' <summary>
    ''' Handles btnUpdates.Click, as btnUpdates_Click does, so one click raises both handlers; this
    ''' one runs an empty Try and only reports exceptions.
    ''' </summary>
    Sub btnSelectTemplate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnUpdates.Click
        Try

        Catch ex As ApplicationException
        Catch ex As Exception
            GlobalData.Error_Handler(ex, "btnSelectTemplate_Click", True)
        End Try
    End Sub

    ''' <summary>
    ''' Adding the Smart Open and Project Doctor Buttons to the MenuBar in MSP
    ''' </summary>
    ''' <returns>boolean</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function SetCommandBar() As Boolean
        ' Reported with the error, so 0 means the failure came before the top-level popup was
        ' added and 1 means it came at or after any later step.
        Dim intStep As Long = 0
        Try

            ' Assigning projApp here is what starts the delete-event handlers, so it comes before
            ' any menu work that might throw.
            projApp = CurrProject

            GlobalData.SetUserName()
            GlobalData.StartInstalledReport()

            Dim MspMenuBar As CommandBarPopup       '---------> commandBarPopup is a typ of variable.

            Dim r As register

            ' The last argument of Controls.Add is Temporary, so the host discards this popup when
            ' it closes; ResetCommandBar still deletes it by caption for an explicit teardown.
            MspMenuBar = CType(CurrProject.CommandBars.Item("Menu Bar").Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, True), CommandBarPopup)      '---------> Main menu  
            intStep = 1
            MspMenuBar.Caption = "MSP Doctor"
            ' The caption set here must match the string ResetCommandBar compares, or that method
            ' will not find the menu to remove it.
            MspMenuBar.Tag = "MSP Doctor"
            MspMenuBar.BeginGroup = True

            ' Buttons appear in the menu in the order they are added, so moving an Add call
            ' reorders the menu; the ampersand marks each caption's keyboard accelerator.
            btnDonate = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnDonate
                .Caption = "&Donate"
                .Visible = True
                .Parameter = "2"
                .DescriptionText = "&Donate"
                .Tag = "&Donate"
                .Enabled = True
            End With


            btnOpenSmart = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnOpenSmart
                .Caption = "&Smart Open"
                .Visible = True
                .Parameter = "2"
                .DescriptionText = "&Smart Open"
                .Tag = "&Smart Open"
                .Enabled = True
            End With

            btnProjectDoctorButtons = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnProjectDoctorButtons
                .Caption = "&Scan Project"
                .Visible = True
                .Parameter = "2"
                .DescriptionText = "&Scan Project"
                .Tag = "&Scan Project"
                .Enabled = True
            End With

            btnToolButtons = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnToolButtons
                .Caption = "&Tools"
                .Visible = True
                .Parameter = "5"
                .DescriptionText = "&Tools"
                .Tag = "&Tools"
                .Enabled = True
            End With

            btnUpdates = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnUpdates
                .Caption = "&Check for Updates"
                .Visible = True
                .Parameter = "5"
                .DescriptionText = "&Check for Updates"
                .Tag = "&Check for Updates"
                .Enabled = True
            End With

            btnProjectSettingsButtons = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnProjectSettingsButtons
                .Caption = "&Settings"
                .Visible = True
                .Parameter = "1"
                .DescriptionText = "&Settings"
                .Tag = "&Settings"
                .Enabled = True
            End With

            ' The Register entry is added only while the stored GUID setting is empty, so
            ' btnRegisterButtons stays Nothing otherwise and its Click handler never fires.
            If My.Settings.GUID.Equals("") Then
                btnRegisterButtons = MspMenuBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
                With btnRegisterButtons
                    .Caption = "&Register"
                    .Visible = True
                    .Parameter = "1"
                    .DescriptionText = "&Register"
                    .Tag = "&Register"
                    .Enabled = True
                End With
                ' First-time path: a count of 0 is replaced with 30 and saved before the dialog
                ' opens, so the dialog is not shown again at later startups while the count stays
                ' non-zero.
                If My.Settings.RegisterCount = 0 Then
                    My.Settings.RegisterCount = 30
                    My.Settings.Save()
                    r = New register
                    r.ShowDialog()
                End If
            End If

            ' A nested popup whose Controls collection receives the three About entries below,
            ' forming a submenu rather than top-level buttons.
            btnAboutButtons = CType(MspMenuBar.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, True), CommandBarPopup)
            With btnAboutButtons
                .Caption = "&About"
                .Visible = True
                .Parameter = "5"
                .DescriptionText = "&About"
                .Tag = "&About"
                .Enabled = True
            End With
            btnTellaFriendButtons = btnAboutButtons.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnTellaFriendButtons
                .Caption = "&Tell a Friend"
                .Visible = True
                .Parameter = "3"
                .DescriptionText = "&Tell a Friend"
                .Tag = "&Tell a Friend"
                .Enabled = True
            End With
            btnAboutAutorButtons = btnAboutButtons.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnAboutAutorButtons
                .Caption = "A&bout the author"
                .Visible = True
                .Parameter = "4"
                .DescriptionText = "A&bout the author"
                .Tag = "A&bout the author"
                .Enabled = True
            End With
            btnAboutProductButtons = btnAboutButtons.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, True)
            With btnAboutProductButtons
                .Caption = "&About MSP Doctor"
                .Visible = True
                .Parameter = "6"
                .DescriptionText = "&About MSP Doctor"
                .Tag = "&About MSP Doctor"
                .Enabled = True
            End With

        Catch ex As Exception
            GlobalData.Error_Handler(ex, "SetCommandBar: " & intStep, True)

        End Try
    End Function

    ''' <summary>
    ''' Remove the MSP Doctor menu from the MenuBar in MSP
    ''' </summary>
    ''' <returns>boolean</returns>
    ''' <remarks>
    ''' </remarks>
    Friend Function ResetCommandBar() As Boolean
        Dim tCmBarControl As CommandBarControl
        Dim i As Integer = 1

        Try

            ' Walks backwards because Delete shifts the indexes of later controls; a forward loop
            ' would skip the control after each deleted one. Every match is removed, so duplicate
            ' menus from repeated SetCommandBar calls are all cleared.
            For i = CurrProject.CommandBars.Item("Menu Bar").Controls.Count To 1 Step -1
                tCmBarControl = CurrProject.CommandBars.Item("Menu Bar").Controls(i)
                If tCmBarControl.Caption = "MSP Doctor" Then
                    tCmBarControl.Delete()
                End If
            Next

        Catch ex As Exception
            GlobalData.Error_Handler(ex, "SetCommandBar", True)
        End Try

    End Function

    Private Sub btnAboutProductButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnAboutProductButtons.Click
        Try
            Dim abt As New about

            abt.ShowDialog()
        Catch ex As Exception
            GlobalData.Error_Handler(ex, "msp:btnAboutButtons_Click", True)
        End Try
    End Sub

    Private Sub btnAboutAutorButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnAboutAutorButtons.Click
        Try
            Dim abtautor As New abouttheautor

            abtautor.ShowDialog()
        Catch ex As Exception
            GlobalData.Error_Handler(ex, "msp:btnAboutButtons_Click", True)
        End Try
    End Sub
    Private Sub btnTellaFriendButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnTellaFriendButtons.Click
        Try
            Dim abttellafriend As New Tellafriend

            abttellafriend.ShowDialog()
        Catch ex As Exception
            GlobalData.Error_Handler(ex, "msp:btnTellaFriendButtons_Click", True)
        End Try
    End Sub
    Private Sub btnProjectDoctorButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnProjectDoctorButtons.Click
        Dim ScanPlan As Scan = Nothing

        Try


            ' A new Scan window is created only while the shared ProjectDoctorOn flag is False;
            ' otherwise the click does nothing, not even bring an existing window forward.
            If GlobalData.ProjectDoctorOn = False Then
                ScanPlan = New Scan
                ScanPlan.Show()
            End If

        Catch ex As Exception
            GlobalData.Error_Handler(ex, "msp:btnTellaFriendButtons_Click", True)
        End Try

    End Sub
  
    Private Sub btnProjectSettingsButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnProjectSettingsButtons.Click
        ' Shown modally and without a Try block, unlike the other handlers, so an exception from
        ' the form propagates to the caller of the Click event.
        Dim SetPlan As Settings

        SetPlan = New Settings
        SetPlan.ShowDialog()

    End Sub


    Private Sub btnUpdates_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnUpdates.Click
        GlobalData.CheckForUpdate(True)
    End Sub

    Private Sub btnToolButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnToolButtons.Click
        ' Any earlier Tools form is closed and released first, so GlobalData.tool always refers to
        ' the one window opened by the latest click.
        If Not (IsNothing(GlobalData.tool)) Then
            GlobalData.tool.Close()
            GlobalData.tool = Nothing
        End If

        GlobalData.tool = New Tools

        GlobalData.tool.WindowState = FormWindowState.Normal
        GlobalData.tool.Show()
    End Sub

    ''' <summary>
    ''' Any exception from the register dialog is swallowed here without being reported.
    ''' </summary>
    Private Sub btnRegisterButtons_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnRegisterButtons.Click
        Try
            Dim r As register

            r = New register
            r.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnOpenSmart_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnOpenSmart.Click
        Try


            ' Same replace-on-click pattern as the Tools button: the previous shared OpenSmart
            ' form is closed before a new one is stored in GlobalData.OpenSm.
            If Not (IsNothing(GlobalData.OpenSm)) Then
                GlobalData.OpenSm.Close()
                GlobalData.OpenSm = Nothing
            End If

            GlobalData.OpenSm = New OpenSmart
            GlobalData.OpenSm.WindowState = FormWindowState.Normal
            GlobalData.OpenSm.Show()
        Catch ex As Exception
            GlobalData.Error_Handler(ex, "msp:btnOpenSmart_Click", True)
        End Try

    End Sub

    ''' <summary>
    ''' Warns before an assignment is removed when its resource has approved time recorded against
    ''' the active project. Setting Cancel to True tells the host to abort the delete.
    ''' </summary>
    Private Sub projApp_ProjectBeforeAssignmentDelete(ByVal asg As Microsoft.Office.Interop.MSProject.Assignment, ByRef Cancel As Boolean) Handles projApp.ProjectBeforeAssignmentDelete
        Dim sqlstring As String
        Dim resid As Integer
        Dim sqlcalldebt As String
        Dim debtdt As DataTable

        ' The check runs if either AssDelAlarm or PDSSetting is on; it is skipped only when both
        ' are off.
        If Not (My.Settings.AssDelAlarm) And Not (My.Settings.PDSSetting) Then
            Exit Sub
        End If
        ' The assignment only carries the local ResourceID, so a scalar query first maps it to the
        ' identifier that the timephased query expects.
        sqlstring = GlobalData.getResEUIDByResID(CurrProject.ActiveProject.DatabaseProjectUniqueID, asg.ResourceID)

        resid = GlobalData.RunScalar(sqlstring, "", "")
        ' The task slot is passed as 0 and the resource slot gets the looked-up id, over the span
        ' from the active project's start to its finish.
        sqlcalldebt = GlobalData.getTimephasedataApproved(CurrProject.ActiveProject.DatabaseProjectUniqueID, CurrProject.ActiveProject.Start, CurrProject.ActiveProject.Finish, 0, resid)
        debtdt = GlobalData.GetDataTable(sqlcalldebt, "", "")
        ' The prompt appears only when rows exist and the rounded actual work is 0. Since CInt
        ' rounds, 0.4 becomes 0 and prompts, while 0.6 becomes 1 and lets the delete go ahead
        ' silently.
        If debtdt.Select().Length > 0 And CInt(asg.ActualWork) = 0 Then
            If MsgBox("The Ressource " & asg.ResourceName & " has hours in PWA, are you sure you want to delete ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation as for assignments, but no ActualWork condition is applied, and the
    ''' resource's EnterpriseUniqueID is passed directly, so no lookup query is needed.
    ''' </summary>
    Private Sub projApp_ProjectBeforeResourceDelete(ByVal res As Microsoft.Office.Interop.MSProject.Resource, ByRef Cancel As Boolean) Handles projApp.ProjectBeforeResourceDelete
        Dim debtdt As DataTable

        ' Enabled when ResDelAlarm or PDSSetting is on.
        If Not (My.Settings.ResDelAlarm) And Not (My.Settings.PDSSetting) Then
            Exit Sub
        End If

        Dim sqlcalldebt As String = GlobalData.getTimephasedataApproved(CurrProject.ActiveProject.DatabaseProjectUniqueID, CurrProject.ActiveProject.Start, CurrProject.ActiveProject.Finish, 0, res.EnterpriseUniqueID)
        debtdt = GlobalData.GetDataTable(sqlcalldebt, "", "")
        If debtdt.Select().Length > 0 Then
            If MsgBox("The Ressource " & res.Name & " has hours in PWA, are you sure you want to delete ?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Task variant: it passes the task's UniqueID with 0 in the resource slot, and again prompts
    ''' only when the task's rounded actual work is 0.
    ''' </summary>
    Private Sub projApp_ProjectBeforeTaskDelete(ByVal tsk As Microsoft.Office.Interop.MSProject.Task, ByRef Cancel As Boolean) Handles projApp.ProjectBeforeTaskDelete
        Dim debtdt As DataTable
        Dim sqlcalldebt As String

        If Not (My.Settings.TaskDelAlaram) And Not (My.Settings.PDSSetting) Then
            Exit Sub
        End If
        sqlcalldebt = GlobalData.getTimephasedataApproved(CurrProject.ActiveProject.DatabaseProjectUniqueID, CurrProject.ActiveProject.Start, CurrProject.ActiveProject.Finish, tsk.UniqueID, 0)
        debtdt = GlobalData.GetDataTable(sqlcalldebt, "", "")
        If debtdt.Select().Length > 0 And CInt(tsk.ActualWork) = 0 Then
            If MsgBox("The task " & tsk.Name & " has hours in PWA, are you sure you want to delete ? ", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the fixed address through the shell's default handler for it; no error handling
    ''' surrounds the call.
    ''' </summary>
    Private Sub btnDonate_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles btnDonate.Click
        System.Diagnostics.Process.Start("http://www.donations.example/english/Donate/tabid/127/Default.aspx")
    End Sub
End Class
