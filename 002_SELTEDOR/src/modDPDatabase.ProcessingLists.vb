' Reads projects, tasks, processing definitions with their parameters and enum values, processing
' lists and list items from the database through the shared g_DBAccess object. Most functions
' follow one pattern: get SQL from the entity class's shared query-string method, open a
' read-only, no-lock dataset wrapper on the caller's optional connection, build objects from the
' current row, close the wrapper in a Finally block, then pass the outcome to
' General_GenerateFailMessage. Several functions build on others: the combo-column builder uses
' the enum-value list loader, and the update check and default-ID lookup use the list loaders. The
' single-definition lookup can create a new list and item. The connection is passed ByRef into
' every nested call, so a whole chain of lookups can share one connection.
Imports System.Reflection
Imports System.Math
Imports System.Xml.Serialization

Partial Module modDPDatabase

    ''' <summary>
    ''' Returns only the project's State, but gets it by building a full clsDPProject from the first
    ''' row. Returns Unset when there is no matching row, when the database is unavailable, or when
    ''' the load fails.
    ''' </summary>
    Function Database_ProjectStateForProjectID(ByVal projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.ProjectStateEnum
        Dim retval As clsDPProject.ProjectStateEnum = clsDPProject.ProjectStateEnum.Unset
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProject.QueryStringForID(projectID)

        ' An empty query string is handled the same way as a missing g_DBAccess: both give the
        ' "Database not available." failure.
        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    ' Only the first row is read; if more rows match, the rest are ignored.
                    If Not wrapper.EOF Then
                        Dim project As New clsDPProject(wrapper)
                        retval = project.State
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    ' Runs on the normal path and after an exception, so the dataset is closed
                    ' before any failure is reported.
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                ' A Nothing wrapper means the query itself failed, so the error text comes from
                ' g_DBAccess rather than from an exception.
                errorMessage = g_DBAccess.GetLastError("Load project.")
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Called on every path, with success True or False, so this function does not need its own
        ' reporting branches. retval is never cleared here because it is only assigned after the
        ' project was built.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Looks up the project task whose source task has the given ID. Returns the first matching
    ''' task, or Nothing when there is no row or any step fails.
    ''' </summary>
    Function Database_ProjectTaskWithSourceTaskID(ByVal sourceTaskID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        Dim retval As clsDPTask = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPTask.QueryStringForProjectTaskWithSourceTaskID(sourceTaskID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPTask(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load source task.")
            End If

            ' Makes the result Nothing whenever a failure flag was set, so callers can rely on a
            ' non-Nothing result meaning a full, successful load.
            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Fills processingCount, indexed by ProcessingClassEnum value, with the number of running work
    ''' units in each class. The caller must supply an array large enough for every index from
    ''' Preprocessing to Postprocessing. Returns False on any failure. Unlike the other loaders, it
    ''' builds no error text and never calls General_GenerateFailMessage.
    ''' </summary>
    Function Database_GetProcessingClassCounts(ByRef processingCount() As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim wrapper As clsDPDataSetWrapper
        Dim sqlQuery As String
        Dim processingClass As clsDPTask.ProcessingClassEnum
        Dim wu As clsDPWorkUnit

        Try

            ' Each class slot is zeroed before counting, so stale counts from an earlier call are
            ' not added to. On failure, slots already zeroed or incremented keep those values.
            For processingClass = clsDPTask.ProcessingClassEnum.Preprocessing To clsDPTask.ProcessingClassEnum.Postprocessing
                processingCount.SetValue(0, CInt(processingClass))
            Next

            ' QueryStringForRunning is called with 0; that argument is passed through unchanged.
            sqlQuery = clsDPWorkUnit.QueryStringForRunning(0)

            If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
                wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If wrapper IsNot Nothing Then
                    Try
                        While Not wrapper.EOF
                            wu = New clsDPWorkUnit(wrapper)
                            ' The work unit's ProcessingClass is used directly as the array index.
                            ' For example, two running units in Preprocessing and one in
                            ' Postprocessing leave 2 in the Preprocessing slot and 1 in the
                            ' Postprocessing slot.
                            processingCount.SetValue(processingCount.GetValue(wu.ProcessingClass) + 1, wu.ProcessingClass)
                            ' Resources are released for each unit right after it is counted,
                            ' because only its class is needed.
                            wu.ReleaseResources()
                            wrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        ' Any exception during the row loop stops counting and turns the result
                        ' into False. The Finally block still closes the dataset.
                        success = False
                    Finally
                        wrapper.Close()
                        wrapper = Nothing
                    End Try
                Else
                    success = False
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Returns the number of processing definitions that match the neural and temporal filters. It
    ''' returns 0 when g_DBAccess is missing, so for callers that case looks the same as a real
    ''' count of zero.
    ''' </summary>
    Function Database_ProcessingDefinitionCountOfType(ByVal forNeuralDefs As Boolean, ByVal includeTemporal As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Dim sqlQuery As String
        Dim retval As Integer

        sqlQuery = clsDPProcessingDefinition.QueryStringForCountOfType(forNeuralDefs, includeTemporal)
        If g_DBAccess IsNot Nothing Then
            ' The -1 is passed as the fallback value. The same call in
            ' Database_ProcessingListIDForSingleProcessingDefID treats a -1 result as a failed
            ' count. The Long result is narrowed with CInt.
            retval = CInt(g_DBAccess.GetSingleValueAsLong(sqlQuery, connection, -1, 60, True, "ProcessingDefinitionCountOfType", False, False, False, ""))
        Else
            retval = 0
        End If

        Return retval

    End Function

    ''' <summary>
    ''' Loads one processing definition by its database ID, or returns Nothing when it is not found
    ''' or the load fails.
    ''' </summary>
    Function Database_ProcessingDefinitionForID(ByVal defID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition
        Dim retval As clsDPProcessingDefinition = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingDefinition.QueryStringForID(defID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingDefinition(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing definition.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Reports under the fixed label "DB_ProcDefForID" rather than the reflected method name
        ' used by most other functions here.
        General_GenerateFailMessage(success, "DB_ProcDefForID", errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Finds a processing definition by its processing type together with an internal ID, rather
    ''' than by its database row ID.
    ''' </summary>
    Function Database_ProcessingDefinitionForInternalID(ByVal processingType As clsDPProcessingDefinition.ProcessingTypeEnum, _
                                                        ByVal internalID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition
        Dim retval As clsDPProcessingDefinition = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        ' The outer Try also guards building the query string, so an exception there is reported
        ' instead of leaving the function.
        Try
            sqlQuery = clsDPProcessingDefinition.QueryStringForInternalProcessingID(processingType, internalID)

            If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
                wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If wrapper IsNot Nothing Then
                    Try
                        If Not wrapper.EOF Then
                            retval = New clsDPProcessingDefinition(wrapper)
                        End If
                    Catch ex As Exception
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                        success = False
                    Finally
                        wrapper.Close()
                        wrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = g_DBAccess.GetLastError("Load processing definition.")
                End If

                If Not success Then
                    retval = Nothing
                End If
            Else
                success = False
                errorMessage = "Database not available."
            End If
        Catch ex As Exception
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
            success = False
        End Try

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Returns every enum value row for the given enumerator as a list. A lookup with no rows
    ''' returns an empty list, not Nothing, so only Nothing signals failure.
    ''' </summary>
    Function Database_ProcessingDefinitionParameterEnumValuesForEnumeratorID( _
               ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingDefinitionParameterEnumValue)
        Dim retval As List(Of clsDPProcessingDefinitionParameterEnumValue) = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingDefinitionParameterEnumValue.QueryStringForEnumeratorID(enumID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    ' The list is created before the loop so that an enumerator with no values
                    ' still gives a valid, empty result.
                    retval = New List(Of clsDPProcessingDefinitionParameterEnumValue)
                    While Not wrapper.EOF
                        Dim enumValue As New clsDPProcessingDefinitionParameterEnumValue(wrapper)
                        retval.Add(enumValue)
                        wrapper.MoveNext()
                    End While
                Catch ex As Exception
                    ' An exception here can leave retval partly filled. The reset to Nothing after
                    ' the Try block discards that partial list.
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing definition.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Turns an enumerator's values into an integer-typed combo column named "EnumValues", with
    ''' each entry's Value paired with its Description.
    ''' </summary>
    Function Database_ProcessingDefinitionParameterEnumValuesAsComboColumnForEnumeratorID( _
               ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsNDComboColumn
        Dim retval As clsNDComboColumn = Nothing
        Dim wrapper As List(Of clsDPProcessingDefinitionParameterEnumValue)
        Dim success As Boolean = True
        Dim errorMessage As String = ""

        ' The enum-value loader already reports its own failures, so errorMessage stays empty here
        ' and the outer report adds no detail.
        wrapper = Database_ProcessingDefinitionParameterEnumValuesForEnumeratorID(enumID, connection)

        ' An empty list still produces a column with no entries. Only a failed load gives Nothing.
        If wrapper IsNot Nothing Then
            retval = New clsNDComboColumn("EnumValues", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
            For Each eVal As clsDPProcessingDefinitionParameterEnumValue In wrapper
                retval.AddComboValue(eVal.Value, eVal.Description)
            Next
        Else
            success = False
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Finds the enum value entry that matches a numeric value within one enumerator. The value is
    ''' a Double and goes unchanged into the query builder. Only the first matching row is returned.
    ''' </summary>
    Function Database_ProcessingDefinitionParameterEnumValueFromValue( _
               ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, _
               ByVal value As Double, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameterEnumValue
        Dim retval As clsDPProcessingDefinitionParameterEnumValue = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingDefinitionParameterEnumValue.QueryStringForValue(enumID, value)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingDefinitionParameterEnumValue(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing definition.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Loads one processing definition parameter by ID, or returns Nothing when it is not found or
    ''' the load fails.
    ''' </summary>
    Function Database_ProcessingDefinitionParameterForID(ByVal parmID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter
        Dim retval As clsDPProcessingDefinitionParameter = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingDefinitionParameter.QueryStringForID(parmID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingDefinitionParameter(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing definition.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Like the definition loader, this reports under a fixed label, "DB_ProcDefParmForID".
        General_GenerateFailMessage(success, "DB_ProcDefParmForID", errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Returns the processing list marked as the default for the given default type, or Nothing. If
    ''' more than one row matches, only the first is used.
    ''' </summary>
    Function Database_ProcessingListForDefaultProcessing(ByVal defaultType As clsDPProcessingList.DefaultTypeEnum, _
                                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingList
        Dim retval As clsDPProcessingList = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingList.QueryStringForDefault(defaultType)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingList(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing list.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Loads one processing list by ID. Database_ProcessingListRequiresUpdate and
    ''' Database_ProcessingListIDForSingleProcessingDefID both build on it: the first calls it
    ''' directly, the second through the definition loader's companion logic.
    ''' </summary>
    Function Database_ProcessingListForID(ByVal listID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingList
        Dim retval As clsDPProcessingList = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingList.QueryStringForID(listID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingList(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load processing list.")
            End If

            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Reports whether any experiment or any experiment column refers to the list. A missing
    ''' g_DBAccess or empty query strings give False, which is the same answer as "not in use".
    ''' </summary>
    Function Database_ProcessingListInUse(ByVal listID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retval As Boolean = False
        Dim sqlQuery As String

        If g_DBAccess IsNot Nothing Then
            ' Experiments are checked first. The column check below still runs even when this one
            ' already found a reference, and either hit sets the result to True.
            sqlQuery = clsDPExperiment.QueryStringForProcessingListID(listID)

            If sqlQuery <> "" Then
                If g_DBAccess.QueryHasData(sqlQuery, connection, False, True, Nothing) Then
                    retval = True
                End If
            End If

            sqlQuery = clsDPExperimentColumn.QueryStringForProcessingListID(listID)

            If sqlQuery <> "" Then
                If g_DBAccess.QueryHasData(sqlQuery, connection, False, True, Nothing) Then
                    retval = True
                End If
            End If
        End If

        Return retval

    End Function

    ''' <summary>
    ''' Defaults to True, so a list that cannot be loaded or does not exist is treated as needing an
    ''' update. Only a loaded list can report False.
    ''' </summary>
    Function Database_ProcessingListRequiresUpdate(ByVal listID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retval As Boolean = True
        Dim wrapper As clsDPProcessingList

        wrapper = Database_ProcessingListForID(listID, connection)
        If wrapper IsNot Nothing Then
            retval = wrapper.RequiresUpdate
        End If

        Return retval

    End Function

    ''' <summary>
    ''' Returns the ID of the default list for the given type, or 0 when none is found. Because the
    ''' list loader's failure and "no row" both return Nothing, this function reports a failure in
    ''' both cases.
    ''' </summary>
    Function Database_ProcessingListIDForDefaultProcessing(ByVal defaultType As clsDPProcessingList.DefaultTypeEnum, _
                                                           Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Dim retval As Long = 0
        Dim errorMessage As String = ""
        Dim success As Boolean = True
        Dim list As clsDPProcessingList

        list = Database_ProcessingListForDefaultProcessing(defaultType, connection)
        If list Is Nothing Then
            success = False
            errorMessage = "Could not find default processing list."
        Else
            retval = list.ID
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Finds a list that holds only the given processing definition. By default, it creates one
    ''' when none is found. Returns 0 when no list is found and none is created, or when any step
    ''' fails.
    ''' </summary>
    Function Database_ProcessingListIDForSingleProcessingDefID(ByVal procDefID As Integer, _
                                                               Optional ByVal createIfNotFound As Boolean = True, _
                                                               Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Dim retval As Integer
        Dim success As Boolean = True
        Dim wrapper As clsDPDataSetWrapper
        Dim itemQuery As String
        Dim item As clsDPProcessingListItem
        Dim thisCount As Integer
        Dim queryString As String
        Dim procDef As clsDPProcessingDefinition
        Dim list As clsDPProcessingList
        Dim listItem As clsDPProcessingListItem

        retval = 0

        queryString = clsDPProcessingListItem.QueryStringForDefinitionID(procDefID)

        If queryString <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If wrapper IsNot Nothing Then
                Try

                    ' Walks every list item that refers to the definition and stops at the first
                    ' list that has exactly one item, or at the first failure. For example, if
                    ' definition 42 sits in list 7 (three items) and list 9 (one item), the result
                    ' is 9.
                    While Not wrapper.EOF AndAlso retval = 0 AndAlso success
                        item = New clsDPProcessingListItem(wrapper)
                        itemQuery = clsDPProcessingListItem.QueryStringForListIDFullCount(item.ProcessingListID)
                        ' This runs a second query for each candidate item on the same connection
                        ' while the outer dataset is still open.
                        thisCount = CInt(g_DBAccess.GetSingleValueAsLong(itemQuery, connection, -1, 60, True, "ProcessingListIDForSingleProcessingDefID", False, False, False, ""))

                        ' A result of -1 is the fallback passed in the call, so it is treated as a
                        ' failed count and ends the loop.
                        If thisCount = -1 Then
                            success = False
                        ElseIf thisCount = 1 Then
                            retval = item.ProcessingListID
                        End If

                        wrapper.MoveNext()
                    End While
                Catch ex As Exception
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
            End If
        Else
            success = False
        End If

        ' Creation only runs if the search itself succeeded. After a failed search, the function
        ' returns 0 rather than risk a duplicate list.
        If retval = 0 Then
            ' hmmm... Didn't find a list. Create one if told to (probably).
            If createIfNotFound AndAlso success Then
                ' named "(Targeted) " + full name + " only"
                procDef = Database_ProcessingDefinitionForID(procDefID, connection)

                If procDef IsNot Nothing Then
                    ' The new list's name is "(Targeted) " + the definition's full name + " only".
                    ' The constructor takes the connection, and a positive ID means the list row
                    ' was created.
                    list = New clsDPProcessingList("(Targeted) " & procDef.FullName & " only", connection)
                    If list.ID > 0 Then
                        ' The item is added to the new list with False for its third argument.
                        ' Only if the item also gets a positive ID is the list's ID returned;
                        ' otherwise the new list is left with no item and the result stays 0.
                        listItem = New clsDPProcessingListItem(CInt(list.ID), procDef, False, connection)
                        If listItem.ID > 0 Then
                            retval = CInt(list.ID)
                        Else
                            success = False
                        End If
                    Else
                        success = False
                    End If
                Else
                    success = False
                End If
            End If
        End If

        ' No error text is collected in this function, so any failure report carries only the
        ' method name.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), "", "")
        Return retval

    End Function

    ''' <summary>
    ''' Returns True when at least one item in the list refers to the definition. A failed load also
    ''' returns False, after it is reported.
    ''' </summary>
    Function Database_ProcessingListIncludesDefinitionID(ByVal listID As Integer, ByVal defID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retval As Boolean = False
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingListItem.QueryStringForListIDAndDefinitionID(listID, defID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    ' Only whether a row exists is checked; no item object is built.
                    If Not wrapper.EOF Then
                        retval = True
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load list item.")
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

    ''' <summary>
    ''' Loads one processing list item by ID, or returns Nothing when it is not found or the load
    ''' fails.
    ''' </summary>
    Function Database_ProcessingListItemForID(ByVal itemID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItem
        Dim retval As clsDPProcessingListItem = Nothing
        Dim wrapper As clsDPDataSetWrapper
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sqlQuery As String

        sqlQuery = clsDPProcessingListItem.QueryStringForID(itemID)

        If sqlQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            wrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If wrapper IsNot Nothing Then
                Try
                    If Not wrapper.EOF Then
                        retval = New clsDPProcessingListItem(wrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    wrapper.Close()
                    wrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load list item.")
            End If

            ' Same rule as the other single-row loaders: any failure returns Nothing, even if an
            ' item was partly read.
            If Not success Then
                retval = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return retval

    End Function

End Module
