Imports system.io
Imports system.net
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.MSProject
Imports System.Web
Imports System.Net.Mail
Imports System.Web.Mail
Imports System.Xml
''' <summary>
''' Dialog that stores project server connection settings, asks the server for database login
''' details, and records whether the database can be opened directly.
''' </summary>
Public Class PDSSetting
    Private Sub useTrusted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles useTrusted.CheckedChanged
        ' A trusted login uses the current Windows account, so the user name and password boxes
        ' are disabled while it is checked.
        dbName.Enabled = Not useTrusted.Checked
        dbPassword.Enabled = Not useTrusted.Checked
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' The connection settings are saved before the request is sent, so they persist even
            ' if the server rejects the login.
            My.Settings.ProjectURL = URLName.Text
            My.Settings.ProjectUserName = dbName.Text
            My.Settings.ProjectPassword = dbPassword.Text
            My.Settings.ProjectTrusted = useTrusted.Checked
            My.Settings.Save()

            ' The reply is either an error text or XML holding a STATUS node and the
            ' GetLoginInformation values read below.
            Dim req As String = "<Request><GetLoginInformation/></Request>"
            Dim str As String = GlobalData.ExecutePds(req)


            If str.Equals("ERROR") Then
            ElseIf str.StartsWith("ERROR:") Then
                ' Replies starting with "ERROR:" show only the text after the prefix, e.g.
                ' "ERROR:Timeout" shows "Timeout".
                MsgBox(str.Replace("ERROR:", ""))
            Else
                Dim Doc As New XmlDocument
                Doc.LoadXml(str)
                Dim node As XmlNode
                node = Doc.SelectSingleNode("//STATUS")
                Dim PDSStatus As String = node.InnerText
                ' A STATUS of "0" is success; any other value is reported as access denied.
                If PDSStatus.Equals("0") Then
                    Dim continiue As Boolean = True
                    ' The user is warned only when the stored database user differs from the
                    ' server's UserName, since continuing overwrites that setting.
                    If My.Settings.DbUserName.Equals(Doc.SelectSingleNode("//GetLoginInformation/UserName").InnerText) = False Then
                        Dim i As Integer = MsgBox("By clicking OK you overwrite your database setting and might get less functionality." & vbCrLf & "Are you sure you want to continiue ?", MsgBoxStyle.OkCancel, "Warning...")
                        If i = MsgBoxResult.Cancel Then
                            continiue = False
                        End If
                    End If
                    If continiue = True Then
                        Dim username As String = ""
                        GlobalData.UserName = Doc.SelectSingleNode("//UserName").InnerText
                        My.Settings.DatabaseName = Doc.SelectSingleNode("//GetLoginInformation/DB").InnerText
                        My.Settings.MachineName = Doc.SelectSingleNode("//GetLoginInformation/SVR").InnerText
                        username = Doc.SelectSingleNode("//GetLoginInformation/UserName").InnerText
                        ' The connection is first tried with this fixed account and the returned
                        ' password; the server's user name is kept in username as a fallback.
                        My.Settings.DbUserName = "MsprojectServerUser"
                        My.Settings.DbPassword = Doc.SelectSingleNode("//GetLoginInformation/Password").InnerText
                        My.Settings.Save()
                        ' If the connection opens, PDSSetting is cleared for full functionality;
                        ' otherwise it is set and DbUserName is restored to the server's user
                        ' name.
                        If GlobalData.OpenConnection = True Then
                            My.Settings.PDSSetting = False
                            MsgBox("You are successfully connected to the project server with Full functionality..")
                        Else
                            My.Settings.PDSSetting = True
                            My.Settings.DbUserName = username
                            MsgBox("You are successfully connected to the project server with limited functionality..")
                        End If

                        ' This second save persists the mode flag and any restored user name.
                        My.Settings.Save()
                    Else
                        MsgBox("Canceled by user.")
                    End If
                    ' The dialog closes whether the user confirmed or cancelled.
                    Me.Close()
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    MsgBox("Access Denied... PDS Error:" & PDSStatus & vbCrLf & " You must be an administartor, project manager to access to database. Please Contact your administrator.")
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as an unparsable reply or a missing XML node, shows only the
            ' message and leaves the dialog open.
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub PDSSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            URLName.Text = My.Settings.ProjectURL
            dbName.Text = My.Settings.ProjectUserName
            dbPassword.Text = My.Settings.ProjectPassword
            useTrusted.Checked = My.Settings.ProjectTrusted
            ' An empty stored URL falls back to the active project's server URL; errors here are
            ' ignored so the form still opens.
            If URLName.Text.Equals("") Then
                URLName.Text = GlobalData.objmsp.CurrProject.ActiveProject.ServerURL
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim a As New Settings
        a.ShowDialog()
    End Sub

End Class
