' Manages the lifetime and row access of one database table used in processing, through a
' clsDPDataSetWrapper that exists only between Open and Close. Callers open the table, step
' through rows with Move and MoveNext, read and write numeric column values as Double, and, for
' output tables, call AddNew and Update per row before Close. The table's DataUsage decides the
' lock type chosen at Open, which processing types include the table, and whether Update is
' allowed. Output writes are batched and committed by closing and reopening the wrapper once it
' has been open for five seconds. Every operation method returns False on failure and passes that
' result, with its own label, to General_GenerateFailMessage.
Option Strict On
Option Explicit On

Friend Class clsDPProcessingDataTable

#Region "Constants, Enumerated Type, Members Variables and Constructor and Clear"

	''' <summary>
	''' Age in seconds, measured from Open, after which Update rolls an output table over by closing
	''' and reopening it.
	''' </summary>
	Private Const OUTPUT_TRANSACTION_LIMIT_SECONDS As Int32 = 5
	''' <summary>
	''' Assigned to the wrapper's BulkChangeRowsPerUpdate on each successful Open.
	''' </summary>
	Private Const ROWS_PER_UPDATE As Int32 = 100

	Public Enum DataUsageEnum
		Unset
		InputOnly
		DesiredOnly
		InputAndDesired_NoOffset
		OutputGeneration			'Generate output values (open storage for write, timeout parameters)
		OutputRecall				'Recall output values (open storage for read)
	End Enum

	Protected m_TableName As String									'ini
	Protected m_TableID As Int32										'ini
	Protected m_DataWrapper As clsDPDataSetWrapper					'ini

	Protected m_DataUsage As clsDPProcessingDataTable.DataUsageEnum					'ini

	''' <summary>
	''' 1/1/1900 is the "not set" sentinel for both times; Update treats an open time equal to it as
	''' an error.
	''' </summary>
	Protected m_OpenUTCTime As Date									'ini
	Protected m_LastUpdateUTCTime As Date							'ini

	''' <summary>
	''' Clear runs first so the wrapper and times start from their sentinels; only name, ID and
	''' usage come from the arguments.
	''' </summary>
	Public Sub New(dataTableID As Int32, dataTableName As String, dataUsage As clsDPProcessingDataTable.DataUsageEnum)
		Clear()

		m_TableName = dataTableName
		m_TableID = dataTableID
		m_DataUsage = dataUsage
	End Sub

	''' <summary>
	''' Always returns True; it only resets fields and does not close an open wrapper.
	''' </summary>
	Protected Function Clear() As Boolean
		Const DEFAULT_TIME As Date = #1/1/1900#

		Dim returnValue As Boolean = True

		m_TableName = ""
		m_TableID = 0
		m_DataWrapper = Nothing
		m_DataUsage = DataUsageEnum.Unset
		m_OpenUTCTime = DEFAULT_TIME
		m_LastUpdateUTCTime = DEFAULT_TIME

		Return returnValue
	End Function

#End Region

	''' <summary>
	''' Returns Nothing while the table is not open.
	''' </summary>
	Public ReadOnly Property Connection() As clsDPDatabaseConnectionWrapper
		Get
			If (m_DataWrapper IsNot Nothing) Then Return m_DataWrapper.Connection()
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property DataUsage() As DataUsageEnum
		Get
			Return m_DataUsage
		End Get
	End Property

	''' <summary>
	''' Promotes an input-only or desired-only table to the combined usage; a table that is already
	''' combined stays as it is. Unset and output tables return False and keep their usage.
	''' </summary>
	Public Function SetDataUsageToMixed() As Boolean
		Dim returnValue As Boolean = True

		If (m_DataUsage = DataUsageEnum.DesiredOnly) OrElse _
		  (m_DataUsage = DataUsageEnum.InputOnly) OrElse _
		  (m_DataUsage = DataUsageEnum.InputAndDesired_NoOffset) Then
			m_DataUsage = DataUsageEnum.InputAndDesired_NoOffset

		Else
			returnValue = False

		End If

		Return returnValue
	End Function

	Public ReadOnly Property ID() As Int32
		Get
			Return m_TableID
		End Get
	End Property

	''' <summary>
	''' The default indexed property: table(processingType) reports whether the table takes part in
	''' that kind of pass. It starts from True, so the two empty cases and any unlisted type include
	''' the table. For example, a DesiredOnly table gives False for GenerateFunctionOutputs, and an
	''' output table gives False for PrescanInputsAndDesired.
	''' </summary>
	Default Public ReadOnly Property IncludedInProcessingType(processingType As clsDPProcessingData.ProcessingTypeEnum) As Boolean
		Get
			IncludedInProcessingType = True

			Select Case processingType
				Case clsDPProcessingData.ProcessingTypeEnum.GenerateFunctionOutputs
					IncludedInProcessingType = (m_DataUsage <> DataUsageEnum.DesiredOnly)

				Case clsDPProcessingData.ProcessingTypeEnum.GenerateOutputsAndCheckDesired

				Case clsDPProcessingData.ProcessingTypeEnum.PrescanInputsAndDesired
					IncludedInProcessingType = (Not IsForOutput)

				Case clsDPProcessingData.ProcessingTypeEnum.RecallDesiredAndOutputs
					IncludedInProcessingType = (m_DataUsage <> DataUsageEnum.InputOnly)

				Case clsDPProcessingData.ProcessingTypeEnum.RecallAllColumnsInDisplayOrder

			End Select

		End Get
	End Property

	Public ReadOnly Property IsForDesired() As Boolean
		Get
			Return (m_DataUsage = DataUsageEnum.DesiredOnly OrElse m_DataUsage = DataUsageEnum.InputAndDesired_NoOffset)
		End Get
	End Property

	Public ReadOnly Property IsForInput() As Boolean
		Get
			Return (m_DataUsage = DataUsageEnum.InputOnly OrElse m_DataUsage = DataUsageEnum.InputAndDesired_NoOffset)
		End Get
	End Property

	Public ReadOnly Property IsForOutput() As Boolean
		Get
			Return (m_DataUsage = DataUsageEnum.OutputGeneration OrElse m_DataUsage = DataUsageEnum.OutputRecall)
		End Get
	End Property

	Public ReadOnly Property IsOpen() As Boolean
		Get
			Return (m_DataWrapper IsNot Nothing)
		End Get
	End Property

	''' <summary>
	''' With the default inputsOnly True, only tables used for input can report end of data; an
	''' output table at EOF gives False unless inputsOnly is False. A table that is not open always
	''' gives False.
	''' </summary>
	Public ReadOnly Property IsPastEndOfData(Optional inputsOnly As Boolean = True) As Boolean
		Get
			Return ((Me.IsForInput OrElse (inputsOnly = False)) AndAlso (m_DataWrapper IsNot Nothing AndAlso m_DataWrapper.EOF))
		End Get
	End Property

	Public ReadOnly Property Name() As String
		Get
			Return m_TableName
		End Get
	End Property

	Public ReadOnly Property ReportString() As String
		Get
			Dim returnString As String = m_TableName
			If Me.IsForOutput Then returnString = returnString & " (for output)"
			Return returnString
		End Get
	End Property

	Public ReadOnly Property TableName() As String
		Get
			Return m_TableName
		End Get
	End Property

	''' <summary>
	''' This and the other row methods fail only when the table is not open; the wrapper's own
	''' outcome is not checked.
	''' </summary>
	Public Function AddNew() As Boolean
		Dim returnValue As Boolean = True

		If (m_DataWrapper IsNot Nothing) Then
			m_DataWrapper.AddNew()
		Else
			returnValue = False
		End If

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.AddNew", "", "")

		Return returnValue
	End Function

	''' <summary>
	''' For output generation, pending bulk rows are pushed before closing. The wrapper reference is
	''' dropped even when its Close fails, so IsOpen turns False either way; the times are reset
	''' only on success.
	''' </summary>
	Public Function Close() As Boolean
		Dim returnValue As Boolean = True

		If (m_DataWrapper IsNot Nothing) Then
			If (m_DataUsage = DataUsageEnum.OutputGeneration) Then
				'Per the DataWrapper's documentation, calling Update when not in a separate transaction or bulk change should have no effect
				'We encounter deadlock if the separate transaction is called when the original transaction has not been completed
				'	This should not happen here
				m_DataWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange, False, "")
			End If

			If (Not m_DataWrapper.Close) Then
				returnValue = False
			Else
				m_OpenUTCTime = #1/1/1900#
				m_LastUpdateUTCTime = #1/1/1900#
			End If

			m_DataWrapper = Nothing

		Else
			returnValue = False
		End If

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.Close", "", "")

		Return returnValue
	End Function

	Public Function Move(numRecords As Int32, Optional startEnum As Int32 = 0) As Boolean
		Dim returnValue As Boolean = True

		If (m_DataWrapper IsNot Nothing) Then
			m_DataWrapper.Move(numRecords, startEnum)
		Else
			returnValue = False
		End If

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.Move", "", "")

		Return returnValue
	End Function

	Public Function MoveNext() As Boolean
		Dim returnValue As Boolean = True

		If (m_DataWrapper IsNot Nothing) Then
			m_DataWrapper.MoveNext()
		Else
			returnValue = False
		End If

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.MoveNext", "", "")

		Return returnValue
	End Function

	''' <summary>
	''' Returns False without reopening when the table is already open. For an output table,
	''' openOutputsForWrite decides the lock type and also switches DataUsage between
	''' OutputGeneration and OutputRecall, which later governs whether Update is allowed. All other
	''' tables open read-only with no lock.
	''' </summary>
	Public Function Open(Optional ByVal openOutputsForWrite As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim returnValue As Boolean = True

		If (m_DataWrapper Is Nothing) Then
			'Create a datawrapper for this table
			Dim lockType As clsDPDataSetWrapper.LockTypeEnum = clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock
			If (m_DataUsage = DataUsageEnum.OutputGeneration) OrElse (m_DataUsage = DataUsageEnum.OutputRecall) Then
				If openOutputsForWrite Then
					lockType = clsDPDataSetWrapper.LockTypeEnum.InsertOnly
					m_DataUsage = DataUsageEnum.OutputGeneration
				Else
					m_DataUsage = DataUsageEnum.OutputRecall
				End If
			End If

			' connection is passed ByRef, so the call may hand back the connection it used for the
			' caller to share.
			m_DataWrapper = g_DBAccess.GetDataSetWrapper(QueryStringForData, connection, lockType, 30, True, False)

			If (m_DataWrapper Is Nothing) Then
				returnValue = False

			Else
				m_OpenUTCTime = Date.UtcNow
				m_DataWrapper.BulkChangeRowsPerUpdate = ROWS_PER_UPDATE

			End If

		Else
			returnValue = False
		End If

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.Open", "", "")

		Return returnValue
	End Function

	''' <summary>
	''' Selects every column and row of the table, using the stored table name unchanged.
	''' </summary>
	Protected Function QueryStringForData() As String
		Dim returnString As String = "SELECT * FROM " & m_TableName

		Return returnString
	End Function

	''' <summary>
	''' A null column yields 0.0 with valueIsNull True. A Date is converted to its OLE Automation
	''' number, whole days plus the time as a fraction, so 6 pm adds 0.75. Anything else goes
	''' through CDbl, and a value that cannot convert throws, which is caught and returned as False.
	''' </summary>
	Public Function ReadColumnValue(columnName As String, ByRef value As Double, ByRef valueIsNull As Boolean) As Boolean
		Dim returnValue As Boolean = True

		Try
			If (m_DataWrapper IsNot Nothing) Then
				If (CBool(m_DataWrapper.ValueIsNull(columnName))) Then
					value = 0.0
					valueIsNull = True

				Else
					valueIsNull = False
					If (TypeOf m_DataWrapper.Value(columnName) Is Date) Then
						Dim tempDate As Date = CDate(m_DataWrapper.Value(columnName))
						value = tempDate.ToOADate
					Else
						value = CDbl(m_DataWrapper.Value(columnName))
					End If

				End If

			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = False
		End Try

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.ReadColumnValue", "", "")

		Return returnValue
	End Function

	''' <summary>
	''' Valid only for an open OutputGeneration table. Within five seconds of Open, it updates the
	''' current row as part of the bulk change. Once five or more seconds have passed, for example
	''' at 5.0 s, it instead closes the table, which flushes the bulk change, and reopens it for
	''' writing, which resets the open time; no single-row update is issued in that call.
	''' </summary>
	Public Function Update(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim returnValue As Boolean = True

		Dim errorMessage As String = ""

		Try
			If (m_DataUsage = DataUsageEnum.OutputGeneration) AndAlso (m_DataWrapper IsNot Nothing) Then
				If (m_OpenUTCTime = #1/1/1900#) Then
					returnValue = False
					errorMessage = "OpenTime not set."

				Else
					If (Date.UtcNow.Subtract(m_OpenUTCTime).TotalSeconds >= OUTPUT_TRANSACTION_LIMIT_SECONDS) Then

						'We're at the end of a transction. Close the dataset to force it to update, then reopen.
						If (Not Close()) Then
							returnValue = False
							errorMessage = "Close failed."
						ElseIf (Not Open(True, connection)) Then
							returnValue = False
							errorMessage = "Reopen failed."
						End If

					Else

						m_DataWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange, False, "")
						m_LastUpdateUTCTime = Date.UtcNow	'Record this update so we don't time out from idling

					End If

				End If

			Else
				If (m_DataUsage <> DataUsageEnum.OutputGeneration) Then
					returnValue = False
					errorMessage = "Data usage = " & CStr(m_DataUsage)

				Else
					returnValue = False
					errorMessage = "Datawrapper unset."

				End If

			End If

		Catch ex As Exception
			returnValue = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

		End Try

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.Update", errorMessage, "")

		Return returnValue
	End Function

	''' <summary>
	''' Null requests are written as database nulls. A NaN or infinite value is also written as null
	''' but returns False, so the caller learns that the value was not stored. value is ByRef but is
	''' never changed.
	''' </summary>
	Public Function WriteColumnValue(columnName As String, ByRef value As Double, ByRef valueIsNull As Boolean) As Boolean
		Dim returnValue As Boolean = True

		Try
			If (m_DataWrapper IsNot Nothing) Then
				If (valueIsNull) Then
					m_DataWrapper.SetValueToNull(columnName)

				ElseIf (Double.IsNaN(value) OrElse Double.IsInfinity(value)) Then
					m_DataWrapper.SetValueToNull(columnName)
					returnValue = False

				Else
					m_DataWrapper.Value(columnName) = value

				End If

			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		General_GenerateFailMessage(returnValue, "ProcessingDataTable.WriteColumnValue", "", "")

		Return returnValue
	End Function

End Class
