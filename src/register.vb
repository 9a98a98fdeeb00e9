''' <summary>
''' Collects registration details, checks them, sends them to a remote registration web service and
''' keeps the returned identifier in the saved GUID setting. OK validates first, then closes with OK
''' whether the call succeeds or raises any exception, and on an exception the GUID setting is
''' emptied and saved. Cancel closes with Cancel and adds 20 to RegisterCount.
''' </summary>
Public Class register

    Private webService As New dk.selrolia.adeptwebservice.Service1

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Failed validation returns before the close, so the dialog stays open for the user to
            ' correct the fields.
            If validatComponents() = False Then Exit Sub
            webService.Timeout = 20000
            ' The checkbox is sent as "yes" or "no", and the call is limited to 20 seconds by the
            ' timeout set above.
            My.Settings.GUID = webService.RegisterNow(Yourname.Text, fromheart.Text, youremail.Text, IIf(wishnews.Checked = True, "yes", "no"), company.Text, RichTextBox1.Text, Yourfunction.Text, land.Text)
            My.Settings.Save()
            MsgBox("Thank you for your registeration.")
        Catch ex As Exception
            MsgBox("Time out occured please try later...")
            My.Settings.GUID = ""
            My.Settings.Save()
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Each cancel adds 20, so a count of 0 becomes 20, then 40.
        My.Settings.RegisterCount = My.Settings.RegisterCount + 20
        Me.Close()
    End Sub

    Private Function validatComponents() As Boolean
        Try
            ' Exactly 50 characters still passes, and the length limits are checked before the
            ' empty name and email checks.
            If Yourname.Text.Length > 50 Or youremail.Text.Length > 50 Or company.Text.Length > 50 Or land.Text.Length > 50 Or fromheart.Text.Length > 50 Or Yourfunction.Text.Length > 50 Then
                MsgBox("Fields must be less than 50 letters.")
                Return False
            End If
            If RichTextBox1.Text.Length > 255 Then
                MsgBox("Commnt Field must be less than 255 letters.")
                Return False
            End If
            If Yourname.Text.Length = 0 Then
                MsgBox("Please Insert your Name.")
                Return False
            End If
            If youremail.Text.Length = 0 Then
                MsgBox("Please Insert your email.")
                Return False
            End If
        Catch ex As Exception

        End Try
        ' An exception inside the checks is swallowed, so the input then counts as valid.
        Return True
    End Function

    Private Sub register_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

        Catch ex As Exception

        End Try
    End Sub
End Class
