''' <summary>
''' Modal dialog that writes a fixed biography text into its text box when it loads; OK and Cancel
''' close it with the matching DialogResult, and any failure while building the text is swallowed so
''' the dialog still opens.
''' </summary>
Public Class abouttheautor

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub abouttheautor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An exception here is caught and ignored, leaving the text box with whatever text it held
        ' before.
        Try
            Dim aboutString As String
            ' The first three sentences end in vbCrLf and get their own lines; the rest are
            ' appended with no break and run together as one closing paragraph.
            aboutString = "Alex Morgan is senior software engineer graduated as Software engineer from DTU (Danish Technical University) in 1994.  " & vbCrLf
            aboutString += "Alex is founder of Fabrikam Communication located in Copenhagen/Denmark and has been working with Microsoft platform since 1998." & vbCrLf
            aboutString += "He has been working with Net, MS Sqlserver, reporting services, team lead and process management and MS project Development (Project Integration with Axapta)" & vbCrLf
            aboutString += "During 2003-2005, he has been employed in a small project management company in Copenhagen/Denmark and he integrated Microsoft Axapta and Microsoft Project. With this integration, his employer won Microsoft integration price in 2004."
            ' This piece and the next begin with a space because they are appended straight after
            ' the previous sentence with no separator.
            aboutString += " a Microsoft price for the Microsoft integration price"
            aboutString += " He founded the company fabrikam.example in 1995 and ever since been working as consultant for National and international companies."

            Me.abouttext.Text = aboutString
        Catch ex As Exception

        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Dim license As New LicenseAgreement
            license.ShowDialog()


        Catch ex As Exception

        End Try

    End Sub

End Class
