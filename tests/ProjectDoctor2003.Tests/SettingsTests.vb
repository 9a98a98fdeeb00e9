Imports System.IO
Imports ProjectDoctor2003
Imports StandIn
Imports Xunit
Imports SettingsForm = ProjectDoctor2003.Settings

''' <summary>Project Server settings, Register and Tell a Friend.</summary>
Public Class SettingsTests

    ''' <summary>
    ''' This warning comes before anything is written, and only after the server logon succeeded;
    ''' the failed and denied logons below do not show it.
    ''' </summary>
    Private Const Overwrite As String = "By clicking OK you overwrite your database setting and might get less functionality." & vbCrLf & "Are you sure you want to continiue ?"

    Public Sub New()
        ' xUnit creates a new instance for each Fact, so each test starts from a fresh harness.
        Harness.Fresh()
    End Sub

    ''' <summary>MSP Doctor ▸ Settings ▸ Project Server setting...: logs on as the user and presses Connect;
    ''' the message boxes take the replies. True when both dialogs closed themselves; one left open is
    ''' closed unchanged.</summary>
    Private Function ConnectToProjectServer(ByVal app As Microsoft.Office.Interop.MSProject.Application, ByVal user As String, ByVal password As String,
                                            ByVal ParamArray replies() As KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
        ' The Settings dialog's handler sets this after Connect has run and the PDSSetting dialog
        ' has closed.
        Dim closed As Boolean = False
        ' Each answer pairs a test on a form with an action, so the Settings handler, the
        ' PDSSetting handler and the message replies each act on the window they match.
        Gui.Answer(Gui.Dialog(Of SettingsForm)(Sub(f)
                                                   f.btnProjectServer.PerformClick()
                                                   ' OK means the Settings dialog closed itself after a
                                                   ' connect; otherwise Cancel closes it so that the
                                                   ' menu click returns.
                                                   closed = f.DialogResult = DialogResult.OK
                                                   If Not closed Then f.Cancel_Button.PerformClick()
                                               End Sub),
                   Gui.Dialog(Of PDSSetting)(Sub(p)
                                                 ' The dialog is pointed at the local test server on
                                                 ' Harness.HttpPort.
                                                 p.URLName.Text = "http://127.0.0.1:" & Harness.HttpPort & "/ProjectServer"
                                                 p.dbName.Text = user
                                                 p.dbPassword.Text = password
                                                 p.Button1.PerformClick()
                                                 ' A failed logon leaves the PDSSetting dialog open
                                                 ' with no result; closing it lets the Settings
                                                 ' handler go on.
                                                 If p.Visible AndAlso p.DialogResult = DialogResult.None Then p.Close()
                                             End Sub))
        ' These replies answer the message boxes that Connect shows, in order.
        Gui.Answer(replies)
        ' Every answer has to be queued before this click, because the click is what opens the
        ' dialogs.
        Harness.Click(app, "&Settings")
        Return closed
    End Function

    <Fact>
    Public Sub ProjectServerHandsOverTheDatabaseLoginForFullFunctionality()
        ' The database login is blanked and project-server mode turned on, so the asserts show
        ' that a full connect fills the login and turns the mode off.
        Harness.Settings.MachineName = ""
        Harness.Settings.DbUserName = ""
        Harness.Settings.DbPassword = ""
        Harness.Settings.PDSSetting = True
        Dim app = Harness.StartProject()
        ' One OK answers the overwrite warning and the other the success message.
        Assert.True(ConnectToProjectServer(app, "Administrator", "admin", Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK)))

        Assert.Equal({Overwrite, "You are successfully connected to the project server with Full functionality.."}, Gui.Messages)
        Assert.Empty(Gui.Unexpected)
        ' Reload makes the asserts read what the program saved.
        Harness.Settings.Reload()
        Assert.False(Harness.Settings.PDSSetting)
        ' The machine name is stored as the address and the SQL port separated by a comma; the
        ' login is the one the server hands over.
        Assert.Equal({"127.0.0.1," & Harness.SqlPort, "ProjectServer", "MsprojectServerUser", "Pds#2003"},
                     {Harness.Settings.MachineName, Harness.Settings.DatabaseName, Harness.Settings.DbUserName, Harness.Settings.DbPassword})
    End Sub

    <Fact>
    Public Sub ProjectServerWithoutTheDatabaseGivesLimitedFunctionality()
        Dim app = Harness.StartProject()
        ' With SQL stopped, the server logon still succeeds but the database cannot be reached.
        StandIn.Program.StopSql()
        ' Clearing the pools first keeps a pooled connection from hiding the outage.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
        Try
            ConnectToProjectServer(app, "Administrator", "admin", Gui.Reply(DialogResult.OK), Gui.Reply(DialogResult.OK))
        Finally
            ' The pool remembers the failed connection and would refuse the next test's at once.
            StandIn.Program.StartSql(Harness.SqlPort)
            System.Data.SqlClient.SqlConnection.ClearAllPools()
        End Try

        Assert.Equal({Overwrite, "You are successfully connected to the project server with limited functionality.."}, Gui.Messages)
        ' Limited mode keeps PDSSetting on and stores the Project Server logon as the database
        ' user.
        Assert.True(Harness.Settings.PDSSetting)
        Assert.Equal("Administrator", Harness.Settings.DbUserName)
    End Sub

    <Fact>
    Public Sub AFailedLogonADeniedUserOrACancelChangesNothing()
        Harness.Settings.PDSSetting = True
        ' The setting is saved so that the Reload at the end has True to compare against.
        Harness.Settings.Save()
        Dim app = Harness.StartProject()
        ' A wrong password gives the logon failure; the user on the next line logs on but is
        ' denied.
        Assert.False(ConnectToProjectServer(app, "Administrator", "wrong", Gui.Reply(DialogResult.OK)))
        Assert.False(ConnectToProjectServer(app, "Peter Olsen", "peter", Gui.Reply(DialogResult.OK)))
        ' A valid logon whose overwrite warning is cancelled ends with "Canceled by user." and
        ' writes nothing.
        ConnectToProjectServer(app, "Administrator", "admin", Gui.Reply(DialogResult.Cancel), Gui.Reply(DialogResult.OK))

        ' The four messages are one for each refusal, then the warning and the cancel.
        Assert.Equal(4, Gui.Messages.Count)
        Assert.StartsWith("Microsoft Project Server logon failed.", Gui.Messages(0))
        Assert.StartsWith("Access Denied... PDS Error:", Gui.Messages(1))
        Assert.Equal({Overwrite, "Canceled by user."}, {Gui.Messages(2), Gui.Messages(3)})
        Assert.Empty(Gui.Unexpected)
        Harness.Settings.Reload()
        Assert.True(Harness.Settings.PDSSetting)
        ' The saved database login is still the one the fresh harness started with.
        Assert.Equal({"MsprojectServerUser", "Pds#2003"}, {Harness.Settings.DbUserName, Harness.Settings.DbPassword})
    End Sub

    <Fact>
    Public Sub RegisteringStoresTheRegistrationAndItsId()
        Dim app = Harness.StartProject()
        Gui.Answer(Gui.Dialog(Of register)(Sub(r)
                                               r.Yourname.Text = "Ann Lee"
                                               r.youremail.Text = "ann@example.com"
                                               r.company.Text = "Fabrikam"
                                               r.Yourfunction.Text = "PMO"
                                               r.land.Text = "Denmark"
                                               r.fromheart.Text = "A colleague"
                                               r.RichTextBox1.Text = "Nice tool"
                                               ' With wishnews ticked, WISH_NEWS is stored as
                                               ' "yes".
                                               r.wishnews.Checked = True
                                               r.OK_Button.PerformClick()
                                           End Sub),
                   Gui.Reply(DialogResult.OK))
        ' All answers are queued before the menu click opens the dialog.
        Harness.Click(app, "&Register")

        Assert.Equal({"Thank you for your registeration."}, Gui.Messages)
        Harness.Settings.Reload()
        ' The SQL joins the fields with '|' in the query's column order; the row is found by the
        ' GUID the program saved in the settings, so saving that GUID is part of registering.
        Assert.Equal("Ann Lee|A colleague|ann@example.com|yes|Fabrikam|Nice tool|PMO|Denmark",
                     Store.Scalar("SELECT NAME || '|' || HEARD_FROM || '|' || EMAIL || '|' || WISH_NEWS || '|' || COMPANY || '|' || COMMENTS || '|' || TITLE || '|' || COUNTRY" &
                                  " FROM REGISTRATIONS WHERE REG_GUID = @guid", "@guid", Harness.Settings.GUID))
    End Sub

    <Fact>
    Public Sub RegisterWithoutAnEmailStaysOpenAndMaybeLaterAsksAgainIn20()
        Dim app = Harness.StartProject()
        Dim stayedOpen As Boolean = False
        Gui.Answer(Gui.Dialog(Of register)(Sub(r)
                                               r.Yourname.Text = "Ann Lee"
                                               r.OK_Button.PerformClick()
                                               ' This is read right after OK: a dialog still
                                               ' visible with no result means the missing email was
                                               ' refused; Cancel then closes it.
                                               stayedOpen = r.Visible AndAlso r.DialogResult = DialogResult.None
                                               r.Cancel_Button.PerformClick()
                                           End Sub),
                   Gui.Reply(DialogResult.OK))
        Harness.Click(app, "&Register")

        Assert.Equal({"Please Insert your email."}, Gui.Messages)
        Assert.True(stayedOpen)
        ' Cancelling raises the register count by 20, to 50.
        Assert.Equal(50, Harness.Settings.RegisterCount)
        Assert.Equal("", Harness.Settings.GUID)
        ' No GUID and no registration row were stored.
        Assert.Equal(0L, CLng(Store.Scalar("SELECT count(*) FROM REGISTRATIONS")))
    End Sub

    <Fact>
    Public Sub ToolsAndScanAskToRegisterWhenTheUseCountReachesTheRegisterCount()
        Const Nag As String = "You have been using this software freqently, Please register so you will be the first one who gets the updates."
        ' Each Tools or Scan Project click raises ScanCount by one.
        Harness.Settings.ScanCount = 29
        Dim app = Harness.StartWithAlpha()
        ' At 29 the count has not reached the register count, so there is no nag, and the count
        ' goes to 30.
        Harness.Click(app, "&Tools")
        Assert.Empty(Gui.Messages)
        Assert.Equal(30, Harness.Settings.ScanCount)

        ' OK answers the nag, then the register dialog it opens is cancelled.
        Gui.Answer(Gui.Reply(DialogResult.OK), Gui.Dialog(Of register)(Sub(r) r.Cancel_Button.PerformClick()))
        Harness.Click(app, "&Tools")
        Assert.Equal({Nag}, Gui.Messages)
        ' As with a cancelled registration, the register count moves on to 50.
        Assert.Equal(50, Harness.Settings.RegisterCount)

        ' At 50 the count reaches the register count again, so Scan Project nags too and raises
        ' the count to 51.
        Harness.Settings.ScanCount = 50
        Gui.Answer(Gui.Reply(DialogResult.OK), Gui.Dialog(Of register)(Sub(r) r.Cancel_Button.PerformClick()))
        Harness.Click(app, "&Scan Project")
        Assert.Equal({Nag, Nag}, Gui.Messages)
        Assert.Equal(51, Harness.Settings.ScanCount)
        Assert.Empty(Gui.Unexpected)
    End Sub

    <Fact>
    Public Sub TellAFriendSendsTheRecommendation()
        Dim app = Harness.StartProject()
        Gui.Answer(Gui.Dialog(Of Tellafriend)(Sub(t)
                                                  t.Yourname.Text = "Ann Lee"
                                                  t.youremail.Text = "ann@example.com"
                                                  t.friendname.Text = "Bo Holm"
                                                  t.friendemail.Text = "bo@example.com"
                                                  t.RichTextBox1.Text = "Try MSP Doctor."
                                                  t.OK_Button.PerformClick()
                                              End Sub),
                   Gui.Reply(DialogResult.OK))
        Harness.Click(app, "&About", "&Tell a Friend")

        Assert.Equal({"Thank you for telling your friend about MSP Doctor."}, Gui.Messages)
        ' Exactly one .eml file is written to Harness.Outbox for the message.
        Dim mail As String = File.ReadAllText(Assert.Single(Directory.GetFiles(Harness.Outbox, "*.eml")))
        Assert.Contains("From: ""Ann Lee"" <ann@example.com>", mail)
        Assert.Contains("To: ""Bo Holm"" <bo@example.com>", mail)
        ' The text follows the blank line that ends the mail headers, so it is the body.
        Assert.Contains(vbCrLf & vbCrLf & "Try MSP Doctor.", mail)
    End Sub

    <Fact>
    Public Sub TellAFriendRefusesAMissingFriendsEmail()
        Dim app = Harness.StartProject()
        Dim stayedOpen As Boolean = False
        Gui.Answer(Gui.Dialog(Of Tellafriend)(Sub(t)
                                                  t.Yourname.Text = "Ann Lee"
                                                  t.youremail.Text = "ann@example.com"
                                                  t.friendname.Text = "Bo Holm"
                                                  t.OK_Button.PerformClick()
                                                  ' This is read right after OK: a dialog still open
                                                  ' means the missing friend's email was refused.
                                                  stayedOpen = t.Visible AndAlso t.DialogResult = DialogResult.None
                                                  t.Cancel_Button.PerformClick()
                                              End Sub),
                   Gui.Reply(DialogResult.OK))
        Harness.Click(app, "&About", "&Tell a Friend")

        Assert.Equal({"Please Insert your email and your friend's email."}, Gui.Messages)
        Assert.True(stayedOpen)
        ' Nothing at all was written to the outbox.
        Assert.Empty(Directory.GetFiles(Harness.Outbox))
    End Sub
End Class
