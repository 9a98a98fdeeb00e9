' Lists projects in a grid, filters the rows, and opens the chosen project in the running
' Microsoft Project instance. On load, readLoad sets BConnected, and PDSSetting then picks one of
' two paths. The PDS path uses a fixed seven-column layout filled from named fields. The database
' path copies the columns of the returned table and fills a manager drop-down. Both paths read
' allprojects, and grid row i+1 holds table row i because row 0 holds headings. Filtering only
' toggles row visibility, and it runs at load and again from Button1.
Option Explicit On
Option Strict On
Imports Microsoft.Office.Interop.MSProject

Public Class OpenSmart
    ''' <summary>
    ''' Project list set in OpenSmart_Load; both grid setups and both loaders read it, so it must be
    ''' filled before they run.
    ''' </summary>
    Dim allprojects As DataTable = Nothing
    ''' <summary>
    ''' Manager list, filled only in database mode; FillDD takes the display name from its second
    ''' column.
    ''' </summary>
    Dim PMDATA As DataTable
    Dim PM As DataTable = Nothing
    ''' <summary>
    ''' Set only at the end of OpenSmart_Load, so the PDS warnings in the pmList and radio handlers
    ''' stay quiet during setup.
    ''' </summary>
    Private iLoaded As Boolean = False

    ''' <summary>
    ''' Fills the fixed PDS layout by field name; column 3 "Read Only" shows Yes when
    ''' ProjectUserWrite is 0, and column 4 shows Yes when ProjectCheckedout is 1. For example, a
    ''' row with 1 and 0 shows Checked Out Yes and Read Only Yes.
    ''' </summary>
    Private Sub loadProjectsPDS()

        Try
            Dim rows() As DataRow
            rows = allprojects.Select()

            If rows.Length > 0 Then

                Dim row As DataRow
                For i As Integer = 0 To rows.Length - 1
                    row = rows(i)
                    C1FlexGridOpen.Item(i + 1, 1) = row.Item("ProjectID")
                    C1FlexGridOpen.Item(i + 1, 2) = row.Item("ProjectName")
                    C1FlexGridOpen.Item(i + 1, 4) = IIf(CInt(row.Item("ProjectCheckedout")) = 1, "Yes", "No")
                    C1FlexGridOpen.Item(i + 1, 3) = IIf(CInt(row.Item("ProjectUserWrite")) = 0, "Yes", "No")
                    C1FlexGridOpen.Item(i + 1, 5) = "N/AV"
                    C1FlexGridOpen.Item(i + 1, 6) = "N/AV"
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Copies table column j into grid column j for j from 1 up, leaving table column 0 out; this
    ''' relies on SetupGrid having made the grid as wide as the table.
    ''' </summary>
    Private Sub loadProjects()

        Try
            Dim rows() As DataRow
            rows = allprojects.Select()

            If rows.Length > 0 Then

                Dim row As DataRow
                For i As Integer = 0 To rows.Length - 1
                    row = rows(i)

                    For j As Integer = 1 To allprojects.Columns.Count - 1
                        C1FlexGridOpen.Item(i + 1, j) = row.Item(j)

                    Next
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Decides BConnected, which OpenSmart_Load checks before doing anything else. PDS mode counts
    ''' as connected without opening a database connection.
    ''' </summary>
    Private Sub readLoad()
        Try
            If My.Settings.PDSSetting Then
                BConnected = True

            Else

                If OpenConnection() = True Then
                    PMDATA = GetDataTable(getAllPM, "", "readLoad")
                    If Not IsNothing(objmsp.CurrProject.ActiveProject) Then
                        ' PM is loaded only when Microsoft Project has an active project, keyed by
                        ' that project's DatabaseProjectUniqueID.
                        PM = GetDataTable(getPM(CInt(objmsp.CurrProject.ActiveProject.DatabaseProjectUniqueID)), "", "Tools")
                    End If
                    BConnected = True
                Else
                    MsgBox("I order to use the system it must be connected to Project database server.")
                    ' With DontShow set, the settings dialog is shown modally and the form then
                    ' closes itself.
                    If My.Settings.DontShow Then

                        Dim f As Settings = New Settings
                        f.ShowDialog()
                        Close()
                    End If
                    BConnected = False

                End If


            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Index 0 holds the prompt "By Project Manager", and CleanUp treats index 0 as no manager
    ''' filter.
    ''' </summary>
    Private Sub FillDD()
        Try
            Dim allpm() As DataRow
            pmList.Items.Clear()
            pmList.Items.Add("By Project Manager")
            allpm = PMDATA.Select()
            For i As Integer = 0 To allpm.Length - 1
                pmList.Items.Add(allpm(i)(1))

            Next
            pmList.SelectedIndex = 0

        Catch ex As Exception

        End Try
    End Sub
    Private Sub OpenSmart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        readLoad()
        If Not BConnected Then
            Exit Sub
        End If
        Me.Text = "Open Project from ProjectServer"
        ' The filters below read it, so "All" is chosen before the list is first filtered.
        CheckedOut.SelectedIndex = 0
        ' PDSSetting chooses where the project list comes from, and the branch below uses the same
        ' setting to pick the matching grid layout.
        If My.Settings.PDSSetting Then
            allprojects = getPDSProjectList()


        Else
            allprojects = GetDataTable(getProjectList, "", "")
        End If



        If Not My.Settings.PDSSetting Then
            SetupGrid()
            loadProjects()
            FillDD()
            CleanUp()

        Else
            ' In PDS mode pmList is not filled from the database, so it stays on its first entry.
            pmList.SelectedIndex = 0
            SetupGridPDS()
            loadProjectsPDS()
            CleanUpPDS()

        End If

        ' Set last so the selection changes made above do not trigger the PDS warnings.
        iLoaded = True


    End Sub

    ''' <summary>
    ''' Shows every data row again, then hides each row that fails a filter. The filters combine as
    ''' AND, and each one checks only rows still visible. CheckedOut index 0 shows all rows, index 1
    ''' keeps "Yes", and any other index keeps "No". For example, with index 2, a row showing "Yes"
    ''' is hidden.
    ''' </summary>
    Private Sub CleanUpPDS()
        Try
            For i As Integer = 1 To C1FlexGridOpen.Rows.Count - 1


                C1FlexGridOpen.Rows(i).Visible = True
                If Not CheckedOut.SelectedIndex = 0 And C1FlexGridOpen.Rows(i).Visible Then
                    Dim value As String = CStr(C1FlexGridOpen.Rows(i).Item(4))
                    If Not value.Equals(CStr(IIf(CheckedOut.SelectedIndex = 1, "Yes", "No"))) Then
                        C1FlexGridOpen.Rows(i).Visible = False

                    End If
                End If

                ' "Search Text" is the placeholder and means no search. Otherwise a
                ' case-insensitive substring of the name column is required: "abc" becomes
                ' "project abc".IndexOf("abc") = 8, so the row stays, and empty text matches every
                ' row.
                If Not searchbox.Text.Equals("Search Text") And C1FlexGridOpen.Rows(i).Visible Then
                    Dim value As String = CStr(C1FlexGridOpen.Rows(i).Item(2))


                    If value.ToLower.IndexOf(searchbox.Text.ToLower) < 0 Then
                        C1FlexGridOpen.Rows(i).Visible = False


                    End If
                End If

            Next



        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works like CleanUpPDS but applies a manager filter first, and it reads cells with
    ''' Convert.ToString, so null cells become empty text.
    ''' </summary>
    Private Sub CleanUp()
        Try

            For i As Integer = 1 To C1FlexGridOpen.Rows.Count - 1


                C1FlexGridOpen.Rows(i).Visible = True
                If Not pmList.SelectedItem.ToString.Equals("All") Then
                    ' RadioButton2 picks grid column 3 for the manager comparison, otherwise
                    ' column 5; what these hold depends on the column order of the database table.
                    Dim column As Integer = CInt(IIf(RadioButton2.Checked, 3, 5))
                    Dim value As String = Convert.ToString(C1FlexGridOpen.Rows(i).Item(column))

                    ' The SelectedIndex > 0 check keeps the prompt entry from hiding every row.
                    If Not value.Equals(pmList.SelectedItem.ToString) And pmList.SelectedIndex > 0 Then
                        C1FlexGridOpen.Rows(i).Visible = False

                    End If
                End If

                If Not CheckedOut.SelectedIndex = 0 And C1FlexGridOpen.Rows(i).Visible Then
                    Dim value As String = CStr(C1FlexGridOpen.Rows(i).Item(4))


                    If Not value.Equals(CStr(IIf(CheckedOut.SelectedIndex = 1, "Yes", "No"))) Then
                        C1FlexGridOpen.Rows(i).Visible = False

                    End If
                End If

                If Not searchbox.Text.Equals("Search Text") And C1FlexGridOpen.Rows(i).Visible Then
                    Dim value As String = Convert.ToString(C1FlexGridOpen.Rows(i).Item(2))


                    If value.ToLower.IndexOf(searchbox.Text.ToLower) < 0 Then
                        C1FlexGridOpen.Rows(i).Visible = False


                    End If
                End If

            Next


        Catch ex As Exception

        End Try
    End Sub
   
    ''' <summary>
    ''' Builds seven columns, with column 0 as the row header and one row per project plus the
    ''' heading row. Column 1 holds the ID at width 0, so it stays in the data but is not seen.
    ''' </summary>
    Private Sub SetupGridPDS()
        Try
            Dim editStyle As C1.Win.C1FlexGrid.CellStyle
            With C1FlexGridOpen
                .Clear()
                .Cols.Count = 7
                .Rows.Count = allprojects.Select().Length + 1

                ' Set the column headings
                C1FlexGridOpen.Cols(0).Width = 30
                C1FlexGridOpen.Cols(1).Width = 0
                C1FlexGridOpen.Cols(2).Width = 250

                C1FlexGridOpen.Item(0, 1) = "ID"
                C1FlexGridOpen.Item(0, 2) = "Project Name"
                ' Headings for columns 3 and 4 match the values loadProjectsPDS writes there;
                ' open_Click reads column 4 for the checkout state.
                C1FlexGridOpen.Item(0, 4) = "Checked Out"
                C1FlexGridOpen.Item(0, 3) = "Read Only"
                C1FlexGridOpen.Item(0, 5) = "checked out by"
                C1FlexGridOpen.Item(0, 6) = "Project Owner"

                editStyle = .Styles.Add("LeftAlign")
                editStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                editStyle = .Styles.Add("WordWrap")
                editStyle.WordWrap = True

                .AutoResize = True


            End With


        Catch ex As Exception
            MsgBox("SetupGrid" + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the table's columns and uses each ColumnName as the grid column name and default
    ''' heading. Known fields get friendlier headings, and ID columns are hidden with width 0. Name
    ''' matching ignores case except for ProjectUserWrite.
    ''' </summary>
    Private Sub SetupGrid()
        Try
            Dim editStyle As C1.Win.C1FlexGrid.CellStyle
            Dim i As Integer = 0
            With C1FlexGridOpen
                .Clear()
                .Cols.Count = allprojects.Columns.Count
                .Rows.Count = allprojects.Select().Length + 1

                ' Set the column headings
                C1FlexGridOpen.Cols(0).Width = 30
                For i = 1 To allprojects.Columns.Count - 1
                    C1FlexGridOpen.Cols(i).Name = allprojects.Columns(i).ColumnName
                    C1FlexGridOpen.Item(0, i) = allprojects.Columns(i).ColumnName
                    If C1FlexGridOpen.Cols(i).Name.ToLower.Equals("name") Or C1FlexGridOpen.Cols(i).Name.ToLower.Equals("projectname") Then
                        C1FlexGridOpen.Cols(i).Width = 250
                        C1FlexGridOpen.Item(0, i) = "Project Name"
                    End If

                    If C1FlexGridOpen.Cols(i).Name.ToLower.Equals("projectcheckedout") Then
                        C1FlexGridOpen.Item(0, i) = "Checked Out"
                    End If
                    If C1FlexGridOpen.Cols(i).Name.Equals("ProjectUserWrite") Then
                        C1FlexGridOpen.Item(0, i) = "Read Only"
                    End If
                    If C1FlexGridOpen.Cols(i).Name.ToLower.Equals("wproj_id") Or C1FlexGridOpen.Cols(i).Name.ToLower.Equals("proj_id") Then
                        C1FlexGridOpen.Cols(i).Width = 0
                    End If
                Next
                editStyle = .Styles.Add("LeftAlign")
                editStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
                editStyle = .Styles.Add("WordWrap")
                editStyle.WordWrap = True

                .AutoResize = True


            End With


        Catch ex As Exception
            MsgBox("SetupGrid" + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the selected grid row: column 4 for the checkout state and column 2 for the name. This
    ''' matches the PDS layout, and in database mode it matches only when the table columns come in
    ''' that order.
    ''' </summary>
    Private Sub open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles open.Click
        Try


            Dim openmode As Boolean = False

            Dim value As String = CStr(C1FlexGridOpen.Rows(C1FlexGridOpen.RowSel).Item(4))
            If value.Equals("Yes") Then
                ' For a checked-out project, OK opens it read-only (openmode True) and Cancel
                ' leaves the form open.
                Dim answer As MsgBoxResult = MsgBox("The project " + _
                    CStr(C1FlexGridOpen.Rows(C1FlexGridOpen.RowSel).Item(2)) + _
                    " is checked out. Do you want to open it as read only.", MsgBoxStyle.OkCancel, "Project Checked out")
                If answer = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
                openmode = True

            End If

            ' The project name is appended to a fixed path prefix, and the form closes only after
            ' FileOpen returns without an exception.
            objmsp.CurrProject.FileOpen("<>\" & _
              CStr(C1FlexGridOpen.Rows(C1FlexGridOpen.RowSel).Item(2)), openmode)
            Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The placeholder is cleared on hover rather than on focus; the filters compare against this
    ''' same text.
    ''' </summary>
    Private Sub searchbox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles searchbox.MouseEnter
        If searchbox.Text = "Search Text" Then
            searchbox.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Restores the placeholder when the box is left empty, so an empty search still means no
    ''' filter.
    ''' </summary>
    Private Sub searchbox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles searchbox.MouseLeave
        If searchbox.Text = "" Then
            searchbox.Text = "Search Text"
        End If
    End Sub

    ''' <summary>
    ''' Filters are applied only here and at load, so changing a drop-down or radio button does not
    ''' refilter until this is clicked.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If My.Settings.PDSSetting Then
            CleanUpPDS()
        Else
            CleanUp()
        End If
    End Sub

    Private Sub CheckedOut_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckedOut.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Manager filtering needs the database, so in PDS mode this warns and puts the list back on
    ''' its first entry.
    ''' </summary>
    Private Sub pmList_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pmList.MouseEnter
        If My.Settings.PDSSetting And iLoaded Then
            MsgBox("In order to use this function you need to have full access to MS Project Database...")
            pmList.SelectedIndex = 0
        End If
    End Sub

    Private Sub pmList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pmList.SelectedIndexChanged
       
    End Sub

    ''' <summary>
    ''' Warns only in PDS mode after load; the manager column choice is still used by CleanUp in
    ''' database mode.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If My.Settings.PDSSetting And iLoaded Then
            MsgBox("In order to use this function you need to have full access to MS Project Database...")
        End If
    End Sub

    ''' <summary>
    ''' Same PDS warning as RadioButton2, for the other manager column choice.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If My.Settings.PDSSetting And iLoaded Then
            MsgBox("In order to use this function you need to have full access to MS Project Database...")
        End If
    End Sub
End Class
