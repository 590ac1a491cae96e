#Region "Imports statements"
Imports System.Reflection
Imports System.Globalization
Imports Microsoft.SqlServer.Management.Smo

#End Region

Partial Module modDPDatabase

#Region "Experiment Routines"

    ''' <summary>
    ''' Returns the highest percent complete of all running work units for the specified Experiment.
    ''' </summary>
    ''' <param name="experimentID"></param>
    ''' <param name="baseModelOnly">When True, only base model work units are checked.</param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentHighestNeuralWorkUnitCompletionPercentage(experimentID As Integer, Optional baseModelOnly As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        ' 0 is returned when there is no database, no running work unit, or reading fails.
        ' Failures are not reported.
        Dim percentComplete As Double = 0
        ' Only the first row is read, so the result is the highest only if this query returns
        ' running units in descending completion order.
        Dim workUnitQuery As String = clsDPWorkUnit.QueryStringForExperimentID(experimentID, clsDPWorkUnit.WorkUnitStateEnum.Running, False, True, baseModelOnly)
        Dim dataSet As clsDPDataSetWrapper

        If workUnitQuery <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(workUnitQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If dataSet IsNot Nothing Then
                Try
                    If Not dataSet.EOF Then

                        Dim workUnit As clsDPWorkUnit

                        ' Load the work unit object
                        workUnit = New clsDPWorkUnit(dataSet)
                        percentComplete = workUnit.PercentComplete

                        ' Release resources used by the work unit
                        workUnit.ReleaseResources()
                    End If

                Catch ex As Exception
                    ' Unable to retreive any info; so just return the default value
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            End If
        End If

        Return percentComplete

    End Function

    ''' <summary>
    ''' Returns the ID of an Experiment that has Pending or Running work units. Also, at the Database level, we do not want to span
    ''' experiments for processing.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentIDNeedingProcessing(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        ' 0 means nothing needs processing, and -1 means the allocation work units (experiment ID
        ' 0) should be processed. Any other value is an experiment ID.
        Dim experimentID As Integer = 0
        ' -1 marks that no candidate has been taken yet, so the first eligible experiment is
        ' always accepted.
        Dim minUnitCount As Integer = -1
        Dim experimentQuery As String = clsDPExperiment.QueryStringForNeedingProcessing()
        Dim dataSet As clsDPDataSetWrapper


        If experimentQuery <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(experimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If dataSet IsNot Nothing Then
                Dim experiment As clsDPExperiment
                Dim thisExperimentID As Integer
                Dim thisRunningUnitCount As Integer

                ' If an exception occurs partway through, the best candidate found so far is still
                ' returned. The allocation check below runs regardless.
                Try
                    Do While Not dataSet.EOF


                        ' We now have an experiment that needs processing
                        ' Need to find out which has the fewest pending and running work units
                        experiment = New clsDPExperiment(dataSet)

                        thisExperimentID = CInt(experiment.ID)

                        ' Check whether there are pending work units for this Experiment
                        If g_DBAccess.GetSingleValueAsLong(clsDPWorkUnit.QueryStringForExperimentID(thisExperimentID, clsDPWorkUnit.WorkUnitStateEnum.Pending, True, False, False), connection, 0, 60, True, "ExperimentIDNeedingProcessing.Pending", False, False, False, "") > 0 Then

                            ' Get the count of running work units for this Experiment
                            thisRunningUnitCount = CInt(g_DBAccess.GetSingleValueAsLong(clsDPWorkUnit.QueryStringForExperimentID(thisExperimentID, clsDPWorkUnit.WorkUnitStateEnum.Running, True, False, False), connection, 0, 60, True, "ExperimentIDNeedingProcessing.Running", False, False, False, ""))

                            ' The strict "<" means that on a tie, the experiment that appears
                            ' first in the query result keeps the slot.
                            If minUnitCount = -1 OrElse thisRunningUnitCount < minUnitCount Then
                                ' Experiment has fewer running units; use this one instead
                                experimentID = thisExperimentID
                                minUnitCount = thisRunningUnitCount
                            End If
                        End If

                        dataSet.MoveNext()

                    Loop

                Catch ex As Exception
                    ' Unable to retreive any info; so just return the default value
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            End If
        End If

        ' Check whether the work units that evaluate the allocation of experiments need processing
        If g_DBAccess IsNot Nothing Then
            If g_DBAccess.GetSingleValueAsLong(clsDPWorkUnit.QueryStringForExperimentID(0, clsDPWorkUnit.WorkUnitStateEnum.Pending, True, False, False), connection, 0, 60, True, "ExperimentIDNeedingProcessing.Pending", False, False, False, "") > 0 Then
                ' Running allocation units are counted double when compared. For example, 3
                ' running allocation units count as 6, so an experiment with 5 running units is
                ' still preferred.
                Dim multipler As Long = 2

                Dim thisRunningUnitCount As Integer = CInt(multipler * g_DBAccess.GetSingleValueAsLong(clsDPWorkUnit.QueryStringForExperimentID(0, clsDPWorkUnit.WorkUnitStateEnum.Running, True, False, False), connection, 0, 60, True, "ExperimentIDNeedingProcessing.Running", False, False, False, ""))
                ' A tie with the best experiment keeps the experiment, because the comparison is
                ' strict.
                If minUnitCount = -1 OrElse thisRunningUnitCount < minUnitCount Then
                    ' Allocation units have fewer running units; use them instead
                    experimentID = -1
                    minUnitCount = thisRunningUnitCount
                End If
            End If
        End If

        Return experimentID

    End Function


    ''' <summary>
    ''' Returns whether the specified Experiment is in the Adjust Experiment State.
    ''' </summary>
    ''' <param name="experimentID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentIsAdjusted(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim experimentStateQuery As String = clsDPExperiment.QueryStringForAdjustExperimentState(experimentID)

        If experimentStateQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            ' Any nonzero value counts as adjusted. With no query or no database, False is
            ' returned.
            Return (g_DBAccess.GetSingleValueAsLong(experimentStateQuery, connection, 0, 60, True, "", False, False, False, "") <> 0)
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Returns the name of the Experiment defined by the specified ID.
    ''' </summary>
    ''' <param name="experimentID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentNameForExperimentID(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        ' An unknown ID returns "" without a fail message. Only a missing database, a failed query
        ' or an exception is reported.
        Dim experimentName As String = ""
        Dim experimentQuery As String
        Dim dataSet As clsDPDataSetWrapper
        Dim result As Boolean = True
        Dim userMessage As String = ""

        If g_DBAccess IsNot Nothing Then

            ' Load an Experiment information object from storage
            experimentQuery = clsDPExperiment.QueryStringForID(experimentID)
            dataSet = g_DBAccess.GetDataSetWrapper(experimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    If Not dataSet.EOF Then
                        Dim experiment As clsDPExperiment
                        experiment = New clsDPExperiment(dataSet)

                        experimentName = experiment.Name
                    End If
                Catch ex As Exception
                    userMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    result = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
                userMessage = g_DBAccess.GetLastError("Load experiment.")
            End If
        Else
            result = False
            userMessage = "Database not available."
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), userMessage, "")

        Return experimentName

    End Function

    ''' <summary>
    ''' Return the State of the Experiment defined by the specified ID.
    ''' </summary>
    ''' <param name="experimentID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentStateForExperimentID(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperiment.ExperimentStateEnum

        ' An unknown ID returns Unset without a fail message. Failures are reported the same way
        ' as in the name lookup.
        Dim experimentState As clsDPExperiment.ExperimentStateEnum = clsDPExperiment.ExperimentStateEnum.Unset
        Dim experimentQuery As String
        Dim dataSet As clsDPDataSetWrapper
        Dim result As Boolean = True
        Dim userMessage As String = ""

        If g_DBAccess IsNot Nothing Then

            ' Load an Experiment information object from storage
            experimentQuery = clsDPExperiment.QueryStringForID(experimentID)
            dataSet = g_DBAccess.GetDataSetWrapper(experimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    If Not dataSet.EOF Then
                        Dim experiment As clsDPExperiment
                        experiment = New clsDPExperiment(dataSet)

                        experimentState = experiment.State
                    End If
                Catch ex As Exception
                    userMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    result = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
                userMessage = g_DBAccess.GetLastError("Load experiment.")
            End If
        Else
            result = False
            userMessage = "Database not available."
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), userMessage, "")

        Return experimentState

    End Function

    ''' <summary>
    ''' Returns whether the Experiment Routing need to be evaluated.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExperimentRoutingNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True
        Dim experimentIsNeeded As Boolean = False

        Dim experimentQuery As String = clsDPExperiment.QueryStringForPendingRouting()
        If experimentQuery <> "" AndAlso g_DBAccess IsNot Nothing Then

            ' If nothing returned, then don't need to evaluate
            experimentIsNeeded = g_DBAccess.QueryHasData(experimentQuery, connection, False, True, Nothing)
        Else
            result = False
        End If

        Return experimentIsNeeded

    End Function

#End Region


#Region "Projects"

    ''' <summary>
    ''' Returns the ID of the External Data associated with the raw data of the specified Project.
    ''' </summary>
    ''' <param name="projectID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExternalDataIDForRawDataOfProjectID(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        Dim result As Boolean = True
        ' The ID is returned as a string, and "0" means no source was found. The caller converts
        ' it with CLng, so the value must stay numeric.
        Dim externalDataID As String = "0"

        Dim projectDataQuery As String = clsDPProjectDataTable.QueryStringForProjectID(projectID, clsDPProjectDataTable.UsageTypeEnum.Unset)
        If projectDataQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(projectDataQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    ' No EOF check is made here. An empty result is left to the constructor, and
                    ' any exception it raises leaves the "0" default in place.
                    Dim projectData As New clsDPProjectDataTable(dataSet)
                    externalDataID = CStr(projectData.ExternalDataSourceID)
                Catch ex As Exception
                    result = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            End If
        Else
            result = False
        End If

        Return externalDataID

    End Function

    ''' <summary>
    ''' Returns the Name of the External Data associated with the raw data of the specified Project.
    ''' </summary>
    ''' <param name="projectID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExternalDataNameForRawDataOfProjectID(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        Dim result As Boolean = True
        Dim externalDataName As String = ""
        Dim externalDataID As Long

        externalDataID = CLng(Database_ExternalDataIDForRawDataOfProjectID(projectID, connection))
        ' IDs of zero or below are treated as having no external source, so "" is returned.
        If externalDataID > 0 Then
            Dim externalDataSource As clsDPExternalDataSource = Database_ExternalDataSourceForID(CInt(externalDataID), connection)

            If externalDataSource IsNot Nothing Then
                externalDataName = externalDataSource.DisplayName
            End If
        End If

        Return externalDataName

    End Function


#End Region

#Region "External Data Sources"

    ''' <summary>
    ''' Returns the External Data Source that is identified by the specified ID.
    ''' </summary>
    ''' <param name="externalDataSourceID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExternalDataSourceForID(externalDataSourceID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExternalDataSource

        Dim externalDataSource As clsDPExternalDataSource = Nothing
        Dim externalDataSourceQuery As String
        Dim dataSet As clsDPDataSetWrapper
        Dim result As Boolean = True

        externalDataSourceQuery = clsDPExternalDataSource.QueryStringForID(externalDataSourceID)

        If externalDataSourceQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            dataSet = g_DBAccess.GetDataSetWrapper(externalDataSourceQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    ' The constructor is given the data set without an EOF check. If it throws,
                    ' Nothing is returned and a failure message with no text is generated.
                    externalDataSource = New clsDPExternalDataSource(dataSet)
                Catch ex As Exception
                    result = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
            End If
        Else
            result = False
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), "", "")

        Return externalDataSource

    End Function


    ''' <summary>
    ''' Returns whether at least one Project data table uses the specified External Data Source.
    ''' </summary>
    ''' <param name="sourceID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_ExternalDataSourceInUse(sourceID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim projectDataSourceQuery As String = clsDPProjectDataTable.QueryStringForExternalDataSourceID(sourceID, clsDPProjectDataTable.UsageTypeEnum.Unset)

        If projectDataSourceQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            ' With no query or no database, False is returned, meaning the source is treated as
            ' not in use.
            result = g_DBAccess.QueryHasData(projectDataSourceQuery, connection, False, True, Nothing)
        End If

        Return result

    End Function

#End Region

#Region "Garbage Collection"
    ''' <summary>
    ''' Checks whether garbage collection is needed.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GarbageCollectionNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' This always returns True, and the connection is not used.
        Dim collectionNeeded As Boolean = True

        Return collectionNeeded
    End Function


#End Region

    ''' <summary>
    ''' Returns baseName, or baseName with " #n" appended, such that no row in tableName has that
    ''' value in columnName. A trailing "#n" on the input is stripped and numbering continues from
    ''' n. If baseName, tableName or columnName is empty, or there is no database, the input comes
    ''' back unchanged.
    ''' </summary>
    Public Function Database_GenerateUniqueName(baseName As String, tableName As String, columnName As String, Optional contextColumn As String = "", Optional contextValue As String = "", Optional stateColumn As String = "", Optional deletedStateValueString As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        ' newName keeps the original input, so the first query checks the name exactly as given.
        ' For example, "Grid #3" is tried first, then "Grid #4".
        Dim newName As String = baseName
        Dim queryString As String
        Dim lookupValue As Double
        Dim suffixValue As Integer = 1

        If baseName <> "" AndAlso tableName <> "" AndAlso columnName <> "" AndAlso g_DBAccess IsNot Nothing Then

            ' Check whether baseName has a suffix
            If baseName.Contains("#") Then
                Dim trailingString As String = baseName.Substring(baseName.LastIndexOf("#") + 1)
                ' If the text after the last "#" is not an integer, TryParse sets suffixValue to 0
                ' and baseName is kept whole. The first collision then yields baseName & " #1".
                If (Int32.TryParse(trailingString, Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, suffixValue)) Then
                    If suffixValue > 0 Then
                        ' Trim removes the space that this method writes before "#". For
                        ' example, "Grid #3" becomes "Grid".
                        baseName = baseName.Substring(0, baseName.LastIndexOf("#")).Trim
                    Else
                        ' A zero or negative suffix is treated like no suffix, so the first retry
                        ' is " #2".
                        suffixValue = 1
                    End If
                End If
            End If

            Dim nameIsUnique As Boolean = False
            Dim queryHasData As Boolean
            ' The loop ends only when a query returns no rows. Each candidate costs one database
            ' round trip.
            Do While Not nameIsUnique

                ' Apostrophes are doubled so a name like O'Brien matches as a literal. The table
                ' and column names are inserted as given.
                queryString = "SELECT " & columnName & " FROM " & tableName & " WHERE " & columnName & "='" & newName.Replace("'", "''") & "'"

                ' Add the context value (used for Grids, Plates, etc..)
                If contextColumn <> "" Then
                    queryString &= " AND " & contextColumn & "="
                    ' Values that parse as a number under the invariant culture go in unquoted.
                    ' Anything else is quoted, with apostrophes doubled.
                    If Double.TryParse(contextValue, Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, lookupValue) Then
                        queryString &= contextValue
                    Else
                        queryString &= "'" & contextValue.Replace("'", "''") & "'"
                    End If
                End If

                ' Add the state filter as dicatated by the calling object (the deleted state string was unique in code prior to this refactoring)
                If stateColumn <> "" AndAlso deletedStateValueString <> "" Then
                    ' deletedStateValueString is inserted verbatim, so the caller must pass it
                    ' already in SQL literal form. Rows in that state do not block reuse of a
                    ' name.
                    queryString &= " AND " & stateColumn & " <> " & deletedStateValueString
                End If

                queryHasData = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)

                If queryHasData Then
                    ' Name is being used; append a hash sign and the number
                    suffixValue += 1
                    ' suffixValue is incremented before use, so with no input suffix the sequence
                    ' is "Name", "Name #2", "Name #3", and so on.
                    newName = baseName & " #" & CStr(suffixValue)
                Else
                    ' Couldn't find the same name; we are done
                    nameIsUnique = True
                End If
            Loop

        End If

        Return newName
    End Function

#Region "Computer Processing"
    ''' <summary>
    ''' Returns the overall number of active processors on the system.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GetOverallActiveProcessorCount(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        ' Returns 0 when there is no query or no database.
        Dim activeProcessorCount As Integer = 0
        Dim processorCountQuery As String

        processorCountQuery = clsDPComputer.QueryStringForOverallActiveProcessorCount()
        If processorCountQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            activeProcessorCount = CInt(g_DBAccess.GetSingleValueAsLong(processorCountQuery, connection, 0, 60, True, "GetEnabledProcessorCount", False, False, False, ""))
        End If

        Return activeProcessorCount

    End Function

#End Region

    ''' <summary>
    ''' Returns the display text found in the database for the given enumeration value
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="index"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GetEnumDisplayForValue(tableName As String, index As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        Dim displayString As String = ""
        Dim result As Boolean = True

        If g_DBAccess IsNot Nothing Then
            Dim enumColumnName As String = ""
            Dim displayColumnName As String = ""

            ' The enum and display column names are looked up per table, so the query below is
            ' built only after that lookup succeeds.
            result = g_DBAccess.EnumColumnNames(tableName, enumColumnName, displayColumnName, connection)

            If result = True Then
                Dim query As String = "SELECT " & tableName & ".* FROM " & tableName & " WHERE (((" & tableName & "." & enumColumnName & ")=" & CStr(index) & "));"
                Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                If dataSet IsNot Nothing Then
                    Try
                        If Not dataSet.EOF Then
                            ' A missing row leaves "" as the result.
                            displayString = CStr(dataSet(displayColumnName, False))
                        End If
                    Catch ex As Exception
                        result = False
                    End Try

                    ' Close the data set
                    dataSet.Close()
                    dataSet = Nothing
                Else
                    result = False
                End If
            End If
        Else
            result = False
        End If

        Return displayString

    End Function

    ''' <summary>
    ''' Returns the External Data Source Entry that has the specified ID.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GetExternalDataSourceEntryForID(id As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExternalDataSource

        Dim result As Boolean = True
        Dim userMessage As String = ""
        Dim query As String
        Dim dataSet As clsDPDataSetWrapper
        Dim foundEntry As clsDPExternalDataSource = Nothing

        query = clsDPExternalDataSource.QueryStringForID(id)

        If query <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    ' Populate the entry
                    If Not dataSet.EOF Then
                        ' Unlike Database_ExternalDataSourceForID, this variant checks EOF and
                        ' loads through Storage_Reload. A missing ID returns Nothing without
                        ' reporting a failure.
                        foundEntry = New clsDPExternalDataSource
                        foundEntry.Storage_Reload(dataSet, userMessage)
                    End If
                Catch ex As Exception
                    result = False
                    userMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
                userMessage = "Could not open query: " & query
            End If
        Else
            result = False
            userMessage = "Database not available."
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), userMessage, "")

        Return foundEntry

    End Function

    ''' <summary>
    ''' Returns the External Data Source Entry that matches the specified source file path. Returns a new External Data Source object if
    ''' no match can be located and one was requested.
    ''' </summary>
    ''' <param name="sourceFilePath"></param>
    ''' <param name="createIfNotFound"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GetExternalDataSourceEntryForSourceFilePath(sourceFilePath As String, Optional createIfNotFound As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExternalDataSource

        Dim result As Boolean = True
        Dim userMessage As String = ""
        Dim sourceEntryType As clsDPExternalDataSource.ExternalDataSourceTypeEnum = clsDPExternalDataSource.ExternalDataSourceTypeEnum.LocalFile
        Dim query As String
        Dim dataSet As clsDPDataSetWrapper
        Dim foundEntry As clsDPExternalDataSource = Nothing

        ' Figure out whether this source is on a local drive or network drive
        If sourceFilePath.Length > 2 AndAlso sourceFilePath.Substring(0, 2) = "\\" Then
            sourceEntryType = clsDPExternalDataSource.ExternalDataSourceTypeEnum.NetworkFile
        End If

        ' The local computer name is part of the lookup, so the same local path on two machines
        ' resolves to different entries.
        query = clsDPExternalDataSource.QueryStringForSourceFilePath(sourceEntryType, sourceFilePath, FileSystem_GetComputerName())

        If query <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    ' Populate the entry
                    If Not dataSet.EOF Then
                        foundEntry = New clsDPExternalDataSource
                        foundEntry.Storage_Reload(dataSet, userMessage)
                    Else
                        ' Didn't find an existing entry; create a new one if requested
                        If createIfNotFound = True Then
                            ' When no entry is found and createIfNotFound is False, Nothing is
                            ' returned. This is not reported as a failure.
                            foundEntry = New clsDPExternalDataSource(FileSystem_ExtractFileNameFromFilePath(sourceFilePath, False), sourceEntryType, sourceFilePath, FileSystem_GetComputerName(), connection)
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    userMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
                userMessage = "Could not open query: " & query
            End If
        Else
            result = False
            userMessage = "Database not available."
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), userMessage, "")

        Return foundEntry

    End Function

    ''' <summary>
    ''' Returns the Project ColumnDistribution object defined by the specified Column and ClassID.
    ''' </summary>
    ''' <param name="projectColumnID"></param>
    ''' <param name="dataAllocationSet"></param>
    ''' <param name="classID"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_GetProjectColumnDistribution(projectColumnID As Integer, dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, classID As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectColumnDistribution

        Dim result As Boolean = True
        Dim userMessage As String = ""
        Dim columnDistributionQuery As String
        Dim dataSet As clsDPDataSetWrapper
        Dim columnDistribution As clsDPProjectColumnDistribution = Nothing

        columnDistributionQuery = clsDPProjectColumnDistribution.QueryStringForClassID(projectColumnID, classID, dataAllocationSet)

        If columnDistributionQuery <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(columnDistributionQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    ' Store the column distribution from the dataset
                    If Not dataSet.EOF Then
                        columnDistribution = New clsDPProjectColumnDistribution(dataSet)
                    End If
                Catch ex As Exception
                    result = False
                    userMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
                userMessage = "Could not open query: " & columnDistributionQuery
            End If
        Else
            result = False
            userMessage = "Database not available."
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), userMessage, "")

        Return columnDistribution

    End Function

    ''' <summary>
    ''' Handles any changes needed when the Computer Status changes.
    ''' </summary>
    ''' <param name="resetPauseTime"></param>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_HandleComputerStateChange(Optional resetPauseTime As DateTime = #12/30/1899#, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True
        Dim experimentQuery As String = ""
        Dim experimentState As clsDPExperiment.ExperimentStateEnum = clsDPExperiment.ExperimentStateEnum.Unset
        Dim dataSet As clsDPDataSetWrapper

        ' Check whether there is an active processor
        If Database_HaveActiveProcessingComputers(connection) = True Then
            ' With at least one active processor, experiments waiting for a processor move to
            ' Processing. Otherwise, Processing experiments move back to PendingProcessor.
            experimentQuery = clsDPExperiment.QueryStringForState(clsDPExperiment.ExperimentStateEnum.PendingProcessor, clsDPExperiment.ExperimentStateEnum.Unset)
            experimentState = clsDPExperiment.ExperimentStateEnum.Processing
        Else
            experimentQuery = clsDPExperiment.QueryStringForState(clsDPExperiment.ExperimentStateEnum.Processing, clsDPExperiment.ExperimentStateEnum.Unset)
            experimentState = clsDPExperiment.ExperimentStateEnum.PendingProcessor
        End If

        If experimentQuery <> "" AndAlso g_DBAccess IsNot Nothing Then

            dataSet = g_DBAccess.GetDataSetWrapper(experimentQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If dataSet IsNot Nothing Then
                Try
                    Do While Not dataSet.EOF
                        Dim experiment As New clsDPExperiment(dataSet)

                        ' Update the experiment
                        If experiment.SetState(experimentState, connection, False, resetPauseTime) = False Then
                            ' A failed SetState does not stop the loop, so the remaining
                            ' experiments are still updated and only the overall result becomes
                            ' False.
                            result = False
                        End If

                        dataSet.MoveNext()
                    Loop

                Catch ex As Exception
                    result = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                result = False
            End If
        Else
            result = False
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), "", "")

        Return result

    End Function

    ''' <summary>
    ''' Returns whether active experiments are available.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Database_HaveActiveExperiments(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = True
        Dim experimentQuery As String = ""
        Dim haveExperiments As Boolean = False

        ' "Active" here means at least one experiment is in the Processing state.
        experimentQuery = clsDPExperiment.QueryStringForState(clsDPExperiment.ExperimentStateEnum.Processing, clsDPExperiment.ExperimentStateEnum.Unset)
        If experimentQuery <> "" AndAlso g_DBAccess IsNot Nothing Then
            haveExperiments = g_DBAccess.QueryHasData(experimentQuery, connection, False, True, Nothing)

        Else
            haveExperiments = False
        End If

        ' result is never set to False in this method, so this call does not report a failure on
        ' this path.
        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod(), "", "")

        Return haveExperiments

    End Function

End Module
