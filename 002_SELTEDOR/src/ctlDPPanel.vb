Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' Base class for the panels shown by frmDPMain. The container calls InitializeResources first,
''' then HandleTimer periodically, and ReleaseResources followed by UpdateContext when the display
''' changes.
''' </summary>
Friend Class ctlDPPanel

	' -------------------------------------------------------------------------------------------------------------
	'                                                    Constants
	' -------------------------------------------------------------------------------------------------------------

	' Number of seconds that the Display Wrapper type objects should wait before they timeout and exit.
	Protected Const DISPLAY_WRAPPER_TIMEOUT_IN_SECONDS As Integer = 1

	' -------------------------------------------------------------------------------------------------------------
	'                                       Properties and member variables
	' -------------------------------------------------------------------------------------------------------------

	Public Enum PanelTypeEnum
		MainDashboard
		ProjectDashboard
		ExperimentDashboard
		CreateProject
		ImportData
		CreateExperiment
		ViewColumns
		ViewOutputs
		ErrorLog
		ManageSettings
		ManageDataAllocations
		ManageExternalData
		ManageProcessingLists
		RunProduction
		''' <summary>
		''' NumberOfPanelTypes equals the count of real panel types (14) only while every real type
		''' is listed above it, so new types go before it.
		''' </summary>
		NumberOfPanelTypes			   ' Data Processing does not allow unset display; must be set to something valid before starting. 
		Unset
	End Enum

	''' <summary>
	''' Nothing until InitializeResources runs. The ID properties then read 0 and ignore writes, and
	''' PanelIsVisible returns False. ChangeDisplay and ChangeDisplayOnReturn need it to be set.
	''' </summary>
	Protected m_Container As frmDPMain = Nothing

	' In certain situations, a particular panel may wish to return to a different display when [X] EXIT is hit. 
	' For this purpose, there is a return stack of panel types.  PushReturnStack() stores a panel type on it,
	' and PopReturnStack() takes the top panel type off of it.
	Protected m_ReturnStack As New Generic.Stack(Of PanelTypeEnum)

	' For clsDataGridView support
	' Using this dictionary, the refreshing function can check to see if the column parameters have already
	' been established, and can therefore skip that step.
	Protected m_DataGridViewQueryDictionary As Generic.Dictionary(Of DataGridView, String) = New Generic.Dictionary(Of DataGridView, String)
	''' <summary>
	''' True only while Refresh_DataGridView refreshes and restores a grid. Subclasses can test it
	''' to tell grid events raised by the refresh from user actions.
	''' </summary>
	Protected m_RefreshingDataGrid As Boolean = False

	Private Sub ctlDPPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
	End Sub

	' -------------------------------------------------------------------------------------------------------------
	'                             Resources:  Initialize, Handle Timer, Release
	' -------------------------------------------------------------------------------------------------------------
	' This panel will be called by the main display management form after creating and probably docking it.
	' Initialize() establishes the resources that might be needed by the panel.  Often, it will need
	' to establish a data source - either a clsDPDataSetWrapper type table, or UserControls which present data.
	' It may also be helpful to link to the main parent form.
	' The main parent form will occasionally execute HandleTimer, which should check on clsDPDataSetWrapper type
	' data sources, and refresh them if needed.
	' When it is time to change displays, the main panel will call ReleaseResources and then UpdateContext.
	' ReleaseResources should disconnect from clsDataSetWrappers or any other data source.  UpdateContext
	' should reconnect to the data sources with the appropriate parameters.

	' Override this entirely when creating a panel.
	Public Overridable Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		' Overrides must still set m_Container, or call this base method, because the
		' container-backed members depend on it.
		m_Container = container

		Dim Success As Boolean = True

		Return Success

	End Function

	' Initialize a clsDataGridView.
	' - set AllowUserToResizeColumns to True
	' - set the column and cell font to "Segoe UI", 8.25
	' - set the edit mode to EditOnEnter
	Public Function InitializeResources_DataGridView(dataGrid As DataGridView, Optional autoGenerateColumns As Boolean = True, Optional hideSelection As Boolean = False) As Boolean

		Dim success As Boolean = True

		If Not (dataGrid Is Nothing) Then
			' The selection colours are copied at call time. Later changes to BackColor or
			' ForeColor are not followed, and selected cells will show the old colours.
			If (hideSelection) Then
				' HACK - no function to hide selection; change selected color to non-selected color
				dataGrid.DefaultCellStyle.SelectionBackColor = dataGrid.DefaultCellStyle.BackColor
				dataGrid.DefaultCellStyle.SelectionForeColor = dataGrid.DefaultCellStyle.ForeColor
			End If

			' Set this before UpdateContext_DataGridView runs, since that method builds columns
			' itself only when AutoGenerateColumns is False.
			dataGrid.AutoGenerateColumns = autoGenerateColumns
			dataGrid.AllowUserToResizeColumns = True
			dataGrid.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 8.25)
			dataGrid.DefaultCellStyle.Font = New Font("Segoe UI", 8.25)
			dataGrid.EditMode = DataGridViewEditMode.EditOnEnter
		Else
			success = False
		End If

		Return success

	End Function

	' Override if any UserControls are being used or a Data Wrapper is being used.
	Public Overridable Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim Success As Boolean = True
		Return Success

	End Function

	' Refresh the dataGrid and the underlying data from the dataWrapper, while retaining
	' as much of the current scroll-wheel and cell selection as possible.
	' Intended to be used on the HandleTimer() routine of a panel with a clsDataGridView wrapper on a
	' clsDataSetWrapper object
	Public Function Refresh_DataGridView(ByRef dataGrid As DataGridView, ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

		Dim success As Boolean = True
		' When the wrapper is Nothing or the grid is not on screen, the method does nothing and
		' returns True.
		If (Not (dataWrapper Is Nothing)) AndAlso ControlIsVisible(dataGrid) Then

			m_RefreshingDataGrid = True

			Try
				' ResumeLayout sits after the Try, so layout resumes even when the refresh throws.
				dataGrid.SuspendLayout()

				' Store previous scroll-wheel location
				Dim scrollRowInt As Integer = 0
				Dim scrollColumnInt As Integer = 0
				If (dataGrid.Rows.Count > 0) AndAlso (Not (dataGrid.FirstDisplayedCell Is Nothing)) Then
					scrollRowInt = dataGrid.FirstDisplayedCell.RowIndex
					scrollColumnInt = dataGrid.FirstDisplayedCell.ColumnIndex
				End If

				' Store selected Cell or Selected Row's ID'
				Dim selectionRowInt As Integer = -1
				Dim selectionCellInt As Integer = -1
				Dim selectionIDInt As Integer = -1
				' SelectedRows is filled in full-row selection, SelectedCells otherwise. An ID is
				' captured only when the first column is named "ID", which is how
				' UpdateContext_DataGridView lays out manual columns.
				If (dataGrid.SelectedRows.Count > 0) Then
					selectionRowInt = dataGrid.SelectedRows(0).Index
					If (dataGrid.Columns(0).Name = "ID") Then
						selectionIDInt = CType(dataGrid.SelectedRows(0).Cells("ID").Value, Int32)
					End If
				ElseIf (dataGrid.SelectedCells.Count > 0) Then
					selectionRowInt = dataGrid.SelectedCells(0).RowIndex
					selectionCellInt = dataGrid.SelectedCells(0).ColumnIndex
				End If

				' Refresh grid/schema.  This is the actual "refresh function".
				dataWrapper.Refresh()

				' Restore scrollwheel location
				If (scrollRowInt > 0) Then
					If (scrollRowInt < dataGrid.Rows.Count) Then
						dataGrid.FirstDisplayedScrollingRowIndex = scrollRowInt
					ElseIf (dataGrid.Rows.Count > 0) Then
						dataGrid.FirstDisplayedScrollingRowIndex = dataGrid.Rows.Count - 1
					End If
				End If
				If (scrollColumnInt > 0) Then
					If (scrollColumnInt < dataGrid.Columns.Count) Then
						dataGrid.FirstDisplayedScrollingColumnIndex = scrollColumnInt
					ElseIf (dataGrid.Columns.Count > 0) Then
						dataGrid.FirstDisplayedScrollingColumnIndex = dataGrid.Columns.Count - 1
					End If
				End If

				' Restore Selection of the row with the matching ID, if available
				If (selectionIDInt > -1) Then
					For Each rowObj As DataGridViewRow In dataGrid.Rows
						If (rowObj.Cells("ID").Value = selectionIDInt) Then
							rowObj.Selected = True
							selectionRowInt = -1
							dataGrid.CurrentCell = rowObj.Cells(Math.Max(selectionCellInt, 1))
						End If
					Next
				End If

				' Stage 1:  Select row or cell based on restored index 
				If (selectionRowInt > -1) Then
					If (selectionRowInt >= dataGrid.Rows.Count) Then
						selectionRowInt = dataGrid.Rows.Count - 1
					End If
					' selectionCellInt stays -1 when a whole row was selected, so the row branch
					' below is taken instead of the cell branch.
					If (selectionCellInt >= dataGrid.Columns.Count) Then
						selectionCellInt = dataGrid.Columns.Count - 1
					End If
					If (selectionRowInt > -1) Then
						If (selectionCellInt > -1) Then
							If dataGrid(selectionCellInt, selectionRowInt).Visible Then
								dataGrid(selectionCellInt, selectionRowInt).Selected = True
							End If
						ElseIf dataGrid.Rows(selectionRowInt).Visible Then
							dataGrid.Rows(selectionRowInt).Selected = True
						End If
					End If
				End If
			Catch ex As Exception
				success = False
			End Try

			dataGrid.ResumeLayout()

			' The flag is cleared on both the success and the failure path.
			m_RefreshingDataGrid = False
		End If

		Return success

	End Function

	' -------------------------------------------------------------------------------------------------------------
	'                                   Return Functions:  PopReturnStack, PushReturnStack
	' -------------------------------------------------------------------------------------------------------------

	' PopReturnStack and PushReturnStack work in tandem with the return stack class variable, which is
	' defined in the base control and available to all descendant forms.
	' PushReturnStack() stores a panel type to return to.
	' PopReturnStack() takes the top panel type off of the stack; if the stack is empty, it returns MainDashboard.

	Public Function PopReturnStack() As PanelTypeEnum

		' An empty stack returns MainDashboard, so a return target always exists.
		If (m_ReturnStack.Count > 0) Then
			Return m_ReturnStack.Pop()
		End If

		Return PanelTypeEnum.MainDashboard

	End Function
	Public Function PushReturnStack(panel As PanelTypeEnum) As Boolean

		' Duplicates are allowed and the stack has no size limit.
		m_ReturnStack.Push(panel)

		Return True

	End Function


	' -------------------------------------------------------------------------------------------------------------
	'                                               Proxy functions for parent form
	' -------------------------------------------------------------------------------------------------------------

	' If the panel has a call to the parent, throw a try-catch around it, so that a crash will not corrupt the parent form.
	Public Function SetInfoBox(requestedInfoBoxIndex As frmDPMain.InfoBoxIndexEnum, Optional requestedInfoBoxLocation As frmDPMain.InfoBoxLocationEnum = frmDPMain.InfoBoxLocationEnum.TopCenter) As Boolean
		Dim success As Boolean = True
		Try
			' No secondary info box is requested. Any exception from the container, including a
			' container that is Nothing, becomes False.
			success = m_Container.SetInfoBox(requestedInfoBoxIndex, requestedInfoBoxLocation, frmDPMain.InfoBoxIndexEnum.None, "")
		Catch ex As Exception
			success = False
		End Try

		Return success

	End Function


	' -------------------------------------------------------------------------------------------------------------
	'                        Subclass Optional Event Handlers
	' -------------------------------------------------------------------------------------------------------------

	' Note that most subclasses should override this method if needed, therefore the DefaultParameterValue is identical
	' to the call value - not important unless accessing the base class directly.
	Public Overridable Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim Success As Boolean = True
		' Panel specific code may or may not be here.

		Return Success

	End Function


	' Refresh the underlying data and the dataGrid columns from the dataWrapper, while changing
	' the underlying SQL query.  If SQL query does not change, will call Refresh_DataGridView instead
	' of reacquiring the SQL query and rebuilding the columns (when refreshOnNoChanges is set).
	' Intended to be used on the UpdateContext() routine of a panel with a clsDataGridView wrapper on a
	' clsDataSetWrapper object
	Public Function UpdateContext_DataGridView(dataGrid As DataGridView, ByRef dataWrapper As clsDPDataSetWrapper, sqlQuery As String, Optional comboColumns As List(Of clsNDComboColumn) = Nothing, Optional refreshOnNoChanges As Boolean = True) As Boolean

		Dim success As Boolean = True
		Dim errorString As String = ""

		' An empty query takes the same failure path and message as a missing grid.
		If Not (dataGrid Is Nothing) AndAlso (sqlQuery <> "") Then

			' The cache is keyed by grid instance and compares the query string exactly, so a
			' difference in case or whitespace forces a full rebuild. With refreshOnNoChanges
			' False, an unchanged query does nothing and returns True.
			If (m_DataGridViewQueryDictionary.ContainsKey(dataGrid) AndAlso (m_DataGridViewQueryDictionary(dataGrid) = sqlQuery)) Then
				' DataGridView Exists and Columns are Initialized - the query is exactly the same, so just refresh instead of recreating
				If (refreshOnNoChanges) Then
					success = Refresh_DataGridView(dataGrid, dataWrapper)
				End If
			Else
				' DataGridView does not exist, or query has changed - build (or rebuild) everything

				' First release the dataWrapper and underlying data table
				If Not (dataWrapper Is Nothing) Then
					' The grid is detached before Close so that it is not left bound to a table
					' the wrapper has released.
					dataGrid.DataSource = Nothing
					dataWrapper.Close()
				End If

				' Next:  if the DataGridView is visible on a panel, try to recreate it with the new SQL query.
				If ControlIsVisible(dataGrid) Then

					If Not (g_DBAccess Is Nothing) Then
						' dataWrapper is ByRef, so the caller's variable receives the new
						' read-only wrapper, which uses the DISPLAY_WRAPPER_TIMEOUT_IN_SECONDS
						' timeout of 1 second.
						dataWrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, DISPLAY_WRAPPER_TIMEOUT_IN_SECONDS, True, False)
					Else
						success = False
						errorString = "Could not access database."
					End If

					If Not (dataWrapper Is Nothing) Then
						dataGrid.DataSource = dataWrapper.GetDataTable()

						' Save new combination of dataGrid and sqlQuery
						If (m_DataGridViewQueryDictionary.ContainsKey(dataGrid)) Then
							m_DataGridViewQueryDictionary.Remove(dataGrid)
						End If
						m_DataGridViewQueryDictionary.Add(dataGrid, sqlQuery)

						' If AutoGenerateColumns is set to OFF, the column structure will be rebuilt here.
						If Not (dataGrid.AutoGenerateColumns) Then
							' extra columns handling
							dataGrid.ReadOnly = False
							dataGrid.Columns.Clear()
							For columnInt As Integer = 0 To dataWrapper.ColumnCount - 1
								Dim sourceColumnName As String = dataWrapper.SourceColumnName(columnInt)

								Dim comboAdded As Boolean = False

								' If the column name is contained in the comboColumns list, create a combo.
								If Not (comboColumns Is Nothing) Then
									For Each comboObj As clsNDComboColumn In comboColumns
										' Combos are matched on SourceColumnName but named and
										' bound by ColumnName. The first matching combo wins.
										If (comboObj.ColumnName = sourceColumnName) Then
											' Add this comboColumn to the dataGrid
											Dim newComboColumn As New System.Windows.Forms.DataGridViewComboBoxColumn()
											newComboColumn.Name = dataWrapper.ColumnName(columnInt)
											newComboColumn.DataPropertyName = dataWrapper.ColumnName(columnInt)
											newComboColumn.DisplayMember = comboObj.DisplayMemberName
											newComboColumn.ValueMember = comboObj.ValueMemberName
											newComboColumn.DataSource = comboObj.ComboValueList
											If (comboObj.IsReadOnly) Then
												' DisplayStyle Nothing draws the value as plain text
												' without a drop-down button.
												newComboColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
												newComboColumn.ReadOnly = True
											Else
												newComboColumn.ReadOnly = False
											End If

											dataGrid.Columns.Add(newComboColumn)
											comboAdded = True
											Exit For
										End If
									Next
								End If

								' else if the column type is a bool, create a checkbox column.  Read-only.
								If Not (comboAdded) Then
									If (dataWrapper.ColumnDataType(columnInt) Is GetType(Boolean)) Then
										' Bool handling here
										Dim newCheckboxColumn As New System.Windows.Forms.DataGridViewCheckBoxColumn()
										newCheckboxColumn.Name = dataWrapper.ColumnName(columnInt)
										newCheckboxColumn.DataPropertyName = dataWrapper.ColumnName(columnInt)
										newCheckboxColumn.ReadOnly = True		 ' Cannot set a Bool from the grid.
										dataGrid.Columns.Add(newCheckboxColumn)
									Else
										' Regular column handling here
										Dim newTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
										newTextColumn.Name = dataWrapper.ColumnName(columnInt)
										newTextColumn.DataPropertyName = dataWrapper.ColumnName(columnInt)
										newTextColumn.ReadOnly = True
										' ID is hidden but kept, because Refresh_DataGridView
										' reads the "ID" cell to restore selection.
										If (dataWrapper.ColumnName(columnInt) = "ID") Then
											newTextColumn.Visible = False
										End If
										dataGrid.Columns.Add(newTextColumn)
									End If
								End If
							Next

						ElseIf Not (comboColumns Is Nothing) Then
							' ERROR CONDITION - cannot have comboColumns with AutoGenerateColumns

							' Error message must be connected to failure to be raised
							success = False
							errorString = "Autogenerate columns on when combo columns present."
						End If

						' Columns are resized on both the success and the combo-error paths.
						dataGrid.AutoResizeColumns()

					Else
						' Error message must be connected to failure to be raised
						success = False
						If Not (g_DBAccess Is Nothing) Then
							errorString = "Could not access query: " & g_DBAccess.GetLastError("")
						End If
					End If

				End If
			End If

		Else
			success = False
			errorString = "Data grid is nothing."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorString, "")

		Return success

	End Function

	Public Overridable Function ReleaseResources() As Boolean

		Dim result As Boolean = True

		Return result

	End Function

	' -------------------------------------------------------------------------------------------------------------
	'                        Developer Debug: IDs for manual triggering of procedures
	' -------------------------------------------------------------------------------------------------------------

	Public Property CurrentDataAllocationID() As Integer
		Get
			' Each ID property reads 0 and silently drops writes while no container is set.
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentDataAllocationID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentDataAllocationID = value
			End If
		End Set
	End Property

	Public Property CurrentExperimentID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentExperimentID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentExperimentID = value
			End If
		End Set
	End Property

	Public Property CurrentExternalDataSourceID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentExternalDataSourceID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentExternalDataSourceID = value
			End If
		End Set
	End Property

	Public Property CurrentInputExperimentColumnID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentInputExperimentColumnID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentInputExperimentColumnID = value
			End If
		End Set
	End Property

	Public Property CurrentModelID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentModelID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentModelID = value
			End If
		End Set
	End Property

	Public Property CurrentProcessingListID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentProcessingListID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentProcessingListID = value
			End If
		End Set
	End Property

	Public Property CurrentProjectID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentProjectID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentProjectID = value
			End If
		End Set
	End Property

	Public Property CurrentProductionDefinitionID() As Integer
		Get
			If (Not (m_Container Is Nothing)) Then
				Return m_Container.CurrentProductionDefinitionID
			End If
			Return 0
		End Get
		Set(ByVal value As Integer)
			If (Not (m_Container Is Nothing)) Then
				m_Container.CurrentProductionDefinitionID = value
			End If
		End Set
	End Property

	' -------------------------------------------------------------------------------------------------------------
	'                               Wrapper functions from parent frmDPMain
	' -------------------------------------------------------------------------------------------------------------
	Public Function ChangeDisplay(panelType As PanelTypeEnum, Optional contextProjectID As Integer = 0, Optional contextExperimentID As Integer = 0, Optional tabNumber As Integer = 0) As Boolean
		' m_Container must be set before calling this.
		Return m_Container.ChangeDisplay(panelType, contextProjectID, contextExperimentID, tabNumber, "", False)
	End Function

	Public Function ChangeDisplayOnReturn(Optional autoPanelType As PanelTypeEnum = PanelTypeEnum.Unset, Optional contextProjectID As Integer = 0, Optional contextExperimentID As Integer = 0) As Boolean
		Return m_Container.ChangeDisplayOnReturn(autoPanelType, contextProjectID, contextExperimentID)
	End Function

	''' <summary>
	''' A control counts as visible only when it and every ancestor are visible. Each TabPage on the
	''' path must be the selected tab, and the chain must end at a panel that the container reports
	''' as visible. A control with no parent is never visible.
	''' </summary>
	Protected Function ControlIsVisible(testControl As Control) As Boolean
		If Not (testControl Is Nothing) AndAlso testControl.Visible Then
			' Test if subclass
			If (testControl.GetType.IsSubclassOf(GetType(ctlDPPanel))) Then
				' Control is a panel; ask the parent form whether that panel is visible
				ControlIsVisible = PanelIsVisible()
				If Not (m_Container Is Nothing) Then
					ControlIsVisible = m_Container.PanelIsVisible(CType(testControl, ctlDPPanel))
				Else
					ControlIsVisible = False
				End If

			Else
				' If child has parent, recursively test parent
				If Not (testControl.Parent Is Nothing) Then
					ControlIsVisible = ControlIsVisible(testControl.Parent)
					If (ControlIsVisible = True) Then
						' The type tests are exact. A class derived from TabPage is treated as an
						' ordinary control, and a TabPage on a class derived from TabControl
						' counts as not visible.
						If (testControl.GetType Is GetType(TabPage)) Then
							' Test if TabPage is active tab on TabControl
							If (testControl.Parent.GetType Is GetType(TabControl)) Then
								If (CType(testControl.Parent, TabControl).SelectedTab Is testControl) Then
									'success
								Else
									' tab control did not contain tab page, so don't set to visible
									ControlIsVisible = False
								End If
							Else
								' tab page is not on a tab control, so don't set to visible
								ControlIsVisible = False
							End If
						Else
							' visible parents, non-tabpage = visible control.
						End If
					End If
				Else
					' no parents visible, don't set to visible
					ControlIsVisible = False
				End If
			End If
		Else
			' not visible at all
			ControlIsVisible = False
		End If

		Return ControlIsVisible
	End Function

	''' <summary>
	''' Before the refresh, selection moves to the next row, or to the previous one when the last
	''' row is selected. With 5 rows, index 4 moves to 3 and index 1 moves to 2. A one-row grid ends
	''' at index -1, which throws into the Catch, so the refresh is skipped and False is returned.
	''' </summary>
	Protected Function DataGridView_HandleSelectionDelete(dataGrid As DataGridView, ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

		Dim success As Boolean = True

		Try

			If (dataGrid.SelectedRows.Count > 0) Then
				Dim newSelectionIDInt As Integer = dataGrid.SelectedRows(0).Index
				If (newSelectionIDInt + 1 < dataGrid.Rows.Count) Then
					newSelectionIDInt = newSelectionIDInt + 1
				Else
					newSelectionIDInt = newSelectionIDInt - 1
				End If
				dataGrid.Rows(newSelectionIDInt).Selected = True
			End If

			' Refresh link - maintains scrollwheel and selection
			success = Refresh_DataGridView(dataGrid, dataWrapper)

		Catch ex As Exception
			success = False
		End Try

		Return success
	End Function

	' Enters in the start of the exit process - ending background database tasks but not actively performing a change.
	' If anything is unable to [X] Exit - return false.
	' Return immediately if false.  If true, will call ReleaseResources which performs the primary database action.
	Public Overridable Function ExitingCurrentPanel() As Boolean
		' The base never blocks an exit.
		Return True
	End Function


	' -------------------------------------------------------------------------------------------------------------
	'                        Message Display to dpMesageList window on parent form.                
	' -------------------------------------------------------------------------------------------------------------
	Public Overridable Sub GenerateExceptionMessage(ex As System.Exception, Optional methodBase As System.Reflection.MethodBase = Nothing, Optional duringAction As String = "", Optional subclassName As String = "")
		' Posts the exception text at Severity_Debug_Error. GenerateExceptionMessageTextForChild
		' returns the same text without posting it.
		Me.GenerateMessage(clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error, True)
	End Sub
	Public Overridable Function GenerateExceptionMessageTextForChild(ex As System.Exception, Optional methodBase As System.Reflection.MethodBase = Nothing, Optional duringAction As String = "", Optional subclassName As String = "") As String
		Return clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName)
	End Function
	Public Overridable Sub GenerateFailMessage(success As Boolean, methodBase As System.Reflection.MethodBase, Optional note As String = "", Optional subclassName As String = "")
		' Only generate a failure message if we have not issued the STOP command
		If Not (success) AndAlso Not (Status_StopImmediately(False)) Then
			Me.GenerateMessage(clsDPMessage.GenerateFailMessageText(methodBase, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error, True)
		End If
	End Sub
	Public Overridable Sub GenerateFailMessage(success As Boolean, methodName As String, Optional note As String = "", Optional subclassName As String = "")
		' Only generate a failure message if we have not issued the STOP command
		If Not (success) AndAlso Not (Status_StopImmediately(False)) Then
			Me.GenerateMessage(clsDPMessage.GenerateFailMessageText(methodName, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error, True)
		End If
	End Sub
	' GenerateMessage() passes the message text and severity on to the global message handler.
	Public Function GenerateMessage(text As String, Optional severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional addSource As Boolean = True) As Boolean

		Dim Success As Boolean = True
		Try
			' Exceptions from the global handler are turned into a False result.
			General_GenerateMessage(text, severity, Nothing)
		Catch ex As Exception
			Success = False
		End Try

		Return Success

	End Function


	' -------------------------------------------------------------------------------------------------------------
	'                                                   Panel State Checks
	' -------------------------------------------------------------------------------------------------------------

	Public Overridable Function PanelReturnsToStack() As Boolean
		Return False
	End Function

	Public Function PanelIsVisible() As Boolean

		If Not (m_Container Is Nothing) Then
			Return m_Container.PanelIsVisible(Me)
		End If

		Return False

	End Function

	' -------------------------------------------------------------------------------------------------------------
	'                                               Exiting Functions:  [X] EXIT pressed
	' -------------------------------------------------------------------------------------------------------------
	' RequestCurrentDisplayClose
	'   Used as a notification to the panel it should close - It may need to return to a "parent" panel or move itself 
	'   onto the "child" stack that will return it to a greater context.
	' RequestTab
	'   Request that the panel go to a particular tab.  Put your code here

	Public Overridable Sub RequestCurrentDisplayClose()
	End Sub

	Public Overridable Function RequestTab(tabNumber As Integer) As Boolean
		' The base class only supports tab 0. Panels with tabs override this method.
		If (tabNumber <> 0) Then
			Return False
		End If
		Return True
	End Function

End Class
