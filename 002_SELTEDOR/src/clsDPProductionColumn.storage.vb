Imports System.Reflection

Partial Friend Class clsDPProductionColumn

#Region " Storage"

    ''' <summary>
    ''' Deletes parameters first, then inputs, and keeps going after a failure. The fail message is
    ''' suppressed while a thread controller is aborting.
    ''' </summary>
    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", _
                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                    Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

        ' success starts True and is only ever cleared, so one failed child makes the whole call
        ' return False while the remaining children are still attempted.
        Dim success As Boolean = True

        ' Loading fills m_Parameters only if it is still Nothing; when loading fails the list is
        ' left as Nothing, no parameters are deleted and success is cleared.
        If Me.Storage_LoadParameters(connection) Then
            For Each parameter As clsDPProductionColumnParameter In Me.m_Parameters
                ' The same errorMessage variable is passed ByRef to every child delete.
                If Not parameter.Storage_Delete(errorMessage, connection) Then success = False
            Next
        Else
            success = False
        End If
        ' Inputs are handled after parameters even when parameter loading or deletion failed.
        If Me.Storage_LoadInputs(connection) Then
            For Each input As clsDPProductionColumnInput In Me.m_Inputs
                If Not input.Storage_Delete(errorMessage, connection) Then success = False
            Next
        Else
            success = False
        End If
        ' Weights are deleted only for model or input-projection columns, and because of AndAlso a
        ' failed weight load skips the delete without clearing success.
        If (Me.IsModel OrElse Me.IsInputProjection) AndAlso Me.Storage_LoadWeights(connection) Then
            If Not Me.m_ColumnWeights.Storage_Delete(errorMessage, connection) Then success = False
        End If
        ' The first argument is True when everything succeeded, or when a controller was given and
        ' StopRequested is set; the Is Nothing test comes first so the AndAlso never reads
        ' StopRequested on a missing controller.
        Me.GenerateFailMessage((success OrElse ((Not threadController Is Nothing) AndAlso threadController.StopRequested)), MethodBase.GetCurrentMethod, errorMessage)

        Return success

    End Function

    ''' <summary>
    ''' The query runs only while m_Inputs is Nothing. Once the list exists, even empty, no further
    ''' query is made.
    ''' </summary>
    Protected Function Storage_LoadInputs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim sqlQuery As String
        Dim dataWrapper As clsDPDataSetWrapper

        If Me.m_Inputs Is Nothing Then
            ' The list is created before the query, so after a successful load with zero rows it
            ' stays an empty list rather than Nothing.
            Me.m_Inputs = New List(Of clsDPProductionColumnInput)
            ' Inputs are selected by this column's m_ID, so m_ID must already be set when this
            ' runs.
            sqlQuery = clsDPProductionColumnInput.QueryStringForProductionColumnID(Me.m_ID)
            ' An empty query string counts as a failure rather than an empty result.
            If Not sqlQuery = "" Then
                ' The read is read-only with no locks and a 30-second timeout.
                dataWrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not dataWrapper Is Nothing Then
                    Try
                        Do While success AndAlso Not dataWrapper.EOF
                            ' Each row builds one input from the wrapper's current row; MoveNext
                            ' then advances the wrapper until EOF.
                            Me.m_Inputs.Add(New clsDPProductionColumnInput(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                    Finally
                        ' The wrapper is closed in Finally, so it is closed even when building an
                        ' input throws.
                        dataWrapper.Close() : dataWrapper = Nothing
                    End Try
                Else
                    success = False
                End If
            Else
                success = False
            End If
            ' On any failure the partly filled list is dropped, so callers never see half-loaded
            ' inputs; for example, an exception on the fourth row discards the three already added
            ' and the next call queries again.
            If Not success Then Me.m_Inputs = Nothing
        End If

        Return success

    End Function

    ''' <summary>
    ''' Same loading rule as Storage_LoadInputs, applied to parameters.
    ''' </summary>
    Protected Function Storage_LoadParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim sqlQuery As String
        Dim dataWrapper As clsDPDataSetWrapper

        If Me.m_Parameters Is Nothing Then
            Me.m_Parameters = New List(Of clsDPProductionColumnParameter)
            ' Parameters are selected by this column's m_ID, the same key used for inputs.
            sqlQuery = clsDPProductionColumnParameter.QueryStringForProductionColumnID(Me.m_ID)
            If Not sqlQuery = "" Then
                dataWrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not dataWrapper Is Nothing Then
                    Try
                        Do While success AndAlso Not dataWrapper.EOF
                            Me.m_Parameters.Add(New clsDPProductionColumnParameter(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                    Finally
                        dataWrapper.Close() : dataWrapper = Nothing
                    End Try
                Else
                    success = False
                End If
            Else
                success = False
            End If
            ' As with inputs, a failure resets the list to Nothing so the next call retries.
            If Not success Then Me.m_Parameters = Nothing
        End If

        Return success

    End Function

    ''' <summary>
    ''' Weights are loaded once. If loading fails, m_ColumnWeights stays Nothing, so the next call
    ''' tries again.
    ''' </summary>
    Protected Function Storage_LoadWeights(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If Me.m_ColumnWeights Is Nothing Then
            ' The weights object is fetched for this column's m_ID, passing True and the caller's
            ' connection; a Nothing result is the only failure signal.
            Me.m_ColumnWeights = Database_ProductionColumnWeightsForProductionColumnID(Me.m_ID, True, connection)
            success = (Not Me.m_ColumnWeights Is Nothing)
        End If
        ' GenerateFailMessage is called on every call, including when weights were already loaded
        ' and success stays True.
        Me.GenerateFailMessage(success, MethodBase.GetCurrentMethod)

        Return success

    End Function

    ''' <summary>
    ''' Fields are read by name, and enums are cast from their stored integers.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        ' success is never cleared here and errorMessage is not written, so this method always
        ' returns True.
        Dim success As Boolean = True

        Me.m_Name = dataWrapper.Value(clsDPProductionColumn.s_Name)
        ' ValueType, ProcessingType and Usage are stored as integers and cast back to their enums;
        ' a stored number with no matching member is still assigned as that number.
        Me.m_ValueType = CType(dataWrapper.Value(clsDPProductionColumn.s_ValueType), clsDPProjectColumn.ValueTypeEnum)
        Me.m_ProductionDefinitionID = dataWrapper.Value(clsDPProductionColumn.s_ProductionDefinitionID)
        Me.m_ColumnIndex = dataWrapper.Value(clsDPProductionColumn.s_ColumnIndex)
        Me.m_ProcessingType = CType(dataWrapper.Value(clsDPProductionColumn.s_ProcessingType), clsDPProcessingDefinition.ProcessingTypeEnum)
        Me.m_InternalID = dataWrapper.Value(clsDPProductionColumn.s_InternalID)
        Me.m_EncodedValue = dataWrapper.Value(clsDPProductionColumn.s_DB_EncodedValue)
        Me.m_DLLName = dataWrapper.Value(clsDPProductionColumn.s_DLLName)
        Me.m_NumberOfOutputs = dataWrapper.Value(clsDPProductionColumn.s_NumberOfOutputs)
        Me.m_OutputNumber = dataWrapper.Value(clsDPProductionColumn.s_OutputNumber)
        Me.m_TemporalLag = dataWrapper.Value(clsDPProductionColumn.s_TemporalLag)
        Me.m_Usage = CType(dataWrapper.Value(clsDPProductionColumn.s_Usage), clsDPProductionColumn.ColumnUsageEnum)
        ' A CSWDLL column read with an empty DLLName and an EncodedValue of "net.dll" ends up with
        ' DLLName "net.dll" and an empty EncodedValue; the moved values are stored only on the
        ' next write.
        If (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL) _
                AndAlso (Me.m_DLLName = "") Then
            ' Fix column description if we've not been saving the file name to the DLL name property
            Me.m_DLLName = Me.m_EncodedValue
            Me.m_EncodedValue = ""
        End If

        Return success

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            ' The same shared constant names the table in the query builders.
            Return clsDPProductionColumn.Storage_TableNameConst
        End Get
    End Property


    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        ' The index covers (ProductionDefinitionID, ColumnIndex), the key that columns are ordered
        ' and looked up by.
        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProductionDefinitionID, s_ColumnIndex)

        Return success

    End Function

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' The 255 length must agree with the 255 limit Storage_Write_ClassSpecific uses for Name;
        ' any field added to the class needs a matching line here, in the reload and in the write.
        Me.Storage_VerifyColumn_String(success, connection, clsDPProductionColumn.s_Name, 255, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_ValueType, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_ProductionDefinitionID, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_ColumnIndex, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_ProcessingType, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_InternalID, errorMessage, tableChanged)
        ' EncodedValue and DLLName are verified at 255 characters, but the write assigns them
        ' directly without SetStringValue's length argument.
        Me.Storage_VerifyColumn_String(success, connection, clsDPProductionColumn.s_DB_EncodedValue, 255, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_String(success, connection, clsDPProductionColumn.s_DLLName, 255, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_NumberOfOutputs, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_OutputNumber, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_TemporalLag, errorMessage, tableChanged)
        Me.Storage_VerifyColumn_Integer(success, connection, clsDPProductionColumn.s_Usage, errorMessage, tableChanged)

    End Sub

    ''' <summary>
    ''' Enums are stored as integers, so renumbering an enum changes the meaning of rows already
    ''' saved.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean = True

        ' Only Name goes through SetStringValue with a 255 limit; the other values are assigned as
        ' they are.
        dataWrapper.SetStringValue(clsDPProductionColumn.s_Name, Me.m_Name, 255)
        ' Enum fields are written as their integer values, which Storage_Reload_ClassSpecific
        ' casts back with CType.
        dataWrapper.Value(clsDPProductionColumn.s_ValueType) = Me.m_ValueType
        dataWrapper.Value(clsDPProductionColumn.s_ProductionDefinitionID) = Me.m_ProductionDefinitionID
        dataWrapper.Value(clsDPProductionColumn.s_ColumnIndex) = Me.m_ColumnIndex
        dataWrapper.Value(clsDPProductionColumn.s_ProcessingType) = Me.m_ProcessingType
        dataWrapper.Value(clsDPProductionColumn.s_InternalID) = Me.m_InternalID
        dataWrapper.Value(clsDPProductionColumn.s_DB_EncodedValue) = Me.m_EncodedValue
        dataWrapper.Value(clsDPProductionColumn.s_DLLName) = Me.m_DLLName
        dataWrapper.Value(clsDPProductionColumn.s_NumberOfOutputs) = Me.m_NumberOfOutputs
        dataWrapper.Value(clsDPProductionColumn.s_OutputNumber) = Me.m_OutputNumber
        dataWrapper.Value(clsDPProductionColumn.s_TemporalLag) = Me.m_TemporalLag
        dataWrapper.Value(clsDPProductionColumn.s_Usage) = Me.m_Usage

        ' success is never cleared, so this write always reports True.
        Return success

    End Function

#End Region

End Class
