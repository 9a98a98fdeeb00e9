' Stands in for Microsoft.Office.Interop.MSProject (Project 2003's object model): the application
' with its command bars, delete events and File commands, and an in-memory plan (tasks, resources,
' assignments with their daily actuals) that FileOpen loads from the Project Server database.
' Work values are in minutes, as Project gives them.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.MSProject

    ''' <summary>The timephased fields an assignment's TimeScaleData can give (the actuals only).</summary>
    Public Enum PjAssignmentTimescaledData
        pjAssignmentTimescaledActualWork = 10
        pjAssignmentTimescaledActualOvertimeWork = 13
        pjAssignmentTimescaledActualWorkProtected = 630
        pjAssignmentTimescaledActualOvertimeWorkProtected = 631
    End Enum

    ''' <summary>The width of one TimeScaleData cell (times Count).</summary>
    Public Enum PjTimescaleUnit
        pjTimescaleYears = 0
        pjTimescaleQuarters = 1
        pjTimescaleMonths = 2
        pjTimescaleWeeks = 3
        pjTimescaleDays = 4
    End Enum

    ''' <summary>Which projects RepublishAssignments covers.</summary>
    Public Enum PjPublishScope
        pjAllProjects = 0
        pjCurrentProject = 1
    End Enum

    ''' <summary>Project itself: command bars, the open plans, the File commands and the delete events.</summary>
    Public Class Application

        Private ReadOnly commandBarsValue As New CommandBars
        Private ReadOnly openProjects As New List(Of Project)

        Public Event ProjectBeforeTaskDelete(ByVal tsk As Task, ByRef Cancel As Boolean)
        Public Event ProjectBeforeResourceDelete(ByVal res As Resource, ByRef Cancel As Boolean)
        Public Event ProjectBeforeAssignmentDelete(ByVal asg As Assignment, ByRef Cancel As Boolean)

        ''' <summary>
        ''' Not in Project: raised after a plan is opened or closed, or the active plan changes
        ''' (a delete, a timescaled value written), so a host can redraw.
        ''' </summary>
        Public Event PlanChanged As EventHandler

        ''' <summary>Starts as Project does: a "Menu Bar" command bar and the blank plan "Project1".</summary>
        Public Sub New()
            ' The host reads its config now, before any add-in runs.
            Dim configRead As Integer = HostConfig.AppSettings.Count
            commandBarsValue.Add("Menu Bar")
            openProjects.Add(Project.Blank(Me, "Project1"))
        End Sub

        Public ReadOnly Property CommandBars As CommandBars
            Get
                Return commandBarsValue
            End Get
        End Property

        ''' <summary>The plan in front, or Nothing when none is open.</summary>
        Public ReadOnly Property ActiveProject As Project
            Get
                If openProjects.Count = 0 Then Return Nothing
                Return openProjects(openProjects.Count - 1)
            End Get
        End Property

        ''' <summary>Not in Project's model under this name: every open plan, the active one last.</summary>
        Public ReadOnly Property OpenPlans As Project()
            Get
                Return openProjects.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' Opens a plan from the Project Server database ("&lt;&gt;\Alpha.Published" or
        ''' "Alpha.Published") and makes it active (one already open is just made active); an
        ''' untouched blank Project1 gives way to it, as in Project. Throws when the database has no such plan or cannot be reached. The other
        ''' arguments are accepted and ignored.
        ''' </summary>
        Public Function FileOpen(Optional ByVal Name As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing,
                                 Optional ByVal Merge As Object = Nothing, Optional ByVal TaskInformation As Object = Nothing,
                                 Optional ByVal Table As Object = Nothing, Optional ByVal Sheet As Object = Nothing,
                                 Optional ByVal NoAuto As Object = Nothing, Optional ByVal UserID As Object = Nothing,
                                 Optional ByVal DatabasePassWord As Object = Nothing, Optional ByVal FormatID As Object = Nothing,
                                 Optional ByVal Map As Object = Nothing) As Boolean
            If Not HostArgs.Given(Name) OrElse CStr(Name).Trim() = "" Then Throw New ArgumentException("FileOpen needs the name of a plan.")
            Dim planName As String = CStr(Name).Trim()
            If planName.StartsWith("<>\") Then planName = planName.Substring(3)
            Dim openReadOnly As Boolean = HostArgs.Given([ReadOnly]) AndAlso Convert.ToBoolean([ReadOnly])
            ' A plan that is open already is brought to the front, as in Project.
            For Each openPlan As Project In openProjects
                If openPlan.DatabaseProjectUniqueID > 0 AndAlso String.Equals(openPlan.Name, planName, StringComparison.OrdinalIgnoreCase) Then
                    openProjects.Remove(openPlan)
                    openProjects.Add(openPlan)
                    OnPlanChanged()
                    Return True
                End If
            Next
            Dim plan As Project = ServerDatabase.LoadPlan(Me, planName, openReadOnly)
            If openProjects.Count = 1 AndAlso openProjects(0).IsUntouchedBlank Then openProjects.Clear()
            openProjects.Add(plan)
            OnPlanChanged()
            Return True
        End Function

        ''' <summary>Closes the active plan (nothing is saved); the one opened before it becomes active.</summary>
        Public Function FileClose(Optional ByVal Save As Object = Nothing, Optional ByVal NoAuto As Object = Nothing) As Boolean
            If openProjects.Count = 0 Then Return False
            openProjects.RemoveAt(openProjects.Count - 1)
            OnPlanChanged()
            Return True
        End Function

        ''' <summary>
        ''' Republishes the active plan's assignments. As Project Server does when the publishing
        ''' user becomes their manager (the last argument, True unless given as False), sets
        ''' MSP_WEB_ASSIGNMENTS.WRES_ID_MGR of the plan's web assignments to the WRES_ID of the
        ''' user running this process (MSP_WEB_RESOURCES.RES_NAME = Environment.UserName). The other
        ''' arguments are accepted and ignored.
        ''' </summary>
        Public Function RepublishAssignments(Optional ByVal NewOnly As Object = Nothing, Optional ByVal Scope As Object = Nothing,
                                             Optional ByVal Overwrite As Object = Nothing, Optional ByVal Notify As Object = Nothing,
                                             Optional ByVal BecomeManager As Object = Nothing) As Boolean
            Dim plan As Project = ActiveProject
            If plan Is Nothing Then Throw New InvalidOperationException("There is no active project to republish.")
            If plan.DatabaseProjectUniqueID <= 0 Then Throw New InvalidOperationException("The project '" & plan.Name & "' is not saved to Project Server.")
            If HostArgs.Given(BecomeManager) AndAlso Not Convert.ToBoolean(BecomeManager) Then Return True
            ServerDatabase.SetManager(plan.DatabaseProjectUniqueID, Environment.UserName)
            Return True
        End Function

        ''' <summary>Not in Project's model: what the host does when the user deletes a task. Raises
        ''' ProjectBeforeTaskDelete and deletes the task (and its assignments) unless a handler sets
        ''' Cancel. Returns whether it was deleted.</summary>
        Public Function DeleteTask(ByVal tsk As Task) As Boolean
            If tsk Is Nothing OrElse tsk.Project Is Nothing Then Throw New ArgumentException("The task is not in an open plan.")
            If Cancelled(ProjectBeforeTaskDeleteEvent, "ProjectBeforeTaskDelete", tsk) Then Return False
            tsk.Project.RemoveTask(tsk)
            OnPlanChanged()
            Return True
        End Function

        ''' <summary>Not in Project's model: deletes a resource (and its assignments) unless a
        ''' ProjectBeforeResourceDelete handler sets Cancel. Returns whether it was deleted.</summary>
        Public Function DeleteResource(ByVal res As Resource) As Boolean
            If res Is Nothing OrElse res.Project Is Nothing Then Throw New ArgumentException("The resource is not in an open plan.")
            If Cancelled(ProjectBeforeResourceDeleteEvent, "ProjectBeforeResourceDelete", res) Then Return False
            res.Project.RemoveResource(res)
            OnPlanChanged()
            Return True
        End Function

        ''' <summary>Not in Project's model: deletes an assignment unless a
        ''' ProjectBeforeAssignmentDelete handler sets Cancel. Returns whether it was deleted.</summary>
        Public Function DeleteAssignment(ByVal asg As Assignment) As Boolean
            If asg Is Nothing OrElse asg.Task Is Nothing OrElse asg.Task.Project Is Nothing Then Throw New ArgumentException("The assignment is not in an open plan.")
            If Cancelled(ProjectBeforeAssignmentDeleteEvent, "ProjectBeforeAssignmentDelete", asg) Then Return False
            asg.Task.RemoveAssignment(asg)
            OnPlanChanged()
            Return True
        End Function

        ''' <summary>Calls each handler of a Before…Delete event with the item and a Cancel flag it may set;
        ''' returns that flag. Project goes on when an add-in's handler fails; the stand-in says so on stderr.</summary>
        Private Shared Function Cancelled(ByVal handlers As [Delegate], ByVal eventName As String, ByVal item As Object) As Boolean
            If handlers Is Nothing Then Return False
            Dim cancel As Boolean = False
            For Each handler As [Delegate] In handlers.GetInvocationList()
                Dim args() As Object = {item, cancel}
                Try
                    handler.DynamicInvoke(args)
                Catch ex As System.Reflection.TargetInvocationException
                    Console.Error.WriteLine("Project stand-in: a " & eventName & " handler failed: " & ex.InnerException.ToString())
                End Try
                cancel = CBool(args(1))
            Next
            Return cancel
        End Function

        Friend Sub OnPlanChanged()
            RaiseEvent PlanChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>One open plan.</summary>
    Public Class Project

        Private ReadOnly app As Application
        Private ReadOnly tasksValue As Tasks
        Private ReadOnly resourcesValue As Resources
        Private touched As Boolean
        Private ReadOnly isBlankPlan As Boolean

        Friend Sub New(ByVal app As Application, ByVal name As String, ByVal databaseId As Integer, ByVal start As Date, ByVal finish As Date, ByVal isReadOnly As Boolean, ByVal isBlank As Boolean)
            Me.app = app
            Me.Name = name
            DatabaseProjectUniqueID = databaseId
            StartDate = start
            FinishDate = finish
            [ReadOnly] = isReadOnly
            isBlankPlan = isBlank
            tasksValue = New Tasks()
            resourcesValue = New Resources()
        End Sub

        Friend Shared Function Blank(ByVal app As Application, ByVal name As String) As Project
            Dim today As Date = Date.Today.AddHours(8)
            Return New Project(app, name, -1, today, today, False, True)
        End Function

        Friend ReadOnly Property IsUntouchedBlank As Boolean
            Get
                Return isBlankPlan AndAlso Not touched
            End Get
        End Property

        Friend Property StartDate As Date
        Friend Property FinishDate As Date

        Public ReadOnly Property Application As Application
            Get
                Return app
            End Get
        End Property

        Public Property Name As String

        ''' <summary>The plan's PROJ_ID in the Project Server database; -1 for a plan never saved there.</summary>
        Public ReadOnly Property DatabaseProjectUniqueID As Integer

        Public ReadOnly Property [ReadOnly] As Boolean

        Public ReadOnly Property Start As Object
            Get
                Return StartDate
            End Get
        End Property

        Public ReadOnly Property Finish As Object
            Get
                Return FinishDate
            End Get
        End Property

        Public ReadOnly Property ProjectStart As Object
            Get
                Return StartDate
            End Get
        End Property

        Public ReadOnly Property ProjectFinish As Object
            Get
                Return FinishDate
            End Get
        End Property

        Public ReadOnly Property Tasks As Tasks
            Get
                Return tasksValue
            End Get
        End Property

        Public ReadOnly Property Resources As Resources
            Get
                Return resourcesValue
            End Get
        End Property

        ''' <summary>The Project Server address, from appSettings "ServerURL" (empty when not set).</summary>
        Public ReadOnly Property ServerURL As String
            Get
                Return If(ServerDatabase.Setting("ServerURL"), "")
            End Get
        End Property

        Friend Sub Touch()
            touched = True
            If app IsNot Nothing Then app.OnPlanChanged()
        End Sub

        Friend Sub RemoveTask(ByVal tsk As Task)
            tasksValue.RemoveItem(tsk)
            tsk.Detach()
            touched = True
        End Sub

        Friend Sub RemoveResource(ByVal res As Resource)
            For Each tsk As Task In tasksValue.ToArray()
                For Each asg As Assignment In tsk.Assignments.ToArray()
                    If asg.Resource Is res Then tsk.RemoveAssignment(asg)
                Next
            Next
            resourcesValue.RemoveItem(res)
            res.Detach()
            touched = True
        End Sub
    End Class

    ''' <summary>A plan's numbered list (its tasks, a task's assignments, its resources), from 1.</summary>
    Public MustInherit Class PlanItems(Of T)
        Implements IEnumerable

        Private ReadOnly items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>An item by its 1-based position (a task's or resource's ID).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                Dim position As Integer = Convert.ToInt32(Index)
                If position < 1 OrElse position > items.Count Then Throw New ArgumentOutOfRangeException("Index", "There is no item " & position & " (there are " & items.Count & ").")
                Return items(position - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function

        Friend Sub AddLoaded(ByVal value As T)
            items.Add(value)
        End Sub

        Friend Function PositionOf(ByVal value As T) As Integer
            Return items.IndexOf(value) + 1
        End Function

        Friend Sub RemoveItem(ByVal value As T)
            items.Remove(value)
        End Sub

        Friend Function ToArray() As T()
            Return items.ToArray()
        End Function
    End Class

    ''' <summary>A plan's tasks in plan order.</summary>
    Public Class Tasks
        Inherits PlanItems(Of Task)
    End Class

    ''' <summary>One task. Its actual work fields are the sums of its assignments' fields.</summary>
    Public Class Task
        Private ownerProject As Project
        Private ReadOnly assignmentsValue As Assignments

        Friend Sub New(ByVal owner As Project, ByVal uniqueId As Integer, ByVal name As String, ByVal summary As Boolean, ByVal milestone As Boolean, ByVal start As Date, ByVal finish As Date)
            ownerProject = owner
            Me.UniqueID = uniqueId
            Me.Name = name
            Me.Summary = summary
            Me.Milestone = milestone
            StartDate = start
            FinishDate = finish
            assignmentsValue = New Assignments()
        End Sub

        ''' <summary>The plan the task is in; Nothing once deleted.</summary>
        Public ReadOnly Property Project As Project
            Get
                Return ownerProject
            End Get
        End Property

        Public Property Name As String

        ''' <summary>The task's row in the plan (its position in Tasks); 0 once deleted.</summary>
        Public ReadOnly Property ID As Integer
            Get
                If ownerProject Is Nothing Then Return 0
                Return ownerProject.Tasks.PositionOf(Me)
            End Get
        End Property

        Public ReadOnly Property UniqueID As Integer
        Public ReadOnly Property Summary As Boolean
        Public ReadOnly Property Milestone As Boolean

        Friend Property StartDate As Date
        Friend Property FinishDate As Date

        Public Property Start As Object
            Get
                Return StartDate
            End Get
            Set(ByVal value As Object)
                StartDate = Convert.ToDateTime(value)
                If ownerProject IsNot Nothing Then ownerProject.Touch()
            End Set
        End Property

        Public Property Finish As Object
            Get
                Return FinishDate
            End Get
            Set(ByVal value As Object)
                FinishDate = Convert.ToDateTime(value)
                If ownerProject IsNot Nothing Then ownerProject.Touch()
            End Set
        End Property

        Public ReadOnly Property ActualWork As Object
            Get
                Return SumOf(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork)
            End Get
        End Property

        Public ReadOnly Property ActualWorkProtected As Object
            Get
                Return SumOf(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected)
            End Get
        End Property

        Public ReadOnly Property ActualOvertimeWork As Object
            Get
                Return SumOf(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork)
            End Get
        End Property

        Public ReadOnly Property ActualOvertimeWorkProtected As Object
            Get
                Return SumOf(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected)
            End Get
        End Property

        Public ReadOnly Property Assignments As Assignments
            Get
                Return assignmentsValue
            End Get
        End Property

        Private Function SumOf(ByVal type As PjAssignmentTimescaledData) As Double
            Dim total As Double = 0
            For Each asg As Assignment In assignmentsValue.ToArray()
                total += asg.FieldValue(type)
            Next
            Return total
        End Function

        Friend Sub RemoveAssignment(ByVal asg As Assignment)
            assignmentsValue.RemoveItem(asg)
            asg.Detach()
            If ownerProject IsNot Nothing Then ownerProject.Touch()
        End Sub

        Friend Sub Detach()
            For Each asg As Assignment In assignmentsValue.ToArray()
                asg.Detach()
            Next
            ownerProject = Nothing
        End Sub

        ''' <summary>Widens the task's dates to take in a day an assignment now has work on.</summary>
        Friend Sub Extend(ByVal day As Date)
            If day < StartDate.Date Then StartDate = day.Add(StartDate.TimeOfDay)
            If day > FinishDate.Date Then FinishDate = day.Add(FinishDate.TimeOfDay)
        End Sub
    End Class

    ''' <summary>A task's assignments.</summary>
    Public Class Assignments
        Inherits PlanItems(Of Assignment)
    End Class

    ''' <summary>
    ''' A resource on a task. Keeps, for each of the four actual types, its daily values (minutes)
    ''' and its saved field value; writing a day through TimeScaleData makes that field the sum of
    ''' its days again.
    ''' </summary>
    Public Class Assignment
        Private ownerTask As Task
        Private ownerResource As Resource
        Private ReadOnly days As New Dictionary(Of PjAssignmentTimescaledData, SortedDictionary(Of Date, Double))
        Private ReadOnly fields As New Dictionary(Of PjAssignmentTimescaledData, Double)

        Friend Sub New(ByVal task As Task, ByVal resource As Resource, ByVal uniqueId As Integer, ByVal start As Date, ByVal finish As Date)
            ownerTask = task
            ownerResource = resource
            Me.UniqueID = uniqueId
            StartDate = start
            FinishDate = finish
            For Each type As PjAssignmentTimescaledData In AllTypes
                days(type) = New SortedDictionary(Of Date, Double)
                fields(type) = 0
            Next
        End Sub

        Friend Shared ReadOnly AllTypes As PjAssignmentTimescaledData() = {
            PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork,
            PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected,
            PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork,
            PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected}

        Public ReadOnly Property UniqueID As Integer

        ''' <summary>The task it is on; Nothing once deleted.</summary>
        Public ReadOnly Property Task As Task
            Get
                Return ownerTask
            End Get
        End Property

        ''' <summary>The resource assigned; Nothing once deleted.</summary>
        Public ReadOnly Property Resource As Resource
            Get
                Return ownerResource
            End Get
        End Property

        Public ReadOnly Property TaskID As Integer
            Get
                Return If(ownerTask Is Nothing, 0, ownerTask.ID)
            End Get
        End Property

        Public ReadOnly Property TaskUniqueID As Integer
            Get
                Return If(ownerTask Is Nothing, 0, ownerTask.UniqueID)
            End Get
        End Property

        Public ReadOnly Property TaskName As String
            Get
                Return If(ownerTask Is Nothing, "", ownerTask.Name)
            End Get
        End Property

        ''' <summary>The resource's ID: its row in the plan's resource sheet.</summary>
        Public ReadOnly Property ResourceID As Integer
            Get
                Return If(ownerResource Is Nothing, 0, ownerResource.ID)
            End Get
        End Property

        Public ReadOnly Property ResourceUniqueID As Integer
            Get
                Return If(ownerResource Is Nothing, 0, ownerResource.UniqueID)
            End Get
        End Property

        Public ReadOnly Property ResourceName As String
            Get
                Return If(ownerResource Is Nothing, "", ownerResource.Name)
            End Get
        End Property

        Friend Property StartDate As Date
        Friend Property FinishDate As Date

        Public ReadOnly Property Start As Object
            Get
                Return StartDate
            End Get
        End Property

        Public ReadOnly Property Finish As Object
            Get
                Return FinishDate
            End Get
        End Property

        Public ReadOnly Property ActualWork As Object
            Get
                Return FieldValue(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWork)
            End Get
        End Property

        Public ReadOnly Property ActualWorkProtected As Object
            Get
                Return FieldValue(PjAssignmentTimescaledData.pjAssignmentTimescaledActualWorkProtected)
            End Get
        End Property

        Public ReadOnly Property ActualOvertimeWork As Object
            Get
                Return FieldValue(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWork)
            End Get
        End Property

        Public ReadOnly Property ActualOvtWorkProtected As Object
            Get
                Return FieldValue(PjAssignmentTimescaledData.pjAssignmentTimescaledActualOvertimeWorkProtected)
            End Get
        End Property

        ''' <summary>
        ''' The values of one actual type between two dates, one cell per TimeScaleUnit (times
        ''' Count): the cells cover the days whose date lies in [StartDate, EndDate], a cell's
        ''' StartDate is its first such day at midnight and its EndDate the midnight after its last.
        ''' </summary>
        Public Function TimeScaleData(ByVal StartDate As Object, ByVal EndDate As Object, ByVal Type As PjAssignmentTimescaledData,
                                      ByVal TimeScaleUnit As PjTimescaleUnit, Optional ByVal Count As Integer = 1) As TimeScaleValues
            If Not days.ContainsKey(Type) Then Throw New NotSupportedException("The stand-in keeps the four actual types only, not timescaled data " & CInt(Type) & ".")
            If Count < 1 Then Throw New ArgumentOutOfRangeException("Count", "Count must be 1 or more.")
            Dim first As Date = Convert.ToDateTime(StartDate).Date
            Dim last As Date = Convert.ToDateTime(EndDate).Date
            Dim cells As New List(Of TimeScaleValue)
            If last >= first Then
                Dim periodStart As Date = PeriodOf(first, TimeScaleUnit)
                While periodStart <= last
                    Dim periodEnd As Date = Advance(periodStart, TimeScaleUnit, Count)
                    Dim cellStart As Date = If(periodStart < first, first, periodStart)
                    Dim cellEnd As Date = If(periodEnd > last.AddDays(1), last.AddDays(1), periodEnd)
                    cells.Add(New TimeScaleValue(Me, Type, cellStart, cellEnd, cells.Count + 1))
                    periodStart = periodEnd
                End While
            End If
            Return New TimeScaleValues(cells)
        End Function

        Private Shared Function PeriodOf(ByVal day As Date, ByVal unit As PjTimescaleUnit) As Date
            Select Case unit
                Case PjTimescaleUnit.pjTimescaleYears : Return New Date(day.Year, 1, 1)
                Case PjTimescaleUnit.pjTimescaleQuarters : Return New Date(day.Year, ((day.Month - 1) \ 3) * 3 + 1, 1)
                Case PjTimescaleUnit.pjTimescaleMonths : Return New Date(day.Year, day.Month, 1)
                Case PjTimescaleUnit.pjTimescaleWeeks : Return day.AddDays(-CInt(day.DayOfWeek))
                Case PjTimescaleUnit.pjTimescaleDays : Return day
                Case Else : Throw New NotSupportedException("The stand-in has no timescale unit " & CInt(unit) & ".")
            End Select
        End Function

        Private Shared Function Advance(ByVal periodStart As Date, ByVal unit As PjTimescaleUnit, ByVal count As Integer) As Date
            Select Case unit
                Case PjTimescaleUnit.pjTimescaleYears : Return periodStart.AddYears(count)
                Case PjTimescaleUnit.pjTimescaleQuarters : Return periodStart.AddMonths(3 * count)
                Case PjTimescaleUnit.pjTimescaleMonths : Return periodStart.AddMonths(count)
                Case PjTimescaleUnit.pjTimescaleWeeks : Return periodStart.AddDays(7 * count)
                Case Else : Return periodStart.AddDays(count)
            End Select
        End Function

        Friend Function FieldValue(ByVal type As PjAssignmentTimescaledData) As Double
            Return fields(type)
        End Function

        ''' <summary>Sum of one type's daily values on days in [fromDay, toDay); Nothing when there are none.</summary>
        Friend Function SumDays(ByVal type As PjAssignmentTimescaledData, ByVal fromDay As Date, ByVal toDay As Date) As Double?
            Dim total As Double = 0
            Dim found As Boolean = False
            For Each entry As KeyValuePair(Of Date, Double) In days(type)
                If entry.Key >= fromDay AndAlso entry.Key < toDay Then
                    total += entry.Value
                    found = True
                End If
            Next
            If found Then Return total
            Return Nothing
        End Function

        ''' <summary>Writes (or with 0 clears) one day's value, as editing a timescaled cell does in Project.</summary>
        Friend Sub WriteDay(ByVal type As PjAssignmentTimescaledData, ByVal day As Date, ByVal minutes As Double)
            If ownerTask Is Nothing Then Throw New InvalidOperationException("The assignment was deleted.")
            If minutes = 0 Then
                days(type).Remove(day)
            Else
                days(type)(day) = minutes
                If day < StartDate.Date Then StartDate = day.Add(StartDate.TimeOfDay)
                If day > FinishDate.Date Then FinishDate = day.Add(FinishDate.TimeOfDay)
                ownerTask.Extend(day)
            End If
            Dim total As Double = 0
            For Each value As Double In days(type).Values
                total += value
            Next
            fields(type) = total
            If ownerTask.Project IsNot Nothing Then ownerTask.Project.Touch()
        End Sub

        ''' <summary>Used while loading: a day's value as stored, leaving the saved field alone.</summary>
        Friend Sub LoadDay(ByVal type As PjAssignmentTimescaledData, ByVal day As Date, ByVal minutes As Double)
            If minutes = 0 Then Return
            Dim current As Double = 0
            days(type).TryGetValue(day.Date, current)
            days(type)(day.Date) = current + minutes
        End Sub

        ''' <summary>Used while loading: the field value as saved in the plan.</summary>
        Friend Sub LoadField(ByVal type As PjAssignmentTimescaledData, ByVal minutes As Double)
            fields(type) = minutes
        End Sub

        Friend Sub Detach()
            ownerTask = Nothing
            ownerResource = Nothing
        End Sub
    End Class

    ''' <summary>The cells TimeScaleData gives, numbered from 1.</summary>
    Public Class TimeScaleValues
        Implements IEnumerable

        Private ReadOnly cells As List(Of TimeScaleValue)

        Friend Sub New(ByVal cells As List(Of TimeScaleValue))
            Me.cells = cells
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return cells.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As TimeScaleValue
            Get
                Dim position As Integer = Convert.ToInt32(Index)
                If position < 1 OrElse position > cells.Count Then Throw New ArgumentOutOfRangeException("Index", "There is no cell " & position & ".")
                Return cells(position - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return cells.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One timescaled cell. Value reads the sum of the days in it (minutes, a Double), or "" when
    ''' it holds none, as Project does; writing a one-day cell sets that day ("" or 0 clears it).
    ''' </summary>
    Public Class TimeScaleValue
        Private ReadOnly owner As Assignment
        Private ReadOnly type As PjAssignmentTimescaledData
        Private ReadOnly fromDay As Date
        Private ReadOnly toDay As Date

        Friend Sub New(ByVal owner As Assignment, ByVal type As PjAssignmentTimescaledData, ByVal fromDay As Date, ByVal toDay As Date, ByVal index As Integer)
            Me.owner = owner
            Me.type = type
            Me.fromDay = fromDay
            Me.toDay = toDay
            Me.Index = index
        End Sub

        Public ReadOnly Property Index As Integer

        Public ReadOnly Property StartDate As Object
            Get
                Return fromDay
            End Get
        End Property

        Public ReadOnly Property EndDate As Object
            Get
                Return toDay
            End Get
        End Property

        Public Property Value As Object
            Get
                Dim total As Double? = owner.SumDays(type, fromDay, toDay)
                If total.HasValue Then Return total.Value
                Return ""
            End Get
            Set(ByVal value As Object)
                If (toDay - fromDay).TotalDays > 1 Then Throw New NotSupportedException("The stand-in writes one-day cells only; this cell spans " & fromDay.ToString("yyyy-MM-dd") & " to " & toDay.ToString("yyyy-MM-dd") & ".")
                Dim minutes As Double = 0
                If value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso Not (TypeOf value Is String AndAlso CStr(value).Trim() = "") Then
                    If Not IsNumeric(value) Then Throw New ArgumentException("The value '" & value.ToString() & "' is not a number.")
                    minutes = Convert.ToDouble(value)
                    If minutes < 0 OrElse Double.IsNaN(minutes) OrElse Double.IsInfinity(minutes) Then Throw New ArgumentException("The value " & value.ToString() & " is out of range.")
                End If
                owner.WriteDay(type, fromDay, minutes)
            End Set
        End Property
    End Class

    ''' <summary>A plan's resource sheet.</summary>
    Public Class Resources
        Inherits PlanItems(Of Resource)

        Friend Function ByUniqueId(ByVal uniqueId As Integer) As Resource
            For Each res As Resource In ToArray()
                If res.UniqueID = uniqueId Then Return res
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>A resource in a plan's resource sheet.</summary>
    Public Class Resource
        Private ownerProject As Project

        Friend Sub New(ByVal owner As Project, ByVal uniqueId As Integer, ByVal name As String, ByVal enterpriseUniqueId As Integer)
            ownerProject = owner
            Me.UniqueID = uniqueId
            Me.Name = name
            Me.EnterpriseUniqueID = enterpriseUniqueId
        End Sub

        ''' <summary>The plan the resource is in; Nothing once deleted.</summary>
        Public ReadOnly Property Project As Project
            Get
                Return ownerProject
            End Get
        End Property

        ''' <summary>The resource's row in the resource sheet; 0 once deleted.</summary>
        Public ReadOnly Property ID As Integer
            Get
                If ownerProject Is Nothing Then Return 0
                Return ownerProject.Resources.PositionOf(Me)
            End Get
        End Property

        Public ReadOnly Property UniqueID As Integer
        Public Property Name As String

        ''' <summary>The resource's id in the enterprise resource pool (MSP_RESOURCES.RES_EUID).</summary>
        Public ReadOnly Property EnterpriseUniqueID As Integer

        Friend Sub Detach()
            ownerProject = Nothing
        End Sub
    End Class

End Namespace
