Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.XPath


Partial Class ctlDPPanel_MainDashboard
	Inherits ctlDPPanel

#Region " Public Constants "

	'The NEWS_UPDATE_FREQUENCY_HOURS constant is the number of hours which must elapse between attempts
	' to update the news list when new data is available but the content has already been successfully
	' downloaded.
	Private Const NEWS_UPDATE_FREQUENCY_HOURS As Integer = 1

#End Region

#Region " Private Constants "

	'The TEMP_DEFINITION_FILE_NAME constant is the name of the temporary NID file created when a 
	' NeuroSolutions breadboard is launched for quick deployment.
	Private Const TEMP_DEFINITION_FILE_NAME As String = "InfinityDef.nid"

#End Region

#Region " Private Member Variables "

	'The m_Subpanel_Processing member variables stores a single instance of the processing subpanel used to
	' display information about current jobs being processed.
	Private m_Subpanel_Processing As New ctlDPSubpanel_Processing()

	'The m_SelectedProject member variable stores a reference to the currently selected project, if it exists.
	Private m_SelectedProject As clsDPProject = Nothing

	'The m_SelectedExperiment member variable stores a reference to the currently selected experiment, if it exists.
	Private m_SelectedExperiment As clsDPExperiment = Nothing

	'The m_SelectedProductionDefinition member variable stores a reference to the selected production definition, if it
	' exists.
	Private m_SelectedProductionDefinition As clsDPProductionDefinition = Nothing

	'The m_SelectionDisplayed member variable is set to True whenever the model selection has been changed and the new selection
	' has already been displayed in the statistics area.
	Private m_SelectionDisplayed As Boolean = False

	'The m_GridWrapper_ProductionDefinitions member variable stores the datagridview wrapper used to manipulate
	' the production definition list in the panel.
	Private m_GridWrapper_ProductionDefinitions As clsDPDataGridViewWrapper = Nothing

	'The m_InfoBoxUpdated member variable is set to true whenever the information box has been displayed.
	Private m_InfoBoxUpdated As Boolean = False

#End Region

#Region " Supporting Enumerations "

	''' <summary>
	''' These values are indexes into imlProjectTree, whose images 0 and 1 are set in the designer,
	''' so the order must match that list.
	''' </summary>
	Public Enum TreeImageEnum
		Project = 0
		Experiment = 1
	End Enum

	''' <summary>
	''' Member values are implicit: None 0, FreeTrial 1, AddProcessors 2, AddComputers 3,
	''' AddAccelerator 4, NumberOfMessages 5. The numeric value forms the dismissal setting key, so
	''' reordering or inserting members changes which saved dismissals apply. NumberOfMessages is a
	''' count, not a message.
	''' </summary>
	Public Enum UpsellMessageEnum
		None

		''' <summary>
		''' Display a message that the software is in Evaluation mode and gives you the option to purchase after the evaluation period.
		''' </summary>
		''' <remarks>This message is never dismissed.</remarks>
		FreeTrial

		''' <summary>
		''' Display a message that the user should add more Infinity processors.
		''' </summary>
		AddProcessors

		''' <summary>
		''' Display a message that the user may get an even speed-up by adding Infinity Solvers on additional computers.
		''' </summary>
		AddComputers

		AddAccelerator

		NumberOfMessages
	End Enum

#End Region

	Private m_OnlineContent As clsNDOnlineContent = Nothing

	''' <summary>
	''' The 1900 date is the never-updated sentinel that UpdateNews tests before applying the hourly
	''' limit.
	''' </summary>
	Private m_LastNewsUpdateUTCTime As Date = #1/1/1900#
	''' <summary>
	''' This holds the checksum of the tree as last built successfully; zero forces a rebuild.
	''' </summary>
	Private m_ProjectTreeChecksum As Integer = 0
	Private m_InitializingResources As Boolean = False
	''' <summary>
	''' This is set when a news update or column sizing throws, and it forces the next UpdateNews to
	''' reload regardless of the hourly limit.
	''' </summary>
	Private m_NewsControlCorrupted As Boolean = False

#Region " Initialization "

	Public Overrides Function InitializeResources(ByVal container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'InitializeResources is called from the main form immediately after loading the screen and
		' is only called once at the beginning of processing. The most important step in the function
		' is to store the reference to the main container.
		'
		'**Arguments**
		'frmDPMain(in)		- Main container form to show and hide screens.
		'errorMessage(out)	- String to hold error message returned by function
		'connection(in, opt)- Database connection object. If a connection object is not passed by the user
		'                     one is created and used for this function only.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, the error message string will
		' return the error message. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'08/01/2006	1730							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		'Initialize base class first
		returnValue = MyBase.InitializeResources(container, errorMessage, connection)

		' This flag stays set for the whole initialization and is cleared in Finally.
		' lvNews_Resize checks it to skip column sizing.
		m_InitializingResources = True
		Try
			' This must be created before HandleNoSelection and UpdateNews run, because UpdateNews
			' dereferences m_OnlineContent.
			m_OnlineContent = New clsNDOnlineContent(clsNDLicensing_Enums.RalmeLio.Infinity, modNDProducts.Versioning_MajorVersion, modNDProducts.Versioning_BuildNumber, modNDProducts.Versioning_BetaNumber, Engine_LicensingInformation().GetProductEffectiveEndDate(clsNDLicensing_Enums.RalmeLio.Infinity, #1/1/1900#, ""))

			' Each failing step overwrites errorMessage, so only the last failure is reported,
			' while returnValue stays False once any step fails.
			If Not HandleNoSelection() Then
				returnValue = False
				errorMessage = "HandleNoSelection failed."
			End If

			'Add and initialize processing subpanel
			m_Subpanel_Processing.Dock = DockStyle.Fill
			' The processing subpanel fills the upper half of sptBottomRight, above the tip panel.
			' It is added to the layout before its own InitializeResources runs.
			Me.sptBottomRight.Panel1.Controls.Add(m_Subpanel_Processing)
			If Not m_Subpanel_Processing.InitializeResources(Me, errorMessage, connection) Then
				returnValue = False
				errorMessage = "Processing subpanel failed: " + errorMessage
			End If

			' The wrapper is created only here. If initialization stops earlier, HandleTimer and
			' UpdateProductionDefinitionControls find Nothing and skip the grid.
			m_GridWrapper_ProductionDefinitions = New clsDPDataGridViewWrapper(Me.dgvProductionDefinitions, False, Nothing) 'No table name will be associated with this wrapper.
			If Not m_GridWrapper_ProductionDefinitions.SetQuery(clsDPProductionDefinition.QueryStringForDisplay, connection, False, False) Then
				returnValue = False
				errorMessage = "Production grid failed."
			End If

			If Not UpdateNews() Then
				returnValue = False
				errorMessage = "UpdateNews failed."
			End If

			If Not UpdateUpsellMessage() Then
				returnValue = False
				errorMessage = "UpdateUM failed."
			End If

		Catch ex As Exception
			returnValue = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")

		Finally
			m_InitializingResources = False

		End Try

		Return returnValue
	End Function

#End Region

#Region " Timer Handler Function "

	Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'HandleTimer is called from the main form when the infoTimer tick event fires. While the
		' panel is active, the Timer_Tick event handles the timer message by calling this function.
		'
		'**Arguments**
		'connection(in, opt)- Database connection object. If a connection object is not passed by the user
		'                     one is created and used for this function only.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'06/27/2006	1555							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = MyBase.HandleTimer(connection)
		Dim message As String = ""

		Try
			' While the panel is hidden, timer ticks do no database or news work here.
			If Me.PanelIsVisible() Then
				' The tree is updated first because a rebuild may change the selection through
				' AfterSelect. The statistics below are then read for the resulting selection.
				If Not UpdateProjectTree(connection) Then
					returnValue = False
					message = "UpdateProjectTree failed."
				End If

				If Not UpdateSelectionStatistics(connection) Then
					returnValue = False
					message = "UpdateSelectionStatistics failed."
				End If

				If Not m_Subpanel_Processing.HandleTimer(connection) Then
					returnValue = False
					message = "m_Subpanel_Processing.HandleTimer failed."
				End If

				If Not (m_GridWrapper_ProductionDefinitions Is Nothing) Then
					With m_GridWrapper_ProductionDefinitions
						If Not .Refresh(0, False, False, False, connection) Then
							returnValue = False
							message = "m_GridWrapper_ProductionDefinitions failed."
						End If
					End With

					If Not UpdateProductionDefinitionControls() Then
						returnValue = False
						message = "UpdateProductionDefinitionControls failed."
					End If
				End If

				' The info box is chosen once per UpdateContext. Projects, experiments and
				' production definitions are counted in that order, and the first empty level
				' picks the box. m_InfoBoxUpdated is set even when SetInfoBox fails, so it is not
				' retried until UpdateContext clears it.
				If Not m_InfoBoxUpdated Then
					Dim infoBoxIndex As frmDPMain.InfoBoxIndexEnum = frmDPMain.InfoBoxIndexEnum.Main_NoProjects
					If g_DBAccess.CountForSelectQuery(clsDPProject.QueryStringForUndeletedProjects, connection) > 0 Then
						If g_DBAccess.CountForSelectQuery(clsDPExperiment.QueryStringForUndeletedExperiments, connection) > 0 Then
							If g_DBAccess.CountForSelectQuery(clsDPProductionDefinition.QueryStringForDisplay, connection) > 0 Then
								infoBoxIndex = frmDPMain.InfoBoxIndexEnum.Main_HaveProduction
							Else
								infoBoxIndex = frmDPMain.InfoBoxIndexEnum.Main_NoProduction
							End If
						Else
							infoBoxIndex = frmDPMain.InfoBoxIndexEnum.Main_NoExperiments
						End If
					Else
						infoBoxIndex = frmDPMain.InfoBoxIndexEnum.Main_NoProjects
					End If

					If Not SetInfoBox(infoBoxIndex, frmDPMain.InfoBoxLocationEnum.TopCenter) Then
						returnValue = False
						message = "SetInfoBox failed."
					End If
					m_InfoBoxUpdated = True
				End If

				If Not UpdateNews() Then
					returnValue = False
					message = "UpdateNews failed."
				End If

			End If

		Catch ex As Exception
			returnValue = False
			message = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
		End Try

		' Only the last failing step's text reaches the message, while returnValue reflects every
		' step.
		GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod(), message, "")

		Return returnValue
	End Function

#End Region

#Region " Context Switching Function "

	Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'UpdateContext is called every time the state shown by the main screen changes. In the case
		' of this screen, processing doesn't have a context so no variables need to be set up
		' every time the screen is shown.
		'
		'**Arguments**
		'connection(in, opt)- Database connection object. If a connection object is not passed by the user
		'                     one is created and used for this function only.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'06/27/2006	1000							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = MyBase.UpdateContext(connection)

		Try
			' This is cleared even when the panel is hidden, so titles and notes are rewritten
			' from the selected objects the next time the statistics update.
			m_SelectionDisplayed = False

			If Me.PanelIsVisible() Then
				'Turn off the redisplaying of info box, then update project tree.
				m_InfoBoxUpdated = False

				' m_InfoBoxUpdated was cleared just above, so the next visible tick picks the info
				' box again.
				If Not UpdateProjectTree(connection) Then returnValue = False
				If Not m_Subpanel_Processing.UpdateContext(connection) Then returnValue = False
			End If

		Catch ex As Exception
			returnValue = False
		End Try

		Return returnValue
	End Function

#End Region

#Region " Shut Down Functions "

	Public Overrides Function ReleaseResources() As Boolean
		'******************************************************************************************
		'ReleaseResources is called once when the program shuts down. Its purpose is to release any
		' resources which might prevent the program from exiting normally.
		'
		'**Arguments**
		'None
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'08/28/2006								Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = MyBase.ReleaseResources()

		Try
			' Only the processing subpanel holds resources released here. The base class result is
			' kept unless the subpanel fails.
			If Not m_Subpanel_Processing Is Nothing Then
				If Not m_Subpanel_Processing.ReleaseResources Then
					returnValue = False
				End If
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

#End Region

#Region " Event Handler Code -- Project Tree "

	Private Sub btnAddProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddProject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'12/17/2006	1100							Created code
		'******************************************************************************************
		CreateNewProject()
	End Sub

	Private Sub btnAddProject2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddProject2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date		Time		Initals		Action
		'12/17/2006	1115							Created code
		'******************************************************************************************
		CreateNewProject()
	End Sub

	Private Sub tvProjectTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvProjectTree.AfterSelect
		'************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/12/2007							Added code to handle selecting projects and experiments.
		'************************************************************************************
		Try
			' Name holds the signed ID written by UpdateProjectTree: positive for a project,
			' negative for an experiment, zero for nothing selected. A name that is not an Integer
			' throws here, and the empty Catch leaves the previous selection fields as they were.
			Dim objectID As Integer = CInt(e.Node.Name)
			If objectID > 0 Then
				'Project selected
				HandleProjectSelection(objectID)
			ElseIf objectID < 0 Then
				HandleExperimentSelection(-objectID)
			Else
				'Nothing selected
				HandleNoSelection()
			End If

		Catch ex As Exception
		End Try
	End Sub

	Private Sub tvProjectTree_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvProjectTree.NodeMouseClick
		'******************************************************************************************
		'NodeMouseClick handles the event fired when the user selects an object in a treeview -- 
		' called before the AfterSelect event.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Added code to handle right mouse clicks to select nodes.
		'******************************************************************************************
		If e.Button = Windows.Forms.MouseButtons.Right Then
			' A right-click does not move the selection by itself. Selecting the node here raises
			' AfterSelect before the context menu opens, so mnuProjectTree_Opening reads the
			' clicked node's project or experiment.
			tvProjectTree.SelectedNode = e.Node
		End If
	End Sub

	Private Sub mnuProjectTree_Opening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProjectTree.Opening
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/12/2007							Added code to set menu items depending on project or experiment selection.
		'******************************************************************************************
		mitCreateNewProject.Enabled = Not Engine_IsAgentOnly()
		' The experiment is tested first because an experiment selection also fills
		' m_SelectedProject with its parent. The Open item is never disabled; with nothing
		' selected, the open call does nothing.
		If Not (m_SelectedExperiment Is Nothing) Then
			mitOpenProjectTreeObject.Text = "Open Experiment..."
			mitViewProjectTreeObjectSettings.Text = "View Experiment Settings..."
			mitDeleteProjectTreeObject.Text = "Delete Experiment..."
			mitViewProjectTreeObjectSettings.Enabled = True
			mitDeleteProjectTreeObject.Enabled = True
			mitCreateNewExperiment.Enabled = True

		Else
			mitOpenProjectTreeObject.Text = "Open Project..."
			mitViewProjectTreeObjectSettings.Text = "View Project Settings..."
			mitDeleteProjectTreeObject.Text = "Delete Project..."
			If Not (m_SelectedProject Is Nothing) Then
				mitViewProjectTreeObjectSettings.Enabled = True
				mitDeleteProjectTreeObject.Enabled = True
				mitCreateNewExperiment.Enabled = True

			Else
				mitViewProjectTreeObjectSettings.Enabled = False
				mitDeleteProjectTreeObject.Enabled = False
				mitCreateNewExperiment.Enabled = False

			End If
		End If
	End Sub

	Private Sub tvProjectTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvProjectTree.DoubleClick
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'12/17/2006	1130					Created code
		'01/03/2006							Changed to only open projects and experiments -- not just project names.
		'******************************************************************************************
		OpenSelectedProjectTreeObject()
	End Sub

#End Region

#Region " Unselected Project Functions "

	Private Function UpdateProjectTree(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'UpdateProjectTree uses the project and experiment queries to determine if a reload of
		' the project tree is required. If so, it reloads the project tree and if any of the
		' previously expanded nodes still exist, returns them to the expanded state. Currently
		' there is no method to handle node cascades on the server, so a simple count of experiments
		' acts as the server object checksum, meaning models and samples are not calculated.
		'
		'**Arguments**
		'connection(in, opt)- Database connection object. If a connection object is not passed by the user
		'                     one is created and used for this function only.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'01/04/2007							Modified function to check experiment checksums to see 
		'							if experiments were created, modified, or deleted.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Dim errorMessage As String = ""

		Try
			'Initialize checksum
			Dim currentCheckSum As Integer = 0
			Dim strQuery As String = clsDPProject.QueryStringForDisplay(clsDPProject.ProjectStateEnum.Submitted)

			If strQuery <> "" Then
				Dim dsProjectWrapper As clsDPDataSetWrapper
				dsProjectWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

				If Not dsProjectWrapper Is Nothing Then
					Try
						Do Until dsProjectWrapper.EOF OrElse (returnValue = False)
							' currentCheckSum is a plain Integer sum. With the language's default
							' overflow checking, a total past Integer.MaxValue throws, and the
							' outer Catch turns that into a False return with the tree unchanged.
							Dim newDPProject As New clsDPProject(dsProjectWrapper)

							'Create query and get properly ordered list of experiments and append to list.
							currentCheckSum += newDPProject.DisplayChecksum

							'Get experiment records to add to list
							Dim strExperimentQuery As String = clsDPExperiment.QueryStringForProjectID(newDPProject.ID, True)

							If strExperimentQuery <> "" Then
								Dim dsExperimentWrapper As clsDPDataSetWrapper
								dsExperimentWrapper = g_DBAccess.GetDataSetWrapper(strExperimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

								If Not dsExperimentWrapper Is Nothing Then
									Try
										Do Until dsExperimentWrapper.EOF OrElse (returnValue = False)
											Dim newDPExperiment As New clsDPExperiment(dsExperimentWrapper)

											'Create query and get properly ordered list of experiments and append to list.
											currentCheckSum += newDPExperiment.DisplayChecksum

											dsExperimentWrapper.MoveNext()
										Loop

									Catch
										returnValue = False
										errorMessage = clsDPMessage.GenerateExceptionMessageText(Err.GetException, MethodBase.GetCurrentMethod(), "inner3", "")

									Finally
										dsExperimentWrapper.Close()
										dsExperimentWrapper = Nothing

									End Try
								Else
									returnValue = False
									errorMessage = "Could not access experiment list."
								End If

							Else
								returnValue = False
								errorMessage = "Could not get experiment query."
							End If

							dsProjectWrapper.MoveNext()
						Loop

					Catch
						returnValue = False
						errorMessage = clsDPMessage.GenerateExceptionMessageText(Err.GetException, MethodBase.GetCurrentMethod(), "inner2", "")

					Finally
						dsProjectWrapper.Close()
						dsProjectWrapper = Nothing

					End Try
				Else
					returnValue = False
					errorMessage = "Could not access project list."
				End If
			Else
				returnValue = False
				errorMessage = "Could not get project query."
			End If

			' The tree is rebuilt only when the summed DisplayChecksum of all projects and
			' experiments differs from the value stored after the last successful rebuild.
			' Otherwise the existing nodes, their selection and their expansion are left untouched
			' between timer ticks. A failed first pass skips the rebuild entirely.
			If returnValue AndAlso (currentCheckSum <> m_ProjectTreeChecksum) Then
				'Update the projects under our control
				Dim selectedID As Integer = 0

				' selectedID is captured before Nodes.Clear so the same project or experiment can
				' be reselected by its signed ID after the rebuild.
				If Not (tvProjectTree.SelectedNode Is Nothing) Then selectedID = CInt(tvProjectTree.SelectedNode.Name)

				'Refresh project list
				currentCheckSum = 0

				' The records are read a second time rather than reused. The checksum is
				' recomputed from what actually goes into the tree, so the stored value matches
				' the displayed nodes even if data changed between the two passes.
				tvProjectTree.Nodes.Clear()

				'Reselect the project and experiment records
				Dim dsProjectWrapper As clsDPDataSetWrapper
				dsProjectWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

				If Not dsProjectWrapper Is Nothing Then
					Try
						Do Until dsProjectWrapper.EOF OrElse (returnValue = False)
							Dim newDPProject As New clsDPProject(dsProjectWrapper)

							'Create query and get properly ordered list of experiments and append to list.
							currentCheckSum += newDPProject.DisplayChecksum
							Dim newTreeNode As New TreeNode(newDPProject.Name)
							' Node names carry the record ID as text. A project keeps its positive
							' ID and an experiment stores its ID negated, so project 12 is "12"
							' and experiment 7 is "-7". tvProjectTree_AfterSelect and the
							' selectedID restore both parse the name back with CInt and read 0 as
							' no selection, so any change to this encoding must change both
							' readers.
							newTreeNode.Name = newDPProject.ID
							newTreeNode.ImageIndex = TreeImageEnum.Project
							newTreeNode.SelectedImageIndex = TreeImageEnum.Project
							tvProjectTree.Nodes.Add(newTreeNode)
							If selectedID = newDPProject.ID Then
								' Assigning SelectedNode raises AfterSelect. That reloads the
								' selected object from the database and clears
								' m_SelectionDisplayed, so the statistics area is redrawn for the
								' reselected node.
								tvProjectTree.SelectedNode = newTreeNode
							End If

							Dim strExperimentQuery As String = clsDPExperiment.QueryStringForProjectID(newDPProject.ID, True)

							If strExperimentQuery <> "" Then
								Dim dsExperimentWrapper As clsDPDataSetWrapper
								dsExperimentWrapper = g_DBAccess.GetDataSetWrapper(strExperimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

								If Not dsExperimentWrapper Is Nothing Then
									Try
										Do Until dsExperimentWrapper.EOF OrElse (returnValue = False)
											Dim newDPExperiment As New clsDPExperiment(dsExperimentWrapper)

											'Create query and get properly ordered list of experiments and append to list.
											currentCheckSum += newDPExperiment.DisplayChecksum
											Dim newExperimentDisplayName As String = newDPExperiment.Name

											If newDPExperiment.State = clsDPExperiment.ExperimentStateEnum.Paused Then
												' The suffix is display text only. The node Name
												' still carries the ID, so selection and reselection
												' ignore it.
												newExperimentDisplayName &= "   (Paused)" 'Want space to set it apart slightly from title
											ElseIf newDPExperiment.State = clsDPExperiment.ExperimentStateEnum.Halted Then
												newExperimentDisplayName &= "   (Halted)" 'Want space to set it apart slightly from title
											End If

											Dim newChildNode As New TreeNode(newExperimentDisplayName)
											' Negating keeps experiment IDs apart from project IDs
											' in the same Name space. tvProjectTree_AfterSelect
											' routes a negative name to HandleExperimentSelection
											' after negating it back.
											newChildNode.Name = -newDPExperiment.ID
											newChildNode.ImageIndex = TreeImageEnum.Experiment
											newChildNode.SelectedImageIndex = TreeImageEnum.Experiment
											newTreeNode.Nodes.Add(newChildNode)
											If selectedID = -newDPExperiment.ID Then
												tvProjectTree.SelectedNode = newChildNode
											End If

											dsExperimentWrapper.MoveNext()
										Loop

									Catch
										returnValue = False
										errorMessage = clsDPMessage.GenerateExceptionMessageText(Err.GetException, MethodBase.GetCurrentMethod(), "innerb2", "")

									Finally
										dsExperimentWrapper.Close()
										dsExperimentWrapper = Nothing

									End Try
								Else
									returnValue = False
									errorMessage = "Could not access experiment list 2."
								End If

							Else
								returnValue = False
								errorMessage = "Could not access experiment query 2."
							End If

							dsProjectWrapper.MoveNext()
						Loop

						'Expand the tree. Note that calling ExpandAll during the processing loop causes a lot of screen flickering.
						tvProjectTree.ExpandAll()

					Catch
						returnValue = False
						errorMessage = clsDPMessage.GenerateExceptionMessageText(Err.GetException, MethodBase.GetCurrentMethod(), "innerb", "")

					Finally
						dsProjectWrapper.Close()
						dsProjectWrapper = Nothing

					End Try
				Else
					returnValue = False
					errorMessage = "Could not access project list 2."
				End If

				' When the previous selection is not among the rebuilt nodes, the first project is
				' selected instead. With no nodes at all, nothing is selected here.
				If (tvProjectTree.SelectedNode Is Nothing) AndAlso (tvProjectTree.Nodes.Count > 0) Then
					tvProjectTree.SelectedNode = tvProjectTree.Nodes(0)
				End If

				If returnValue Then
					m_ProjectTreeChecksum = currentCheckSum
				Else
					' Zero forces a rebuild on the next call whenever the real sum is non-zero.
					m_ProjectTreeChecksum = 0
				End If
			End If

		Catch ex As Exception
			returnValue = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
		End Try

		'Generate any warning or error messages necessary.
		General_GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return returnValue
	End Function

	Private Function UpdateSelectionStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'02/04/2008							GSCC00010048 - set failure if resource has been deleted since last update.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Dim errorMessage As String = ""

		Try
			' The experiment is tested before the project because selecting an experiment also
			' sets its parent project.
			If Not (m_SelectedExperiment Is Nothing) Then
				If Not UpdateExperimentStatistics(connection) Then
					returnValue = False
					errorMessage = "UpdateExperimentStatistics failed."
				End If
			ElseIf Not (m_SelectedProject Is Nothing) Then
				If Not UpdateProjectStatistics(connection) Then
					returnValue = False
					errorMessage = "UpdateProjectStatistics failed."
				End If
			Else
				If Not UpdateNoStatistics() Then
					returnValue = False
					errorMessage = "UpdateNoStatistics failed."
				End If
			End If

		Catch ex As Exception
			returnValue = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
		End Try

		'Generate any warning or error messages necessary.
		General_GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return returnValue
	End Function

	Private Sub mitCreateNewExperiment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitCreateNewExperiment.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		CreateNewExperimentInSelectedProject()
	End Sub

	Private Sub mitCreateNewProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitCreateNewProject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		CreateNewProject()
	End Sub

	Private Sub mitDeleteProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitDeleteProjectTreeObject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		DeleteSelectedProjectTreeObject()
	End Sub

	Private Sub mitOpenProjectTreeObject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitOpenProjectTreeObject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		OpenSelectedProjectTreeObject()
	End Sub

	Private Sub mitViewProjectSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitViewProjectTreeObjectSettings.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		ViewSelectedProjectTreeObjectSettings()
	End Sub

	Private Function CreateNewExperimentInSelectedProject() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/08/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not (m_SelectedProject Is Nothing) Then
				If Not (m_SelectedProject Is Nothing) Then
					' The project is passed both through the shared CurrentProjectID and as the
					' ChangeDisplay argument.
					CurrentProjectID = m_SelectedProject.ID
					ChangeDisplay(PanelTypeEnum.CreateExperiment, m_SelectedProject.ID, 0, 0)
				End If
			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = True
		End Try

		Return returnValue
	End Function

	Private Function CreateNewProject() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'12/21/2006	1730					Created code
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not Engine_IsAgentOnly() Then
				ChangeDisplay(PanelTypeEnum.CreateProject, 0, 0, 0)
			Else
				Engine_DisplayNotAvailableInAgent()
			End If
		Catch ex As Exception
			returnValue = True
		End Try

		Return returnValue
	End Function

	Private Function DeleteSelectedProjectTreeObject() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'12/17/2006	1145					Created code
		'01/03/2007							Modified form to delete either projects or experiments.
		'							Modified form to use new prompt dialog.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		Try
			'Delete the experiment after confirming twice with the user.
			If Not (m_SelectedExperiment Is Nothing) Then
				' Both prompts must be answered Yes; any other answer leaves the experiment
				' untouched.
				Dim firstPrompt As New frmDPPromptYesNo("Delete Experiment?", _
				 "Are you sure you want to delete the experiment '" + m_SelectedExperiment.Name + _
				 "' from project '" + m_SelectedExperiment.ProjectName + _
				 "'?" + vbCrLf + vbCrLf + _
				 "ALL models and research associated with this experiment will be lost.")

				If firstPrompt.ShowDialog = DialogResult.Yes Then
					'User is sure
					Dim secondPrompt As New frmDPPromptYesNo("Are you sure?", _
					 "Are you really sure you want to delete '" + m_SelectedExperiment.Name + _
					 "' from project '" + m_SelectedExperiment.ProjectName + "'?")

					If secondPrompt.ShowDialog = DialogResult.Yes Then
						'User is sure, set cursor to processing
						Me.Cursor = Cursors.WaitCursor

						'Set value so experiment will not be written in display subsequently
						If m_SelectedExperiment.SetState(clsDPExperiment.ExperimentStateEnum.Deleted) Then
							' Once the state is set to Deleted, the experiment's tasks are paused.
							' Its parent project is then selected so the panel stops showing the
							' deleted experiment.
							Database_PauseOrResumeTasksForExperimentID(m_SelectedExperiment.ID, True)
							HandleProjectSelection(m_SelectedExperiment.ProjectID)
							' The rebuild reselects by the tree's current node, which is still the
							' experiment's node. If that experiment is no longer listed, the first
							' project is selected.
							UpdateProjectTree()
						End If
						Me.Cursor = Cursors.Default
					End If
				End If

				'Delete the project after confirming twice with the user.
			ElseIf Not (m_SelectedProject Is Nothing) Then
				Dim firstPrompt As New frmDPPromptYesNo("Delete Project?", _
				 "Are you sure you want to delete the project '" + m_SelectedProject.Name + _
				 "'?" + vbCrLf + vbCrLf + _
				 "ALL models and research associated with this project will be lost.")

				If firstPrompt.ShowDialog = DialogResult.Yes Then
					'User is sure
					Dim secondPrompt As New frmDPPromptYesNo("Are you sure?", _
					 "Are you really sure you want to delete '" + m_SelectedProject.Name + "'?")

					If secondPrompt.ShowDialog = DialogResult.Yes Then
						'User is sure, set cursor to processing
						Me.Cursor = Cursors.WaitCursor

						'Set value so project will not be written in display subsequently
						If m_SelectedProject.SetState(clsDPProject.ProjectStateEnum.Deleted) Then
							Database_PauseOrResumeTasksForProjectID(m_SelectedProject.ID, True)
							' The project object is dropped before the rebuild. If the rebuild
							' then selects another node, AfterSelect loads that node afresh.
							m_SelectedProject = Nothing
							m_SelectionDisplayed = False
							UpdateProjectTree()
						End If
						Me.Cursor = Cursors.Default
					End If
				End If
			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = True
		End Try

		Return returnValue
	End Function

	Private Function OpenSelectedProjectTreeObject() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/02/2007							Created code.
		'01/08/2007							Changed variable names and added check for experiment.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not (m_SelectedExperiment Is Nothing) Then
				ChangeDisplay(PanelTypeEnum.ExperimentDashboard, m_SelectedExperiment.ProjectID, m_SelectedExperiment.ID, 0)
			ElseIf Not (m_SelectedProject Is Nothing) Then
				ChangeDisplay(PanelTypeEnum.ProjectDashboard, m_SelectedProject.ID, 0, 0)
			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = True
		End Try

		Return returnValue
	End Function

	Private Function ViewSelectedProjectTreeObjectSettings() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not (m_SelectedExperiment Is Nothing) Then
				'Settings tab of the experiment dashboard
				ChangeDisplay(PanelTypeEnum.ExperimentDashboard, m_SelectedExperiment.ProjectID, m_SelectedExperiment.ID, 6)
			ElseIf Not (m_SelectedProject Is Nothing) Then
				'Settings tab of the project dashboard
				ChangeDisplay(PanelTypeEnum.ProjectDashboard, m_SelectedProject.ID, 0, 2)
			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = True
		End Try

		Return returnValue
	End Function

	Private Sub btnDeleteProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteProject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		Try
			' In agent-only mode these buttons show the not-available notice instead of acting.
			If Not Engine_IsAgentOnly() Then
				DeleteSelectedProjectTreeObject()
			Else
				Engine_DisplayNotAvailableInAgent()
			End If
		Catch
		End Try
	End Sub

	Private Sub btnOpenProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenProject.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		Try
			If Not Engine_IsAgentOnly() Then
				OpenSelectedProjectTreeObject()
			Else
				Engine_DisplayNotAvailableInAgent()
			End If
		Catch
		End Try
	End Sub

	Private Sub btnViewSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewSettings.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/14/2007							Created code.
		'******************************************************************************************
		Try
			If Not Engine_IsAgentOnly() Then
				ViewSelectedProjectTreeObjectSettings()
			Else
				Engine_DisplayNotAvailableInAgent()
			End If
		Catch
		End Try
	End Sub

#End Region

#Region " Event Hanlder Code - Selection Statistics Control "

	Private Sub lblExternalData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblExternalData.Click
		'******************************************************************************************
		'Code to handle clicks on the label referring to the project's raw data. Takes the user
		' to the processing list screen.
		'
		'**Modification History**
		'
		'01/08/2007							Added code to handle assigning external data IDs based on selected project
		'							or experiment.
		'******************************************************************************************
		Try
			If Not (m_SelectedExperiment Is Nothing) Then
				' The target panels open with zero IDs, so the list or data source to show travels
				' through these shared properties, which must be set first. With neither a project
				' nor an experiment selected, the external data screen opens with whatever
				' CurrentExternalDataSourceID already holds.
				CurrentProcessingListID = m_SelectedExperiment.ProcessingListID
				ChangeDisplay(PanelTypeEnum.ManageProcessingLists, 0, 0, 0)

			Else
				If Not (m_SelectedProject Is Nothing) Then
					CurrentExternalDataSourceID = CInt(Database_ExternalDataIDForRawDataOfProjectID(m_SelectedProject.ID))
				End If

				ChangeDisplay(PanelTypeEnum.ManageExternalData, 0, 0, 0)
			End If

		Catch
		End Try
	End Sub

	Private Sub rtbNotes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtbNotes.TextChanged
		'******************************************************************************************
		'When the user changes the notes in the project, the database will be updated immediately to
		' reflect the new project notes.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'08/12/2006	1345							Created code.
		'03/09/2007							Removed warehouse manager code.
		'******************************************************************************************
		Try
			' This runs on every change to the box, including the Rtf assignments made by the
			' Update...Statistics functions. The experiment wins over the project because
			' selecting an experiment also sets m_SelectedProject to its parent.
			If (Not m_SelectedExperiment Is Nothing) Then
				m_SelectedExperiment.SetNotes(rtbNotes.Rtf)
			ElseIf (Not m_SelectedProject Is Nothing) Then
				m_SelectedProject.SetNotes(rtbNotes.Rtf)
			End If

		Catch
		End Try
	End Sub

	Private Function HandleExperimentSelection(ByVal experimentID As Integer) As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		'Get selected experiment object associated with selection
		m_SelectedExperiment = Database_ExperimentForID(experimentID)

		' An experiment that is not found, or has a ProjectID of zero or less, leaves
		' m_SelectedProject as Nothing. Keeping the parent project otherwise lets the
		' create-experiment command work while an experiment is selected.
		If Not (m_SelectedExperiment Is Nothing) AndAlso (m_SelectedExperiment.ProjectID > 0) Then
			m_SelectedProject = Database_ProjectForID(m_SelectedExperiment.ProjectID)
		Else
			m_SelectedProject = Nothing
		End If
		' Clearing the flag forces the one-time display block to run for the new selection.
		m_SelectionDisplayed = False
		returnValue = UpdateExperimentStatistics()

		Return returnValue
	End Function

	Private Function HandleNoSelection() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		m_SelectedExperiment = Nothing
		m_SelectedProject = Nothing
		m_SelectionDisplayed = False

		returnValue = UpdateNoStatistics()

		Return returnValue
	End Function

	Private Function HandleProjectSelection(ByVal projectID As Integer) As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		' This is cleared first so every test that checks the experiment before the project treats
		' this as a project selection.
		m_SelectedExperiment = Nothing

		'Get selected project object associated with selection
		m_SelectedProject = Database_ProjectForID(projectID)
		' Clearing the flag forces the one-time display block to run for the new project.
		m_SelectionDisplayed = False
		returnValue = UpdateProjectStatistics()

		Return returnValue
	End Function

	Private Function UpdateExperimentStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/02/2007							Created Function
		'******************************************************************************************
		Dim returnValue As Boolean = True

		If Not (m_SelectedExperiment Is Nothing) Then
			' Titles, notes and buttons are written once per selection. Without this guard every
			' timer tick would reassign rtbNotes.Rtf, replacing text the user is editing and
			' triggering another SetNotes.
			If Not m_SelectionDisplayed Then
				grpSelectedProject.Text = "Selected Experiment: " + m_SelectedExperiment.Name
				lblExternalDataLabel.Text = "Processing List:"
				lblExternalData.Text = m_SelectedExperiment.ProcessingDescription(connection)
				grpNotes.Text = String.Concat("Notes on ", m_SelectedExperiment.Name)
				' Assigning Rtf raises rtbNotes_TextChanged, which writes the box back through
				' SetNotes. m_SelectedExperiment is already set when this runs, so the write goes
				' to the same experiment whose notes were just loaded.
				rtbNotes.Rtf = m_SelectedExperiment.Notes
				btnOpenProject.Text = "Open Experiment"
				btnDeleteProject.Text = "Delete Experiment"
				btnOpenProject.Enabled = True
				btnViewSettings.Enabled = True
				btnDeleteProject.Enabled = True
				grpSelectedProject.Enabled = True
				rtbNotes.Enabled = True
				m_SelectionDisplayed = True
			End If

			' The counts are refreshed on every call, outside the once-per-selection block.
			lblModelCount.Text = m_SelectedExperiment.ModelsEvaluatedReport(False, connection)
			lblInputCount.Text = m_SelectedExperiment.InputsEvaluatedReport(False, connection)

		Else
			returnValue = False
		End If

		Return returnValue
	End Function

	Private Function UpdateNoStatistics() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/03/2007							Created function
		'******************************************************************************************
		Dim returnValue As Boolean = True

		Try
			If Not m_SelectionDisplayed Then
				' These two must be cleared before rtbNotes.Rtf is emptied below. The TextChanged
				' handler checks them, and with both Nothing the empty text is written to no
				' project or experiment.
				m_SelectedExperiment = Nothing
				m_SelectedProject = Nothing
				grpSelectedProject.Text = "Selected Project"
				lblExternalDataLabel.Text = "External Data:"
				lblExternalData.Text = "..."
				lblModelCount.Text = "..."
				lblInputCount.Text = "..."
				btnOpenProject.Text = "Open Project"
				btnDeleteProject.Text = "Delete Project"
				btnOpenProject.Enabled = False
				btnViewSettings.Enabled = False
				btnDeleteProject.Enabled = False
				grpSelectedProject.Enabled = False
				grpNotes.Text = "Notes"
				rtbNotes.Enabled = False
				' Emptying the box raises TextChanged. Because both selections were cleared above,
				' the handler has nothing to write to.
				rtbNotes.Rtf = ""
				m_SelectionDisplayed = True
			End If

		Catch
			returnValue = False
		End Try

		Return returnValue
	End Function

	Private Function UpdateProjectStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/02/2007							Created Function
		'******************************************************************************************
		Dim returnValue As Boolean = True

		If Not (m_SelectedProject Is Nothing) Then
			If Not m_SelectionDisplayed Then
				grpSelectedProject.Text = "Selected Project: " + m_SelectedProject.Name
				lblExternalDataLabel.Text = "External Data:"
				lblExternalData.Text = Database_ExternalDataNameForRawDataOfProjectID(m_SelectedProject.ID, connection)
				grpNotes.Text = "Notes on " + m_SelectedProject.Name
				' Assigning Rtf raises rtbNotes_TextChanged. m_SelectedProject is already set and
				' m_SelectedExperiment is Nothing, so the loaded notes are written back to this
				' same project.
				rtbNotes.Rtf = m_SelectedProject.Notes
				btnOpenProject.Text = "Open Project"
				btnDeleteProject.Text = "Delete Project"
				btnOpenProject.Enabled = True
				btnViewSettings.Enabled = True
				btnDeleteProject.Enabled = True
				grpSelectedProject.Enabled = True
				rtbNotes.Enabled = True
				m_SelectionDisplayed = True
			End If

			'Update model and input counts
			Dim modelCount As Integer = CInt(g_DBAccess.GetSingleValueAsLong(clsDPModel.QueryStringForProjectCount(m_SelectedProject.ID), connection, 0, 60, True, "ModelCount", False, False, False, ""))

			' Zero or a negative count shows "None", and 3 shows "3 Models". The Long from the
			' query is narrowed with CInt, which throws above Integer.MaxValue.
			If modelCount > 0 Then
				lblModelCount.Text = modelCount & " Models"
			Else
				lblModelCount.Text = "None"
			End If

			Dim inputCount As Integer = CInt(g_DBAccess.GetSingleValueAsLong(clsDPExperimentColumn.QueryStringForProjectInputCount(m_SelectedProject.ID), connection, 0, 60, True, "", False, False, False, ""))

			If inputCount > 0 Then
				lblInputCount.Text = inputCount & " Inputs"
			Else
				lblInputCount.Text = "None"
			End If
		Else
			returnValue = False
		End If

		Return returnValue
	End Function

#End Region

#Region " Event Handler Code -- Production Lists "

	''' <summary>
	''' Right-clicking a data row selects it, reloads its definition, sets the menu items and shows
	''' the menu at the cursor. A RowIndex of -1 is the column header and is ignored.
	''' </summary>
	Private Sub dgvProductionDefinitions_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvProductionDefinitions.CellMouseClick
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code to handle context menu.
		'******************************************************************************************
		If (e.Button = Windows.Forms.MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
			'Select the row (SelectionChanged event should be fired by the grid wrapper object)
			m_GridWrapper_ProductionDefinitions.SelectRowIndex(e.RowIndex, True)

			'see if we have a valid object on the selected row
			Dim newDPProductionDefinition As clsDPProductionDefinition = Database_ProductionDefinitionForID(m_GridWrapper_ProductionDefinitions.SelectedID)

			' The definition is read here as well as in SelectionChanged, so the menu state below
			' comes from the clicked row's ID.
			If Not newDPProductionDefinition Is Nothing Then
				'Get object handle. Note that returned handle is a clone, so we don't need to clone it again...
				m_SelectedProductionDefinition = newDPProductionDefinition
			Else
				m_SelectedProductionDefinition = Nothing
			End If

			UpdateProductionDefinitionControls()

			'Show menu containing toolbar button items
			If Not m_SelectedProductionDefinition Is Nothing Then
				mitQuickDeployToWindows2.Enabled = True
				mitExportProductionModelFile2.Enabled = True
				' The two open commands need a source model. A definition with SourceModelID of
				' zero or less offers only deploy and export.
				mitOpenModelInNeuroSolutions2.Enabled = (m_SelectedProductionDefinition.SourceModelID > 0)
				mitOpenModelInNeuroSolutionsForExcel2.Enabled = (m_SelectedProductionDefinition.SourceModelID > 0)
			Else
				mitQuickDeployToWindows2.Enabled = False
				mitExportProductionModelFile2.Enabled = False
				mitOpenModelInNeuroSolutions2.Enabled = False
				mitOpenModelInNeuroSolutionsForExcel2.Enabled = False
			End If

			'Show the context menu.
			mnuProductionMenu.Show(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
		End If
	End Sub

	Private Sub dgvProductionDefinitions_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvProductionDefinitions.SelectionChanged
		'******************************************************************************************
		'Event used to update the selected production definition.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/05/2007							Created Code
		'******************************************************************************************
		Dim newDPProductionDefinition As clsDPProductionDefinition

		Try
			' A SelectedID that matches no definition leaves the selection Nothing, which disables
			' the deploy-menu items.
			newDPProductionDefinition = Database_ProductionDefinitionForID(m_GridWrapper_ProductionDefinitions.SelectedID)

			If Not newDPProductionDefinition Is Nothing Then
				'Get object handle. Note that returned handle is a clone, so we don't need to clone it again...
				m_SelectedProductionDefinition = newDPProductionDefinition
			Else
				m_SelectedProductionDefinition = Nothing
			End If

			UpdateProductionDefinitionControls()

		Catch
		End Try
	End Sub

	Private Sub btnRunProductionDefinition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRunProductionDefinition.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/30/2007							Created code.
		'******************************************************************************************
		RunSelectedProductionModel()
	End Sub

	Private Sub btnDeployProductionDefinition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeployProductionDefinition.Click
		'************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code to handle showing menu.
		'************************************************************************************
		Try
			If Not m_SelectedProductionDefinition Is Nothing Then
				mitDeployToWindows.Enabled = True
				mitExportDefinition.Enabled = True
				' The open commands are enabled only when the definition has a positive
				' SourceModelID.
				mitOpenInNeuroSolutions.Enabled = (m_SelectedProductionDefinition.SourceModelID > 0)
				mitOpenInNSExcel.Enabled = (m_SelectedProductionDefinition.SourceModelID > 0)
			Else
				mitDeployToWindows.Enabled = False
				mitExportDefinition.Enabled = False
				mitOpenInNeuroSolutions.Enabled = False
				mitOpenInNSExcel.Enabled = False
			End If
		Catch
		End Try
		' The offsets are relative to the button. X aligns the menu's right edge with the button's
		' right edge, and Y places the menu entirely above the button. With the designer sizes, a
		' 120-pixel button and a 283 by 126 menu give an offset of (-163, -126). This call sits
		' outside the Try, so the menu still opens if setting the items failed.
		mnuDeployModel.Show(btnDeployProductionDefinition, (btnDeployProductionDefinition.Width - mnuDeployModel.Width), (-mnuDeployModel.Height))
	End Sub

	Private Sub btnRemoveProductionDefinition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveProductionDefinition.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/30/2007							Created code.
		'******************************************************************************************
		RemoveSelectedProductionModel()
	End Sub

	Private Sub dgvProductionDefinitions_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProductionDefinitions.CellContentDoubleClick
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/31/2007							Added code to run the Production Definition on double-click.
		'******************************************************************************************
		RunSelectedProductionModel()
	End Sub

	Private Sub mitDeployToWindows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitDeployToWindows.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/05/2007							Created code.
		'******************************************************************************************
		DeploySelectedProductionModelToWindows()
	End Sub

	Private Sub mitExportDefinition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitExportDefinition.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		ExportSelectedProductionModel()
	End Sub

	Private Sub mitExportProductionModelFile2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitExportProductionModelFile2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		ExportSelectedProductionModel()
	End Sub

	Private Sub mitImportDefinition_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitImportDefinition.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		ImportProductionDefinition()
	End Sub

	Private Sub mitImportProductionModelFile2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitImportProductionModelFile2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		ImportProductionDefinition()
	End Sub

	Private Sub mitOpenInNeuroSolutions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitOpenInNeuroSolutions.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		OpenSelectedProductionModelInNeuroSolutions()
	End Sub

	Private Sub mitOpenModelInNeuroSolutions2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitOpenModelInNeuroSolutions2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		OpenSelectedProductionModelInNeuroSolutions()
	End Sub

	Private Sub mitOpenModelInNeuroSolutionsForExcel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitOpenModelInNeuroSolutionsForExcel2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		OpenSelectedProductionModelInNSForExcel()
	End Sub

	Private Sub mitOpenInNSExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitOpenInNSExcel.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		OpenSelectedProductionModelInNSForExcel()
	End Sub

	Private Sub mitQuickDeployToWindows2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitQuickDeployToWindows2.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/05/2007							Created code.
		'******************************************************************************************
		DeploySelectedProductionModelToWindows()
	End Sub

	Private Sub mitRemoveModel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitRemoveModel.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		RemoveSelectedProductionModel()
	End Sub

	Private Sub mitRunModel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mitRunModel.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		RunSelectedProductionModel()
	End Sub

	Private Function DeploySelectedProductionModelToWindows() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/05/2007							Created code to open dialog.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not m_SelectedProductionDefinition Is Nothing Then
				Dim definitionDeploy As New frmDPDeployProduction(m_SelectedProductionDefinition)
				definitionDeploy.ShowDialog()

			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function ExportSelectedProductionModel() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created Function
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not m_SelectedProductionDefinition Is Nothing Then
				Dim fileSave As New SaveFileDialog()
				fileSave.Filter = "Infinity Production Definition File|*.nid"
				fileSave.Title = "Export NeuroSolutions Infinity Production Definition File"
				' The definition name is used unchanged as the default file name.
				fileSave.FileName = m_SelectedProductionDefinition.Name + ".nid"
				fileSave.InitialDirectory = Folder_DefinitionsTarget(True)

				'Prompt the user for the location and create the file
				If fileSave.ShowDialog = DialogResult.OK Then
					' The chosen folder is stored so the next export or import dialog opens there.
					Folder_DefinitionsTarget_Update(FileSystem_ExtractFilePathFromFileName(fileSave.FileName))
					Dim exportErrorMessage As String = ""

					'Export the definition to disk
					If Not m_SelectedProductionDefinition.ExportDefinitionToFile(fileSave.FileName, True, exportErrorMessage, Nothing) Then
						Dim filePrompt As New frmDPPromptOk("Could Not Create File", "The export file could not be created." + vbCrLf + vbCrLf + _
						 exportErrorMessage)
						filePrompt.ShowDialog()
					End If
				End If
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function ImportProductionDefinition() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/07/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			'Setup Open File Dialog
			Dim fileOpen As New OpenFileDialog()
			fileOpen.CheckFileExists = True
			fileOpen.CheckPathExists = True
			fileOpen.Filter = "Infinity Production Definition files (*.nid)|*.nid|All files (*.*)|*.*"
			fileOpen.FilterIndex = 1
			fileOpen.InitialDirectory = Folder_DefinitionsTarget(True)
			fileOpen.Multiselect = False
			fileOpen.Title = "Select NeuroSolutions Infinity Production Definition File To Import"

			If fileOpen.ShowDialog = DialogResult.OK Then
				Folder_DefinitionsTarget_Update(FileSystem_ExtractFilePathFromFileName(fileOpen.FileName))
				Dim importErrorMessage As String = ""

				Dim importDefinition As New clsDPProductionDefinition(fileOpen.FileName, Nothing, importErrorMessage)
				' Only failure is reported; a valid import shows no prompt.
				If Not importDefinition.IsValid Then
					Dim filePrompt As New frmDPPromptOk("Could Not Import File", "The file could not be imported." + vbCrLf + vbCrLf + _
					 importErrorMessage)
					filePrompt.ShowDialog()
				End If
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function OpenSelectedProductionModelInNeuroSolutions() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		Const BREADBOARD_EXTENSION As String = ".nsb" 'This is a NeuroSolutions breadboard
		Const CONTROL_EXTENSION As String = ".nid" 'This is a NeuroSolutions Infinity Layout Backup information

		Dim returnValue As Boolean = True
		Try
			' Below the checked release, a prompt is shown and Exit Try leaves the function, still
			' returning True.
			If Not (modNDProducts.NDProduct_NeuroSolutions_CurrentRelease() >= 7005) Then
				'NeuroSolutions 7.0.0.5 or later is required.
				Dim productPrompt As New frmDPPromptOk("NeuroSolutions 7.0.0.5 Or Later Required", _
				 "NeuroSolutions version 7.0.0.5 or later is required to open NeuroSolutions Infinity models.")
				productPrompt.ShowDialog()
				Exit Try
			End If

			If Not (m_SelectedProductionDefinition Is Nothing) Then
				' A definition with no models gets a prompt. With no definition selected, the
				' function does nothing and returns True.
				If m_SelectedProductionDefinition.NumberOfModels > 0 Then
					'Copy the file from breadboarding folder to temp folder and change its attributes to normal
					Dim definitionName As String = m_SelectedProductionDefinition.Name
					Dim folderPath As String = Folder_BreadboardTarget()
					' The working copies are named after the definition inside
					' Folder_BreadboardTarget, so a definition named "Sales" gives Sales.nsb and
					' Sales.nid there. A name containing characters invalid in a path makes
					' Path.Combine throw, ending in the Catch with no prompt.
					Dim breadboardFileNameInTempDirectory As String = System.IO.Path.Combine(folderPath, definitionName + BREADBOARD_EXTENSION)
					Dim breadboardFileNameInBreadboardDirectory As String = m_SelectedProductionDefinition.ModelBreadboardFileName()

					'Setup source path
					If breadboardFileNameInBreadboardDirectory <> "" Then
						' ModelBreadboardFileName is relative to CSWBreadboardPath. An empty name
						' stays empty so the check below can report it.
						breadboardFileNameInBreadboardDirectory = System.IO.Path.Combine(CSWBreadboardPath, breadboardFileNameInBreadboardDirectory)
					End If

					If breadboardFileNameInBreadboardDirectory = "" Then
						'There is no breadboard file name to copy
						Dim filePrompt As New frmDPPromptOk("Breadboard Name Not Available", "The name of the breadboard associated with the model could not be determined.")
						filePrompt.ShowDialog()

					ElseIf Not FileSystem_FileExists(breadboardFileNameInBreadboardDirectory) Then
						'The file with the breadboard backup could not be located
						Dim filePrompt As New frmDPPromptOk("Breadboard Not Available", _
						"The file containing the breadboard associated with the model could not be located:" + vbCrLf + vbCrLf + breadboardFileNameInBreadboardDirectory)
						filePrompt.ShowDialog()

					Else
						'Copy the breadboard to the temp folder and set the read-write attributes
						If Not FileSystem_CopyFile(breadboardFileNameInBreadboardDirectory, breadboardFileNameInTempDirectory) Then
							'Could not copy file to temp folder
							Dim filePrompt As New frmDPPromptOk("Breadboard Not Available", _
							"Could not copy original breadboard file to work area:" + vbCrLf + vbCrLf + breadboardFileNameInTempDirectory)
							filePrompt.ShowDialog()

						ElseIf Not FileSystem_SetFileReadOnlyAttribute(breadboardFileNameInTempDirectory, False) Then
							'Could not set file to read-write, which would lock other model calculations, if any.
							Dim filePrompt As New frmDPPromptOk("Breadboard File Locked", _
							 "Could not set file breadboard file to read/write.:" + vbCrLf + vbCrLf + breadboardFileNameInTempDirectory)
							filePrompt.ShowDialog()

						Else
							'Generate control file in cswBreadboard directory
							Dim controlFileNameInTempDirectory As String = System.IO.Path.Combine(folderPath, definitionName + CONTROL_EXTENSION)
							Dim errorMessage As String = ""
							' The definition file is written beside the breadboard copy with the
							' same base name, and both paths go to the loader below.
							If Not m_SelectedProductionDefinition.ExportDefinitionToFile(controlFileNameInTempDirectory, True, errorMessage) Then
								Dim filePrompt As New frmDPPromptOk("Could Not Create Temporary Definition File", "The temporary export file could not be created." + vbCrLf + vbCrLf + _
								 controlFileNameInTempDirectory + vbCrLf + vbCrLf + _
								 errorMessage)
								filePrompt.ShowDialog()

							Else
								'See if we can get the input files for the source model to open them in NeuroSolutions
								Dim trainingInputName As String = ""
								Dim testingInputName As String = ""
								Dim validationInputName As String = ""
								Dim trainingOutputName As String = ""
								Dim testingOutputName As String = ""
								Dim validationOutputName As String = ""

								' The data file names stay empty unless a source model is found
								' and ExportTrainingDataFiles sets them; empty names are passed on
								' unchanged.
								If m_SelectedProductionDefinition.SourceModelID <> 0 Then
									Dim sourceModel As clsDPModel = Database_ModelForModelID(m_SelectedProductionDefinition.SourceModelID)
									If Not (sourceModel Is Nothing) Then
										sourceModel.ExportTrainingDataFiles(folderPath, definitionName, trainingInputName, testingInputName, validationInputName, trainingOutputName, testingOutputName, validationOutputName)
									End If
								End If

								'Try to open the file in NeuroSolutions. No need to open NeuroSolutions, since the function will do this automatically
								If Not NDProduct_NeuroSolutions_LoadBreadboardAndFiles(breadboardFileNameInTempDirectory, controlFileNameInTempDirectory, trainingInputName, testingInputName, validationInputName, trainingOutputName, testingOutputName, validationOutputName, errorMessage) Then
									Dim filePrompt As New frmDPPromptOk("Could Not Open NeuroSolutions", "NeuroSolutions could not be opened for the selected model." + vbCrLf + vbCrLf + _
									 errorMessage)
									filePrompt.ShowDialog()
								End If
							End If
						End If
					End If
				Else
					Dim modelPrompt As New frmDPPromptOk("No Models Found", "No models could be found in the production definition.")
					modelPrompt.ShowDialog()
				End If
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function OpenSelectedProductionModelInNSForExcel() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'02/08/2007							Created code.
		'******************************************************************************************
		Const BREADBOARD_EXTENSION As String = ".nsb" 'This is a NeuroSolutions breadboard
		Const CONTROL_EXTENSION As String = ".nid" 'This is a NeuroSolutions Infinity Layout Backup information

		Dim returnValue As Boolean = True
		Try
			If Not (NDProduct_NeuroSolutions_CurrentRelease() >= 7005) Then
				'NeuroSolutions 7.0.0.5 or later is required.
				Dim productPrompt As New frmDPPromptOk("NeuroSolutions 7.0.0.5 Or Later Required", _
				 "NeuroSolutions version 7.0.0.5 or later is required to open NeuroSolutions Infinity models.")
				productPrompt.ShowDialog()
				Exit Try
			End If

			If Not (m_SelectedProductionDefinition Is Nothing) Then
				If m_SelectedProductionDefinition.NumberOfModels > 0 Then
					'Copy the file from breadboarding folder to temp folder and change its attributes to normal
					Dim definitionName As String = m_SelectedProductionDefinition.Name
					Dim folderPath As String = Folder_BreadboardTarget()
					' The copies are prepared exactly as in
					' OpenSelectedProductionModelInNeuroSolutions, so the two functions must stay
					' in step.
					Dim breadboardFileNameInTempDirectory As String = System.IO.Path.Combine(folderPath, definitionName + BREADBOARD_EXTENSION)
					Dim breadboardFileNameInBreadboardDirectory As String = m_SelectedProductionDefinition.ModelBreadboardFileName()

					'Setup source path
					If breadboardFileNameInBreadboardDirectory <> "" Then
						breadboardFileNameInBreadboardDirectory = System.IO.Path.Combine(CSWBreadboardPath, breadboardFileNameInBreadboardDirectory)
					End If

					If breadboardFileNameInBreadboardDirectory = "" Then
						'There is no breadboard file name to copy
						Dim filePrompt As New frmDPPromptOk("Breadboard Name Not Available", "The name of the breadboard associated with the model could not be determined.")
						filePrompt.ShowDialog()

					ElseIf Not FileSystem_FileExists(breadboardFileNameInBreadboardDirectory) Then
						'The file with the breadboard backup could not be located
						Dim filePrompt As New frmDPPromptOk("Breadboard Not Available", _
						"The file containing the breadboard associated with the model could not be located:" + vbCrLf + vbCrLf + breadboardFileNameInBreadboardDirectory)
						filePrompt.ShowDialog()

					Else
						'Copy the breadboard to the temp folder and set the read-write attributes
						If Not FileSystem_CopyFile(breadboardFileNameInBreadboardDirectory, breadboardFileNameInTempDirectory) Then
							'Could not copy file to temp folder
							Dim filePrompt As New frmDPPromptOk("Breadboard Not Available", _
							"Could not copy original breadboard file to work area:" + vbCrLf + vbCrLf + breadboardFileNameInTempDirectory)
							filePrompt.ShowDialog()

						ElseIf Not FileSystem_SetFileReadOnlyAttribute(breadboardFileNameInTempDirectory, False) Then
							'Could not set file to read-write, which would lock other model calculations, if any.
							Dim filePrompt As New frmDPPromptOk("Breadboard File Locked", _
							 "Could not set file breadboard file to read/write.:" + vbCrLf + vbCrLf + breadboardFileNameInTempDirectory)
							filePrompt.ShowDialog()

						Else
							'Generate control file in cswBreadboard directory
							Dim controlFileNameInTempDirectory As String = System.IO.Path.Combine(folderPath, definitionName + CONTROL_EXTENSION)
							Dim errorMessage As String = ""
							If Not m_SelectedProductionDefinition.ExportDefinitionToFile(controlFileNameInTempDirectory, True, errorMessage) Then
								Dim filePrompt As New frmDPPromptOk("Could Not Create Temporary Definition File", "The temporary export file could not be created." + vbCrLf + vbCrLf + _
								 controlFileNameInTempDirectory + vbCrLf + vbCrLf + _
								 errorMessage)
								filePrompt.ShowDialog()

							Else
								' This variant loads no data files. The export window below opens
								' whether or not the load succeeded.
								If Not NDProduct_NeuroSolutions_LoadBreadboardAndFiles(breadboardFileNameInTempDirectory, controlFileNameInTempDirectory, "", "", "", "", "", "", errorMessage) Then
									Dim filePrompt As New frmDPPromptOk("Could Not Open NeuroSolutions", "NeuroSolutions could not be opened for the selected model." + vbCrLf + vbCrLf + _
									 errorMessage)
									filePrompt.ShowDialog()
								End If

								'Open window to export data to Excel from the model
								If m_SelectedProductionDefinition.SourceModelID <> 0 Then
									Dim newModel As clsDPModel = Database_ModelForModelID(m_SelectedProductionDefinition.SourceModelID)
									Dim generateExcelForm As New frmDPExportMenuExcel(newModel)
									generateExcelForm.ShowDialog()
								End If
							End If
						End If
					End If
				Else
					Dim modelPrompt As New frmDPPromptOk("No Models Found", "No models could be found in the production definition.")
					modelPrompt.ShowDialog()
				End If
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function RemoveSelectedProductionModel() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/30/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not m_SelectedProductionDefinition Is Nothing Then

				Dim promptAnswer As New frmDPPromptYesNo("Remove Production Model?", _
				 "Are you sure you want to remove this model from the Production Models list?" + vbCrLf + vbCrLf + _
				 m_SelectedProductionDefinition.Name)

				If promptAnswer.ShowDialog = DialogResult.Yes Then
					' The grid keeps showing the removed row until the wrapper's next Refresh in
					' HandleTimer. Until then, the buttons are set from the grid's current
					' SelectedID.
					returnValue = m_SelectedProductionDefinition.Storage_Delete("", Nothing, Nothing)
					UpdateProductionDefinitionControls()

				End If
			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = False
		End Try

		Return returnValue
	End Function

	Private Function RunSelectedProductionModel() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/30/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			If Not m_SelectedProductionDefinition Is Nothing Then

				' CurrentProductionDefinitionID must be set before ChangeDisplay, because the run
				' panel is given no ID arguments.
				CurrentProductionDefinitionID = m_SelectedProductionDefinition.ID
				returnValue = ChangeDisplay(PanelTypeEnum.RunProduction, 0, 0, 0)

			Else
				returnValue = False
			End If

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function

	Private Function UpdateProductionDefinitionControls() As Boolean
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'01/30/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True
		Try
			' Run and Remove need a grid row with a positive ID. The wrapper itself is Nothing
			' until InitializeResources creates it.
			If (Not m_GridWrapper_ProductionDefinitions Is Nothing) AndAlso (m_GridWrapper_ProductionDefinitions.SelectedID > 0) Then
				btnRunProductionDefinition.Enabled = True
				btnRemoveProductionDefinition.Enabled = True
			Else
				btnRunProductionDefinition.Enabled = False
				btnRemoveProductionDefinition.Enabled = False
			End If
		Catch ex As Exception
			returnValue = False
		End Try

		Return returnValue
	End Function


#End Region

#Region " Event Handler Code -- News Box "

	Private Function UpdateNews() As Boolean
		'******************************************************************************************
		'Updates the news information (links and descriptions) displayed in the ListView control if
		' required. This requires that the GetOnlineContentList method be called and the returned
		' list populated in the ListView control.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/09/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		Try
			' After a successful download (the stamp is no longer the 1900 sentinel), the list is
			' left alone until more than NEWS_UPDATE_FREQUENCY_HOURS have passed, unless an
			' earlier failure marked the control corrupted. With a stamp of 10:00 UTC, calls at
			' 10:30 and at exactly 11:00 are skipped, and the first call after 11:00 reloads.
			If (m_LastNewsUpdateUTCTime <> #1/1/1900#) AndAlso (Date.UtcNow.Subtract(m_LastNewsUpdateUTCTime).TotalHours <= NEWS_UPDATE_FREQUENCY_HOURS) AndAlso (Not m_NewsControlCorrupted) Then
				Exit Try
			End If

			lvNews.Items.Clear()
			Dim newsList As List(Of clsNDOnlineContent.OnlineContentElement) = m_OnlineContent.GetOnlineContentList(False)

			If newsList.Count > 0 Then
				For Each ContentItem As clsNDOnlineContent.OnlineContentElement In newsList
					lvNews.Items.Add(ContentItem.m_LongDescription)
				Next
				' Only a non-empty list sets the timestamp. While content is pending or failed,
				' the list is rebuilt on every call, which includes every HandleTimer tick while
				' the panel is visible.
				m_LastNewsUpdateUTCTime = Date.UtcNow

			ElseIf (m_OnlineContent.GetOnlineContentStatus < clsNDOnlineContent.OnlineContentStatusEnum.MaximumInternetError) Then
				If m_OnlineContent.LastErrorMessage <> "" Then
					lvNews.Items.Add(m_OnlineContent.LastErrorMessage)
				Else
					lvNews.Items.Add("Requesting News...")
				End If

			Else
				lvNews.Items.Add("Online Content Not Available")
				If m_OnlineContent.LastErrorMessage <> "" Then
					lvNews.Items.Add(m_OnlineContent.LastErrorMessage)
				End If
			End If

			lvNews.ResumeLayout()

			'Might have to re-initialize column width
			If m_NewsControlCorrupted Then m_NewsControlCorrupted = False
			If Not UpdateNews_ColumnWidth() Then returnValue = False

		Catch ex As Exception
			returnValue = False

			'What went wrong? If user has closed the window then the timer tick event has fired and has
			' started a trip to the server to obtain data. If the user opens the dashboard then the
			' server's answer might trigger a call to this function at exactly the same time as the
			' previous timer tick event. In this case, the error is not serious, so try to process the
			' news box again and report only an error.
			m_NewsControlCorrupted = True

		End Try

		Return returnValue
	End Function

	Private Function UpdateNews_ColumnWidth() As Boolean
		'******************************************************************************************
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'05/23/2007							Created function.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		Try
			If Not lvNews Is Nothing AndAlso lvNews.Columns IsNot Nothing AndAlso lvNews.Columns.Count > 0 Then
				' This leaves 25 pixels beside the single column; a 435-pixel list gives a
				' 410-pixel column.
				lvNews.Columns(0).Width = lvNews.Width - 25
			End If

		Catch ex As Exception
			returnValue = False

			'We can't correct this error, so mark NewsControlCorrupted and let the next UpdateNews
			' call attempt to correct it.
			m_NewsControlCorrupted = True

		End Try

		Return returnValue
	End Function

	Private Sub lvNews_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvNews.MouseDoubleClick
		'******************************************************************************************
		'Opens links in the news box when they are clicked by the user.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'03/09/2007							Created code.
		'******************************************************************************************
		Try
			Dim clickItem As ListViewItem = lvNews.HitTest(e.Location).Item
			If Not clickItem Is Nothing Then
				' The lookup key is the item text, which UpdateNews fills from m_LongDescription.
				' Status lines are passed here too, so changing what UpdateNews adds changes what
				' this can find.
				m_OnlineContent.VisitOnlineContentByName(clickItem.Text)
			End If

		Catch
		End Try
	End Sub

	Private Sub lvNews_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvNews.Resize
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'05/23/2007							Added code to handle resize events.
		'******************************************************************************************
		Try
			' Resize events raised while InitializeResources runs are ignored. UpdateNews, called
			' from there, sets the column width itself.
			If Not m_InitializingResources Then
				UpdateNews_ColumnWidth()
			End If
		Catch
		End Try
	End Sub

#End Region

#Region " Event Handler Code -- Upsell "

	Private m_UpsellMessage As UpsellMessageEnum = UpsellMessageEnum.None
	Private m_UpsellDismissDelegate As ctlDPGroupBox.Delegate_Text2Clicked = Nothing

	Protected Function UpdateUpsellMessage() As Boolean
		'******************************************************************************************
		'Updates the message in the upsell window. The message shown depends on the selected resources
		' and the current license.
		'
		'**Returns**
		'Return value is FALSE if an error is encountered. In this case, an error message will be
		' generated before returning. In the case of success, the return value will be TRUE.
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'06/25/2007							Created code.
		'******************************************************************************************
		Dim returnValue As Boolean = True

		Try
			'Set up the auto-delegate. Note that we will register this delegate only once per GroupBox, not within
			' this function.
			If m_UpsellDismissDelegate Is Nothing Then
				m_UpsellDismissDelegate = AddressOf DismissUpsellMessage
				grpUpsell.NotifyOnText2Clicked(m_UpsellDismissDelegate, False)
			End If

			' The GPU probe runs once per call, and its result is reused for both the choice of
			' message and its text.
			Dim isGPUAvailable As Boolean = IsGPUAvaialble()

			' Priority is evaluation mode, then spare processor capacity, then fewer than two
			' computers in the database, then an unused GPU. Only the first match is considered,
			' and a dismissal of it does not fall through to the next message.
			If Engine_IsInEvaluationMode() Then
				'KISS -- Force message on the user once per session.
				m_UpsellMessage = UpsellMessageEnum.FreeTrial

			ElseIf Engine_NumberOfProcessors_Available() < Engine_NumberOfProcessors_Maximum() Then
				'If they are using all available processors, then don't offer to add more
				m_UpsellMessage = UpsellMessageEnum.AddProcessors

			ElseIf Database_NumberOfComputers() < 2 Then
				m_UpsellMessage = UpsellMessageEnum.AddComputers

			ElseIf (isGPUAvailable) AndAlso (Not (Engine_IsAcceleratorActivated())) Then
				m_UpsellMessage = UpsellMessageEnum.AddAccelerator

			Else
				m_UpsellMessage = UpsellMessageEnum.None

			End If

			'Mark message hidden if the user uses the 'X' button in the title bar.
			If m_UpsellMessage > UpsellMessageEnum.None Then
				' The key holds the message's numeric value; for example, AddComputers reads
				' "Reminder Dismissed #3". DismissUpsellMessage writes the same key.
				Dim isDismissed As Boolean = GetComputerSetting("Reminder Dismissed #" + CInt(m_UpsellMessage).ToString, False)

				' A dismissed FreeTrial is still shown, so evaluation users see it every time this
				' runs. Any other dismissed message results in None and a collapsed panel.
				If m_UpsellMessage <> UpsellMessageEnum.FreeTrial AndAlso isDismissed Then
					m_UpsellMessage = UpsellMessageEnum.None
				End If
			End If

			'Generate the message
			If m_UpsellMessage > UpsellMessageEnum.None Then
				rtbUpsell.ClearText()

				Select Case m_UpsellMessage

					Case UpsellMessageEnum.FreeTrial
						rtbUpsell.AddText("When if comes time to purchase, you will get the optimal performance on this computer with ", 0, 0, FontStyle.Regular, "")
						rtbUpsell.AddText(Engine_NumberOfProcessors_Maximum.ToString & " Infinity Processors", 0, 0, FontStyle.Bold, "")
						If isGPUAvailable AndAlso Not (Engine_IsAcceleratorActivated()) Then
							rtbUpsell.AddText(" and NeuroSolutions Accelerator", 0, 0, FontStyle.Regular, "")
						End If
						rtbUpsell.AddText(". You can also add Infinity Processors on additional computers to do even more!", 0, 0, FontStyle.Regular, "")

					Case UpsellMessageEnum.AddProcessors
						' With a maximum of 8 and 2 available, the multiplier is 4.0, giving "four
						' times faster" and 6 additional processors. With 8 and 6 the multiplier
						' is 1.33 and the "even better performance" wording is used; with 20 and 2
						' it is 10 and gives "much faster". Available is below the maximum in this
						' branch, and an available count of 0 yields Double infinity rather than
						' an exception, which also lands in "much faster".
						Dim multiplier As Double = CDbl(Engine_NumberOfProcessors_Maximum) / CDbl(Engine_NumberOfProcessors_Available)
						Dim numberOfProcessorsNeeded As Integer = Engine_NumberOfProcessors_Maximum - Engine_NumberOfProcessors_Available
						Dim messageSaysTimesFaster As Boolean = False

						If multiplier < 2 Then
							rtbUpsell.AddText("You can achieve even better performance", 0, 0, FontStyle.Regular, "")
							messageSaysTimesFaster = True
						Else
							rtbUpsell.AddText("You can get your results ", 0, 0, FontStyle.Regular, "")
							If multiplier >= 9 Then
								rtbUpsell.AddText("much faster", 0, 0, FontStyle.Regular, "")
								messageSaysTimesFaster = True
							Else
								' Each band is half-open: 2 up to but not including 3 reads "two",
								' and so on, until 8 up to but not including 9 reads "eight".
								If multiplier < 3 Then
									rtbUpsell.AddText("two", 0, 0, FontStyle.Regular, "")
								ElseIf multiplier < 4 Then
									rtbUpsell.AddText("three", 0, 0, FontStyle.Regular, "")
								ElseIf multiplier < 5 Then
									rtbUpsell.AddText("four", 0, 0, FontStyle.Regular, "")
								ElseIf multiplier < 6 Then
									rtbUpsell.AddText("five", 0, 0, FontStyle.Regular, "")
								ElseIf multiplier < 7 Then
									rtbUpsell.AddText("six", 0, 0, FontStyle.Regular, "")
								ElseIf multiplier < 8 Then
									rtbUpsell.AddText("seven", 0, 0, FontStyle.Regular, "")
								Else 'multiplier < 9
									rtbUpsell.AddText("eight", 0, 0, FontStyle.Regular, "")
								End If

								rtbUpsell.AddText(" times faster", 0, 0, FontStyle.Regular, "")
							End If
						End If

						rtbUpsell.AddText(" by adding ", 0, 0, FontStyle.Regular, "")
						rtbUpsell.AddText(numberOfProcessorsNeeded.ToString + " additional Infinity Processors", 0, 0, FontStyle.Bold, "")
						If isGPUAvailable AndAlso Not (Engine_IsAcceleratorActivated()) Then
							' The accelerator is mentioned only with the wordings that state no
							' number of times faster.
							If messageSaysTimesFaster Then
								rtbUpsell.AddText(" and adding NeuroSolutions Accelerator", 0, 0, FontStyle.Regular, "")
							End If
						End If
						rtbUpsell.AddText(" on this computer.", 0, 0, FontStyle.Regular, "")

						rtbUpsell.AddText(" You can also add Infinity Processors on additional computers to do even more!", 0, 0, FontStyle.Regular, "")

					Case UpsellMessageEnum.AddComputers
						rtbUpsell.AddText("You can reduce the time it takes to get results by adding Infinity Processors on additional computers.", 0, 0, FontStyle.Regular, "")

					Case UpsellMessageEnum.AddAccelerator
						rtbUpsell.AddText("You can use your graphics card to speed the training of some neural networks. ", 0, 0, FontStyle.Regular, "")
						rtbUpsell.AddText("NeuroSolutions Accelerator", 0, 0, FontStyle.Bold, "")
						rtbUpsell.AddText(" harnesses the power of advanced graphics cards (GPU's) to significantly reduce network training times.", 0, 0, FontStyle.Regular, "")

				End Select

			End If

			' The tip panel collapses whenever no message applies, including when the chosen one
			' was dismissed.
			sptBottomRight.Panel2Collapsed = m_UpsellMessage = UpsellMessageEnum.None

		Catch ex As Exception
			returnValue = False

		End Try

		Return returnValue
	End Function


	''' <summary>
	''' Returns True if a GPU is Available.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function IsGPUAvaialble() As Boolean

		' Any failure to load the library or create the network, including an exception, reports
		' no GPU. A GPU counts only when the network reports no error and at least one device.
		Dim result As Boolean = False
		Try

			'This is the DLL that Accelerator requires
			Dim acceleratorDLLPath As String = FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(clsDPProcessingDefinition.InternalNeuralNetworkEnum.MultiLayerPerceptron_Single) + ".dll")

			'Creates networks based on multilayer perceptrons
			Dim nsCSWMultiLayerNetwork As New clsNDCSWNetwork_Double(acceleratorDLLPath, "nsmlpswd")

			'Double-check that we did not choose a corrupted DLL to create Networks
			If (nsCSWMultiLayerNetwork.m_NetworkError <> clsNDCSWNetwork.NetworkErrorEnum.None) OrElse (nsCSWMultiLayerNetwork.GetGPUDeviceCount() <= 0) Then
				result = False
			Else
				result = True
			End If

			nsCSWMultiLayerNetwork = Nothing

		Catch

		End Try

		Return result

	End Function

	Private Sub btnUpsellInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpsellInfo.Click
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'06/25/2007							Created code.
		'******************************************************************************************
		FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
	End Sub

	Private Sub DismissUpsellMessage()
		'******************************************************************************************
		'
		'**Modification History**
		'Date			Time	Initals		Action
		'06/25/2007							Created code.
		'******************************************************************************************
		Try
			' The panel collapses at once, and the dismissal is recorded under the key of the
			' message currently shown, which UpdateUpsellMessage reads back. For FreeTrial the
			' setting is written but ignored on the next update.
			sptBottomRight.Panel2Collapsed = True
			SetComputerSetting("Reminder Dismissed #" + CInt(m_UpsellMessage).ToString, True)

		Catch

		End Try
	End Sub

#End Region

End Class
