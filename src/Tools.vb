' Lets the user reassign a project's manager, republish assignments, check in projects, toggle
' deletion-alert settings and rename published projects, using DataTables loaded in readLoad. Load
' runs the registration counter, copies the saved alarm settings into the checkboxes and calls
' readLoad. It then sets FormisLoaded and fills both lists only when BConnected is true. Each list
' puts a placeholder at index 0, so item i maps to table row i - 1. After a successful rename the
' form reruns readLoad and FillProjectList so the list shows the new name.
Option Strict On
''' <summary>
''' Tools window: change a plan's manager, republish assignments, check in projects, switch the
''' deletion alerts and rename published projects. Load and the list fillers swallow exceptions, so
''' a failure there just leaves the form unchanged; the buttons show theirs in a message.
''' </summary>
Public Class Tools
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Manager rows. Column 1 is the name shown in pmList and column 0 is the value passed to
    ''' SetProjectOwner; pmList is filled in this table's row order.
    ''' </summary>
    Dim PMDATA As DataTable
    ''' <summary>
    ''' Manager row for the active project. It stays Nothing when no project is open, and then
    ''' ProjMan keeps "TBD".
    ''' </summary>
    Dim PM As DataTable = Nothing
    ''' <summary>
    ''' Published projects. Column 2 fills ProjectList, and btnRename looks rows up again by the
    ''' "Name" column using the displayed text.
    ''' </summary>
    Dim allprojects As DataTable = Nothing
    ''' <summary>
    ''' Name matched in FillDD to preselect the current manager. "TBD" means no manager row was
    ''' read, so the placeholder stays selected.
    ''' </summary>
    Dim ProjMan As String = "TBD"
    Dim ProjManID As Integer = 0
    ''' <summary>
    ''' Stays False until readLoad has run, so the checkbox CheckedChanged handlers don't save or
    ''' pop up messages while Load sets the initial values.
    ''' </summary>
    Dim FormisLoaded As Boolean = False
    Private Sub readLoad()
        Try

            Dim dr As DataRow()
            ' In PDS mode nothing is loaded and BConnected is left as it was, so Load's later fill
            ' step depends on its earlier value.
            If My.Settings.PDSSetting Then Exit Sub
            If OpenConnection() Then
                If My.Settings.PDSSetting = False Then
                    allprojects = GetDataTable(getProjectList, "", "")
                    PMDATA = GetDataTable(getAllPM, "", "readLoad")
                    If Not IsNothing(objmsp.CurrProject.ActiveProject) Then
                        ' Only a project open in Project gets a manager lookup, keyed by its
                        ' database unique ID.
                        PM = GetDataTable(getPM(CInt(objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID)), "", "Tools")

                    End If
                    BConnected = True

                    checkallprojets.Text = "Checkin all (" & UserName & "'s) projects in PWA"
                    If Not IsNothing(PM) Then
                        dr = PM.Select()
                        If dr.Length > 0 Then
                            ' Takes the manager name from column 1 of the first row. Any further
                            ' rows are ignored.
                            ProjMan = CStr(IIf(dr.Length > 0, dr(0).Item(1), "TBD"))
                        End If
                    End If
                End If
            Else
                MsgBox("I order to use the system it must be connected to Project database server.")
                ' The settings dialog is offered only when DontShow is set, and the form then
                ' closes after it returns.
                If My.Settings.DontShow = True Then
                    Dim setting As New Settings
                    setting.ShowDialog()
                    Me.Close()
                End If
                BConnected = False
            End If
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try

    End Sub
    Private Sub FillProjectList()
        Try
            ProjectList.Items.Clear()
            ProjectList.Items.Add("Select a project")
            Dim drp As DataRow() = allprojects.Select
            Dim i As Integer
            For i = 0 To drp.Length - 1
                ' Adds column 2 of each row after the placeholder, so list index i matches
                ' allprojects row i - 1.
                ProjectList.Items.Add(drp(i).Item(2))
            Next
            ProjectList.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub
    Private Sub FillDD()
        Try
            Dim StartPos As Integer = 0
            pmList.Items.Clear()
            pmList.Items.Add("Select")
            Dim dr As DataRow() = PMDATA.Select
            Dim i As Integer
            For i = 0 To dr.Length - 1
                pmList.Items.Add(dr(i).Item(1))
                ' If several rows share ProjMan's name, the last match wins. Example: a match at
                ' row 2 gives StartPos 3, because the placeholder occupies index 0.
                If ProjMan = CStr(dr(i).Item(1)) Then
                    StartPos = i + 1
                End If
            Next
            ' With no match StartPos stays 0, leaving "Select" chosen; Button1 refuses that index.
            pmList.SelectedIndex = StartPos
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Tools_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If My.Settings.GUID.Equals("") Then
                ' The prompt fires only on the load where ScanCount has reached RegisterCount.
                ' ScanCount then goes up by one, so later loads pass that value and don't prompt
                ' again until the counts match.
                If My.Settings.RegisterCount = My.Settings.ScanCount Then
                    MsgBox("You have been using this software freqently, Please register so you will be the first one who gets the updates.")
                    Dim Reg As New register
                    If Reg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        My.Settings.ToolCount += 1
                        My.Settings.Save()
                    End If
                End If
                My.Settings.ScanCount += 1
                My.Settings.Save()
            End If
            ' These run before FormisLoaded becomes True, so setting them triggers CheckedChanged
            ' without saving or showing "Alarm Saved".
            AssDelAlarm.Checked = My.Settings.AssDelAlarm
            TaskDelAlaram.Checked = My.Settings.TaskDelAlaram
            ResDelAlarm.Checked = My.Settings.ResDelAlarm


            readLoad()
            FormisLoaded = True

            ' Without a connection the lists stay empty, and Load's own exceptions are swallowed
            ' silently.
            If Not BConnected Then Exit Sub
            FillDD()
            FillProjectList()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim dr As DataRow()
            If IsNothing(objmsp.CurrProject.ActiveProject) Then
                MsgBox("You must select a project first.")
                Exit Sub
            End If
            If CInt(objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID) <= 0 Then
                MsgBox("You must save your project in order to use this function.")
                Exit Sub
            End If
            If pmList.SelectedIndex = 0 Then
                MsgBox("Please select a Project Manager from the list.")
                Exit Sub
            End If
            dr = PMDATA.Select
            If dr.Length = 0 Then
                MsgBox("Project Server is not st up right, No Project manager is assigned")
                Exit Sub
            End If
            ' pmList index 0 is the placeholder, so index n maps to PMDATA row n - 1. Example: the
            ' third entry (index 3) reads row 2.
            If MsgBox("Are you sure you want to change the project manager to " & CStr(dr(pmList.SelectedIndex - 1).Item(1)) & " ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Passes column 0 of the chosen row and the saved project's database ID; the
                ' earlier checks ensure that ID is positive.
                SetProjectOwner(CStr(dr(pmList.SelectedIndex - 1).Item(0)), CStr(objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID))
                MsgBox("You have changed the project manager of this project.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    Private Sub fixpm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fixpm.Click
        Try
            If IsNothing(objmsp.CurrProject.ActiveProject) Then
                MsgBox("You must select a project first.")
                Exit Sub
            End If
            If CInt(objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID) <= 0 Then
                MsgBox("You must save your project in order to use this function.")
                Exit Sub
            End If
            If MsgBox("Assigning yourself as project Manager. This action republishes your data to PWA. want to continiue ?", MsgBoxStyle.YesNo, "Changing Project manager") = MsgBoxResult.Yes Then
                ' The window is minimized only while RepublishAssignments runs and is restored
                ' once it returns normally.
                Me.WindowState = FormWindowState.Minimized
                objmsp.CurrProject.RepublishAssignments(False, Microsoft.Office.Interop.MSProject.PjPublishScope.pjAllProjects, False, False, True)
                MsgBox("PM assigned to all assignments.", MsgBoxStyle.Exclamation)
                Me.WindowState = FormWindowState.Normal
            Else
                MsgBox("Acton Canceled.", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    Private Sub checkallprojets_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkallprojets.Click
        Try
            ' An empty UserName skips the check-in entirely and only shows the information
            ' message.
            If UserName.Equals("") = False Then
                If MsgBox("Are you sure that you want to check in all " & UserName & "'s in PWA ?", MsgBoxStyle.YesNo, "Check in projects") = MsgBoxResult.Yes Then
                    If My.Settings.PDSSetting = True Then

                        Dim pdsprojects As DataTable = getPDSProjectList()
                        ' Only rows flagged ProjectCheckedout=1 are sent. Each goes as its own
                        ' request, for example ProjectID 42 becomes
                        ' "<Request><ProjectsCheckin><Project><ProjectID>42</ProjectID></Project><Forced>0</Forced></ProjectsCheckin></Request>",
                        ' with Forced set to 0.
                        Dim drp As DataRow() = pdsprojects.Select("ProjectCheckedout=1")
                        Dim dr As DataRow
                        For Each dr In drp
                            Dim xml As String = "<Request><ProjectsCheckin>"
                            xml &= "<Project><ProjectID>" & CStr(dr("ProjectID")) & "</ProjectID></Project>"
                            xml &= "<Forced>0</Forced></ProjectsCheckin></Request>"
                            ExecutePds(xml)
                        Next
                    Else
                        checkprojectsin()
                    End If
                    ' The same confirmation follows both the PDS path and checkprojectsin.
                    MsgBox("All " & UserName & "'s  projects are checked in.", MsgBoxStyle.Information)
                End If
            Else
                MsgBox("All " & UserName & "'s  projects are checked if", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            MsgBox(ex.Message())
        End Try
    End Sub

    Private Sub TaskDelAlaram_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskDelAlaram.CheckedChanged
        If FormisLoaded Then
            ' In PDS mode the checkbox keeps its new state on screen, but the setting is not
            ' written.
            If My.Settings.PDSSetting Then
                MsgBox("In order to use this function you must have full access to the project server database")
                Exit Sub
            End If
            My.Settings.TaskDelAlaram = TaskDelAlaram.Checked
            My.Settings.Save()
            MsgBox("Alarm Saved")
        End If
    End Sub

    Private Sub ResDelAlarm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResDelAlarm.CheckedChanged
        If FormisLoaded Then
            If My.Settings.PDSSetting Then
                MsgBox("In order to use this function you must have full access to the project server database")
                Exit Sub
            End If
            My.Settings.ResDelAlarm = ResDelAlarm.Checked
            My.Settings.Save()
            MsgBox("Alarm Saved")
        End If
    End Sub

    Private Sub AssDelAlarm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AssDelAlarm.CheckedChanged
        If FormisLoaded Then
            If My.Settings.PDSSetting Then
                MsgBox("In order to use this function you must have full access to the project server database")
                Exit Sub
            End If
            My.Settings.AssDelAlarm = AssDelAlarm.Checked
            My.Settings.Save()
            MsgBox("Alarm Saved")
        End If
    End Sub

    Private Sub pmList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pmList.MouseDown
        ' Only shows a message in PDS mode. Nothing else happens here on a press.
        If My.Settings.PDSSetting Then
            MsgBox("In order to use this funtion you need to insert the database information")
            Exit Sub
        End If
    End Sub

    Private Sub pmList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pmList.SelectedIndexChanged

    End Sub

    Private Sub ProjectList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProjectList.SelectedIndexChanged
        Try
            btnRename.Enabled = False
            renameBox.Visible = False
            ' Index 0 is the placeholder, and -1 means nothing is selected. Both leave the rename
            ' controls hidden and disabled.
            If ProjectList.SelectedIndex <= 0 Then Exit Try
            btnRename.Enabled = True
            renameBox.Visible = True

            Dim prjName As String = ProjectList.SelectedItem.ToString
            ' Splits at the last period. Example: "Plan.Published" gives txtRename "Plan" and
            ' lblPublished ".Published", whose length is 14 - 4 = 10. A name with no period makes
            ' Substring throw, which lands in the error message below.
            txtRename.Text = prjName.Substring(0, prjName.LastIndexOf("."))
            lblPublished.Text = prjName.Substring(prjName.LastIndexOf("."), prjName.Length - txtRename.Text.Length)

        Catch ex As Exception
            MsgBox("Could not load project name", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub

    Private Sub btnRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRename.Click
        Try
            Dim oldPrjName As String = ProjectList.SelectedItem.ToString
            Dim newPrjName As String = txtRename.Text
            Dim isCheckedout As String
            Dim checkedoutBy As String
            Dim prj_ID As Integer
            Dim Wproj_ID As Integer
            Dim prjOWner As String

            ' Renaming is allowed only while no project is open in Project.
            If IsNothing(objmsp.CurrProject.ActiveProject) = False Then
                MsgBox("You must close all projects in orer to rename.")
                Exit Sub
            End If

            ' FindString matches items that begin with the text, ignoring case, so the proposed
            ' full name is rejected if any listed name starts with it.
            If ProjectList.FindString(txtRename.Text & lblPublished.Text) >= 0 Then
                Throw New ApplicationException("Name already exists...")
            End If

            ' The period is banned as well, because the suffix in lblPublished is split off at the
            ' last period.
            If txtRename.Text.IndexOf("*") >= 0 Or _
               txtRename.Text.IndexOf(">") >= 0 Or _
               txtRename.Text.IndexOf("<") >= 0 Or _
               txtRename.Text.IndexOf("'") >= 0 Or _
               txtRename.Text.IndexOf("?") >= 0 Or _
               txtRename.Text.IndexOf("|") >= 0 Or _
               txtRename.Text.IndexOf(";") >= 0 Or _
               txtRename.Text.IndexOf(":") >= 0 Or _
               txtRename.Text.IndexOf("/") >= 0 Or _
               txtRename.Text.IndexOf(".") >= 0 Or _
               txtRename.Text.IndexOf("\") >= 0 Or _
               txtRename.Text.IndexOf("""") >= 0 Then

                Throw New ApplicationException("Name must not contain: " & vbCrLf & ".(priod) \ "" : ; | ? ' < > * ")
            End If

            ' Single quotes are doubled so the name is read as one literal inside the
            ' DataTable.Select filter.
            Dim drp As DataRow() = allprojects.Select("Name='" & oldPrjName.Replace("'", "''") & "'")
            If drp.Length = 0 Then Throw New ApplicationException("An error occured please try again.")

            prj_ID = CInt(drp(0)("proj_ID"))
            Wproj_ID = CInt(drp(0)("Wproj_ID"))
            prjOWner = drp(0)("Project Manager").ToString
            isCheckedout = drp(0)("Checked out").ToString
            checkedoutBy = drp(0)("Checkedout by").ToString

            ' Only the text "yes" in any letter case blocks the rename; any other value lets it
            ' proceed.
            If isCheckedout.ToLower.Equals("yes") Then Throw New ApplicationException("Can not rename, This project is checked out by " & checkedoutBy & ".")

            'Set the project Name in PWA
            Dim str As String = RenameProjectSQL(newPrjName, prj_ID, lblPublished.Text)
            ' The flag is set before OpenConnection is called. RunCommand's result then decides
            ' between Transaction.Commit and Transaction.Rollback.
            bTransactionEnabled = True
            OpenConnection()
            If RunCommand(str, "", "") Then
                Transaction.Commit()
                ' readLoad reloads allprojects and FillProjectList rebuilds the list, so the
                ' renamed entry appears and the selection resets to the placeholder.
                readLoad()
                FillProjectList()
                CloseConnection()
                MsgBox("Project Renamed.")
            Else
                Transaction.Rollback()
                CloseConnection()

                Throw New ApplicationException("An error occured please try again.")
            End If


        Catch ae As ApplicationException
            ' Validation messages raised above as ApplicationException are shown as written. Any
            ' other exception gets only the generic message below.
            MsgBox(ae.Message, MsgBoxStyle.Exclamation, "Error")
        Catch ex As Exception
            MsgBox("Could not rename project name", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub
End Class
