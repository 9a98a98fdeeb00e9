''' <summary>
''' Database settings: the Project Server database's server, name and SQL login. OK saves them and
''' connects; Project Server setting... gets the login through Project Server instead.
''' </summary>
Public Class Settings

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        machineName.Text = My.Settings.MachineName
        databaseName.Text = My.Settings.DatabaseName
        dbUserName.Text = My.Settings.DbUserName
        dbPassword.Text = My.Settings.DbPassword
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        My.Settings.MachineName = machineName.Text
        My.Settings.DatabaseName = databaseName.Text
        My.Settings.DbUserName = dbUserName.Text
        My.Settings.DbPassword = dbPassword.Text
        My.Settings.Save()

        ' A failed connection keeps the dialog open and the mode unchanged.
        If GlobalData.OpenConnection() = False Then
            MsgBox("Could not connect to the database " & databaseName.Text & " on " & machineName.Text & ". Please check the settings.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        GlobalData.CloseConnection()
        My.Settings.PDSSetting = False
        My.Settings.Save()
        MsgBox("You are successfully connected to the project server database with Full functionality..")
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnProjectServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProjectServer.Click
        Dim pds As New PDSSetting
        If pds.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
