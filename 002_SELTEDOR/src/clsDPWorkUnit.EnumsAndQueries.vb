' Holds the work-unit state and special-processing enums and shared functions that build SQL
' SELECT strings over the WorkUnits table. Each query gets its column references from
' clsDPDatabaseAccess.ConstructColumnNameForQuery and writes enum and ID arguments straight into
' the text, so WorkUnitStateEnum.Running appears as the number 2. The functions only return
' strings. They open no connection and keep no state, so they can be called in any order.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Friend Class clsDPWorkUnit
	Inherits clsDPCalculationObject

	'*****************************************************
	' **************** Field Constants *************************
	'*****************************************************

	Public Delegate Function Delegate_UpdateSubProgress(percent As Double) As Object

	''' <summary>
	''' NumberOfValues (6) equals the count of the real values 0 through 5. Prefer_Accel is only
	''' another name for value 2, so it adds no extra value.
	''' </summary>
	Public Enum SpecialProcessingTypeEnum As Integer
		None = 0
		Neural = 1
		Neural_AcceleratorPreferred = 2
		Neural_AcceleratorLoading = 3
		Neural_AcceleratorActive = 4
		Neural_AcceleratorCompleted = 5
		NumberOfValues = 6
		''' <summary>
		''' The units that prefer an accelerator (QueryStringForAvailableWork can leave them out).
		''' </summary>
		Prefer_Accel = Neural_AcceleratorPreferred
	End Enum

	''' <summary>
	''' NumberOfStates (6) counts the states 0 through 5. ReadyToRun shares the value 1 with
	''' Pending, so comparing against either name gives the same result.
	''' </summary>
	Public Enum WorkUnitStateEnum As Integer
		Unset = 0
		Pending = 1
		Running = 2
		Completed = 3
		Failed = 4
		Invalidated = 5
		NumberOfStates = 6
		''' <summary>
		''' A unit waiting to be taken: Pending.
		''' </summary>
		ReadyToRun = Pending
	End Enum

	'*****************************************************
	' **************** Methods *************************
	'*****************************************************
    Public Shared Function QueryStringForProjectIDRunning(projectID As Integer) As String
        ' The inner join keeps only units whose task row exists, and filters on the task's
        ' ProjectID, not on a column of WorkUnits. For projectID 7 the WHERE clause reads "(state
        ' column = 2) AND (ProjectID column = 7)".
        QueryStringForProjectIDRunning = "SELECT WorkUnits.* FROM (" _
            & "WorkUnits INNER JOIN Tasks " _
            & "ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) _
            & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) _
            & ") WHERE (" _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) _
            & " = " & WorkUnitStateEnum.Running _
            & ") AND (" _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ProjectID", False) _
            & " = " & projectID _
            & ")"
    End Function
	
	''' <summary>
	''' The default of 0, like any value below 1, adds no computer filter, so every running unit is
	''' returned.
	''' </summary>
	Public Shared Function QueryStringForRunning(Optional excludeComputerID As Integer = 0) As String
		QueryStringForRunning = "SELECT * FROM WorkUnits " _
		    & "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & WorkUnitStateEnum.Running & ")"
		If excludeComputerID > 0 Then
			QueryStringForRunning = QueryStringForRunning _
				& " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerID, False) _
					& " <> " & excludeComputerID & ")"
		End If
		' Ordering by computer and then by ID lists each computer's running units together, in ID
		' order.
		QueryStringForRunning = QueryStringForRunning & " ORDER BY " _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerID, False) & "," _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
	End Function
	
	''' <summary>
	''' The select list joins four tables with inner joins. A running unit that lacks a matching
	''' task, experiment, project or computer row is therefore left out of the result. Rows are
	''' sorted by computer name and then by task display name.
	''' </summary>
	Public Shared Function QueryStringForRunningDisplay() As String
		QueryStringForRunningDisplay = "SELECT " _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("Computer", "Computers", "ComputerName", True) _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("Percent@P1", Storage_TableNameConst, s_PercentComplete, True) _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("Task", Storage_TableNameConst, s_DisplayName, True) _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("Experiment", "Experiments", "Name", True) _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("Project", "Projects", "Name", False) _
			& " FROM ((((" & Storage_TableNameConst _
            & " INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) _
                & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) _
            & ") INNER JOIN Experiments ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) _
                & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Experiments", s_ID, False) _
            & ") INNER JOIN Projects ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ProjectID", False) _
                & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_ID, False) _
            & ") INNER JOIN Computers ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerID, False) _
                & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_ID, False) _
			& ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & WorkUnitStateEnum.Running & ")" _
            & " ORDER BY " _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", "ComputerName", False) & "," _
            & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, False)
	End Function

	''' <summary>
	''' There is no state filter here, so units of the task are returned whatever their state.
	''' </summary>
	Public Shared Function QueryStringForTaskID(taskID As Integer) As String
		QueryStringForTaskID = "SELECT * FROM WorkUnits " _
			& "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID & ")"
	End Function

	''' <summary>
	''' state2 uses Unset (0) to mean "no second state", so Unset itself can't be requested as the
	''' second state. For taskID 12 with Completed and Failed, the WHERE clause becomes "(task
	''' column = 12) AND ((state column = 3) OR (state column = 4))".
	''' </summary>
	Public Shared Function QueryStringForTaskIDAndStates(taskID As Integer, state1 As WorkUnitStateEnum, Optional state2 As WorkUnitStateEnum = WorkUnitStateEnum.Unset) As String
		QueryStringForTaskIDAndStates = "SELECT * FROM WorkUnits" _
				& " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID & ")" _
			& " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & state1 & ")"
		If state2 <> WorkUnitStateEnum.Unset Then
			QueryStringForTaskIDAndStates = QueryStringForTaskIDAndStates _
				& " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & state2 & ")"
		End If
		' This closes the group opened before state1, with or without the OR branch. That keeps
		' any OR bound inside the AND, so a match on state2 from another task is not returned.
		QueryStringForTaskIDAndStates = QueryStringForTaskIDAndStates & ")"
	End Function
End Class
