' Resets and releases a production column, and finishes building the inputs, parameters, weights
' and usage for a column made from a task. Clear returns every field to its default. The
' InitializeSubclasses_ routines run after the column has been stored and link it to other columns
' of the same production definition through AddInput, which records each input as a column index.
' ReleaseResources releases each input and parameter before releasing the base object. The
' routines report failure by clearing m_IsValid and filling the ByRef errorMessage rather than by
' throwing, and they stop at the first failed input, keeping the inputs already added.
Partial Friend Class clsDPProductionColumn

#Region " Object Destroy Methods"

    ''' <summary>
    ''' Returns the object to an uncreated, unvalidated, unloaded, and unchanged state.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success As Boolean = True

        ' The result of Clear_Object is kept as the return value, and the field resets below still
        ' run when it fails.
        success = Me.Clear_Object()

        Me.m_Name = ""
        Me.m_ValueType = clsDPProjectColumn.ValueTypeEnum.Unknown
        Me.m_ProductionDefinitionID = 0
        Me.m_ColumnIndex = 0
        Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Unset
        Me.m_InternalID = 0
        Me.m_EncodedValue = ""
        Me.m_DLLName = ""
        ' The lists are dropped here without calling ReleaseResources on their items; that release
        ' is done only by ReleaseResources.
        Me.m_Inputs = Nothing
        Me.m_Parameters = Nothing
        Me.m_ProjectColumnID = 0
        Me.m_TaskID = 0
        Me.m_Usage = ColumnUsageEnum.Unset
        Me.m_Value = Nothing

        ' Once this reference is gone, the CalcData_ methods cannot reach column values, and
        ' IsOutputColumn returns False for a column whose usage is Unset.
        Me.m_ProductionDefinition = Nothing
        Me.m_NumberOfOutputs = 0
        Me.m_OutputNumber = 0
        Me.m_TemporalLag = 0
        Me.m_CSWNetwork = Nothing
        Me.m_ColumnWeights = Nothing

        Return success

    End Function

    ''' <summary>
    ''' Adds one input for each top-level (SubtaskNumber 0) output of the task, in task order, so
    ''' that RunProductionRow_Special can pick the largest input or apply the 0.5 threshold when
    ''' there is only one.
    ''' </summary>
    Private Sub InitializeSubclasses_Classification(ByVal task As clsDPTask, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        Me.m_Usage = ColumnUsageEnum.Output
        Me.m_Inputs = New List(Of clsDPProductionColumnInput)

        Dim inputIndex As Integer
        For Each outputColumn As clsDPTaskColumn In task.OutputColumnsFromAllSubtasks
            If outputColumn.SubtaskNumber = 0 Then
                inputIndex = Me.m_ProductionDefinition.ColumnIndexForExperimentColumnID(outputColumn.ExperimentColumnID)
                If inputIndex > 0 Then
                    If Not Me.AddInput(inputIndex, connection) Then
                        Me.m_IsValid = False
                        errorMessage = "AddInput failed."
                        Return
                    End If
                Else
                    Me.m_IsValid = False
                    errorMessage = "ColumnIndexForExperimentColumnID failed."
                    Return
                End If
            End If
        Next

    End Sub

    Private Sub InitializeSubclasses_Normal(ByVal task As clsDPTask, _
                                            Optional ByVal useProjectWeights As Boolean = True, _
                                            Optional ByRef errorMessage As String = "", _
                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        Dim inputColumn As clsDPTaskColumn
        Dim inputIndex As Integer

        ' Looks for the top-level task output whose Sequence equals this column's OutputNumber, so
        ' output 2 takes the experiment column of the output with Sequence 2. The task constructor
        ' never sets m_ExperimentColumnID, so 0 here means no match was found.
        For Each outputColumn As clsDPTaskColumn In task.OutputColumnsFromAllSubtasks
            If outputColumn.SubtaskNumber = 0 Then
                If outputColumn.Sequence = Me.OutputNumber Then
                    Me.m_ExperimentColumnID = outputColumn.ExperimentColumnID
                    Exit For
                End If
            End If
        Next
        If Me.m_ExperimentColumnID = 0 Then
            Me.m_IsValid = False
            errorMessage = "Output experiment column not set."
        Else
            Me.m_Inputs = New List(Of clsDPProductionColumnInput)
            ' The inputs follow the task's input order, so CalcData_InputValue(k) reads the column
            ' of the task's k-th input.
            For Each inputColumn In task.InputColumns
                inputIndex = Me.m_ProductionDefinition.ColumnIndexForExperimentColumnID(inputColumn.ExperimentColumnID)
                If inputIndex > 0 Then
                    If Not Me.AddInput(inputIndex, connection) Then
                        Me.m_IsValid = False
                        errorMessage = "AddInput failed."
                        Exit For
                    End If
                Else
                    Me.m_IsValid = False
                    errorMessage = "ColumnIndexForExperimentColumnID failed."
                    Exit For
                End If
            Next
            ' Parameters are copied by name and value even when the input loop above has already
            ' failed, because that loop's Exit For leaves only the input loop.
            Me.m_Parameters = New List(Of clsDPProductionColumnParameter)
            For Each taskParameter As clsDPTaskParameter In task.Parameters
                If Not Me.AddParameter(taskParameter.Name(connection), taskParameter.Value, connection) Then
                    Me.m_IsValid = False
                    errorMessage = "AddParameter failed."
                    Exit For
                End If
            Next

            ' Classification projects and offset predictions of a non-normal type make the column
            ' an intermediate output; otherwise it is a final output, which IsOutputColumn
            ' includes in every group.
            If Me.IsModel OrElse Me.IsPartialModelCombiner Then
                ' This is a model column or a partial model combiner
                If task.ProjectType = clsDPProject.ProjectTypeEnum.Classification Then
                    Me.m_Usage = ColumnUsageEnum.IntermediateModelOutput
                    If Me.OutputNumber <= task.DesiredColumns(connection).Count Then
                        ' Example: desired columns "Color=Red" and "Size=Red" both encode "Red".
                        ' Because another desired column shares the value, the flag named unique
                        ' is set, and since the display names differ the encoded value becomes
                        ' "Color=Red". If the display names also matched, it would become
                        ' "Color=Red=Red". A value not shared with any other desired column stays
                        ' "Red".
                        Me.m_EncodedValue = task.DesiredColumns(connection)(Me.OutputNumber - 1).UnaryEncodingSourceValue(False, connection)
                        Dim unique As Boolean = False
                        Dim uniqueName As Boolean = False
                        For i As Integer = 1 To task.DesiredColumns(connection).Count
                            If i <> Me.OutputNumber Then
                                If Me.m_EncodedValue = task.DesiredColumns(connection)(i - 1).UnaryEncodingSourceValue(False, connection) Then
                                    unique = True
                                End If
                                If task.DesiredColumns(connection)(Me.OutputNumber - 1).DisplayName = task.DesiredColumns(connection)(i - 1).DisplayName Then
                                    uniqueName = True
                                End If
                            End If
                        Next i
                        If unique Then
                            If uniqueName Then
                                Me.m_EncodedValue = task.DesiredColumns(connection)(Me.OutputNumber - 1).DisplayName & "=" & Me.m_EncodedValue
                            Else
                                Me.m_EncodedValue = task.DesiredColumns(connection)(Me.OutputNumber - 1).DisplayName
                            End If
                        End If
                    End If
                ElseIf (task.PredictionOffset > 0) AndAlso (task.PredictionType <> clsDPProject.PredictionTypeEnum.Normal) Then
                    Me.m_Usage = ColumnUsageEnum.IntermediateModelOutput
                Else
                    Me.m_Usage = ColumnUsageEnum.Output
                End If
                ' Only models copy trained weights; partial model combiners do not. The model is
                ' taken either from the project weights or from the task, and it is released once
                ' its weights have been read, whether or not saving them succeeds.
                If Me.IsModel Then
                    Dim modelId As Long = 0
                    If useProjectWeights Then
                        modelId = Database_ModelIDForProjectWeightsOfTaskID(task.ID, connection)
                    Else
                        modelId = Database_ModelIDForTaskID(task.ID, 0, connection)
                    End If
                    If modelId > 0 Then
                        Dim model As clsDPModel = Database_ModelForModelID(modelId, connection)
                        If Not model Is Nothing Then
                            If Not model.WeightString(connection) = "" Then
                                If Not Me.SetWeightString(model.WeightString(connection), connection) Then
                                    Me.m_IsValid = False
                                    errorMessage = "Could not save weights."
                                End If
                            Else
                                Me.m_IsValid = False
                                errorMessage = "Accessing project model weights failed."
                            End If
                            model.ReleaseResources()
                        Else
                            Me.m_IsValid = False
                            errorMessage = "Accessing project model failed."
                        End If
                    Else
                        Me.m_IsValid = False
                        errorMessage = "Accessing project model task failed."
                    End If
                End If
            Else
                ' This is a column that hasn't been trained
                Me.m_Usage = ColumnUsageEnum.CalculatedValue
                ' An input projection is not trained as a model, so its weights come from the task
                ' itself, and a task without weights invalidates the column.
                If Me.IsInputProjection Then
                    If Not task.WeightString(connection) = "" Then
                        If Not Me.SetWeightString(task.WeightString(connection), connection) Then
                            Me.m_IsValid = False
                            errorMessage = "Could not save weights."
                        End If
                    Else
                        Me.m_IsValid = False
                        errorMessage = "Input projection missing weights."
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' For each top-level output k, adds the task's output column and then the raw source column
    ''' behind the k-th desired column. Inputs therefore come in pairs, (output 1, raw 1, output 2,
    ''' raw 2, and so on), which RunProductionRow_Special reads as inputs 2k-1 and 2k.
    ''' </summary>
    Private Sub InitializeSubclasses_Prediction(ByVal task As clsDPTask, _
                                                ByVal internalProcessingType As clsDPProcessingDefinition.InternalProductionProcessingEnum, _
                                                Optional ByRef errorMessage As String = "", _
                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        Me.m_Usage = ColumnUsageEnum.Output
        Me.m_Inputs = New List(Of clsDPProductionColumnInput)

        Dim outputIndex As Integer = 0
        Dim outputData As String
        Dim inputIndex As Integer
        Dim projectColumn As clsDPProjectColumn
        Dim rawColumnIndex As Integer

        For Each outputColumn As clsDPTaskColumn In task.OutputColumnsFromAllSubtasks
            If outputColumn.SubtaskNumber = 0 Then
                outputIndex += 1

                ' -- Add input column --
                inputIndex = Me.m_ProductionDefinition.ColumnIndexForExperimentColumnID(outputColumn.ExperimentColumnID)
                If inputIndex > 0 Then
                    If Not Me.AddInput(inputIndex, connection) Then
                        Me.m_IsValid = False
                        errorMessage = "AddInput failed for output."
                        Return
                    End If
                Else
                    Me.m_IsValid = False
                    errorMessage = "ColumnIndexForExperimentColumnID failed."
                    Return
                End If

                ' outputData holds the desired column's name, which is used only to look up its
                ' source column.
                outputData = ""
                If Me.m_IsValid Then
                    If outputIndex <= task.DesiredColumns(connection).Count Then
                        outputData = task.DesiredColumns(connection)(outputIndex - 1).ColumnName
                    Else
                        Me.m_IsValid = False
                        errorMessage = "Could not determined desired column for output #" & outputIndex
                    End If
                End If

                If Me.m_IsValid Then
                    projectColumn = Nothing
                    ' The lookup fills projectColumn through its ByRef argument. The raw column it
                    ' points to is then marked required in the definition, so that its value is
                    ' read during production.
                    If Database_SourceColumnReferenceForDesiredColumn(task.ProjectID, outputData, "", "", projectColumn, connection) Then
                        If Not projectColumn Is Nothing Then
                            rawColumnIndex = Me.m_ProductionDefinition.ColumnIndexForProjectColumnID(projectColumn.RawProjectColumnID)
                            If rawColumnIndex > 0 Then
                                If Me.AddInput(rawColumnIndex, connection) Then
                                    If Not Me.m_ProductionDefinition.SetColumnIndexToRequired(rawColumnIndex, connection) Then
                                        Me.m_IsValid = False
                                        errorMessage = "Set column index to required failed."
                                        Return
                                    End If
                                Else
                                    Me.m_IsValid = False
                                    errorMessage = "AddInput failed for source column."
                                    Return
                                End If
                            Else
                                Me.m_IsValid = False
                                errorMessage = "ColumnIndexForProjectColumnID failed."
                                Return
                            End If

                        Else
                            Me.m_IsValid = False
                            errorMessage = "Source column not returned."
                            Return
                        End If
                    Else
                        Me.m_IsValid = False
                        errorMessage = "Source column not found."
                        Return
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Releases any private resources associated with this object.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean

        ' A failing input or parameter does not stop the loop; the result is combined into one
        ' flag, and any exception also gives False. The lists are set to Nothing after their items
        ' are released, and the base object is released last.
        Dim success As Boolean = True

        Try
            If Not Me.m_Inputs Is Nothing Then
                Dim anInput As clsDPProductionColumnInput
                For Each anInput In Me.m_Inputs
                    If Not anInput.ReleaseResources() Then success = False
                Next
                Me.m_Inputs = Nothing
            End If
            If Not Me.m_Parameters Is Nothing Then
                Dim aParameter As clsDPProductionColumnParameter
                For Each aParameter In Me.m_Parameters
                    If Not aParameter.ReleaseResources() Then success = False
                Next
                Me.m_Parameters = Nothing
            End If
            If Not MyBase.ReleaseResources() Then success = False
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

#End Region

End Class
