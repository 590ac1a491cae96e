Imports System.Reflection

''' <summary> Defines how an Item is processed. </summary>
''' <remarks> 
''' This object defines an item in a list. It refers to a ProcessingDefinition, so it's
'''  in effect a list of processing definitions. Because the Processing definitions
'''  themselves may be lists (clsDPProcessingDefinitionList), a user can also just
'''  choose a complete list to include in a processing list. 
''' </remarks>
Friend Class clsDPProcessingListItem
  Inherits clsDPObject

#Region " Object (Main Block) "

  ''' <summary>Class name constant. </summary>
  Public Const Object_ClassNameConst As String = "clsDPProcessingListItem"
  Public Const Object_ClassFriendlyNameConst As String = "Processing List Item"

#End Region ' Object

#Region " Storage "
	Public Const Storage_TableNameConst As String = "ProcessingListItems"

#Region " Fields "

	''' <summary>
	''' Foreign key into the ProcessingLists table.
	''' </summary>
	Protected m_ProcessingListID As Int32
	''' <summary>
	''' Foreign key into the ProcessingDefinitions table. A value of 0 means no definition has been
	''' set.
	''' </summary>
	Protected m_ProcessingDefinitionID As Int32
	''' <summary>Priority that should be used for generating training/testing data. </summary>
	''' <remarks>On MLP type systems, the default value to use to populate the InitialValue
	''' for VaryParameter parameters.</remarks>
	Protected m_GenerationPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum

	''' <summary>
	''' Nothing means the parameters have not been loaded yet; see Storage_LoadParameters.
	''' </summary>
	Protected m_Parameters As List(Of clsDPProcessingListItemParameter)

#End Region ' Fields

#End Region ' Storage

	''' <summary>Processing definition for this list item.</summary>
	Protected m_ProcessingDefinition As clsDPProcessingDefinition
	''' <summary>True if there are unsaved changes to the list.</summary>
	''' <remarks>Call Parent.Parent.NotifyPendingChanges to sets this to false if there are pending changes.
	''' Also set this to false after a successful save.
	''' Only gets set to true if DeferAddToDatabase is true</remarks>
	Protected m_HasPendingChanges As Boolean
	''' <summary>True if processing definition is loaded from the local database.</summary>
	Protected m_ProcessingDefinitionLoadedLocally As Boolean


#Region " Construction and Destruction "
	''' <summary>Constructor. </summary>
	''' <remarks>Call LoadFromStorage to completely populate this object.</remarks>
	Public Sub New()
		MyBase.New(False)

	End Sub

	''' <summary>Constructor. Populates the object from the dataWrapper</summary>
	Public Sub New(dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)

		Storage_Reload(dataWrapper, "")

	End Sub

	Public Sub New(listItem As clsDPProcessingListItem, copyReason As CopyReasonEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(False)

		Copy(listItem, copyReason, connection)

	End Sub

	Public Sub New(processingListID As Int32, procDef As clsDPProcessingDefinition, Optional deferAddToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(False)

		m_ProcessingListID = processingListID
		m_ProcessingDefinition = procDef
		' procDef must not be Nothing, because its ID is read here.
		m_ProcessingDefinitionID = procDef.ID

		' With a deferred add nothing is written, and the item only records that it has pending
		' changes. m_ID stays 0, so parameters cannot be set until it is saved.
		If deferAddToDatabase Then

			m_HasPendingChanges = True

		Else

			If Storage_Add(connection) Then

				' Defaults are only applied when the add succeeds, since SetParametersToDefaults
				' needs a non-zero m_ID.
				SetParametersToDefaults(connection)

			End If

		End If

	End Sub

#End Region ' Constructors

#Region " Current Database ID change "
	''' <summary> Change item from existing copy to a new copy with a new current databaseID </summary>
	''' <returns> result of item creation </returns>
	Public Function ChangeToNewCopy(newListID As Integer) As Boolean
		Dim Result As Boolean = True

		' load parameters if they have not been loaded yet
		If Me.Storage_LoadParameters() Then
			' (see  clsDPProcessingList.ChangeToNewCopy() and SetNewSuffix() )
			m_ID = 0     'set current databaseID to zero, so a new data is created in the database
			m_DeferAddToDatabase = True		' set Storage_Add() to failed when Add() is called, because ID is still zero after Add

			m_ProcessingListID = newListID
			If Me.Storage_Add() Then		' it saves the item again, with new ListID and new database-ID = 0
				' change the parameter copies to point to the new list item copy
				For Each parameter As clsDPProcessingListItemParameter In m_Parameters
					' Each parameter is re-pointed at the ID that Storage_Add just assigned. A
					' failing parameter marks the result false but does not stop the others.
					If Not parameter.ChangeToNewCopy(m_ID) Then Result = False
				Next
			Else
				Result = False
			End If
		Else
			Result = False
		End If

		Return Result
	End Function

#End Region ' Current Database ID change

#Region " Public Methods "

	''' <summary> Clear all the data in this list item.
	''' ( derived from clsDPObject )
	''' </summary>
	''' <returns>True if the clear succeeded.</returns>
	Public Overrides Function Clear() As Boolean

		Dim Success As Boolean

		Success = MyBase.Clear_Object()

		m_ProcessingListID = 0
		m_ProcessingDefinitionID = 0
		' Clearing to Nothing rather than to an empty list makes the next access reload from the
		' database.
		m_Parameters = Nothing

		m_ProcessingDefinition = Nothing
		m_HasPendingChanges = False
		m_GenerationPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused
		m_ProcessingDefinitionLoadedLocally = False

		Return Success

	End Function

	''' <summary>Copies another processing list to this list. </summary>
	''' <param name="listItem">List to copy from.</param>
	''' <param name="copyReason"> Reason for the copying.  
	''' e.g.:  Duplicate the object, Load the object from the database, 
	'''  or any of the other reasons enumerated in modDataParrot.CopyReasonEnum </param>
	''' <returns>True if successful. </returns>
	''' <remarks>Updates the storage database to match the in-memory object if
	''' LinkToStorage is True.</remarks>
	Public Overloads Function Copy(listItem As clsDPProcessingListItem, copyReason As CopyReasonEnum,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim Success As Boolean = True

		' Copy is serialised on the object semaphore. The semaphore is released in the outer
		' Finally, even when a step throws.
		If m_Object_Semaphore.WaitOne(MethodInfo.GetCurrentMethod, "", False) Then
			Try

				Try
					' Call Copy_StartCopy to set the status appropriately.
					If Copy_StartCopy(listItem, copyReason) Then
						Try
							m_ProcessingListID = listItem.m_ProcessingListID
							m_ProcessingDefinitionID = listItem.m_ProcessingDefinitionID
							m_ProcessingDefinition = listItem.m_ProcessingDefinition

							m_Parameters = Nothing

							m_GenerationPriority = listItem.m_GenerationPriority

						Catch ex As Exception
							Success = False
						Finally
							If Not Copy_EndCopy(listItem) Then Success = False
						End Try

						' Copy the parameters.
						If listItem.Storage_LoadParameters(connection) AndAlso (listItem.m_Parameters.Count > 0) Then
							' try to load parameters if different IDs exist. ID.0 = not in database, ID.# = in database
							If (m_ID > 0) Then
								If Not (Me.Storage_LoadParameters(connection)) Then
									Success = False
								End If
							End If

							' instantiate parameter list
							If (m_Parameters Is Nothing) Then
								m_Parameters = New List(Of clsDPProcessingListItemParameter)
							End If

							' check all parameters of listItem with own parameter list
							For Each parm As clsDPProcessingListItemParameter In listItem.m_Parameters
								Dim Found As Boolean = False
								' search for own parameter
								For Each myParameter As clsDPProcessingListItemParameter In m_Parameters
									' condition equivalence is when only the InitialValue differs
									If parm.IsEquivalentConditionsTo(myParameter) Then
										Found = True
										myParameter.m_ParameterFound = True
										If Not parm.IsEquivalentTo(myParameter) Then
											' different value > update parameter
											myParameter.SetInitialValue(parm.InitialValue, True, connection)
											myParameter.SetVaryParameter(parm.VaryParameter, True, connection)
										End If
									End If
								Next
								' new condition > add parameter
								If (Found = False) Then
									' A source parameter whose conditions match none of ours is
									' added as a new copy. The copy is made with
									' CopyReasonEnum.Unset, not the caller's reason.
									m_Parameters.Add(New clsDPProcessingListItemParameter(parm, CopyReasonEnum.Unset, connection))
								End If
							Next
						Else
							Success = False
						End If
					End If

					If copyReason = CopyReasonEnum.CreateDatabaseEntryFromSeed Then
						' When creating a new listitem, it is sufficient to write the parent list.
						Success = Storage_Write(connection)
						If Success Then Success = UpdateGeneratingPriority(connection)
					End If

				Catch ex As Exception
					Success = False
				End Try

			Finally
				m_Object_Semaphore.Release()
			End Try
		Else
			Success = False
		End If

		Return Success

	End Function

	Public Overrides Function ReleaseResources() As Boolean
		Dim Success As Boolean

		Success = MyBase.ReleaseResources()

		Try
			' The definition is detached before it is released, so later property calls load a
			' fresh one instead of using a released object.
			If Not (m_ProcessingDefinition Is Nothing) Then
				Dim ProcDef As clsDPProcessingDefinition
				ProcDef = m_ProcessingDefinition
				m_ProcessingDefinition = Nothing
				If m_ProcessingDefinitionLoadedLocally Then
					If Not ProcDef.ReleaseResources Then Success = False
					m_ProcessingDefinitionLoadedLocally = False
				End If
			End If

			If Not (m_Parameters Is Nothing) Then
				For Each Parameter As clsDPProcessingListItemParameter In m_Parameters
					If Not Parameter.ReleaseResources Then Success = False
				Next
				m_Parameters = Nothing
			End If

		Catch ex As Exception
			Success = False
		End Try

		Return Success
	End Function

#End Region ' Methods

#Region " Public Properties "

#Region " Parent Class Overrides "
	''' <summary>Class ID (used for UI messages). </summary>
	Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
		Get
			Return ObjectClassIDEnum.ProcessingListItem
		End Get
	End Property

	''' <summary>Class name. </summary>
	Public Overrides ReadOnly Property Object_ClassName() As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassFriendlyName As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property

	''' <summary>String describing the object. </summary>
	''' <param name="useShortName"> </param>
	''' <param name="includeTypeForEmail"> </param>
	Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False,
	 Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
		Get
			Dim Text As String
			' Shows the list ID and definition ID joined by a plus sign; for example, list 12 with
			' definition 7 gives "12+7".
			Text = CStr(m_ProcessingListID) & "+" & CStr(m_ProcessingDefinitionID)

			If includeTypeForEmail Then
				Text = "Group Item: " & Text
			End If

			Return Text
		End Get
	End Property

  Public Overrides ReadOnly Property ReportString As String
    Get
      Return CStr(m_ProcessingListID) & "+" & CStr(m_ProcessingDefinitionID)
    End Get
  End Property

#End Region ' Parent Class Overrides

#Region " Properties - Calculated "

	''' <summary>Description (name) of the processing definition for this list item. </summary>
	Public ReadOnly Property Description(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Get
			' Returns "n/a" when the definition cannot be loaded, for example when its ID is 0.
			If Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition.FullName
			Else
				Return "n/a"
			End If
		End Get
	End Property

	''' <summary>True if there are unsaved changes to the list.</summary>
	Public ReadOnly Property HasPendingChanges As Boolean
		Get
			Return m_HasPendingChanges
		End Get
	End Property

	''' <summary> check if listItem is included in neural network </summary>
	''' <param name="preprocessingLevel"> experiment filter Finish()</param>
	''' <param name="neuralProcessingLevel"> experiment filter InputTraits()</param>
	''' <returns> include in filter </returns>
	Public ReadOnly Property IncludedInFilters(preprocessingLevel As clsDPExperiment.PreprocessingLevelEnum,
	 neuralProcessingLevel As clsDPExperiment.NeuralProcessingLevelEnum, temporalProcessingLevel As clsDPExperiment.TemporalProcessingLevelEnum,
	 conditionalInformation As clsDPProcessingListItemParameter.ConditionInformationClass, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Get

			Dim Result As Boolean = True

			' The priority is worked out before the branch, so the parameters are loaded even when
			' the level is Unset and the result is False.
			Dim ParmGenerationPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = ProcessingPriority(conditionalInformation, connection)

			If IsNeuralProcessing(connection) Then
				' use NeuralGenerationPriority
				Select Case neuralProcessingLevel

					Case clsDPExperiment.NeuralProcessingLevelEnum.Unset
						' not processing is allowed to run
						Result = False

					Case clsDPExperiment.NeuralProcessingLevelEnum.LimitedSettings
						' only High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High)

					Case clsDPExperiment.NeuralProcessingLevelEnum.PartialSettings
						' only Regular, High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular)

					' Case Else also catches any level value not listed above, and treats it like
					' the most inclusive setting.
					Case Else ' extensive settings
						' only Low, Regular, High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low)

				End Select

				If Result Then
					' is neural only is active, input must be sequential
					If ((temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.PreprocessingOnly) OrElse
					 (temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.None)) AndAlso
					 InputMustBeSequential(connection) Then
						Result = False
					End If
				End If

			Else
				' use PreprocessingGenerationPriority
				Select Case preprocessingLevel

					Case clsDPExperiment.PreprocessingLevelEnum.Unset
						' Not processing is allowed to run
						Result = False

					Case clsDPExperiment.PreprocessingLevelEnum.NoPreprocessing
						' only Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory)

					Case clsDPExperiment.PreprocessingLevelEnum.LimitedPreprocessing
						' only High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High)

					Case clsDPExperiment.PreprocessingLevelEnum.PartialPreprocessing
						' only Regular, High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular)

					Case Else 'clsDPExperiment.PreprocessingLevelEnum.ExtensivePreprocessing
						' only Low, Regular, High, Mandatory parameter should run
						Result = (ParmGenerationPriority >= clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low)

				End Select

				' keep processing, if is neural processing is not active
				If Result Then
					' In the preprocessing branch, the sequential-input exclusion applies to
					' NeuralOnly or None instead. The branch taken depends only on
					' IsNeuralProcessing.
					If (temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.NeuralOnly) OrElse
					 (temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.None) Then
						If InputMustBeSequential(connection) Then
							Result = False
						End If
					End If
				End If

			End If

			Return Result

		End Get
	End Property

	''' <summary> Input of Processing must be sequential </summary>
	Public ReadOnly Property InputMustBeSequential(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Get
			' Falls back to False when the definition cannot be loaded, which also makes
			' IncludedInFilters keep the item.
			If Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition.InputMustBeSequential
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary> Internal Neuronal Net </summary>
	Public ReadOnly Property InternalNeuralNetworkType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.InternalNeuralNetworkEnum
		Get
			If Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition.InternalNeuralNetworkType
			Else
				Return clsDPProcessingDefinition.InternalNeuralNetworkEnum.None
			End If
		End Get
	End Property

	''' <summary> check if Processing is a neural network </summary>
	Public ReadOnly Property IsNeuralProcessing(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Get
			If Storage_LoadProcessingDefinition(connection) Then
				' Falls back to False when the definition cannot be loaded, so such an item is
				' judged by the preprocessing level.
				Return m_ProcessingDefinition.IsNeuralProcessing
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary> Locate the parameter with the given ParameterListItemID. </summary>
	''' <returns> Parameter if available. Otherwise Nothing. </returns>
	Public ReadOnly Property ParameterForID(parameterListItemID As Int32,
	 Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItemParameter
		Get
			Dim Parameter As clsDPProcessingListItemParameter = Nothing

			If Storage_LoadParameters(connection) Then
				For Each TestParameter As clsDPProcessingListItemParameter In m_Parameters
					' Returns the first parameter with a matching ID, or Nothing if none matches
					' or loading fails.
					If TestParameter.ID = parameterListItemID Then
						Parameter = TestParameter
						Exit For
					End If
				Next
			End If

			Return Parameter
		End Get
	End Property

	''' <summary>List of parameters for this list item.</summary>
	Public ReadOnly Property Parameters(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingListItemParameter)
		Get
			If Storage_LoadParameters(connection) Then
				Return m_Parameters
			Else
				' Nothing means the load failed. An item with no stored parameters returns an
				' empty list instead.
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>Processing definition for this list item.</summary>
	Public ReadOnly Property ProcessingDefinition(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition
		Get
			' Generate the object from the storage database if necessary. 
			If (m_ProcessingDefinitionID > 0) AndAlso Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>ID for the processing definition to use for this list item.</summary>
	Public ReadOnly Property ProcessingDefinitionID() As Int32
		Get
			Return m_ProcessingDefinitionID
		End Get
	End Property

	Public Function SetProcessingDefinitionID(value As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim Success As Boolean = True

		' Setting the same ID again does nothing, so no change handling runs and the parameters
		' are not reset.
		If (value <> m_ProcessingDefinitionID) Then
			m_ProcessingDefinitionID = value
			' The cached definition is dropped so the next access loads the one for the new ID.
			m_ProcessingDefinition = Nothing	' Clear the processing definition object if necessary.
			Success = HandleChange(connection)

			' Change the parameters to defaults for the new processing definition.
			If (m_ID > 0) AndAlso (m_ProcessingDefinitionID > 0) AndAlso Not SetParametersToDefaults(connection) Then
				Success = False
			End If

		End If

		GenerateFailMessage(Success, MethodInfo.GetCurrentMethod)
		Return Success
	End Function

	''' <summary>List to which this item belongs.</summary>
	Public ReadOnly Property ProcessingListID() As Int32
		Get
			Return m_ProcessingListID
		End Get
	End Property

	Public Function SetProcessingListID(value As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim Success As Boolean = True

		' Setting the same list ID again does nothing and no change handling runs.
		If (value <> m_ProcessingListID) Then
			m_ProcessingListID = value
			Success = HandleChange(connection)
		End If

		Return Success
	End Function

	''' <summary> Processing-Priority of processing definition </summary>
	Public ReadOnly Property ProcessingPriority(conditionalInformation As clsDPProcessingListItemParameter.ConditionInformationClass,
	 Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
		Get
			Dim Result As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused

			If Storage_LoadParameters(connection) Then
				For Each ParameterListItem As clsDPProcessingListItemParameter In Parameters(connection)
					If ParameterListItem.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.Priority) Then

						If (ParameterListItem.Condition1Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) OrElse
						 (ParameterListItem.Condition2Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) OrElse
						 (ParameterListItem.Condition3Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) Then

							If conditionalInformation IsNot Nothing Then
								Dim ConditionIsTrue As Boolean = True

								If ParameterListItem.Condition1Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
									If Not conditionalInformation.ValueAvailable(ParameterListItem.Condition1Type) OrElse
									 Not conditionalInformation.ConditionMet(ParameterListItem.Condition1Type, ParameterListItem.Condition1Value, connection) Then
										ConditionIsTrue = False
									End If
								End If

								If ParameterListItem.Condition2Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
									If Not conditionalInformation.ValueAvailable(ParameterListItem.Condition2Type) OrElse
									 Not conditionalInformation.ConditionMet(ParameterListItem.Condition2Type, ParameterListItem.Condition2Value, connection) Then
										ConditionIsTrue = False
									End If
								End If

								If ParameterListItem.Condition3Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
									If Not conditionalInformation.ValueAvailable(ParameterListItem.Condition3Type) OrElse
									 Not conditionalInformation.ConditionMet(ParameterListItem.Condition3Type, ParameterListItem.Condition3Value, connection) Then
										ConditionIsTrue = False
									End If
								End If

								If ConditionIsTrue Then
									' Conditioned entries are only considered when
									' conditionalInformation is given, and every condition slot
									' that is set must be both available and met. A matching entry
									' with a non-Unused value wins and ends the scan. A matching
									' entry whose value is Unused sets Result back to Unused and
									' the scan goes on.
									Result = CType(CInt(ParameterListItem.InitialValue), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)
									If Result <> clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused Then
										Exit For
									End If
								End If

							End If
						ElseIf Result = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused Then
							' An unconditioned entry only fills Result while nothing has been
							' found yet, so a later met condition still overrides it. For example,
							' an unconditioned High followed by a ForClassificationProject entry
							' of Mandatory gives Mandatory when the condition is met and High
							' otherwise.
							Result = CType(CInt(ParameterListItem.InitialValue), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)
						End If

					End If
				Next
			End If

			Return Result
		End Get
	End Property

	''' <summary> ID of the processing tree node </summary>
	Public ReadOnly Property ProcessingTreeNodeID(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Int32
		Get
			If Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition.ProcessingTreeNodeID
			Else
				Return 0
			End If
		End Get
	End Property

	''' <summary> The processing type of the processing definition </summary>
	Public ReadOnly Property ProcessingType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.ProcessingTypeEnum
		Get
			If Storage_LoadProcessingDefinition(connection) Then
				Return m_ProcessingDefinition.ProcessingType
			Else
				Return clsDPProcessingDefinition.ProcessingTypeEnum.Unset
			End If
		End Get
	End Property
#End Region ' Properties - Calculated

#End Region ' Public Properties

#Region " Parameter Conditions "
	''' <summary> Adds a parameter with a condition to a ProcessingDefinitionParameter. </summary>
	Public Function AddParameterCondition(parm As clsDPProcessingListItemParameter, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim Result As Boolean = True
		Try
			' Only an unconditioned parameter can be given a condition. Calling this with a
			' conditioned one returns True and does nothing.
			If Not parm.HaveCondition Then
				' only parameters without condition can have a condition
				Dim parmConditioned As New clsDPProcessingListItemParameter(parm.ProcessingDefinitionParameter(), parm.InitialValue,
				 clsDPProcessingListItemParameter.ConditionTypeEnum.ForClassificationProject, 1,
				 clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0,
				 clsDPProcessingListItemParameter.ConditionTypeEnum.None, 0,
				 clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority)

				parmConditioned.SetProcessingListItemID(m_ID, connection)

				' The parameter is saved under this item's ID before it enters the in-memory list.
				' A failed save leaves the list unchanged.
				If parmConditioned.Storage_Add(connection) Then
					' m_Parameters must already be loaded, for example through Parameters. If it
					' is Nothing, the exception is caught and the call returns False.
					Dim ItemIndex As Int32 = m_Parameters.IndexOf(parm)
					If ItemIndex > -1 Then
						' The conditioned entry is inserted right after its unconditioned source,
						' so the two stay next to each other in the list.
						m_Parameters.Insert(ItemIndex + 1, parmConditioned)
					Else
						m_Parameters.Add(parmConditioned)
					End If
				Else
					Result = False
				End If
			End If
		Catch ex As Exception
			Result = False
		End Try

		Return Result

	End Function

	''' <summary> Deletes the parameter condition that is created for a classification project. </summary>
	Public Function DeleteConditionalParameter(parm As clsDPProcessingListItemParameter) As Boolean

		Dim Result As Boolean = True
		Try
			If parm.HaveCondition Then
				' The parameter is removed from memory before the database delete. If the delete
				' fails, the row stays in the database but is gone from this list until the next
				' reload.
				m_Parameters.Remove(parm)
				If Not parm.Storage_Delete("", Nothing, Nothing) Then Result = False
			Else
				' Unconditioned parameters are never deleted here. Asking to delete one returns
				' False.
				Result = False
			End If
		Catch ex As Exception
			Result = False
		End Try

		Return Result

	End Function

#End Region ' Parameter Conditions

#Region " Parameters "
  ''' <summary>Set the parameters to the default values.</summary>
  ''' <returns>True if successful.</returns>
  ''' <remarks>Updates the in-memory object and the database.</remarks>
  Protected Function SetParametersToDefaults(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim ErrorMessage As String = ""

    ' Set parameters only if saved to storage DB.
    If m_ID <> 0 Then

      ' Reset existing parameterization.
      If Not Storage_DeleteParameters(ErrorMessage, connection) Then
        Success = False
        ErrorMessage = "DeleteParameters failed: " & ErrorMessage

      ElseIf Not Storage_LoadProcessingDefinition(connection) Then
        Success = False
        ErrorMessage = "LoadProcessingDefinition failed."

      ElseIf Not m_ProcessingDefinition.InitializeListItemParameterStubs(connection) Then
        Success = False
        ErrorMessage = "InitializeListItemParameterStubs failed."

      ElseIf Not m_ProcessingDefinition.VerifyListItemParameters(m_ID, ErrorMessage, connection) Then
        Success = False
        ErrorMessage = "VerifyListItemParameters failed: " & ErrorMessage

      ElseIf Not UpdateGeneratingPriority(connection) Then
        Success = False
        ErrorMessage = "UpdateGeneratingPriority failed."
      End If

    Else
      Success = False
      ErrorMessage = "Only valid for saved list items."
    End If

    GenerateFailMessage(Success, MethodInfo.GetCurrentMethod, ErrorMessage)
    Return Success

  End Function

  Public Function UpdateGeneratingPriority(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim ErrorMessage As String = ""


    If (m_ID <> 0) AndAlso Storage_LoadParameters(connection) Then
      ' locate ParameterListItem "Generation priority"
      Dim PriorityNew As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused
      For Each ParameterListItem As clsDPProcessingListItemParameter In Parameters
        If ParameterListItem.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.Priority) Then
          ' condition must be set to unconditioned priority
          If (ParameterListItem.Condition1Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (ParameterListItem.Condition2Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (ParameterListItem.Condition3Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) Then
            PriorityNew = CType(CInt(ParameterListItem.InitialValue), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)
            Exit For
          End If
        End If
      Next
      ' PNN and MLP_1 networks override the parameter value: PNN always stores Mandatory and MLP_1
      ' always stores High.
      If InternalNeuralNetworkType(connection) = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
        PriorityNew = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory
      ElseIf InternalNeuralNetworkType(connection) = clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1 Then
        PriorityNew = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High
      End If

      ' An Unused result counts as failure and leaves m_GenerationPriority unchanged. HandleChange
      ' only runs when the value actually differs.
      If PriorityNew <> clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused Then
        If m_GenerationPriority <> PriorityNew Then
          m_GenerationPriority = PriorityNew
          Success = HandleChange(connection)
        End If
      Else
        Success = False
        ErrorMessage = "Default priority not found."
      End If

    Else
      Success = False
      ErrorMessage = "Only valid for saved list items."
    End If

    GenerateFailMessage(Success, MethodInfo.GetCurrentMethod, ErrorMessage)
    Return Success

  End Function

#End Region ' Parameters

#Region " Storage "

#Region " Storage Base Overrides "

  Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "",
   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean

    Dim Success As Boolean = True

    Success = Storage_DeleteParameters(errorMessage, connection, threadController)

    GenerateFailMessage(Success, MethodInfo.GetCurrentMethod)
    Return Success

  End Function
  Protected Function Storage_DeleteParameters(Optional ByRef errorMessage As String = "",
   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_LoadParameters() Then
      For Each ListItemParameter As clsDPProcessingListItemParameter In m_Parameters
        ' After an abort request the loop keeps going but deletes nothing more. The remaining
        ' parameters are left in the database and the call returns False.
        If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
          Success = False
        ElseIf Not ListItemParameter.Storage_Delete(errorMessage, connection, threadController) Then
          Success = False
        End If  ' Parameter deleted.
      Next  ' Parameters.

      ' Now remove all of the references for the items.
      m_Parameters = Nothing

    Else
      Success = False
      errorMessage = "Could not load parameters."
    End If

    GenerateFailMessage(Success, MethodInfo.GetCurrentMethod)
    Return Success

  End Function

  ''' <summary>Load all of the parameters.</summary>
  ''' <returns>True if successful.</returns>
  ''' <remarks>This does not clear all parameters and reload from the database - it can only
  ''' add parameters from the database.</remarks>
  Public Function Storage_LoadParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    ' Loading is lazy. A non-Nothing list is returned as it is, so setting m_Parameters to Nothing
    ' is the way to force a reload from the database.
    If (m_Parameters Is Nothing) Then
      m_Parameters = New List(Of clsDPProcessingListItemParameter)

      ' Retrieve the parameters from the storage database.
      Dim QueryString As String = clsDPProcessingListItemParameter.QueryStringForListItemID(ID)

      If QueryString <> "" Then
        Dim WrapperSet As clsDPDataSetWrapper =
         g_DBAccess.GetDataSetWrapper(QueryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

        If WrapperSet IsNot Nothing Then

          Try
            Do While Not WrapperSet.EOF
              Dim NewParmListItem As New clsDPProcessingListItemParameter(WrapperSet)
              m_Parameters.Add(NewParmListItem)

              WrapperSet.MoveNext()
            Loop

          Catch ex As Exception
            Success = False

          Finally
            ' The wrapper is closed even when constructing a parameter from a row throws.
            WrapperSet.Close()
            WrapperSet = Nothing

          End Try  ' Database read loop. 
        Else
          Success = False
        End If  ' Wrapper set valid. 
      Else
        Success = False
      End If  ' Query string generated.

      ' On any failure the partly filled list is dropped, so the next call retries instead of
      ' using an incomplete set.
      If Not Success Then
        m_Parameters = Nothing
      End If  ' Parameters not loaded.
    End If  ' Parameters not already loaded.

    Return Success

  End Function

  ''' <summary>Load the processing definition.</summary>
  ''' <returns>True if successful.</returns>
  Public Function Storage_LoadProcessingDefinition(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If m_ProcessingDefinition Is Nothing Then
      ' Load the processing definition with the specified ID.
      m_ProcessingDefinition = modDPDatabase.Database_ProcessingDefinitionForID(m_ProcessingDefinitionID, connection)
      ' Only a definition loaded here is marked as owned. ReleaseResources releases a definition
      ' only when this flag is set, so one passed to the constructor or shared by Copy is left
      ' alone.
      m_ProcessingDefinitionLoadedLocally = True
      If (m_ProcessingDefinition Is Nothing) Then
        Success = False
      End If  ' Error loading processing definition.
    End If  ' Processing definition not yet loaded.

    Return Success

  End Function

  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

    Dim Success As Boolean = True

    m_ProcessingListID = CType(dataWrapper(s_ProcessingListID), Int32)
    m_ProcessingDefinitionID = CType(dataWrapper(s_ProcessingDefinitionID), Int32)
    ' The priority is stored as an integer column and cast straight back to the enum here.
    m_GenerationPriority = CType(dataWrapper(s_GenerationPriority), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)

    Return Success

  End Function

  Public Overrides ReadOnly Property Storage_TableName As String
    Get
      Return Storage_TableNameConst
    End Get
  End Property

  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String,
   ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim Success As Boolean = True

    ' Index 1 covers list plus definition, index 2 the list alone and index 3 the definition
    ' alone. These match the lookups made by the query helpers below.
    Database_VerifyIndexWithCheck(Success, 1, Storage_TableName, connection, errorMessage, s_ProcessingListID, s_ProcessingDefinitionID, "", "", "", "", "", "", "", "")
    Database_VerifyIndexWithCheck(Success, 2, Storage_TableName, connection, errorMessage, s_ProcessingListID, "", "", "", "", "", "", "", "", "")
    Database_VerifyIndexWithCheck(Success, 3, Storage_TableName, connection, errorMessage, s_ProcessingDefinitionID, "", "", "", "", "", "", "", "", "")

    Return Success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String,
   ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim Success As Boolean = True

    ' Items depend on both their processing list and their processing definition, and both keys
    ' are verified with Cascade as the first action and NoAction as the second.
    Database_VerifyRelationshipWithCheck(Success, Storage_TableName, s_ProcessingListID, "ProcessingLists", s_ID, connection, errorMessage,
     clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
    Database_VerifyRelationshipWithCheck(Success, Storage_TableName, s_ProcessingDefinitionID, "ProcessingDefinitions", s_ID, connection, errorMessage,
     clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Return Success

  End Function

  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper,
   ByRef errorMessage As String, ByRef tableChanged As Boolean)

    ' Verify columns.
    Storage_VerifyColumn_Integer(success, connection, s_ProcessingListID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_ProcessingDefinitionID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_GenerationPriority, errorMessage, tableChanged, 0, False)

  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    Dim Success As Boolean = True

    dataWrapper(s_ProcessingListID) = m_ProcessingListID
    dataWrapper(s_ProcessingDefinitionID, True) = m_ProcessingDefinitionID
    dataWrapper(s_GenerationPriority) = m_GenerationPriority

    ' A successful write marks all in-memory changes as saved.
    m_HasPendingChanges = False

    Return Success

  End Function

#End Region ' Storage Base Overrides

#Region " Storage Column Names - Table: ProcessingListItems "

  ''' <summary>As column name for the ProcessingListID field.</summary>
  Public Const s_ProcessingListID As String = "ProcessingListID"
  ''' <summary>As column name for the ProcessingDefinitionID field.</summary>
  Public Const s_ProcessingDefinitionID As String = "ProcessingDefinitionID"
  ''' <summary>As column name for the GenerationPriority field.</summary>
  Public Const s_GenerationPriority As String = "GenerationPriority"

#End Region ' Processing List Storage Column Names

#Region " Queries "
  Public Shared Function QueryStringForDefinitionID(defID As Int32) As String
    ' IDs are inserted through CStr of an integer, so only numeric text reaches the SQL.
    Return "SELECT * FROM " & Storage_TableNameConst &
     " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & CStr(defID) & ")"
  End Function  ' QueryStringForDefinitionID()

  Public Shared Function QueryStringForID(id As Integer) As String
    Return "SELECT * FROM " & Storage_TableNameConst & " WHERE " &
     clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & CStr(id)
  End Function  ' QueryStringForID()

  ''' <summary> Return query string to get all processing list items of one listID </summary>
  ''' <param name="listID"></param>
  ''' <param name="sortByDefaultPriority"> if is TRUE, DataSet is sorted by a DESC DefaultPriority </param>
  Public Shared Function QueryStringForListID(listID As Int32, Optional sortByDefaultPriority As Boolean = False) As String
    Dim QueryString As String

    QueryString = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) & ")"
    If sortByDefaultPriority Then
      ' Sorted by GenerationPriority descending, so the highest priority comes first, assuming the
      ' ascending ordering relied on in IncludedInFilters.
      QueryString = QueryString & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_GenerationPriority, False) & " DESC"
    End If

    Return QueryString
  End Function  ' QueryStringForListID()

  Public Shared Function QueryStringForListIDAndDefinitionID(listID As Int32, defID As Int32) As String
    Return "SELECT * FROM " & Storage_TableNameConst &
     " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) &
     ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & CStr(defID) & ")"
  End Function

  Public Shared Function QueryStringForListIDFullCount(listID As Int32) As String

    Return "SELECT Count(*) AS CountOfItems FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) & ")"
  End Function

  Public Shared Function QueryStringForListID_InputProjectionsOnly(listID As Int32) As String
    ' Besides matching Function_Internal, the rows are limited to the listed InternalID values.
    ' Changing that set changes which items this query returns.
    Return "SELECT * FROM (" & Storage_TableNameConst & " INNER JOIN ProcessingDefinitions ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal) & ") AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "InternalID", False) & " = " & CStr(clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_KMean) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "InternalID", False) & " = " & CStr(clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_LLE) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "InternalID", False) & " = " & CStr(clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_MDS) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "InternalID", False) & " = " & CStr(clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_PCA) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "InternalID", False) & " = " & CStr(clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_SOM) & "))"
  End Function  ' QueryStringForListID_InputProjectionsOnly()

  Public Shared Function QueryStringForListID_NeuralOnly(listID As Int32) As String

    Return "SELECT * FROM (" & Storage_TableNameConst & " INNER JOIN ProcessingDefinitions ON " &
     clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", s_ID, False) & ") WHERE (" &
     clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) & ") AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " &
     CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL) & "))"
  End Function  ' QueryStringForListID_NeuralOnly()

  ''' <summary> Count for Neural or Preprocessing </summary>
  ''' <param name="listID"></param>
  ''' <param name="forPreprocessing">If TRUE, Preprocessing is used, else Neural</param>
  Public Shared Function QueryStringForProcessingCount(listID As Int32, forPreprocessing As Boolean) As String
    Dim Result As String

    Result = "SELECT Count(*) AS CountOfProcessing FROM (" & Storage_TableNameConst & " INNER JOIN ProcessingDefinitions ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID, False) & " = " & CStr(listID) & ")"
    ' Preprocessing counts Function_Internal and Function_External_DLL definitions. Neural counts
    ' Neural_Internal_CSWDLL and Neural_External_CSWDLL, the same pair used by
    ' QueryStringForListID_NeuralOnly.
    If forPreprocessing Then
      Result = Result & " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL) & "))"
    Else
      Result = Result & " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingDefinitions", "ProcessingType", False) & " = " & CStr(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL) & "))"
    End If

    Return Result
  End Function

#End Region ' Queries

#End Region ' Storage

End Class
