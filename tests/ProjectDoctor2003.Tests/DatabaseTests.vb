Imports System.Linq
Imports ProjectDoctor2003
Imports StandIn
Imports Xunit
Imports SettingsForm = ProjectDoctor2003.Settings

''' <summary>The Project Server database as the add-in reads and writes it, and the database settings.</summary>
Public Class DatabaseTests

    ' Every place a rename writes the project's name, for Alpha (PROJ_ID 11).
    Private Const AlphaNames As String = "SELECT p.PROJ_NAME || '|' || p.PROJ_PROP_TITLE || '|' || p.PROJ_PROJECT || '|' || w.PROJ_NAME || '|' ||" &
        " w.WLOCAL_PATH || '|' || v.ProjectTitle || '|' || t.TaskName || '|' || a.TASK_NAME FROM MSP_PROJECTS p" &
        " JOIN MSP_WEB_PROJECTS w ON w.PROJ_ID = p.PROJ_ID JOIN MSP_VIEW_PROJ_PROJECTS_STD v ON v.ProjectUniqueID = p.PROJ_ID" &
        " JOIN MSP_VIEW_PROJ_TASKS_STD t ON t.ProjectUniqueID = p.PROJ_ID AND t.TaskUniqueID = 0" &
        " JOIN MSP_WEB_ASSIGNMENTS a ON a.WPROJ_ID = w.WPROJ_ID AND a.TASK_UID = 0 WHERE p.PROJ_ID = 11"

    ''' <summary>
    ''' A new instance is built for each test, and this constructor resets the store and the
    ''' database settings to the test server.
    ''' </summary>
    Public Sub New()
        Harness.Fresh()
    End Sub

    <Fact>
    Public Sub TheProjectListHoldsThePublishedProjectsWithTheirManagersAndStates()
        ' getProjectList builds the SQL, and GetDataTable runs it against the connection that the
        ' settings describe.
        Dim list As DataTable = GlobalData.GetDataTable(general.getProjectList())

        ' The callers read the columns by name, which DataRow matches ignoring case.
        Assert.Equal({"Wproj_ID", "proj_ID", "Name", "Project Manager", "Checked out", "Checkedout by", "Are act. Sync.", "Track. Method"},
                     list.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray(), StringComparer.OrdinalIgnoreCase)
        ' The two ID columns must come back as integers and every later column as text.
        Assert.Equal({GetType(Integer), GetType(Integer)}, {list.Columns(0).DataType, list.Columns(1).DataType})
        Assert.All(list.Columns.Cast(Of DataColumn)().Skip(2), Sub(c) Assert.Equal(GetType(String), c.DataType))
        ' Enterprise Global has no version and no web project: it is not listed.
        Dim user As String = Environment.UserName
        ' DataTable.Select with an empty filter keeps every row and sorts it by proj_ID. ItemArray
        ' is joined with a bar, so a cell with no checked-out-by name shows up as two bars side by
        ' side.
        Assert.Equal({"201|11|Alpha.Published|" & user & "|No||Yes|Hours",
                      "202|12|Beta.Published|Maria Jensen|Yes|Maria Jensen|No|Percent Complet",
                      "203|13|Gamma.Published|" & user & "|Yes|" & user & "|Yes|Act. Done & remain.",
                      "204|14|Delta.Published|Maria Jensen|No||No|Hours"},
                     list.Select("", "proj_ID").Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub SetProjectOwnerMakesTheResourceTheProjectsManager()
        ' Both IDs are passed as strings. The resource ID comes first and the project ID second,
        ' and the call returns True on success.
        Assert.True(GlobalData.SetProjectOwner("3", "11"))
        Assert.Equal(103L, CLng(Store.Scalar("SELECT WRES_ID FROM MSP_WEB_PROJECTS WHERE PROJ_ID = 11")))
        ' Project 13 keeps its owner, which shows that the update touched only project 11.
        Assert.Equal(102L, CLng(Store.Scalar("SELECT WRES_ID FROM MSP_WEB_PROJECTS WHERE PROJ_ID = 13")))
    End Sub

    <Fact>
    Public Sub RenamingIsOneTransactionCommittedWholeOrRolledBack()
        ' As Tools.btnRename_Click runs it: a failing statement in the batch rolls all of it back ...
        GlobalData.bTransactionEnabled = True
        ' With bTransactionEnabled set, the connection opens a transaction exposed as
        ' GlobalData.Transaction. The test then commits or rolls it back itself, the way the
        ' rename button does.
        Assert.True(GlobalData.OpenConnection())
        ' The failing statement is appended after the rename batch, so RunCommand returns False
        ' only after the rename statements have run.
        Assert.False(GlobalData.RunCommand(general.RenameProjectSQL("Omega", 11, ".Published") & "UPDATE MSP_NO_SUCH_TABLE SET X = 1" & vbCrLf))
        GlobalData.Transaction.Rollback()
        GlobalData.CloseConnection()
        ' After the rollback, every column that AlphaNames gathers still holds Alpha.
        Assert.Equal("Alpha.Published|Alpha|<>\Alpha|Alpha|<>\Alpha.Published|Alpha|Alpha|Alpha", Store.Scalar(AlphaNames))

        ' ... and a good one, committed, renames the project everywhere.
        GlobalData.bTransactionEnabled = True
        Assert.True(GlobalData.OpenConnection())
        Assert.True(GlobalData.RunCommand(general.RenameProjectSQL("Omega", 11, ".Published")))
        GlobalData.Transaction.Commit()
        GlobalData.CloseConnection()
        Assert.Equal("Omega.Published|Omega|<>\Omega|Omega|<>\Omega.Published|Omega|Omega|Omega", Store.Scalar(AlphaNames))
        ' A committed rename also sets PROJ_EXT_EDITED to 1.
        Assert.Equal(1L, CLng(Store.Scalar("SELECT PROJ_EXT_EDITED FROM MSP_PROJECTS WHERE PROJ_ID = 11")))
        ' The flag is False after the connection closes, so it does not carry over to a later
        ' connection.
        Assert.False(GlobalData.bTransactionEnabled)
    End Sub

    <Fact>
    Public Sub OpenConnectionFailsOnAWrongPasswordOrWithoutADatabase()
        Harness.Settings.DbPassword = "wrong"
        Assert.False(GlobalData.OpenConnection())
        ' The correct password is restored so that the second case fails only because the database
        ' name is empty.
        Harness.Settings.DbPassword = "Pds#2003"
        Harness.Settings.DatabaseName = ""
        Assert.False(GlobalData.OpenConnection())
        ' Neither failure shows a message box, so what the user is told is left to the callers.
        Assert.Empty(Gui.Messages)
    End Sub

    <Fact>
    Public Sub SettingsConnectsToTheDatabaseEnteredAndSwitchesToFullFunctionality()
        Harness.Settings.MachineName = ""
        Harness.Settings.DatabaseName = ""
        Harness.Settings.DbUserName = ""
        Harness.Settings.DbPassword = ""
        Harness.Settings.PDSSetting = True
        ' Save writes these empty values and limited mode before the add-in loads, so the add-in
        ' starts in that state.
        Harness.Settings.Save()
        Dim app = Harness.StartProject()
        ' The first answer fills in and confirms the Settings dialog. The second answer presses OK
        ' on the success message that follows.
        Gui.Answer(Gui.Dialog(Of SettingsForm)(Sub(f)
                                                   f.machineName.Text = "127.0.0.1," & Harness.SqlPort
                                                   f.databaseName.Text = "ProjectServer"
                                                   f.dbUserName.Text = "MsprojectServerUser"
                                                   f.dbPassword.Text = "Pds#2003"
                                                   f.OK_Button.PerformClick()
                                               End Sub),
                   Gui.Reply(DialogResult.OK))
        Harness.Click(app, "&Settings")

        Assert.Equal({"You are successfully connected to the project server database with Full functionality.."}, Gui.Messages)
        Assert.Empty(Gui.Unexpected)
        ' Reload reads back what was saved, which proves the dialog persisted the fields and
        ' switched off limited mode.
        Harness.Settings.Reload()
        Assert.False(Harness.Settings.PDSSetting)
        Assert.Equal({"127.0.0.1," & Harness.SqlPort, "ProjectServer", "MsprojectServerUser", "Pds#2003"},
                     {Harness.Settings.MachineName, Harness.Settings.DatabaseName, Harness.Settings.DbUserName, Harness.Settings.DbPassword})
    End Sub

    <Fact>
    Public Sub SettingsWithAWrongPasswordSaysSoAndStaysInLimitedMode()
        Harness.Settings.PDSSetting = True
        Dim app = Harness.StartProject()
        Dim stayedOpen As Boolean = False
        Gui.Answer(Gui.Dialog(Of SettingsForm)(Sub(f)
                                                   f.dbPassword.Text = "wrong"
                                                   f.OK_Button.PerformClick()
                                                   ' The form's state is captured before Cancel. If it
                                                   ' is still visible with DialogResult.None, a failed
                                                   ' connection kept the dialog open.
                                                   stayedOpen = f.Visible AndAlso f.DialogResult = DialogResult.None
                                                   f.Cancel_Button.PerformClick()
                                               End Sub),
                   Gui.Reply(DialogResult.OK))
        Harness.Click(app, "&Settings")

        Assert.Equal({"Could not connect to the database ProjectServer on 127.0.0.1," & Harness.SqlPort & ". Please check the settings."}, Gui.Messages)
        Assert.True(stayedOpen)
        ' Limited mode stays on because the connection never succeeded.
        Assert.True(Harness.Settings.PDSSetting)
        Assert.Empty(Gui.Unexpected)
    End Sub
End Class
