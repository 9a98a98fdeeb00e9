''' <summary>
''' Helpers for Project Data Service (PDS) calls and for building database SQL. getPDSProjectList
''' sends a ProjectsStatus request through GlobalData.ExecutePds, checks the reply and loads it into
''' a DataSet. getProjectList and RenameProjectSQL only build SQL text, which callers must execute.
''' </summary>
Module general
#Region "PDS functions"
    Function getPDSProjectList() As DataTable
        Dim xmldata As New DataSet
        Try
            Dim request As String = "<Request> <ProjectsStatus> </ProjectsStatus></Request>"
            Dim xmlresults As String = GlobalData.ExecutePds(request)

            ' A bare "ERROR" reply shows nothing, while "ERROR:" shows the text after the prefix.
            ' Both return an empty table.
            If xmlresults.Equals("ERROR") Then
            ElseIf xmlresults.StartsWith("ERROR:") Then
                MsgBox(xmlresults.Replace("ERROR:", ""))
            Else
                Dim xml As New System.Xml.XmlDocument
                xml.LoadXml(xmlresults)
                ' A missing STATUS or HRESULT node makes SelectSingleNode return Nothing, and the
                ' resulting exception is shown by the catch.
                Dim errnum As String = xml.SelectSingleNode("//STATUS").InnerText
                Dim hresult As String = xml.SelectSingleNode("//HRESULT").InnerText
                If errnum.Equals("0") And hresult.Equals("0") Then
                    Dim reader As New System.IO.StringReader(xmlresults)
                    ' ReadXml infers one table per repeated nested element, so the number and
                    ' order of tables follow the reply's shape.
                    xmldata.ReadXml(reader)
                Else
                    MsgBox("PDS Error number:" & errnum)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Every failure leaves the DataSet with no tables. For example, zero or two inferred
        ' tables return a new empty DataTable rather than Nothing.
        Return If(xmldata.Tables.Count > 2, xmldata.Tables(2), New DataTable)

    End Function
#End Region
#Region "DB functions"
    Function getProjectList() As String
        ' The CASE expressions turn flags into labels: checked-out 0 becomes 'No' and anything
        ' else 'Yes'. Tracking methods other than 1 to 3 give NULL.
        Dim sql As String = "select Wproj_ID,a.proj_ID,a.Proj_name as Name,Res_Name as 'Project Manager',case a.proj_checkedout when 0 then 'No' else 'Yes' end as 'Checked out',case a.proj_checkedout when 0 then '' else proj_checkoutby end as 'Checkedout by',case proj_actuals_synch when 0 then 'No' else 'Yes' end  as 'Are act. Sync.',case wproj_tracking_method when 1 then 'Hours' when 2 then 'Percent Complet' when 3 then 'Act. Done & remain.' end  as 'Track. Method' from msp_projects a"
        sql += " inner join msp_Web_projects b on a.Proj_id=b.Proj_id inner join MSP_WEB_RESOURCES c on c.wres_ID=b.wres_ID where not Proj_version is null"
        Return sql
    End Function
    Friend Function RenameProjectSQL(ByVal sNewName As String, ByVal nProjID As Integer, ByVal version As String) As String
        Dim sQueries As String = ""
        ' Doubling single quotes lets the name sit inside the quoted literals. nProjID, being an
        ' Integer, is concatenated unquoted.
        sNewName = Replace(sNewName, "'", "''")
        version = Replace(version, "'", "''")
        ' Only PROJ_NAME and WLOCAL_PATH carry the version suffix. Name "Plan" with version "X"
        ' gives 'PlanX', while the other columns get 'Plan'. Statements are CRLF-separated.
        sQueries += "UPDATE MSP_PROJECTS SET PROJ_NAME='" & sNewName & version & "',PROJ_PROP_TITLE='" & sNewName & "',PROJ_PROJECT='<>\" & sNewName & "' ,PROJ_EXT_EDITED=1 WHERE PROJ_ID=" & nProjID & vbCrLf
        sQueries += "UPDATE MSP_WEB_PROJECTS SET PROJ_NAME='" & sNewName & "',WLOCAL_PATH='<>\" & sNewName & version & "' WHERE PROJ_ID=" & nProjID & vbCrLf
        sQueries += "UPDATE MSP_VIEW_PROJ_PROJECTS_STD SET ProjectTitle='" & sNewName & "' WHERE ProjectUniqueID=" & nProjID & vbCrLf
        sQueries += "UPDATE MSP_VIEW_PROJ_TASKS_STD SET TaskName='" & sNewName & "' WHERE TaskUniqueID=0 And  ProjectUniqueID=" & nProjID & vbCrLf
        sQueries += "UPDATE MSP_WEB_ASSIGNMENTS SET TASK_NAME='" & sNewName & "' WHERE TASK_UID=0 And WPROJ_ID in (SELECT WPROJ_ID from MSP_WEB_PROJECTS WHERE PROJ_ID=" & nProjID & ")" & vbCrLf
        Return sQueries
    End Function
#End Region
End Module
