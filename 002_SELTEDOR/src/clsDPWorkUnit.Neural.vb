' Drives the neural stages of a work unit: it prepares desired-output statistics, combines
' per-segment leave-N-out subtask networks into one combined model, runs network recall and
' sensitivity over the processed data, and reacts to each training epoch.
' PerformWork_Neural_SubtaskCombiner opens a database connection and hands it to the leave-N-out
' pipeline. That pipeline runs its steps strictly in order (verify columns, load the task, create
' the combined model, set desired statistics, select inputs, merge segments, copy best weights)
' and stops at the first failure. Input selection loads each segment's chosen subtask output
' columns into m_Data as consecutive blocks, and merging reads them back by block offset, so the
' two steps share that column layout. Recall and sensitivity use m_CSWNetwork in double precision
' only, and most methods report failure through GenerateFailMessage only when no stop has been
' requested.
Partial Friend Class clsDPWorkUnit
	Inherits clsDPCalculationObject

#Region "Member Variables"

	' If this is set to true, we are in some sort of heavy CPU
	' task, ie actually running the network.  If this is true,
	' the processing loop must be set to call the Heavy CPU
	' section every x iterations...

#End Region ' Member Variables

#Region "Public Functions"

	''' <summary>
	''' Makes sure every desired column has single-pass statistics, prescanning m_Data once if any
	''' column lacks them. It then copies each column's standard deviation, minimum and maximum for
	''' every allocation set from Training through Break into the neural output settings, numbering
	''' columns from 1 in DesiredColumns order. A failure on one column or set does not stop the
	''' loops; later columns are still processed and only the last error message is kept.
	''' </summary>
	Public Function PerformWork_Neural_SetOutputNeuralDesiredStatistics(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""
		Dim bNeedPrescan As Boolean = False
		Dim iColumnIndex As Integer

		' One column below the statistics state is enough to need a prescan, so the search stops
		' at the first such column.
		For Each objColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns

			If objColumn.State < clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable Then
				bNeedPrescan = True
				Exit For
			End If
		Next objColumn

		If bNeedPrescan = True Then
			If m_Data.PrescanData(threadController, connection) = False Then
				bRetVal = False
				strErrorMessage = "Prescan data failed."
			End If
		End If

		' Set the desired statistics
		If bRetVal = True Then
			iColumnIndex = 1
			For Each objColumn As clsDPProcessingDataColumn In m_Data.DesiredColumns

				' Checked again because the prescan may not have raised every column to the needed
				' state.
				If objColumn.State < clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable Then
					bRetVal = False
					strErrorMessage = "Could not get standard deviation of desired."
				Else
					Dim iSet As clsDPDataAllocation.DataAllocationSetEnum
					' Walks every enum value from Training to Break inclusive, so each allocation
					' set in that range gets its own statistics.
					For iSet = clsDPDataAllocation.DataAllocationSetEnum.Training To clsDPDataAllocation.DataAllocationSetEnum.Break
						If m_Data.SetOutputNeuralDesiredStatistics(iColumnIndex, objColumn.Statistics_StandardDeviation(iSet, connection), objColumn.Statistics_MinValue(iSet, connection), objColumn.Statistics_MaxValue(iSet, connection), iSet, connection) = False Then
							bRetVal = False
							strErrorMessage = "Could not set neural desired statistics."
						End If
					Next
				End If
				' Advanced even after a failed column, so later columns keep their 1-based
				' position.
				iColumnIndex += 1
			Next objColumn

		End If

		' Passes success when the method succeeded or a stop was requested, so a failure caused by
		' stopping is not reported as an error.
		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' Opens a connection if none is open yet, runs the leave-N-out combiner on it, and closes it
	''' again only if this method opened it. An exception becomes a False result with an exception
	''' message.
	''' </summary>
	Public Function PerformWork_Neural_SubtaskCombiner(ByVal threadController As clsDPThreadController) As Boolean

		Dim perfObj As clsDPDatabaseConnectionWrapper
		Dim bCloseOnExit As Boolean
		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		perfObj = Nothing

		bCloseOnExit = False
		If Database_OpenConnectionIfNeeded(perfObj, bCloseOnExit, True, True, "", 0) = True Then

			Try

				' Either allocation type is routed to the leave-N-out combiner; the routines it
				' calls check AllocationType themselves where their behaviour differs.
				If DataAllocation(perfObj).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
					bRetVal = PerformWork_Neural_SubtaskCombiner_LeaveNOut(threadController, perfObj)
				Else
					bRetVal = PerformWork_Neural_SubtaskCombiner_LeaveNOut(threadController, perfObj)
				End If
			Catch ex As Exception
				bRetVal = False
				strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection3", "")
			Finally
				' Runs whether or not the combiner threw, so a connection opened here is closed
				' even after an exception.
				Database_CloseConnectionIfNeeded(perfObj, bCloseOnExit, True)
				perfObj = Nothing
			End Try

		Else
			bRetVal = False
			strErrorMessage = "Could not get connection."
			m_HaveLocalGeneralError = True
		End If

		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' The ElseIf chain runs each step only if every earlier one succeeded, and the first failing
	''' step sets the message. Input selection must come before merging, because merging reads its
	''' outputs from the input columns that selection loads.
	''' </summary>
	Public Function PerformWork_Neural_SubtaskCombiner_LeaveNOut(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		If VerifyColumns(False, True, True, connection) = False Then
			bRetVal = False
			strErrorMessage = "Verify columns failed."

		ElseIf Storage_LoadTask(connection) = False Then
			bRetVal = False
			strErrorMessage = "Could not load task entry."

		ElseIf m_Data.CreateModelForTask(m_Task, clsDPModel.ModelTypeEnum.CombinedSegments, connection) = False Then
			bRetVal = False
			strErrorMessage = "Could not create model entry."

		ElseIf Me.PerformWork_Neural_SetOutputNeuralDesiredStatistics(threadController, connection) = False Then
			bRetVal = False
			strErrorMessage = "Set output neural desired failed."

		ElseIf PerformWork_Neural_SubtaskCombiner_LeaveNOut_SelectInputs(connection) = False Then
			bRetVal = False
			strErrorMessage = "Could not select inputs."

		ElseIf PerformWork_Neural_SubtaskCombiner_LeaveNOut_MergeSegments(threadController, connection) = False Then
			bRetVal = False
			strErrorMessage = "Could not merge segments."

		ElseIf PerformWork_Neural_SubtaskCombiner_LeaveNOut_CopyBestWeights(connection) = False Then
			bRetVal = False
			strErrorMessage = "Could not get best weights."

		End If

		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' Compares the training passes that follow the segment passes, keeps the one whose model
	''' scores highest on the set used for training-pass selection, and copies that model's weight
	''' string into the task's model stored under pass 0. It returns False if any model in the range
	''' is missing or the copy fails.
	''' </summary>
	Public Function PerformWork_Neural_SubtaskCombiner_LeaveNOut_CopyBestWeights(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim dBestScore As Double
		Dim dScore As Double
		Dim iBestTraining As Integer
		Dim iMaxTraining As Integer
		Dim iMinTraining As Integer
		Dim iPass As Integer
		Dim objCombinedModel As clsDPModel
		Dim objSourceModel As clsDPModel
		Dim bRetVal As Boolean = True

		If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
			' With 5 segments and 3 passes per iteration, iMinTraining is 16 and iMaxTraining 18;
			' other allocation types compare passes 1 to TrainingPassesPerIteration.
			iMinTraining = DataAllocation(Nothing).LeaveNOutSegments * DataAllocation(Nothing).TrainingPassesPerIteration + 1

		Else
			iMinTraining = 1
		End If
		iMaxTraining = iMinTraining + DataAllocation(Nothing).TrainingPassesPerIteration - 1

		iBestTraining = iMinTraining
		dBestScore = 0.0

		' With one pass per iteration the range holds a single pass, so no scores are fetched and
		' that pass is used directly.
		If iMinTraining < iMaxTraining Then
			For iPass = iMinTraining To iMaxTraining
				objSourceModel = Database_ModelForTaskID(m_TaskID, iPass, connection)
				If objSourceModel Is Nothing = False Then
					dScore = objSourceModel.ScoreForAllocationSet(DataAllocation(Nothing).DataAllocationSetForTrainingPassSelection, "", connection)
					' Strictly greater, starting from 0: ties keep the earlier pass, and if no
					' score exceeds 0 the first pass in the range is kept.
					If dScore > dBestScore Then
						dBestScore = dScore
						iBestTraining = iPass
					End If
				Else
					' Failed to find a model in the database!
					bRetVal = False
				End If
			Next iPass
		End If

		' A model missing anywhere in the range fails the method here, even though a best pass was
		' found.
		If iBestTraining > 0 AndAlso bRetVal = True Then
			objSourceModel = Database_ModelForTaskID(m_TaskID, iBestTraining, connection)
			If objSourceModel Is Nothing = False Then

				' Pass number 0 identifies the model that receives the copied weights.
				objCombinedModel = Database_ModelForTaskID(m_TaskID, 0, connection)
				If objCombinedModel Is Nothing = False Then
					bRetVal = objCombinedModel.SetWeightString(objSourceModel.WeightString(Nothing), connection)
				Else
					bRetVal = False
				End If
			Else
				bRetVal = False
			End If
		Else
			bRetVal = False
		End If

		Return bRetVal

	End Function

	''' <summary>
	''' Builds each data row's combined output by taking, from the inputs SelectInputs loaded, the
	''' block of columns produced by the subtask whose segment covers that row. It then writes the
	''' row through m_Data. Every TestingSetRows non-set-aside rows move the row counter on to the
	''' next subtask, while set-aside rows use the extra block after the last segment.
	''' FinalizeModelStatistics runs only when every row was written without error or stop request.
	''' </summary>
	Public Function PerformWork_Neural_SubtaskCombiner_LeaveNOut_MergeSegments(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
			m_Data.OverrideDataAllocationForLeaveNOut = True
		End If

		If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.GenerateOutputsAndCheckDesired, connection) = True Then

			Try
				' For each row
				' Put the row out

				If m_Data.HaveInputDataPastEndOfData(strErrorMessage) = True Then
					bRetVal = False
					strErrorMessage = "Missing data: " & strErrorMessage
				Else

					' If we are doing leave-N-out, then each segment of the test set
					' will be evaluated once as an independent test set on the network
					' trained with that segment 'set aside.'

					' Thus, we will calculate the outputs at the current row on average
					' LeaveNOutSegments times, with a different absolute subtask being
					' called to generate each set of results.

					' We are assuming that each segment of the test set is the same
					' length.

					' To facilitate our copy and paste algorithm, we will set up
					' the segment length (iSegmentLength) and the number of paste
					' iterations (iPasteIterations).  One of these iterations will
					' require less than the standard segment length, so we will set
					' up an index (iLastRowsiteration) on which we will extract
					' fewer rows and copy them to the next segment (the first segment
					' if we are wrapping).

					' Use straight integer/math logic.

					Dim iLastRowsIteration As Integer = 0
					Dim iSegmentLength As Integer = CType(DataAllocation(Nothing).TestingSetRows, Integer)
					' Rows covered if every segment were full, e.g. 4 segments of 10 rows give 40.
					Dim iPasteIterations As Integer = DataAllocation(Nothing).LeaveNOutSegments * iSegmentLength
					Dim iExtraRows As Integer
					Dim iNonExtraSegments As Integer

					' Check if we have extra rows because our data is from a live
					' system and we may not have an even division of segments due to
					' alignment of the segment length with an arbitrary end-of-data position.
					' We just want the last few rows to be put into the unused segments,
					' effectively leaving the remainder of the final segments set aside

					If iPasteIterations > DataAllocation(Nothing).TotalAvailableRows Then
						' With 4 segments of 2 rows (8) and 5 available rows, iExtraRows is 3 and
						' iNonExtraSegments 1. Since 3 ≥ 2, iLastRowsIteration becomes 2, and the
						' segment length drops by one when the counter reaches subtask 2. When
						' iExtraRows is below the segment length, iLastRowsIteration stays 0 and
						' never matches a subtask number.
						iExtraRows = CType(iPasteIterations - DataAllocation(Nothing).TotalAvailableRows, Integer)
						iNonExtraSegments = DataAllocation(Nothing).LeaveNOutSegments - iExtraRows
						If iExtraRows >= iSegmentLength Then
							iLastRowsIteration = iNonExtraSegments + 1
						End If
					End If

					' Our strategy will be to have a counter for testing sets.
					' Each batch of testing sets will have a new subtask used
					' as the estimator.  The counter will need to get passed into
					' the read training data method to set the data allocation for
					' that row.

					Dim iSubtaskRowNumber As Integer = 1
					Dim objOutputs() As Double
					Dim iOutputIndex As Integer
					Dim iNumberOfOutputs As Integer
					Dim iSubtaskNumber As Integer = 1
					' iSubtaskOutput counts every row from 0 and is the row number given to
					' DataAllocationSetForRow. iSubtaskNumber and iSubtaskRowNumber track the
					' current segment and the 1-based position within it.
					Dim iSubtaskOutput As Long = 0


					iNumberOfOutputs = NumberOfDesired(Nothing)

					' Sized to NumberOfDesired, which is also the width of each subtask's block of
					' input columns.
					ReDim objOutputs(iNumberOfOutputs - 1)


					' Stops at end of data, on the first failure, or on a stop request; a stop
					' leaves bRetVal True here but later skips FinalizeModelStatistics.
					While (m_Data.HaveInputDataPastEndOfData("") = False) AndAlso (bRetVal = True) AndAlso (threadController.StopRequested = False)

						If m_Data.ReadInputData_OneRow(connection) = False Then
							bRetVal = False
							strErrorMessage = "ReadInputData_OneRow failed."
						Else

							Dim iCallingSegment As Integer

							' If we are doing a live system train, then all rows
							' between 1 and TotalAvailableRows are part of the dataset.
							' Rows beyond TotalAvailableRows are only here because
							' we are using historical data.

							If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut AndAlso _
								 DataAllocation(Nothing).DataAllocationSetForRow(iSubtaskOutput, 0, 0, False, connection) = clsDPDataAllocation.DataAllocationSetEnum.SetAside Then
								' Set-aside rows read the extra block after the LeaveNOutSegments
								' segment blocks, the one SelectInputs adds when
								' TotalAvailableRows is below TotalRows.
								iCallingSegment = DataAllocation(Nothing).LeaveNOutSegments + 1
							Else
								' Outside leave-N-out the counters below never advance, so every
								' row reads the first block.
								iCallingSegment = iSubtaskNumber
							End If

							' Block layout: with 2 outputs and calling segment 3, outputs 0 and 1
							' come from input values 5 and 6.
							For iOutputIndex = 0 To iNumberOfOutputs - 1
								' Output columns start from 1 once we are done with inputs
								objOutputs(iOutputIndex) = m_Data.CurrentInputValue(1 + iOutputIndex + (iCallingSegment - 1) * iNumberOfOutputs)
							Next

							If m_Data.SetCurrentOutputDataArray(objOutputs, True, connection) = False Then
								bRetVal = False
								strErrorMessage = "SetCurrentOutputDataArray failed."
							End If

							' Only bump the subtask row number if we are not in the
							' SetAside.

							If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut AndAlso _
								 DataAllocation(Nothing).DataAllocationSetForRow(iSubtaskOutput, 0, 0, False, connection) <> clsDPDataAllocation.DataAllocationSetEnum.SetAside Then
								iSubtaskRowNumber += 1
								' Moves on once the current segment is full; the check against
								' LeaveNOutSegments keeps iSubtaskNumber from going more than one
								' past the last segment.
								If iSubtaskRowNumber > iSegmentLength AndAlso iSubtaskNumber <= DataAllocation(Nothing).LeaveNOutSegments Then
									iSubtaskNumber += 1
									iSubtaskRowNumber = 1
									If iSubtaskNumber = iLastRowsIteration Then
										iSegmentLength -= 1
									End If
								End If
							End If

							' Incremented for every row, set aside or not, so the allocation
							' lookups stay aligned with the data position.
							iSubtaskOutput += 1

							If bRetVal = True Then
								If m_Data.WriteOutputData_OneRow(connection) = False Then
									bRetVal = False
									strErrorMessage = "WriteOutputData_OneRow failed."
								End If
							End If

							If bRetVal = True Then
								If m_Data.AdvanceCurrentRow() = True Then
									' Progress here spans the whole range, unlike recall, which
									' maps it into a band.
									If UpdatePercentComplete(m_Data.CurrentRowPercent, connection) = False Then
										bRetVal = False
										strErrorMessage = "UpdatePercentComplete failed."
									End If
								Else
									bRetVal = False
									strErrorMessage = "AdvanceCurrentRow failed."
								End If
							End If
						End If

					End While

				End If
			Catch ex As Exception
				bRetVal = False
				strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

			Finally
				' CloseData is told whether the pass finished successfully and unstopped. A close
				' failure only replaces the message when nothing failed earlier, so the first
				' cause is kept.
				If m_Data.CloseData(bRetVal = True AndAlso threadController.StopRequested = False, True, connection) = False Then
					If bRetVal = True Then
						strErrorMessage = "Could not close data files."
						bRetVal = False
					End If
				End If
			End Try

		Else
			bRetVal = False
			strErrorMessage = "Could not open data files."
		End If

		' A stop request makes the method return False, but the fail message below is suppressed
		' for it.
		If bRetVal = True AndAlso threadController.StopRequested = False Then
			If m_Data.FinalizeModelStatistics(connection) = False Then
				bRetVal = False
				strErrorMessage = "FinalizeModelStatistics failed."
			End If
		Else
			bRetVal = False
		End If

		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' Chooses one training pass per segment and loads that pass's subtask output columns as
	''' m_Data's inputs, segment by segment, so input block k holds segment k's outputs as
	''' MergeSegments expects. Passes are numbered 1 to iMaxSegment × TrainingPassesPerIteration and
	''' mapped to segments by the data allocation. When a segment has several passes, the one whose
	''' model scores highest on the training-pass selection set wins.
	''' </summary>
	Public Function PerformWork_Neural_SubtaskCombiner_LeaveNOut_SelectInputs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		Try
			Dim iMaxSegment As Integer
			Dim iSegment As Integer
			Dim dScores() As Double
			Dim strMessage As String
			Dim iOptimalTrainingPasses() As Integer
			Dim iCurSubtaskPass As Integer
			Dim iTargetSegmentID As Integer
			Dim objModel As clsDPModel
			Dim dScore As Double
			Dim strQuery As String
			Dim objData As clsDPDataSetWrapper
			Dim iColumnIndex As Integer

			' Select the best neural network for each segment
			iMaxSegment = DataAllocation(connection).LeaveNOutSegments
			' Adds an extra segment when only part of the rows is available; it holds the outputs
			' used later for set-aside rows.
			If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut AndAlso DataAllocation(Nothing).TotalAvailableRows < DataAllocation(Nothing).TotalRows Then
				iMaxSegment += 1
			End If
			strMessage = ""

			' Arrays are indexed 1 to iMaxSegment; element 0 is unused.
			ReDim iOptimalTrainingPasses(iMaxSegment)
			ReDim dScores(iMaxSegment)

			' Initialize
			For iSegment = 1 To iMaxSegment
				iOptimalTrainingPasses(iSegment) = 0
				dScores(iSegment) = 0.0
			Next iSegment

			' For each subtask pass
			For iCurSubtaskPass = 1 To (iMaxSegment * DataAllocation(Nothing).TrainingPassesPerIteration)

				' Outside leave-N-out every pass routes to segment 1.
				iTargetSegmentID = 1
				If DataAllocation(Nothing).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
					iTargetSegmentID = DataAllocation(Nothing).LeaveNOutSegmentForSubtaskNumber(iCurSubtaskPass)
				End If

				If iTargetSegmentID <= iMaxSegment Then
					' If we only have one training pass, don't waste time retrieving the
					' actual scores.

					If DataAllocation(Nothing).TrainingPassesPerIteration > 1 Then

						objModel = Database_ModelForTaskID(m_TaskID, iCurSubtaskPass, connection)

						If objModel Is Nothing = False Then
							dScore = objModel.ScoreForAllocationSet(DataAllocation(Nothing).DataAllocationSetForTrainingPassSelection, strMessage, connection)
							' Strict comparison from 0 means a segment whose scores are all 0 or
							' below keeps pass 0, which ends in "No subtask selected" below.
							If dScore > dScores(iTargetSegmentID) Then
								dScores(iTargetSegmentID) = dScore
								iOptimalTrainingPasses(iTargetSegmentID) = iCurSubtaskPass
							End If
						Else
							bRetVal = False
							strErrorMessage = "Could not get model for task ID #" & m_TaskID & "."
						End If
					Else
						' With one pass per iteration, the last pass routed to a segment is taken
						' without loading or scoring models.
						iOptimalTrainingPasses(iTargetSegmentID) = iCurSubtaskPass
					End If
				Else
					bRetVal = False
					strErrorMessage = "Tried to route to segment #" & iTargetSegmentID & " when " & iMaxSegment & " needed."
				End If
			Next iCurSubtaskPass

			' Cleared before any table is added, so the inputs consist of the blocks added below
			' in segment order.
			If m_Data.ClearInputs() = False Then
				bRetVal = False
				strErrorMessage = "Could not clear data inputs."
			End If

			' Now with the correct training passes, need to route the subtask
			' output table to the model outputs.

			For iSegment = 1 To iMaxSegment
				If iOptimalTrainingPasses(iSegment) > 0 Then
					strQuery = clsDPTaskColumn.QueryStringForSubtaskOutput(m_TaskID, iOptimalTrainingPasses(iSegment), 0)
					If strQuery <> "" Then

						objData = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
						If objData Is Nothing = False Then
							Try
								iColumnIndex = 0
								' Each returned row describes one output column of the chosen
								' subtask and becomes one input table, in query order.
								Do While objData.EOF = False
									iColumnIndex += 1

									If m_Data.AddInputTable(New clsDPTaskColumn(objData), connection) = False Then
										bRetVal = False
										strErrorMessage = "Could not add processing table."
									End If

									objData.MoveNext()
								Loop
								If bRetVal = True Then
									' Every segment must contribute exactly NumberOfDesired
									' columns, or the block offsets used when merging would not
									' line up.
									If iColumnIndex <> NumberOfDesired(Nothing) Then
										strErrorMessage = "Expected " & NumberOfDesired(Nothing) & " outputs, found " & iColumnIndex & " using " & strQuery
										bRetVal = False
									End If
								End If
							Catch ex As Exception
								bRetVal = False
								strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
							Finally
								' In Finally so the data set is closed even when adding a table
								' throws.
								objData.Close()
								objData = Nothing
							End Try
						Else
							bRetVal = False
							strErrorMessage = "Could not access columns: " & g_DBAccess.GetLastError("")
						End If
					Else
						bRetVal = False
						strErrorMessage = "Could not get column query."
					End If
				Else
					bRetVal = False
					strErrorMessage = "No subtask selected for segment."
				End If
			Next
		Catch ex As Exception
			bRetVal = False
			strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
		End Try

		' Unlike the other steps, any failure here is reported, whether or not a stop was
		' requested.
		GenerateFailMessage(bRetVal, System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' Runs the trained network over every data row: it reads each row's inputs, gets the
	''' double-precision response for one pattern, stores it as the row's outputs and writes the
	''' row. It stops at the first failure or stop request, and a network not using doubles fails on
	''' the first row read.
	''' </summary>
	Public Function PerformWork_Neural_CSWDLL_RecallAndStatistics(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.GenerateOutputsAndCheckDesired, connection) = True Then

			Try
				' For each row
				' Put the row out

				If m_Data.HaveInputDataPastEndOfData(strErrorMessage) = True Then
					bRetVal = False
					strErrorMessage = "Missing data: " & strErrorMessage
				Else
					Dim dOutputs() As Double
					Dim iCSWRetVal As Integer
					ReDim dOutputs(m_Data.NumberOfDesired - 1)

					While (m_Data.HaveInputDataPastEndOfData("") = False) AndAlso (bRetVal = True) AndAlso (threadController.StopRequested = False)

						If m_Data.ReadInputData_OneRow(connection) = False Then
							bRetVal = False
							strErrorMessage = "ReadInputData_OneRow failed."
						Else
							iCSWRetVal = -1
							If m_CSWNetwork.UseDoubles = True Then
								' Asks for one pattern; any return code other than 0 counts as
								' failure.
								iCSWRetVal = m_CSWNetwork.GetResponse_Double(1, m_Data.CurrentInputDataArray, dOutputs)
								If iCSWRetVal <> 0 Then
									bRetVal = False
									strErrorMessage = "Recall failed."
								Else
									If m_Data.SetCurrentOutputDataArray(dOutputs, True, connection) = False Then
										strErrorMessage = "SetCurrentOutputDataArray failed."
										bRetVal = False
									End If
								End If
							Else
								bRetVal = False
								strErrorMessage = "Singles not supported."
							End If

							If bRetVal = True Then
								If m_Data.WriteOutputData_OneRow(connection) = False Then
									bRetVal = False
									strErrorMessage = "WriteOutputData_OneRow failed."
								End If
							End If

							If bRetVal = True Then
								If m_Data.AdvanceCurrentRow() = True Then
									' Maps row progress into the 50%–90% band of the task, e.g.
									' halfway through the rows reports 0.5 × 0.4 + 0.5 = 0.7.
									If UpdatePercentComplete(m_Data.CurrentRowPercent * 0.4# + 0.5#, connection) = False Then
										bRetVal = False
										strErrorMessage = "UpdatePercentComplete failed."
									End If
								Else
									bRetVal = False
									strErrorMessage = "AdvanceCurrentRow failed."
								End If
							End If
						End If

					End While

				End If
			Catch ex As Exception
				bRetVal = False
				strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

			Finally
				If m_Data.CloseData(bRetVal = True AndAlso threadController.StopRequested = False, True, connection) = False Then
					If bRetVal = True Then
						strErrorMessage = "Could not close data files."
						bRetVal = False
					End If
				End If
			End Try
		Else
			bRetVal = False
			strErrorMessage = "Could not open data files."
		End If

		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

	''' <summary>
	''' Measures how strongly each network output responds to each input over the training rows and
	''' records, per input column, two normalised contributions for every output column. It holds
	''' the thread controller's heavy CPU section for the whole computation and releases it in
	''' Finally. m_WaitingForHeavyCPUSection is True only while the request for that section is
	''' pending.
	''' </summary>
	Protected Function PerformWork_Neural_ExternalSensitivity(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal overrideTrainingRows As Integer = 0) As Boolean

		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		m_WaitingForHeavyCPUSection = True
		If threadController.RequestStartHeavyCPU(True) = True Then
			Try
				m_WaitingForHeavyCPUSection = False

				If bRetVal = True Then
					Dim iCSW_RetVal As Integer
					Dim iNumInputs As Integer
					Dim dSensitivity() As Double
					Dim iOutputIndex As Integer
					Dim iInputIndex As Integer
					Dim dMaxSensitivity As Double
					Dim dSumSensitivity As Double
					Dim objCol_Input As clsDPProcessingDataColumn
					Dim objCol_Output As clsDPProcessingDataColumn
					Dim dInputContribution As Double
					Dim dOutputContribution As Double

					threadController.SetStatusText("Evaluate " & ReportString, "", clsDPThreadController.StateEnum.Running)

					iCSW_RetVal = -1
					iNumInputs = Me.NumberOfInputs(Nothing)
					If m_CSWNetwork.UseDoubles = True Then
						' Flat array with one block of iNumInputs values per output: the entry for
						' input i and output o is at i + o × iNumInputs.
						ReDim dSensitivity(iNumInputs * NumberOfDesired(Nothing) - 1)

						' The row count comes from the training set, with overrideTrainingRows
						' passed on so a caller can change it.
						iCSW_RetVal = m_CSWNetwork.GetSensitivity_Double(Me.NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection, overrideTrainingRows), m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Input), dSensitivity, 0.1)
						If iCSW_RetVal <> 0 Then
							bRetVal = False
							strErrorMessage = "Sensitivity failed with return code: " & iCSW_RetVal
						Else
							iOutputIndex = 0
							For Each objCol_Output In m_Data.OutputColumns
								dMaxSensitivity = 0.0
								dSumSensitivity = 0.0

								' First, find the maximum sensitivities so we can scale for our values
								For iInputIndex = 0 To iNumInputs - 1

									' Sometimes awkward values end up in a volatile environment.  NaN < 0 = False.
									If Double.IsNaN(dSensitivity(iInputIndex + iOutputIndex * iNumInputs)) = True OrElse Double.IsInfinity(dSensitivity(iInputIndex + iOutputIndex * iNumInputs)) = True Then
										' Zeroed so a bad value neither enters the sum nor wins
										' the maximum.
										dSensitivity(iInputIndex + iOutputIndex * iNumInputs) = 0
									End If

									dSumSensitivity += dSensitivity(iInputIndex + iOutputIndex * iNumInputs)

									If dSensitivity(iInputIndex + iOutputIndex * iNumInputs) > dMaxSensitivity Then
										dMaxSensitivity = dSensitivity(iInputIndex + iOutputIndex * iNumInputs)
									End If
								Next iInputIndex

								iInputIndex = 0
								' Walks InputColumns with iInputIndex counted alongside, so the
								' column order is assumed to match the network's input order in
								' the flat array.
								For Each objCol_Input In m_Data.InputColumns

									dInputContribution = 1.0
									dOutputContribution = 1.0

									' If we have a valid maximum, then scale them
									If dMaxSensitivity > 0.0 Then
										' Relative to the most sensitive input: sensitivities 2, 6
										' and 2 give 0.33, 1 and 0.33.
										dOutputContribution = dSensitivity(iInputIndex + iOutputIndex * iNumInputs) / dMaxSensitivity
									End If
									If dSumSensitivity > 0.0 Then
										' Share of the total: the same 2, 6 and 2 give 0.2, 0.6
										' and 0.2. When the sum or maximum is not positive, the
										' value stays 1.0.
										dInputContribution = dSensitivity(iInputIndex + iOutputIndex * iNumInputs) / dSumSensitivity
									End If

									If objCol_Input.AddNeuralOutputContribution(CType(objCol_Output.ExperimentColumnID, Integer), objCol_Output.ScoreMultiplier_Neural("", connection), dInputContribution, dOutputContribution, connection) = False Then
										bRetVal = False
										strErrorMessage = "AddNeuralContribution failed."
									End If

									iInputIndex += 1
								Next objCol_Input
								iOutputIndex += 1
							Next objCol_Output
						End If
					Else
						bRetVal = False
						strErrorMessage = "Sensitivity not supported for single-precision DLL."
					End If

				End If

			Catch ex As Exception
				bRetVal = False
				strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "heavyCPU", "")
			Finally
				' Only reached after the section was acquired, so a refused request never releases
				' it.
				threadController.ReleaseHeavyCPU()
			End Try
		Else
			bRetVal = False
			m_WaitingForHeavyCPUSection = False
			m_HaveLocalGeneralError = True
			strErrorMessage = "Could not lock heavy CPU section."
		End If

		GenerateFailMessage(Not (bRetVal = False AndAlso threadController.StopRequested = False), System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")

		Return bRetVal

	End Function

#End Region ' Public Functions

#Region "Callbacks"

	''' <summary>
	''' Called at the end of each training epoch; it updates progress, applies the early-stopping
	''' rule, yields the heavy CPU section, and returns nonzero to ask training to stop. Exceptions
	''' are caught, so none propagate back into the network's training loop.
	''' </summary>
	Public Function HandleOnEpochEnded(ByVal networkPtr As IntPtr) As Integer

		Dim iRetVal As Integer
		Dim bCalculateTermination As Boolean = False
		Dim bRetVal As Boolean = True
		Dim strErrorMessage As String = ""

		Try

			If m_CSWNetwork Is Nothing = False Then

				Dim iEpoch As Integer

				iEpoch = m_CSWNetwork.GetNumberOfEpochsTrained

				' Logs GPU memory once, on the first epoch, and only with the accelerator active
				' in ND mode; a failed query shows as RC=F.
				If iEpoch = 1 AndAlso m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive AndAlso Engine_InNDMode() = True Then
					Dim bHaveMemInfo As Boolean
					Dim iFreeMem As Integer = 0
					Dim iTotalMem As Integer = 0

					' Get GPU mem info
					bHaveMemInfo = m_CSWNetwork.GetGPUMemInfo(iFreeMem, iTotalMem)

					GenerateMessage("ND: GPU: " & FileSystem_ExtractFileNameFromFilePath(m_ProcessingDefinition.ProcessingFileName, True) & ", Epoch #1" & ", RC=" & IIf(bHaveMemInfo = True, "T", "F") & ", FM=" & iFreeMem & ", TM=" & iTotalMem, clsDPMessage.MessageSeverity.Severity_Debug_Info, True)
				End If

				If m_Callback_MaxEpochs > 0 Then
					' Maps epoch progress into the 10%–50% band, e.g. epoch 50 of 200 reports 0.25
					' × 0.4 + 0.1 = 0.2.
					Dim dCurPercent As Double = CType(iEpoch, Double) / CType(m_Callback_MaxEpochs, Double)

					' Reserve 10% at start of progress and 40% of progress for stopping due to other limits.
					If UpdatePercentComplete(dCurPercent * 0.4# + 0.1#, Nothing) = False Then
						' A failed progress update ends training.
						bCalculateTermination = True
					End If
				End If

				If m_Callback_MaxEpochsWithoutImprovement > 0 Then
					' Want to check how our cost is going
					Dim dCurCost As Double
					Dim bIncreasedCost As Boolean

					' Uses the cross-validation cost when the network has it enabled, otherwise
					' the training cost.
					If m_CSWNetwork.GetCrossValidationEnabled = True Then
						dCurCost = m_CSWNetwork.GetCurrentCrossValidationCost()
					Else
						dCurCost = m_CSWNetwork.GetCurrentCost()
					End If
					' True when the cost fell since the previous epoch; m_Callback_LastCost
					' carries the previous value between calls.
					bIncreasedCost = dCurCost < m_Callback_LastCost

					m_Callback_LastCost = dCurCost

					' Only an epoch whose cost did not fall and is still above the best cost can
					' end training. With the best cost at epoch 10 and a limit of 20, epoch 31
					' stops it because 21 > 20.
					If bIncreasedCost = False Then
						If dCurCost > m_CSWNetwork.GetBestCost() Then
							If iEpoch - m_CSWNetwork.GetEpochOfBestCost > m_Callback_MaxEpochsWithoutImprovement Then
								bCalculateTermination = True
							End If
						End If
					End If
				End If

				' Release time here to let other threads run.
				m_Callback_ThreadController.ReleaseHeavyCPU()

				' The half-second throttling sleep happens only while training continues.
				If bCalculateTermination = False AndAlso Engine_ThrottlingNeeded() = True Then
					General_Status_Sleep(0.5, "", False, False, Nothing)
				End If
			Else
				bRetVal = False
				strErrorMessage = "Network released."
			End If

			' A stop request ends training even if everything else succeeded.
			If m_Callback_ThreadController Is Nothing = False AndAlso m_Callback_ThreadController.StopRequested(False) = True Then
				bCalculateTermination = True
			End If

		Catch ex As Exception
			bRetVal = False
			strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
		End Try

		If bRetVal = False Then
			Try
				' Any error, including a released network, ends training; the inner Try keeps a
				' failing message call from throwing out of the callback.
				bCalculateTermination = True

				GenerateFailMessage(bRetVal, System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage, "")
			Catch ex2 As Exception

			End Try
		End If

		' CInt of True is -1 in Visual Basic, so the network gets -1 to stop and 0 to continue.
		iRetVal = CInt(bCalculateTermination)

		Return iRetVal

	End Function

#End Region ' Callbacks

End Class
