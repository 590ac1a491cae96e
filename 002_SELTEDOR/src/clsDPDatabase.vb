' Verifies that the database has every table the program stores objects in and that its schema
' version matches, looks up work units in the work queue, and upgrades an older schema to the
' expected version. All database access goes through the shared g_DBAccess object; every public
' function here first checks that it exists and returns a failure value (False, Nothing or 0) when
' it does not. Table verification walks a fixed list of storage classes and threads a single
' success flag through them, so the first failure stops the rest and keeps its message. Migration
' runs version-gated steps in enum order against a connection held in module state for the
' duration of the call.
Option Strict On

Imports System.Reflection

Partial Module modDPDatabase

  ''' <summary>
  ''' Describes one column of an import layout: its name, its database column type (float when not
  ''' set) and a maximum width.
  ''' </summary>
  Private Class Import_Column
    Public m_Name As String = ""
    Public m_Type As clsDPDatabaseAccess.ColumnDataTypeEnum = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
    Public m_MaxWidth As Integer = 0

    Public Sub New()

    End Sub
  End Class

  ''' <summary>
  ''' Describes an import layout: how fields and rows are separated, the row range to read and the
  ''' ordered columns.
  ''' </summary>
  Private Class Import_File
    Public m_FieldTerminator As String = ""
    Public m_RowTerminator As String = ""

    Public m_FirstRow As Integer = 0
    Public m_LastRow As Integer = 0

    Public m_ColumnList As New List(Of Import_Column)

    Public Sub New()

    End Sub
  End Class

  ''' <summary>
  ''' Standard column separators. NumberOfDelimiters is not a separator: its value (5) equals the
  ''' count of members listed before it.
  ''' </summary>
  Public Enum StandardColumnDelimitersEnum As Integer
    Comma
    Semicolon
    Tab
    Pipe
    Space
    NumberOfDelimiters
  End Enum

  ''' <summary>
  ''' Standard decimal symbols. NumberOfSymbols has the value 2, the count of members before it.
  ''' </summary>
  Public Enum StandardDecimalSymbolsEnum As Integer
    Period
    Comma
    NumberOfSymbols
  End Enum

#Region "Database checks"

  ''' <summary>
  ''' Returns True only if the global state table and every listed table verify. errorMessage holds
  ''' the first failure, because each later check is skipped once success is False. When
  ''' promptStatus is given, it is advanced once per verified table, and a False result from it
  ''' cancels the remaining checks.
  ''' </summary>
  Public Function Database_VerifyTables(ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef promptStatus As frmDPPromptStatus = Nothing) As Boolean
    Dim success As Boolean = True

    If g_DBAccess IsNot Nothing Then
      Try

        'Make sure that the database has all required tables.
        If Not g_DBAccess.GlobalState_VerifyTableExists(True, connection) Then
          success = False
          errorMessage = "Global state table failed."
        End If

        ' Tables are checked in the order listed. A new storage class needs its own line here, or
        ' its table is never verified.
        Database_VerifyTables_Successive(New clsDPDatabaseSemaphore, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPComputer, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPMessage, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPProcessingDefinition, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingDefinitionParameter, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingDefinitionParameterEnumValue, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingList, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingListItem, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingListItemParameter, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProcessingTreeNode, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPDataAllocation, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExternalDataSource, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPProject, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProjectDataTable, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProjectColumn, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProjectColumnDistribution, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperiment, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperimentColumn, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPExperimentColumnStatistics, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperimentColumnStatisticsCovariance, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperimentColumnStatisticsDistribution, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperimentColumnStatisticsPercentile, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPExperimentColumnStatisticsSample, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPInputColumn, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPTask, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPTaskColumn, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPTaskParameter, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPTaskWeights, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPWorkUnit, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPModel, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPModelInput, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPModelStatistics, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPModelStatisticsConfusion, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPModelWeights, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPNeuralOutputContribution, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPNeuralModelContribution, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPNeuralPotential, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPProductionDefinition, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProductionColumn, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProductionColumnInput, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProductionColumnParameter, success, errorMessage, True, connection, promptStatus)
        Database_VerifyTables_Successive(New clsDPProductionColumnWeights, success, errorMessage, True, connection, promptStatus)

        Database_VerifyTables_Successive(New clsDPProductionOutput, success, errorMessage, True, connection, promptStatus)

      Catch ex As Exception
        success = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
      End Try
    Else
      success = False
      errorMessage = "Database not available."
    End If

    Database_VerifyTables = success
  End Function


  ''' <summary>
  ''' Skips all work when success is already False, which lets the caller chain calls without
  ''' testing between them. On failure it prefixes the message with the class's friendly name, for
  ''' example "&lt;name&gt; table could not be validated: &lt;reason&gt;".
  ''' </summary>
  Private Sub Database_VerifyTables_Successive(ByRef checkObject As clsDPObject, _
                                               ByRef success As Boolean, _
                                               ByRef errorMessage As String, _
                                               Optional ByVal autoNumberIDField As Boolean = True, _
                                               Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                               Optional ByRef promptStatus As frmDPPromptStatus = Nothing)

    If success Then
      ' Storage_VerifyTable writes its own reason into errorMessage, and the next line wraps that
      ' reason.
      success = checkObject.Storage_VerifyTable(errorMessage, True, connection)
      If Not success Then
        errorMessage = checkObject.Object_ClassFriendlyName & " table could not be validated: " & errorMessage
      Else
        If promptStatus IsNot Nothing Then
          ' Runs only after a table verifies, so a cancelled table count never includes a table
          ' that failed.
          If Not promptStatus.IncrementStatus Then
            success = False
            errorMessage = "Table verification cancelled."
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Returns True when the global state table exists and g_DBAccess.CheckVersion accepts the
  ''' database. Any failure sets errorMessage and returns False.
  ''' </summary>
  Public Function Database_VerifyVersion(ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean = True

    If g_DBAccess IsNot Nothing Then
      Try
        'Make sure that the database has all required tables.
        If Not g_DBAccess.GlobalState_VerifyTableExists(True, connection) Then
          success = False
          errorMessage = "Global state table failed."
          ' Jumps past the version check, because there is no global state table to check against.
          GoTo DoneWithFunction
        End If

        If Not g_DBAccess.CheckVersion(connection, False, True) Then
          success = False
          errorMessage = "Check version failed."
        End If

      Catch ex As Exception
        success = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
      End Try
    Else
      success = False
      errorMessage = "Daabase not available."
    End If

DoneWithFunction:
    Return success
  End Function

#End Region

#Region "Database work"

  ''' <summary>
  ''' Returns True when the work-queue query for experimentID returns at least one row. An empty
  ''' query string or a missing database gives False, with no message.
  ''' </summary>
  Public Function Database_HaveWorkForExperimentIDInWorkQueue(ByVal experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim hasWork As Boolean = False
    Dim query As String

    query = clsDPWorkUnit.QueryStringForExperimentIDInWorkQueue(experimentID)

    If query <> "" Then
      If g_DBAccess IsNot Nothing Then
        hasWork = g_DBAccess.QueryHasData(query, connection)
      End If
    End If

    Database_HaveWorkForExperimentIDInWorkQueue = hasWork
  End Function

  ''' <summary>
  ''' Loads the first row returned for workUnitID as a clsDPWorkUnit. It returns Nothing when no row
  ''' matches, when the data set cannot be opened, or when building the object throws. Only the last
  ''' two count as failures and produce a message through General_GenerateFailMessage.
  ''' </summary>
  Public Function Database_WorkUnitForID(ByVal workUnitID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPWorkUnit
    Dim workUnit As clsDPWorkUnit = Nothing
    Dim dsWrapper As clsDPDataSetWrapper
    Dim query As String
    Dim success As Boolean = True
    Dim errorMessage As String = ""

    query = clsDPWorkUnit.QueryStringForID(workUnitID)

    If query <> "" AndAlso g_DBAccess IsNot Nothing Then
      dsWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
      If dsWrapper IsNot Nothing Then
        Try
          ' An empty result is not a failure: success stays True and the function returns Nothing.
          If Not dsWrapper.EOF Then
            workUnit = New clsDPWorkUnit(dsWrapper)
          End If

        Catch ex As Exception
          errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
          success = False
        Finally
          ' The data set is closed in Finally so that it is released even when the clsDPWorkUnit
          ' constructor throws.
          dsWrapper.Close()
          dsWrapper = Nothing
        End Try
      Else
        success = False
        errorMessage = g_DBAccess.GetLastError("Load task.")
      End If

      ' Discards a partly built work unit, so callers see either a complete object or Nothing.
      If Not success Then
        workUnit = Nothing
      End If
    Else
      success = False
      errorMessage = "Database not available."
    End If

    General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage, "")

    Database_WorkUnitForID = workUnit
  End Function

  ''' <summary>
  ''' Answers only whether any work is available, not which work. The query passes 0 and
  ''' clsDPTask.ProcessingClassEnum.NumberOfClasses, with both flags False. An unbuildable query or
  ''' a missing database returns False and is also reported as a failure.
  ''' </summary>
  Public Function Database_WorkUnitsNeedProcessing(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean = True
    Dim work As Boolean

    work = False

    Dim query As String

    query = clsDPWorkUnit.QueryStringForAvailableWork(0, _
                                                      clsDPTask.ProcessingClassEnum.NumberOfClasses, _
                                                      False, _
                                                      False)
    If query <> "" AndAlso g_DBAccess IsNot Nothing Then
      work = g_DBAccess.QueryHasData(query, connection)
    Else
      success = False
    End If

    General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, "", "")

    Database_WorkUnitsNeedProcessing = work
  End Function

  ''' <summary>
  ''' Returns the ID of the first work unit for taskID that is in the Pending or Running state. It
  ''' returns 0 both when there is none and on any failure, so callers cannot tell the two apart.
  ''' </summary>
  Public Function Database_WorkUnitIDNeedingProcessingForTaskID(ByVal taskID As Integer, _
                                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Dim workUnitID As Integer = 0
    Dim workUnit As clsDPWorkUnit
    Dim dsWrapper As clsDPDataSetWrapper
    Dim query As String
    Dim success As Boolean = True

    query = clsDPWorkUnit.QueryStringForTaskIDAndStates(taskID, _
                                                        clsDPWorkUnit.WorkUnitStateEnum.Pending, _
                                                        clsDPWorkUnit.WorkUnitStateEnum.Running)
    If query <> "" Then
      If g_DBAccess IsNot Nothing Then
        dsWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
        If dsWrapper IsNot Nothing Then
          Try
            If Not dsWrapper.EOF Then
              workUnit = New clsDPWorkUnit(dsWrapper)
              ' Only the ID is kept. The object is built just to read it, then has its resources
              ' released at once.
              workUnitID = CInt(workUnit.ID)
              workUnit.ReleaseResources()
              workUnit = Nothing
            End If

          Catch ex As Exception
            success = False
          Finally
            dsWrapper.Close()
            dsWrapper = Nothing
          End Try
        Else
          success = False
        End If
      Else
        success = False
      End If
    Else
      success = False
    End If

    If Not success Then
      workUnitID = 0
    End If

    Database_WorkUnitIDNeedingProcessingForTaskID = workUnitID
  End Function


#End Region

End Module

''' <summary>
''' Schema migration. A database records a DatabaseVersionEnum value, and MigrateDB applies every
''' step whose threshold lies above that value.
''' </summary>
Module modDPDatabase_MigrateDB

#Region "Database migration"

  ''' <summary>
  ''' Must name the last real member of DatabaseVersionEnum. MigrateDB's early return names the same
  ''' member, so the two have to change together.
  ''' </summary>
  Public Const ExpectedDatabaseVersion As DatabaseVersionEnum = DatabaseVersionEnum.dbVersion_MakeLRSigmoidDefaultForClassification

  ''' <summary>
  ''' Migration compares these values with "&lt;", so members must stay in upgrade order and new
  ''' versions go just before dbVersion_OnePastEnd. Counting from 0, dbVersion_AddTaskNameIndex is
  ''' 12 and dbVersion_MakeLRSigmoidDefaultForClassification is 13.
  ''' </summary>
  Public Enum DatabaseVersionEnum As Integer
    dbVersion_Initial
    dbVersion_AddMaxEpochs
    dbVersion_AddGeneratingPriority
    dbVersion_PNNMaxWeightsTo100K
    dbVersion_AfterBeta3_ChangeProjectDataAllocations
    dbVersion_AfterBeta3_DropLMVaryOffsetAndRuleAtLow
    dbVersion_AfterBeta3_DefaultProcessingListsWithLMMax
    dbVersion_RaiseLMPriorityUnderAccelerator
    dbVersion_AddRecordLockIndex
    dbVersion_AddPCA
    dbVersion_MakeLMDefaultWithAccelerator
    dbVersion_MakeLMDefaultHaveLowerWeightLimit_500
    dbVersion_AddTaskNameIndex
    dbVersion_MakeLRSigmoidDefaultForClassification
    dbVersion_OnePastEnd
  End Enum

  ''' <summary>
  ''' The connection that step functions without a connection parameter use. It is set only while
  ''' MigrateDB runs and is Nothing otherwise.
  ''' </summary>
  Private l_MigrationConnection As clsDPDatabaseConnectionWrapper
  ''' <summary>
  ''' True only between the start and the end of a MigrateDB call.
  ''' </summary>
  Private l_PerformingMigration As Boolean

  ''' <summary>
  ''' Returns True at once when the database is already at the latest version. Otherwise it runs
  ''' each step whose threshold is above fromDatabaseVersion and stops at the first step that fails.
  ''' Example: from dbVersion_AddPCA (9), the conditions-to-double step is skipped because 9 is not
  ''' below 6, and the index step runs because 9 is below 12. From dbVersion_Initial (0), both steps
  ''' run.
  ''' </summary>
  Public Function MigrateDB(ByVal fromDatabaseVersion As DatabaseVersionEnum, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    If fromDatabaseVersion = DatabaseVersionEnum.dbVersion_MakeLRSigmoidDefaultForClassification Then
      Return True
    End If

    Dim mayContinue As Boolean = True
    Dim currentStep As String = ""

    l_PerformingMigration = True

    l_MigrationConnection = connection

    Try
      ' "And" does not short-circuit, so the version comparison is evaluated even after a failure.
      ' The step itself is still skipped because mayContinue is False.
      If mayContinue And (fromDatabaseVersion < DatabaseVersionEnum.dbVersion_AfterBeta3_DefaultProcessingListsWithLMMax) Then
        mayContinue = MigrateDB_ChangeParameterListItemConditionsToDouble()
      End If

      If mayContinue And (fromDatabaseVersion < DatabaseVersionEnum.dbVersion_AddTaskNameIndex) Then
        ' Rebuilds the indices on the migration connection, which adds the task name index for
        ' databases older than that version.
        mayContinue = Database_MaintainIndices(l_MigrationConnection, Nothing, Nothing, True)
      End If

      ' A failed step is reported only when Status_StopImmediately(False) returns False.
      If Not mayContinue And Not Status_StopImmediately(False) Then
        General_GenerateMessage("Failed during database migration step - " & currentStep, clsDPMessage.MessageSeverity.Severity_Error, Nothing)
      End If

    Catch ex As Exception
      mayContinue = False
      General_GenerateMessage("Exception during database migration step - " & currentStep & ": " & ex.Message, clsDPMessage.MessageSeverity.Severity_Error, Nothing)

    End Try

    ' The module state is cleared after both success and exception, so a later call outside
    ' migration does not reuse this connection.
    l_MigrationConnection = Nothing
    l_PerformingMigration = False

    Return mayContinue

  End Function

  ''' <summary>
  ''' Changes both condition value columns of ProcessingListItemParameter to float, on
  ''' l_MigrationConnection. The second column is attempted even if the first fails, and the result
  ''' is True only if both succeed. When called outside MigrateDB, Nothing is passed as the
  ''' connection.
  ''' </summary>
  Public Function MigrateDB_ChangeParameterListItemConditionsToDouble() As Boolean
    Dim success As Boolean = True

    If Not g_DBAccess.ChangeColumnType("ProcessingListItemParameter", "Condition1Value", clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, l_MigrationConnection) Then
      success = False
    End If

    If Not g_DBAccess.ChangeColumnType("ProcessingListItemParameter", "Condition2Value", clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, l_MigrationConnection) Then
      success = False
    End If

    Return success
  End Function

#End Region

End Module
