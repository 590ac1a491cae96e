' Keeps the engine's processing setup in the database in line with values built in code during
' server initialization: processing tree nodes, processing definitions, parameter enumeration
' values and processing list rows. Each step looks a record up by its key, creates it when none is
' found, and otherwise updates or rewrites it to match what the code prescribes. Success travels
' as a Boolean, and most functions report a False result through General_GenerateFailMessage. The
' definition step resolves its tree node by ID and fails when that ID is zero, so tree nodes have
' to be in the database before definitions can be verified. The InternalWithCheck wrapper lets a
' run of definition calls share one flag and skip the remaining work after the first failure.
Option Strict On
Option Explicit On

Imports System.Reflection

Partial Module modDPEngine

#Region "Enum and UDT Definitions"
#End Region

#Region "Constants"

#End Region

#Region "Variables - Public"
#End Region

#Region "Variables - Private"

#End Region

#Region "Initializing Processing Definitions in Database"

    ''' <summary>
    ''' Registers the PCA input projection definition under the Preprocessing_InputProjections tree
    ''' node, together with an extra parameter for the number of projection outputs. The function's
    ''' own result depends only on that one registration call.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_Definitions_InputProjections(Optional ByRef errorMessage As String = "", _
                                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                       ) As Boolean
        ' Starts True so the WithCheck call below actually runs; the wrapper does nothing when
        ' handed False.
        Dim success As Boolean = True

        ' The trace message is written only while Engine_InitTraceActive is set, so normal
        ' startups log nothing for this step.
        If Engine_InitTraceActive Then
            General_GenerateMessage("InitTrace: Verify Processing: Input Projections", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If

        '****************************************************************************
        '   Verify Processing Definitions in Database
        '****************************************************************************

        Dim parameterList As List(Of clsDPProcessingDefinitionParameter) = New List(Of clsDPProcessingDefinitionParameter)

        ' The number-of-outputs parameter is an auto-initialized optimizable integer with a value
        ' of 1 and the value-type pair Normal and OffsetFromNumberOfInputs. No enumerator is
        ' attached because the value is numeric.
        Dim numberOfOutputsParameter As clsDPProcessingDefinitionParameter = New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfProjectionOutputs,
                                                                                    clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer,
                                                                                    clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized,
                                                                                    1,
                                                                                    clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal,
                                                                                    clsDPProcessingDefinitionParameter.ValueTypeEnum.OffsetFromNumberOfInputs,
                                                                                    clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
                                                                                    )
        ' The list is a reference object, so the Internal step appends its Priority parameter to
        ' this same list: no entry here matches the priority brief name.
        parameterList.Add(numberOfOutputsParameter)

        ' Positional values: minInputs 2 and maxInputs 0. The two skipped arguments keep their
        ' False defaults for sequential and order-relevant input. The input type is
        ' AllowAnyNumericRepresentations rather than the default AllowAnyNumericValues, and the
        ' output type is DoubleValues.
        InitializeServer_VerifyProcessingDefinition_InternalWithCheck(success, clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_PCA, clsDPProcessingTreeNode.SystemTreeNodeEnum.Preprocessing_InputProjections, 2, 0, , , clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericRepresentations, clsDPProjectColumn.ValueTypeEnum.DoubleValues, parameterList, connection)

        ' errorMessage is not assigned anywhere in this function, so the fail message carries
        ' whatever text the caller passed in (an empty string by default).
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Registers every CSW neural network kind, each under its temporal or non-temporal tree node,
    ''' but only when the CSW DLL folder exists. A missing folder fails the whole step with a fixed
    ''' message and registers nothing.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_Definitions_NeuralNetworks(Optional ByRef errorMessage As String = "", _
                                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                       ) As Boolean
        ' One flag is shared by all the registration calls below and becomes this function's
        ' result.
        Dim success As Boolean = True

        If Engine_InitTraceActive Then
            General_GenerateMessage("InitTrace: Verify Processing: Neural Networks", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If

        '****************************************************************************
        '   Verify Processing Definitions in Database
        '****************************************************************************

        'Check to be sure OR is installed... 
        If FileSystem_FolderExists(CSWDLLPath(False), False, False, DELAY_WAITFORTHREADSHUTDOWN_INSECONDS, 1, True) Then

            ' Each call receives the shared success flag, a network identifier, the tree node the
            ' network belongs under and two integer settings. The calls run in list order.
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FGamma_0, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Regression, 0, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FGamma_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Common, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FGamma_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FLaguarre_0, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Regression, 0, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FLaguarre_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Common, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FLaguarre_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Common, 1, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FTDNN_0, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Regression, 0, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FTDNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Common, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.FTDNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GFF_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 1, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GFF_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Extended, 2, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GFRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GFRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GPRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.GPRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.LFRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.LFRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.LPRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.LPRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_0, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 0, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 1, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Extended, 2, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MODULAR_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 1, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.MODULAR_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Extended, 2, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 0, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.PRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Common, 1, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.PRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Common, 0, 0, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.TDFRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.TDFRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.TDPRNN_1, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 1, 1, connection)
            InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(success, clsDPProcessingDefinition.InternalNeuralNetworkEnum.TDPRNN_2, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, 2, 1, connection)

        Else
            ' This branch is the only place the function writes errorMessage itself; the
            ' registration calls above never change it here.
            success = False
            errorMessage = "CSW DLL directory not found."
        End If

        ' Reports only when success is False, using the folder message or the caller's text.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Keeps the database enum value rows for three enumerators in step with the code: learning
    ''' rules, output functions and default priorities. Each value is looked up and either has its
    ''' description refreshed or is created. The groups run in that order, and the first failing
    ''' entry stops its loop and skips the groups after it. The error message names the failing
    ''' group.
    ''' </summary>
    Public Function InitializeServer_VerifyProcessing_ParameterEnums(ByRef errorMessage As String, _
                                                               Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                               ) As Boolean
        Dim success As Boolean = True

        ' Cleared first so a True result always comes back with an empty message.
        errorMessage = ""

        If Engine_InitTraceActive Then
            General_GenerateMessage("InitTrace: Verify Processing: Parameter Enums", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If

        ' The For loop steps by 1 through every integer between the two named bounds. A member is
        ' registered only if it lies inside that range, and any gap inside it would also be
        ' visited. Each enum value widens to Double for the value argument. Learning rules use the
        ' brief description string.
        For learnRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.LevenbergMarquardt To clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online
            If InitializeServer_VerifyProcessing_ParameterEnumEntry(clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_LearningRule, learnRule, clsDPProcessingDefinitionParameter.NeuralLearningRuleEnumString_Brief(learnRule), connection) = False Then
                success = False
                errorMessage = "Learning rule enum failed."
                Exit For
            End If
        Next

        ' Skipped after a learning-rule failure, which keeps "Learning rule enum failed." as the
        ' message returned.
        If success Then
            For outputFunc = clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.Bias To clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.LogisticRegressionSigmoid
                If InitializeServer_VerifyProcessing_ParameterEnumEntry(clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_OutputAxon, outputFunc, clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnumString(outputFunc), connection) = False Then
                    success = False
                    errorMessage = "Output function enum failed."
                    Exit For
                End If
            Next
        End If

        ' The priority rows written here back the DefaultPriority enumerator that the Priority
        ' parameter in the definition step refers to.
        If success Then
            For eachPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused To clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory
                If InitializeServer_VerifyProcessing_ParameterEnumEntry(clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.DefaultPriority, eachPriority, clsDPProcessingDefinitionParameter.ProcessingPriorityEnumString(eachPriority), connection) = False Then
                    success = False
                    errorMessage = "Priority enum failed."
                    Exit For
                End If
            Next
        End If

        Return success

    End Function

    ''' <summary>
    ''' Upserts one enumeration value keyed by the pair of enumID and value. An existing row has
    ''' only its description replaced, and the result of SetDescription becomes the return value. A
    ''' missing row is built through the constructor with the connection, and that path always
    ''' returns True.
    ''' </summary>
    Public Function InitializeServer_VerifyProcessing_ParameterEnumEntry(ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, _
                                                                         ByVal value As Double, _
                                                                         ByVal desc As String, _
                                                               Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                               ) As Boolean
        Dim success As Boolean = True

        ' Nothing here means no row exists yet for this enumerator and value pair.
        Dim eachPDPEV As clsDPProcessingDefinitionParameterEnumValue = Database_ProcessingDefinitionParameterEnumValueFromValue(enumID, value, connection)

        If eachPDPEV IsNot Nothing Then
            success = eachPDPEV.SetDescription(desc, connection)
        Else
            ' The new object is not read afterwards; the constructor call is the whole effect of
            ' this branch.
            eachPDPEV = New clsDPProcessingDefinitionParameterEnumValue(enumID, value, desc, connection)
        End If

        Return success

    End Function

#End Region

#Region "Processing List Setup"

    ''' <summary>
    ''' Stores the list ID in the module-level field l_RequiredProcessingListID and always returns
    ''' True. No check of the ID is made here.
    ''' </summary>
    Public Function InitializeServer_VerifyProcessing_RequestListIDVerification(ByVal listID As Integer) As Boolean
        Dim success As Boolean = True

        l_RequiredProcessingListID = listID

        Return success

    End Function

    ''' <summary>
    ''' Walks every processing list returned by the all-lists query and calls MarkUpToDate on each
    ''' one whose DatabaseVersion is below 13. For example, a version 12 list is marked and a
    ''' version 13 list is left alone. The step fails if the query text is empty, if any mark fails
    ''' or if an exception occurs. errorMessage is never assigned here.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_UserLists(Optional ByRef errorMessage As String = "", _
                                                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                  ) As Boolean
        Dim success As Boolean = True

        If Engine_InitTraceActive Then
            General_GenerateMessage("InitTrace: Verify Processing: User Lists", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If


        ' An empty query string counts as failure; a recordset that comes back as Nothing leaves
        ' success True and does nothing.
        Dim comm As String = clsDPProcessingList.QueryStringForAllLists
        If comm <> "" Then
            ' Read-only access without locks, bounded by the maintenance worktime limit in
            ' minutes.
            Dim recSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(comm, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
            If recSet IsNot Nothing Then
                Try
                    ' Testing success in the loop condition stops iteration at the first failed
                    ' mark. The rows already marked stay marked.
                    While recSet.EOF = False AndAlso success
                        Dim eachPL As New clsDPProcessingList(recSet)
                        ' AndAlso short-circuits, so MarkUpToDate runs only for lists below
                        ' version 13.
                        If eachPL.DatabaseVersion < 13 AndAlso eachPL.MarkUpToDate(connection) = False Then
                            success = False

                        End If
                        recSet.MoveNext()

                    End While

                Catch ex As Exception
                    ' Any exception while reading rows or building lists makes the step fail
                    ' without an error message.
                    success = False

                Finally
                    ' Finally closes the recordset on both the normal path and the exception path.
                    recSet.Close()
                    recSet = Nothing

                End Try
            End If
        Else
            success = False
        End If

        Return success

    End Function

    ''' <summary>
    ''' Makes sure a list item exists for the given list and definition, then checks its parameters
    ''' and refreshes its generating priority. The first failure stops the chain and leaves a
    ''' message naming the failed stage.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_Lists_VerifyListItem(ByVal listID As Integer, _
                                                                            ByVal procDef As clsDPProcessingDefinition, _
                                                                            Optional ByRef errorMessage As String = "", _
                                                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                            ) As Boolean
        Dim success As Boolean = True

        ' The definition ID goes through CInt because the lookup takes an Integer.
        Dim eachPLI As clsDPProcessingListItem = Database_ProcessingListItemForListIDAndDefinitionID(listID, CInt(procDef.ID), connection)
        If eachPLI Is Nothing Then
            ' A new item is built from the list ID and the definition itself. Its ID is then used
            ' as the key for the parameter check below.
            eachPLI = New clsDPProcessingListItem(listID, procDef, False, connection)
        End If

        ' The item ID is passed as text, and the error text that VerifyListItemParameters fills in
        ' is kept and given a prefix on failure.
        If success AndAlso (procDef.VerifyListItemParameters(CStr(eachPLI.ID), errorMessage, connection) = False) Then
            success = False
            errorMessage = "VerifyListItemParameters failed: " & errorMessage
        End If

        ' Runs only after the parameters check has passed, so the priority update never runs
        ' against an item that failed that check.
        If success AndAlso (eachPLI.UpdateGeneratingPriority(connection) = False) Then
            success = False
            errorMessage = "UpdateGeneratingPriority failed."
        End If

        Return success

    End Function

#End Region

    ''' <summary>
    ''' Rebuilds the processing tree from entries 1 to 27 of SystemTreeNodeEnumString, where the
    ''' count of leading spaces gives an entry's depth. Each node is found by its system key, or
    ''' newly built, and then given the name, parent, key and sort order set here before it is
    ''' stored. Example for "A", " B", " C", "D": A is top level with parent 0 and sort 1. B and C
    ''' are children of A with sorts 1 and 2. D is top level with sort 2. Keys outside 1 to 27 are
    ''' not visited.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_TreeNodes(Optional ByRef errorMessage As String = "", _
                                                                      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                      ) As Boolean
        Dim success As Boolean = True

        If Engine_InitTraceActive Then
            General_GenerateMessage("InitTrace: Verify Processing: Tree Nodes", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)
        End If

        Try


            Dim lastIDByLevels(4) As Integer  'These are set to the last base for the representative level. (0 for top item, 0 for second-level item, etc.)
            Dim nextSortOrderByLevel(4) As Integer  'This is the last child assigned for the given parent. (i.e., 0 means that parent has had no children. 3 says that it has had 3....

            ' Sort orders begin at 1 for every level; the parent IDs begin at 0, which means top
            ' level.
            For eachLevel = 0 To 4
                lastIDByLevels(eachLevel) = 0
                nextSortOrderByLevel(eachLevel) = 1  'All children start with 1
            Next

            'Loop through each of the TreeNodes in the SystemTreeNodeEnum:
            For i = 1 To 27
                ' Leading spaces encode depth, and only depths 0 to 4 fit the two arrays. A deeper
                ' entry throws an index exception that ends in the Catch below.
                Dim placeNameString As String = clsDPProcessingTreeNode.SystemTreeNodeEnumString(i)

                Dim levelCount As Integer = 0
                ' Strips one space per pass. Each pass raises the level by one, and the 100 cap
                ' bounds the loop.
                While placeNameString.Substring(0, 1) = " " AndAlso levelCount < 100
                    levelCount += 1
                    placeNameString = placeNameString.Substring(1)
                End While

                'See whether this entry exists within the database.  If not, create a new instance
                Dim eachPTN As clsDPProcessingTreeNode = Database_ProcessingTreeNodeForSystemKey(clsDPProcessingTreeNode.SystemTreeNodeEnumKey(i), connection)
                ' An entry with no row yet gets a fresh object whose ID is 0, which selects the
                ' add path below.
                If eachPTN Is Nothing Then
                    eachPTN = New clsDPProcessingTreeNode
                End If

                'Reset all basic elements (name, order, parent...) to be the values prescribed by the code here...
                eachPTN.Name = placeNameString
                ' The parent is the most recent node stored one level up. Level 0 reads the
                ' initial 0, so those nodes have no parent.
                eachPTN.ParentNodeID = lastIDByLevels(levelCount)
                eachPTN.SystemKey = clsDPProcessingTreeNode.SystemTreeNodeEnumKey(i)
                ' Sort order counts siblings under the current parent and is reset whenever a new
                ' node opens the level.
                eachPTN.SortOrder = nextSortOrderByLevel(levelCount)
                nextSortOrderByLevel(levelCount) += 1

                'Now, commit this change to the database...
                If eachPTN.ID <> 0 Then
                    ' A nonzero ID means the node was loaded from the database, so the existing
                    ' row is written over rather than added again.
                    eachPTN.Storage_Write(connection, False, False, "")
                Else
                    eachPTN.Storage_Add(connection, "")

                End If

                'Finally, set this row as a possible parent ID for next String values.
                For Descent = levelCount + 1 To 4
                    ' Every deeper level now takes this node as its parent and restarts its sort
                    ' count at 1, so later deeper entries nest under it until another node at this
                    ' level or higher replaces it. The ID is read only after the write or add
                    ' above.
                    lastIDByLevels(Descent) = CInt(eachPTN.ID)
                    nextSortOrderByLevel(Descent) = 1
                Next

            Next  'Start the next loop... at level 1, verify item name.

        Catch ex As Exception
            ' Any exception, including one from too deep an indent, fails the whole step. Nodes
            ' stored before the exception stay stored.
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")

        End Try

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Builds a seed definition from the arguments and makes sure its parameters include a priority
    ''' entry set to the tree node's default priority. It then looks up the stored definition by
    ''' processing type and internal ID. A differing stored definition is overwritten from the seed,
    ''' a matching one is left alone and a missing one is added.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessingDefinition_Internal(ByVal internalID As clsDPProcessingDefinition.InternalProcessingEnum, _
                                                                        ByVal treeNode As clsDPProcessingTreeNode.SystemTreeNodeEnum, _
                                                                        Optional ByVal minInputs As Integer = 1, _
                                                                        Optional ByVal maxInputs As Integer = 1, _
                                                                        Optional ByVal inputMustBeSequential As Boolean = False, _
                                                                        Optional ByVal inputOrderRelevant As Boolean = False, _
                                                                        Optional ByVal valueSignRequirement As clsDPProcessingDefinition.ValueSignRequirementEnum = clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, _
                                                                        Optional ByVal desiredInputCharacteristic As clsDPProcessingDefinition.DesiredInputCharacteristicEnum = clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, _
                                                                        Optional ByVal inputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, _
                                                                        Optional ByVal outputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.DoubleValues, _
                                                                        Optional ByVal parameterList As List(Of clsDPProcessingDefinitionParameter) = Nothing, _
                                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                       ) As Boolean

        Dim success As Boolean = True

        '---------------------------------------------------------------------------
        'Verify that the given processing tree nodes already exist...
        '---------------------------------------------------------------------------

        Dim NNTreeNodeID As Integer = Database_ProcessingTreeNodeIDForSystemTreeNode(treeNode, Nothing)

        ' A zero ID means the tree node is not in the database, so the definition is not written.
        ' Tree node verification has to have run first.
        If NNTreeNodeID = 0 Then
            success = False
        Else
            Dim defaultPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = clsDPProcessingTreeNode.SystemTreeNodeEnumDefaultPriority(treeNode)

            'Verify those items that are common across all internal and CSW functions
            'Make sure that there is a ""Priority"" parameter within the parameter list.
            If parameterList Is Nothing Then
                ' A Nothing list is replaced with an empty one, so the priority parameter can
                ' always be appended.
                parameterList = New List(Of clsDPProcessingDefinitionParameter)
            End If
            Dim foundPriority As Boolean = False
            For Each eachPDP As clsDPProcessingDefinitionParameter In parameterList
                ' An entry whose BriefName matches the brief name at index 0 counts as the
                ' priority. Its value is always replaced with the tree node's default, so a
                ' caller-supplied priority value never survives.
                If eachPDP.BriefName = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(0) Then
                    foundPriority = True
                    eachPDP.Value = CInt(defaultPriority)
                End If
            Next
            If foundPriority = False Then
                ' Added as an enum-valued, modifiable static parameter tied to the DefaultPriority
                ' enumerator, which is the enumerator whose values ParameterEnums registers.
                Dim tempPDP As New clsDPProcessingDefinitionParameter(clsDPProcessingDefinitionParameter.ParameterEnum.Priority, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.ModifiableStaticValue, 0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.DefaultPriority)
                tempPDP.Value = CInt(defaultPriority)
                parameterList.Add(tempPDP)
            End If

            Dim seedProcessingDefinition As clsDPProcessingDefinition
            ' The brief and full names both come from the internal ID, so renaming them in code
            ' changes the stored names on the next verification.
            seedProcessingDefinition = New clsDPProcessingDefinition(clsDPProcessingDefinition.InternalProcessingEnumString_BriefName(internalID), clsDPProcessingDefinition.InternalProcessingEnumString_FullName(internalID), internalID, NNTreeNodeID, minInputs, maxInputs, inputMustBeSequential, inputOrderRelevant, valueSignRequirement, desiredInputCharacteristic, inputValueType, outputValueType, parameterList)

            Dim procType As clsDPProcessingDefinition.ProcessingTypeEnum = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
            ' NeuralPotential and PartialModelCombiner are stored as support functions. The lookup
            ' uses both type and ID, so moving an ID between the two types would not find its
            ' earlier row.
            If internalID = clsDPProcessingDefinition.InternalProcessingEnum.NeuralPotential OrElse _
                internalID = clsDPProcessingDefinition.InternalProcessingEnum.PartialModelCombiner Then
                procType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
            End If
            Dim eachPDEF As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(procType, CInt(internalID), connection)
            If eachPDEF IsNot Nothing Then
                'Modify existing
                If seedProcessingDefinition.IsEquivalentTo(eachPDEF, success) = False Then
                    If success Then
                        success = eachPDEF.Copy(seedProcessingDefinition, clsDPObject.CopyReasonEnum.CreateDatabaseEntryFromSeed, connection)
                    End If
                End If
            Else
                'Add new
                success = seedProcessingDefinition.Storage_Add(connection, "")
            End If
        End If

        ' No message text is supplied, so a failure here is reported by method name only.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, "", "")

        Return success

    End Function

    ''' <summary>
    ''' Calls the Internal step only while success is still True and stores its result back through
    ''' the ByRef flag. In a run of three calls where the second fails, the third is skipped and
    ''' success stays False.
    ''' </summary>
    Private Sub InitializeServer_VerifyProcessingDefinition_InternalWithCheck(ByRef success As Boolean,
                                                                        ByVal internalID As clsDPProcessingDefinition.InternalProcessingEnum, _
                                                                        ByVal treeNode As clsDPProcessingTreeNode.SystemTreeNodeEnum, _
                                                                       Optional ByVal minInputs As Integer = 1, _
                                                                       Optional ByVal maxInputs As Integer = 1, _
                                                                       Optional ByVal inputMustBeSequential As Boolean = False, _
                                                                       Optional ByVal inputOrderRelevant As Boolean = False, _
                                                                       Optional ByVal valueSignRequirement As clsDPProcessingDefinition.ValueSignRequirementEnum = clsDPProcessingDefinition.ValueSignRequirementEnum.NoSignRequirements, _
                                                                       Optional ByVal desiredInputCharacteristic As clsDPProcessingDefinition.DesiredInputCharacteristicEnum = clsDPProcessingDefinition.DesiredInputCharacteristicEnum.None, _
                                                                       Optional ByVal inputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues, _
                                                                       Optional ByVal outputValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.DoubleValues, _
                                                                       Optional ByVal parameterList As List(Of clsDPProcessingDefinitionParameter) = Nothing, _
                                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
                                                                      )

        If success Then
            success = InitializeServer_VerifyProcessingDefinition_Internal(internalID, treeNode, minInputs, maxInputs, inputMustBeSequential, inputOrderRelevant, valueSignRequirement, desiredInputCharacteristic, inputValueType, outputValueType, parameterList, connection)
        End If

    End Sub

End Module
