' Shows, in a grid, the columns of the current experiment or, when there is none, of the current
' project's raw external data table, and charts the value distribution of the selected column.
' InitializeResources builds the processing-list combo once. UpdateContext, while the panel is
' visible, rebuilds the grid wrapper with lookup combos and resets the selected column. Grid
' selection changes then pass the row ID to HandleNewColumnSelection, which maps it to a project
' column, reads its distribution rows and plots them. m_SelectedColumnID is the shared state that
' decides whether a selection redraws the chart.
Imports System.Windows.Forms.DataVisualization.Charting

Friend Class ctlDPPanel_ViewColumns

#Region "Class variables"
	''' <summary>
	''' Replaced by UpdateContext on each experiment or raw-table context, and stays Nothing until
	''' then, which is why the clearing branches test it first.
	''' </summary>
	Private m_GridWrapper_Columns As clsDPDataGridViewWrapper = Nothing

	Private m_RawProjectDataTableID As Int32 = 0

	''' <summary>
	''' Experiment column ID in experiment context, project column ID in project context; 0 means
	''' nothing is charted, so any nonzero selection redraws.
	''' </summary>
	Private m_SelectedColumnID As Int32 = 0

	''' <summary>
	''' Built by InitializeResources and reused by every experiment grid that UpdateContext creates;
	''' Nothing before that call.
	''' </summary>
	Private m_ProcessingComboForGrid As clsNDComboColumn = Nothing
#End Region

#Region "Constructors and Destructors"
	''' <summary>
	''' Constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		InitializeComponent()
	End Sub
#End Region

#Region "Methods - Public"

    Public Overrides Function PanelReturnsToStack() As Boolean
        Dim blnReturnsToStack As Boolean = True

        Return blnReturnsToStack
    End Function

	''' <summary>
	''' Initializes the resources associated with this display
	''' </summary>
	''' <param name="container"></param>
	''' <param name="errorMessage"></param>
	''' <param name="connection"></param>
	''' <returns>True for success, False for error</returns>
	''' <remarks></remarks>
	Public Overrides Function InitializeResources(ByVal container As frmDPMain, _
	   Optional ByRef errorMessage As String = "", _
	   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		' The base result seeds the return value, but the processing lists still load when the
		' base initialization fails.
		Dim blnSuccess As Boolean = MyBase.InitializeResources(container, errorMessage, connection)

		Try
			' The combo must exist before UpdateContext builds an experiment grid, or that grid is
			' created without the processing-list column lookup.
			If Not InitializeResources_LoadProcessingLists(connection) Then
				blnSuccess = False
				errorMessage = "Load processing lists failed."
			End If
		Catch ex As Exception
			blnSuccess = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "", "")
		End Try

		Return blnSuccess
	End Function

	''' <summary>
	''' Request that the current display close to the top display in the history stack when it's safe to do so
	''' </summary>
	''' <remarks></remarks>
	Public Overrides Sub RequestCurrentDisplayClose()
		' Closing goes through the button so a requested close takes the same path as a user
		' click.
		btnClose.PerformClick()
	End Sub

	Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim blnSuccess As Boolean = MyBase.UpdateContext(connection)

		' Experiment context takes precedence over project context; when the panel is hidden,
		' nothing is refreshed and the base result is returned.
		If PanelIsVisible() Then
			' Resetting here lets the first selection in the rebuilt grid redraw the chart even if
			' it has the same ID as before.
			m_SelectedColumnID = 0
			If CurrentExperimentID > 0 Then
				Dim lstCombosForExperimentColumns As List(Of clsNDComboColumn) = New List(Of clsNDComboColumn)

				'usage type and value type are read-only, so we can add them
				lstCombosForExperimentColumns.Add(clsDPExperimentColumn.ComboColumnForUsageType())
				lstCombosForExperimentColumns.Add(clsDPExperimentColumn.ComboColumnForValueType())

				'IsUsedForRawInput is read-only, so we can add it
				lstCombosForExperimentColumns.Add(clsDPExperimentColumn.ComboColumnForRawInputPriority(True))

				If m_ProcessingComboForGrid IsNot Nothing Then
					lstCombosForExperimentColumns.Add(m_ProcessingComboForGrid)
				End If

				m_GridWrapper_Columns = New clsDPDataGridViewWrapper(dgvColumns, False, lstCombosForExperimentColumns)
				' The SetQuery result replaces the base UpdateContext result, so only the info box
				' call can still turn this into a failure.
				blnSuccess = m_GridWrapper_Columns.SetQuery(clsDPExperimentColumn.QueryStringForExperimentCreationDisplay(CurrentExperimentID), connection, False, False)

				If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ViewColumns_Experiment, frmDPMain.InfoBoxLocationEnum.TopRight) Then
					blnSuccess = False
				End If

			ElseIf CurrentProjectID > 0 Then
				' Only the raw external data table is shown; a result of 0 means the project has
				' none.
				m_RawProjectDataTableID = Database_ProjectDataTableIDForProjectID(CurrentProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)

				If m_RawProjectDataTableID > 0 Then
					Dim lstCombosForProjectColumns As List(Of clsNDComboColumn) = New List(Of clsNDComboColumn)

					'usage type and value type are read-only, so we can add them
					lstCombosForProjectColumns.Add(clsDPProjectColumn.ComboColumnForUsageType(True))
					lstCombosForProjectColumns.Add(clsDPProjectColumn.ComboColumnForValueType("ValueType"))
					lstCombosForProjectColumns.Add(clsDPProjectColumn.ComboColumnForMissingValueProcessingType(True))
					lstCombosForProjectColumns.Add(clsDPProjectColumn.ComboColumnForOutlierProcessingType(True))
					lstCombosForProjectColumns.Add(clsDPProjectColumn.ComboColumnForOutlierProcessingDeviations(True))
				
					m_GridWrapper_Columns = New clsDPDataGridViewWrapper(dgvColumns, False, lstCombosForProjectColumns)
					blnSuccess = m_GridWrapper_Columns.SetQuery(clsDPProjectColumn.QueryStringForDisplay(m_RawProjectDataTableID), connection, False, False)
				Else
					' With no raw table the old grid is emptied; OrElse short-circuits so a
					' wrapper that was never created counts as success.
					blnSuccess = m_GridWrapper_Columns Is Nothing OrElse m_GridWrapper_Columns.Clear()
				End If

				' The project info box is set even when no raw table was found.
				If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ViewColumns_Project, frmDPMain.InfoBoxLocationEnum.TopRight) Then
					blnSuccess = False
				End If


			Else
				blnSuccess = m_GridWrapper_Columns Is Nothing OrElse m_GridWrapper_Columns.Clear()
			End If


		End If

		Return blnSuccess
	End Function
#End Region

#Region "Methods - Private - Event Handlers"
	''' <summary>
	''' Handles the click event for btnClose
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
		ChangeDisplayOnReturn(ctlDPPanel.PanelTypeEnum.Unset, 0, 0)
	End Sub

	''' <summary>
	''' Handles the data error event for dgvColumns
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub dgvColumns_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgvColumns.DataError
		General_GenerateMessage("ViewColumns DataError: " & clsDPMessage.GenerateExceptionMessageText(e.Exception, Reflection.MethodBase.GetCurrentMethod(), "", ""), clsDPMessage.MessageSeverity.Severity_Error, Nothing)
	End Sub

	''' <summary>
	''' Handles the selection changed event for dgvColumns
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub dgvColumns_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvColumns.SelectionChanged
		' Rows are ignored while the wrapper reports it is ignoring selection changes, and an ID
		' of 0 never triggers a chart update.
		If dgvColumns.CurrentRow IsNot Nothing AndAlso Not m_GridWrapper_Columns.IgnoreSelectionChanges AndAlso dgvColumns.CurrentRow.Cells("ID") IsNot Nothing Then
			Dim intID As Int32 = dgvColumns.CurrentRow.Cells("ID").Value

			If intID <> 0 Then
				HandleNewColumnSelection(intID)
			End If
		End If
	End Sub
#End Region

#Region "Methods - Private - Support"
	''' <summary>
	''' Returns True without work when the column is already selected; otherwise clears the chart,
	''' then redraws it or disables the group box.
	''' </summary>
	Private Function HandleNewColumnSelection(ByVal columnID As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim blnSuccess As Boolean = True

		If columnID <> m_SelectedColumnID Then
			m_SelectedColumnID = columnID
			chtDistribution.Series(0).Points.Clear()

			Dim intProjectColumnID As Int32 = 0
			Dim eAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All

			If CurrentExperimentID > 0 Then

				' An experiment column is matched to its project column by data table ID and
				' column name; no match leaves the ID at 0 and the chart disabled.
				Dim objExperimentColumn As clsDPExperimentColumn = Database_ExperimentColumnForID(m_SelectedColumnID, connection)

				If objExperimentColumn IsNot Nothing Then
					intProjectColumnID = Database_ProjectColumnIDForProjectDataTableIDAndColumnName(objExperimentColumn.ProjectDataTableID, objExperimentColumn.ColumnName, connection)
				End If

				' Experiments chart only the Training allocation set, while projects chart All.
				eAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training

			Else
				intProjectColumnID = m_SelectedColumnID
			End If

			If intProjectColumnID > 0 Then
				Dim objProjectColumn As clsDPProjectColumn = Database_ProjectColumnForProjectColumnID(intProjectColumnID, connection)

				If objProjectColumn IsNot Nothing Then
					If objProjectColumn.IsDateData Then
						grpDistribution.Enabled = False
						grpDistribution.Text = "Distribution of Date Values Not Available"
					Else
						grpDistribution.Enabled = True
						grpDistribution.Text = "Distribution of Values for " & objProjectColumn.Name

						Dim strSQL As String = clsDPProjectColumnDistribution.QueryStringForDisplay(intProjectColumnID, eAllocationSet)

						If strSQL <> "" Then
							Dim objDataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQL, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

							If objDataSetWrapper IsNot Nothing Then
								Try
									Dim objProjectColumnDistribution As clsDPProjectColumnDistribution

									' The first pass finds the DisplayOrder range of classes with
									' rows; e.g. orders 1 to 5 with counts 0, 3, 0, 4, 0 give min
									' 2 and max 4, so the second pass plots orders 2, 3 and 4.
									' Empty classes at either end are trimmed and the empty class
									' at order 3 is kept.
									Dim intMinDispOrder As Int32 = 0
									Dim intMaxDispOrder As Int32 = 0
									While Not objDataSetWrapper.EOF AndAlso blnSuccess
										objProjectColumnDistribution = New clsDPProjectColumnDistribution(objDataSetWrapper)

										If objProjectColumnDistribution.RowCount > 0 Then
											If intMinDispOrder = 0 Then
												intMinDispOrder = objProjectColumnDistribution.DisplayOrder
											End If

											intMaxDispOrder = objProjectColumnDistribution.DisplayOrder
										End If

										objDataSetWrapper.MoveNext()
									End While

									' Rewinds the data set so the second pass reads the same rows
									' again.
									objDataSetWrapper.MoveFirst()

									While Not objDataSetWrapper.EOF AndAlso blnSuccess
										objProjectColumnDistribution = New clsDPProjectColumnDistribution(objDataSetWrapper)

										If objProjectColumnDistribution.DisplayOrder >= intMinDispOrder AndAlso objProjectColumnDistribution.DisplayOrder <= intMaxDispOrder Then
											' X is the class ID and Y the number of rows in that
											' class.
											chtDistribution.Series(0).Points.AddXY(objProjectColumnDistribution.ClassID, objProjectColumnDistribution.RowCount)
										End If

										objDataSetWrapper.MoveNext()
									End While

								Catch ex As Exception
									' Any points already added are removed from the chart.
									chtDistribution.Series(0).Points.Clear()
									General_GenerateMessage(clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "", ""), clsDPMessage.MessageSeverity.Severity_Error, Nothing)
									blnSuccess = False
								Finally
									' The data set is closed on both the normal and the exception
									' path.
									objDataSetWrapper.Close()
									objDataSetWrapper = Nothing
								End Try
							Else
								blnSuccess = False
							End If
						Else
							blnSuccess = False
						End If
					End If
				Else
					' The project column could not be read, so the group box falls back to its
					' generic title and is disabled.
					blnSuccess = False

					grpDistribution.Text = "Distribution of Values for Selected Column"
					grpDistribution.Enabled = False
				End If
			Else
				' No project column is mapped, so the chart stays empty; this path still returns
				' True.
				grpDistribution.Text = "Distribution of Values for Selected Column"
				grpDistribution.Enabled = False
			End If
		End If

		Return blnSuccess
	End Function
	
	''' <summary>
	''' Have to load processing lists synchronously (expensive option) since we need them when creating the columns grid (synchronously)
	''' </summary>
	''' <param name="connection"></param>
	''' <returns>True for success, False for failure</returns>
	''' <remarks></remarks>
	Private Function InitializeResources_LoadProcessingLists(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim blnSuccess As Boolean = True

		' Integer lookup for the grid's ProcessingListID column; entry 0 is added first so rows
		' with ID 0 show as Default.
		m_ProcessingComboForGrid = New clsNDComboColumn("ProcessingListID", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
		m_ProcessingComboForGrid.AddComboValue(0, "Default")

		Dim strSQL As String = clsDPProcessingList.QueryStringForSelection()

		If strSQL <> "" Then
			' Lists are read one row at a time and added in the order the query returns them.
			Dim objDataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQL, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

			If objDataSetWrapper IsNot Nothing Then
				Try
					While Not objDataSetWrapper.EOF
						Dim objProcessingList As clsDPProcessingList = New clsDPProcessingList(objDataSetWrapper)

						m_ProcessingComboForGrid.AddComboValue(objProcessingList.ID, objProcessingList.Name)

						objDataSetWrapper.MoveNext()
					End While

				Catch ex As Exception
					' Any lists added before the exception remain in the combo; only the return
					' value reports the failure.
					blnSuccess = False
				Finally
					objDataSetWrapper.Close()
					objDataSetWrapper = Nothing
				End Try
			End If
		Else
			blnSuccess = False
		End If

		Return blnSuccess
	End Function
#End Region

End Class
