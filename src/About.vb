''' <summary>
''' Modal dialog that fills its text box with product and contact lines on load and can open a
''' license dialog on top of itself; OK and Cancel close it with the matching DialogResult.
''' </summary>
Public Class about

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before Close lets the code that called ShowDialog read which button
        ' ended the dialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub about_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim aboutString As String
            aboutString = vbCrLf
            ' Each field ends in vbCrLf so it shows on its own line, and versionNumber must be
            ' reachable from this class for the text to build.
            aboutString += "Product Name: Ms Project Tool Version:" & versionNumber & vbCrLf
            aboutString += "Author: Senior Software Engineer, Alex Morgan " & vbCrLf
            aboutString += "Company: http://www.fabrikam.example" & vbCrLf
            aboutString += "Company Email: info@fabrikam.example" & vbCrLf
            aboutString += "All right reserved. Copyright by Fabrikam 2007 - 2008."

            Me.abouttext.Text = aboutString
        Catch ex As Exception

        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try

            Dim license As New LicenseAgreement
            license.ShowDialog()
            ' ShowDialog does not dispose a form when it closes, so the license dialog is released
            ' here once the modal call returns.
            license.Dispose()


        Catch ex As Exception

        End Try

    End Sub
End Class
