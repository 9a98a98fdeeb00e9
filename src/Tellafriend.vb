''' <summary>
''' Sends a tell-a-friend message through a web service. OK checks the form, calls SendEmail and
''' closes with OK only when the service answers "OK". A failed check, another answer or any
''' exception shows a message and keeps the dialog open.
''' </summary>
Public Class Tellafriend

    Private webService As New dk.selrolia.adeptwebservice.Service1

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Returning here leaves the dialog open for correction.
            If validatComponents() = False Then Exit Sub
            ' Timeout is in milliseconds, so the call may wait up to 20 seconds.
            webService.Timeout = 20000
            ' The registration id goes as the password argument; it is empty while unregistered.
            If webService.SendEmail(My.Settings.GUID, youremail.Text, Yourname.Text, friendemail.Text, friendname.Text, RichTextBox1.Text).Equals("OK") Then
                MsgBox("Thank you for telling your friend about MSP Doctor.")
            Else
                ' Only the exact answer "OK" counts as sent, because Equals compares
                ' case-sensitively.
                MsgBox("The message could not be sent, please try later...")
                Exit Sub
            End If
        Catch ex As Exception
            ' An exception from any step in the Try block ends up here with this same message.
            MsgBox("Time out occured please try later...")
            Exit Sub
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks run in order: length limits first, then the empty checks, so an over-long field is
    ''' reported before a missing one; only the first problem is shown.
    ''' </summary>
    Private Function validatComponents() As Boolean
        ' A field of exactly 50 characters passes; 51 is rejected.
        If Yourname.Text.Length > 50 Or youremail.Text.Length > 50 Or friendname.Text.Length > 50 Or friendemail.Text.Length > 50 Then
            MsgBox("Fields must be less than 50 letters.")
            Return False
        End If
        ' A message of 255 characters passes; 256 is rejected.
        If RichTextBox1.Text.Length > 255 Then
            MsgBox("Message must be less than 255 letters.")
            Return False
        End If
        If Yourname.Text.Length = 0 Or friendname.Text.Length = 0 Then
            MsgBox("Please Insert your name and your friend's name.")
            Return False
        End If
        If youremail.Text.Length = 0 Or friendemail.Text.Length = 0 Then
            MsgBox("Please Insert your email and your friend's email.")
            Return False
        End If
        Return True
    End Function

End Class
