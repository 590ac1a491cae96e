' Connecting to or creating a database and the storage layer, through the program's own database
' functions on the SQL Server stand-in. Each test starts behind the licence gate.
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Tests of the database layer through the shared g_DBAccess connection and the program's own
''' storage functions: creating and removing a database on the server, copying and reloading a
''' stored allocation, the heartbeat's write to this computer's record, row locks and semaphores
''' across threads; each test first calls BehindTheGate.Open so the connection is ready.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Reads a one-value query as a Long through g_DBAccess; the lock test also uses it to read the
    ''' UpdateThreadID of a row, not only counts.
    ''' </summary>
    Private Shared Function Count(sql As String) As Long
        Return g_DBAccess.GetSingleValueAsLong(sql, Nothing, -1)
    End Function

    <Fact>
    Public Sub CreateFindAndDeleteADatabaseOnTheServer()
        BehindTheGate.Open()
        ' A second connection object of its own, so creating and deleting never touch g_DBAccess's
        ' database; the process ID in the name keeps test runs in different processes on different
        ' scratch databases.
        Dim scratch As New clsDPDatabaseAccess_SQLServer(BehindTheGate.SERVER, clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication,
                                                         BehindTheGate.LOGIN, BehindTheGate.PASSWORD, "SelraDorScratch" & Process.GetCurrentProcess().Id)
        Dim reached As Boolean = False
        ' Passing False only checks: the scratch database is not there yet, and the ByRef flag
        ' shows the server itself was reached, so the False is not a connection failure.
        Assert.False(scratch.DatabaseExistsOnServer(False, reached))
        Assert.True(reached)
        ' Passing True creates the missing database, as the following check with False then finds
        ' it.
        Assert.True(scratch.DatabaseExistsOnServer(True, reached))
        Assert.True(scratch.DatabaseExistsOnServer(False, reached))
        ' After the deletion the same check must report it gone again.
        Assert.True(scratch.DeleteDatabaseOnServer())
        Assert.False(scratch.DatabaseExistsOnServer(False, reached))
        ' the test database is untouched
        Assert.True(g_DBAccess.DatabaseExistsOnServer(False, reached))
    End Sub

    <Fact>
    Public Sub AStoredObjectReloadsWithItsIdentity()
        BehindTheGate.Open()
        ' A system default allocation serves as the source that is copied; it is never changed
        ' itself.
        Dim source As clsDPDataAllocation = Database_DataAllocationForDefaults(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, clsDPDataAllocation.DefaultQualityEnum.Best, False)
        Assert.NotNull(source)

        ' A fresh instance loaded by ID is turned into an unsaved copy, so Storage_Add stores it
        ' as a new record with a new, larger ID and leaves the source row alone.
        Dim copy As clsDPDataAllocation = Database_DataAllocationForID(CInt(source.ID))
        Assert.True(copy.ChangeToUnsavedCopy())
        Dim errorMessage As String = ""
        Assert.True(copy.Storage_Add(Nothing, errorMessage), errorMessage)
        Assert.True(copy.ID > source.ID)

        ' Reloading by the new ID shows the stored row carries the copy's ID, name and settings,
        ' and that a copy is no longer a system allocation.
        Dim reloaded As clsDPDataAllocation = Database_DataAllocationForID(CInt(copy.ID))
        Assert.Equal(copy.ID, reloaded.ID)
        Assert.Equal(copy.Name, reloaded.Name)
        Assert.False(reloaded.IsSystemAllocation)
        Assert.True(reloaded.IsEquivalent(copy))
        ' a second copy gets its own identity and a name of its own
        Dim second As clsDPDataAllocation = Database_DataAllocationForID(CInt(source.ID))
        ' A second copy from the same source must get a still larger ID and a name different from
        ' the first copy's, so Storage_Add gives each copy a name of its own.
        second.ChangeToUnsavedCopy()
        Assert.True(second.Storage_Add())
        Assert.True(second.ID > copy.ID)
        Assert.NotEqual(copy.Name, second.Name)

        ' Both copies are removed; looking up a deleted ID then gives Nothing.
        Assert.True(reloaded.Storage_Delete(errorMessage), errorMessage)
        Assert.True(second.Storage_Delete())
        Assert.Null(Database_DataAllocationForID(CInt(copy.ID)))
    End Sub

    <Fact>
    Public Sub HeartbeatStatusUpdateWritesTheComputerRecord()
        BehindTheGate.Open()
        ' This computer's record ID is kept in a private engine field, read by reflection.
        Dim computerID As Integer = CInt(BehindTheGate.GetEngineField("l_MyComputerID"))
        Dim before As Date = Database_ComputerForComputerID(computerID).LastStatusTime
        ' Just over a second passes, so the next LastStatusTime can be strictly later even if
        ' times are kept to whole seconds.
        Threading.Thread.Sleep(1100)
        ' what Thread_BackgroundTimer (modDPEngine.BackgroundTimer.vb) does on every pass
        Assert.Equal(-1L, UpdateStatusOnServer())
        Dim after As clsDPComputer = Database_ComputerForComputerID(computerID)
        Assert.True(after.LastStatusTime > before)
        Assert.Equal(Engine_Status_LocalState(), after.State)
        ' UpdateThreadID back at 0 shows the status update released the row lock it took on the
        ' computer record (the lock test below shows a held lock stores the holder's thread ID
        ' there).
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM Computers WHERE ID = " & computerID & " AND UpdateThreadID <> 0"))
    End Sub

    <Fact>
    Public Sub ARecordLockIsTakenAndRefusedToAnotherThread()
        BehindTheGate.Open()
        Dim computerID As Integer = CInt(BehindTheGate.GetEngineField("l_MyComputerID"))
        Dim holder As clsDPComputer = Database_ComputerForComputerID(computerID)
        ' The lock methods are non-public instance methods of the clsDPObject base, so they are
        ' reached by reflection.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim request As MethodInfo = GetType(clsDPObject).GetMethod("Storage_RequestRecordLockAndRefresh", flags)
        Dim release As MethodInfo = GetType(clsDPObject).GetMethod("Storage_ReleaseRecordLock", flags)
        Dim setLock As MethodInfo = GetType(clsDPObject).GetMethod("Storage_SetRecordLockValue", flags)
        Dim lockValue As String = "SELECT UpdateThreadID FROM Computers WHERE ID = " & computerID

        ' Taking the lock writes this thread's MyComputerThreadID into the row's UpdateThreadID.
        Assert.True(CBool(request.Invoke(holder, New Object() {Nothing, False, False})))
        Assert.Equal(CLng(MyComputerThreadID()), Count(lockValue))

        ' another thread's claim on the held row changes nothing
        Dim otherID As Integer = 0
        ' The worker loads its own instance of the same row and tries to write its own thread ID
        ' as the lock value; what the call returns is not checked, only the stored value.
        Dim worker As New Thread(Sub()
                                     Dim other As clsDPComputer = Database_ComputerForComputerID(computerID)
                                     otherID = MyComputerThreadID()
                                     setLock.Invoke(other, New Object() {otherID, "", Nothing, False})
                                 End Sub)
        worker.Start()
        worker.Join()
        ' The two thread IDs differ, so an unchanged lock value proves the claim was refused and
        ' is not a coincidence of equal IDs.
        Assert.NotEqual(otherID, MyComputerThreadID())
        Assert.Equal(CLng(MyComputerThreadID()), Count(lockValue))

        ' Releasing puts the lock value back to 0, the same value the heartbeat test expects after
        ' its update.
        Assert.True(CBool(release.Invoke(holder, New Object() {Nothing})))
        Assert.Equal(0L, Count(lockValue))
    End Sub

    <Fact>
    Public Sub ASemaphoreHeldByThisThreadIsHeldForAnotherThread()
        BehindTheGate.Open()
        Dim name As String = clsDPDatabaseSemaphore.SEMAPHORE_UPDATESCORES
        ' NoWait: the call does not wait on a held semaphore, and here it must be granted at once.
        Assert.True(g_DBAccess.GetSemaphore(name, Nothing, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait))
        ' The holding thread itself does not count as another holder.
        Assert.False(g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer(name))

        ' another thread of this computer sees the hold
        Dim heldForWorker As Boolean = False
        ' The same check made from a second thread of this computer must report the semaphore as
        ' held.
        Dim worker As New Thread(Sub() heldForWorker = g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer(name))
        worker.Start()
        worker.Join()
        ' The semaphore is released before the worker's result is asserted, so a failing assertion
        ' cannot leave it held for later tests.
        Assert.True(g_DBAccess.ReleaseSemaphore(name))
        Assert.True(heldForWorker)
    End Sub

End Class

' The statement forms of the data jobs, through the program's own import and query
' functions (BULK INSERT, row inserts, SELECT INTO with ISNUMERIC and LIKE classes, ROW_NUMBER
' paging over three-part names, CHECKSUM_AGG/BINARY_CHECKSUM refresh, COUNT rewrite).
Public Class DatabaseQueryTests

    ' Longer than PostgreSQL's 63-byte names; SQL Server takes up to 128 characters.
    Private Const Weight As String = "Weight_Of_The_Sample_As_Measured_On_The_Calibrated_Scale_In_Kilograms"
    ''' <summary>
    ''' The import file copied next to the test binaries; it holds a header line and five data rows,
    ''' among them alpha, beta, gamma and delta.
    ''' </summary>
    Private Shared ReadOnly CsvPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "database", "import.csv")

    ''' <summary>
    ''' Builds a stored external data source over the CSV whose first line is the header, with three
    ''' columns set by hand: Name as nvarchar of width 10, Count of the caller's type, and Weight as
    ''' float under its long name.
    ''' </summary>
    Private Shared Function NewSource(type As clsDPExternalDataSource.ExternalDataSourceTypeEnum, countType As clsDPDatabaseAccess.ColumnDataTypeEnum) As clsDPExternalDataSource
        BehindTheGate.Open()
        Dim source As New clsDPExternalDataSource("import test", type, CsvPath, FileSystem_GetComputerName())
        Assert.True(source.ID > 0)
        source.SetNonDatabase_FirstRowHeaders(True)
        source.SetNonDatabase_FirstRowIncludingHeader(1)
        source.m_ColumnList = New List(Of clsDPExternalDataSource.Import_Column)
        For Each c In {New With {.Name = "Name", .Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar, .Width = 10},
                       New With {.Name = "Count", .Type = countType, .Width = 3},
                       New With {.Name = Weight, .Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, .Width = 3}}
            source.m_ColumnList.Add(New clsDPExternalDataSource.Import_Column With {.m_Name = c.Name, .m_Type = c.Type, .m_MaxWidth = c.Width})
        Next
        Return source
    End Function

    ''' <summary>
    ''' First column of the first row, or Nothing when the query returns no rows; the Finally closes
    ''' the wrapper even when reading throws.
    ''' </summary>
    Private Shared Function Value(sql As String) As Object
        Dim data As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sql, Nothing)
        Try
            Return If(data.EOF, Nothing, data(0))
        Finally
            data.Close()
        End Try
    End Function

    <Fact>
    Public Sub BulkInsertThenSelectIntoTypesTheColumns()
        ' A network-file source with Count declared integer, imported in bulk through a temporary
        ' table.
        Dim source = NewSource(clsDPExternalDataSource.ExternalDataSourceTypeEnum.NetworkFile, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int)
        Dim errorMessage As String = ""
        Try
            ' With True the create step also sets up the temporary table that
            ' LocalDataTableName(True) names; the bulk step loads all five file rows into it.
            Assert.True(Database_ImportData_CreateTable(source, True, Nothing, errorMessage), errorMessage)
            Assert.True(Database_ImportData_ImportFileToTable_BulkToTemp(source, Nothing, Nothing, 0, errorMessage), errorMessage)
            Assert.Equal(5L, g_DBAccess.GetSingleValueAsLong("SELECT COUNT(*) FROM " & source.LocalDataTableName(True)))

            ' The conversion step moves the rows into the final table and retypes columns from
            ' their text: delta's 4.5 widens Count to float, and gamma's non-numeric weight
            ' becomes NULL.
            Assert.True(Database_ImportData_HandleTextNullConversion(source, Nothing, Nothing, 0, "", errorMessage), errorMessage)
            Dim table As String = source.LocalDataTableName
            ' "4.5" in the integer column makes it float; "x" in a number column becomes NULL
            Assert.Equal(clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, source.m_ColumnList(1).m_Type)
            Assert.Equal(4.5, CDbl(Value("SELECT [Count] FROM [" & table & "] WHERE [Name] = 'delta'")))
            Assert.Equal(1L, g_DBAccess.GetSingleValueAsLong("SELECT COUNT(*) FROM [" & table & "] WHERE [" & Weight & "] IS NULL AND [Name] = 'gamma'"))
            Assert.Equal(2.5, CDbl(Value("SELECT [" & Weight & "] FROM [" & table & "] WHERE [Name] = 'beta'")))
        Finally
            ' Both tables and the source record are removed even when an assertion fails.
            g_DBAccess.DeleteTable(source.LocalDataTableName(True))
            g_DBAccess.DeleteTable(source.LocalDataTableName)
            source.Storage_Delete()
        End Try
    End Sub

    <Fact>
    Public Sub BestNRMSEOfAnExperimentIsThatOfItsFullModels()
        BehindTheGate.Open()
        Dim experimentID As Long = 0
        ' With True, ExecuteSQL hands back the new row's identity in experimentID, which the model
        ' inserts then reference.
        Assert.True(g_DBAccess.ExecuteSQL("INSERT INTO Experiments (Name) VALUES ('NRMSE')", , , , , , True, experimentID))
        Try
            ' the full model's error is 0.4, a partial model's 0.1
            For Each model In {New With {.Scope = clsDPModel.ModelScopeEnum.FullExperiment, .NRMSE = "0.4"}, New With {.Scope = clsDPModel.ModelScopeEnum.Partial, .NRMSE = "0.1"}}
                Dim modelID As Long = 0
                Assert.True(g_DBAccess.ExecuteSQL("INSERT INTO Models (ExperimentID, SubtaskNumber, ModelScope) VALUES (" & experimentID & ", 0, " & CInt(model.Scope) & ")", , , , , , True, modelID))
                ' The errors are stored for the Testing set.
                Assert.True(g_DBAccess.ExecuteSQL("INSERT INTO ModelStatistics (ModelID, DataAllocationSet, " & clsDPModelStatistics.s_AverageNormalizedRootMeanSquaredError & ") VALUES (" & modelID & ", " & CInt(clsDPDataAllocation.DataAllocationSetEnum.Testing) & ", " & model.NRMSE & ")"))
            Next
            Assert.Equal(0.4, g_DBAccess.GetSingleValueAsDouble(clsDPModel.QueryStringForBestNRMSEForExperiment(CInt(experimentID)), Nothing, -1), 6)
        Finally
            ' The models go before their experiment, then the experiment row itself.
            g_DBAccess.ExecuteSQL("DELETE FROM Models WHERE ExperimentID = " & experimentID)
            g_DBAccess.ExecuteSQL("DELETE FROM Experiments WHERE ID = " & experimentID)
        End Try
    End Sub

    <Fact>
    Public Sub SamplesQueryScoresTheSamplesUnderACommaDecimalCulture()
        BehindTheGate.Open()
        Dim table As String = "SamplesQueryRows"
        ' Dropped first, in case an earlier run left the table behind.
        g_DBAccess.DeleteTable(table)
        Assert.True(g_DBAccess.ExecuteSQL("CREATE TABLE " & table & " (ID int, V float)"))
        Try
            Assert.True(g_DBAccess.ExecuteSQL("INSERT INTO " & table & " (ID, V) VALUES (7, 0.7), (8, -0.5), (9, 5)"))
            ' samples: row 7 desired 0.8 with error 0.3, row 8 desired -0.6 with error 0.2
            Dim statistics As New clsDPExperimentColumnStatistics()
            ' Each call records a current value, a desired value and the sample's row ID (7 and
            ' 8); row 9 is never passed in.
            Assert.True(statistics.UpdateOutputStatisticsWithCurrentValueAndDesired(0.5, 0.8, 7))
            Assert.True(statistics.UpdateOutputStatisticsWithCurrentValueAndDesired(-0.4, -0.6, 8))
            Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Dim maxScore As Double = 0
            Dim query As String
            ' Under de-DE the decimal separator is a comma, so this shows the SQL that
            ' SamplesQuery builds still runs with numbers written in it; the thread's culture is
            ' restored in the Finally.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                query = statistics.SamplesQuery("V", maxScore)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Assert.Equal(0.5, maxScore, 6)
            ' each sampled row is 0.1 from its desired value
            Assert.Equal(0.2, g_DBAccess.GetSingleValueAsDouble(query & table, Nothing, -1), 6)
        Finally
            g_DBAccess.DeleteTable(table)
        End Try
    End Sub

    <Fact>
    Public Sub RowInsertsThenPagedCountsAndChecksums()
        ' A local-file source, imported line by line straight into its final table, with Count
        ' already float.
        Dim source = NewSource(clsDPExternalDataSource.ExternalDataSourceTypeEnum.LocalFile, clsDPDatabaseAccess.ColumnDataTypeEnum.type_float)
        Dim errorMessage As String = ""
        Dim table As String = source.LocalDataTableName
        Try
            ' False: no temporary table, since the line-by-line import writes directly into the
            ' final table.
            Assert.True(Database_ImportData_CreateTable(source, False, Nothing, errorMessage), errorMessage)
            source.SetNonDatabase_LastRow(3)
            ' lines 2 and 3 of the file: alpha and beta
            Assert.True(Database_ImportData_ImportFileToTable_LineByLine(source, Nothing, Nothing, 0, errorMessage), errorMessage)
            ' The count rewrite must work on a query with ORDER BY and an alias holding @.
            Assert.Equal(2L, g_DBAccess.CountForSelectQuery("SELECT [Name], [" & Weight & "] AS [W@1] FROM " & table & " ORDER BY [Name]"))
            Assert.Equal(1.5, CDbl(Value("SELECT [" & Weight & "] FROM " & table & " WHERE [Name] = 'alpha'")))
            ' the table's columns as SqlConnection.GetSchema("Columns") gives them
            Dim columns As List(Of clsDPDatabaseAccess.ColumnInfo) = Nothing
            Assert.True(g_DBAccess.ColumnsInTable(table, columns))
            Assert.Equal({"Name", "Count", Weight}, columns.Select(Function(c) c.m_Column_Name).ToArray())
            Assert.Equal({clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar, clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, clsDPDatabaseAccess.ColumnDataTypeEnum.type_float},
                         columns.Select(Function(c) c.m_Data_Type).ToArray())
            ' Name's width of 10 comes from the column list that NewSource builds.
            Assert.Equal(10, columns(0).m_Character_Maximum_Length)

            ' paged counts: ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) ... BETWEEN on [db].[dbo].[table]
            Assert.Equal(2L, Database_ColumnStatistics_RangeCount(table, Weight, 1, 3, True, True, Nothing, 1, 2))
            Assert.Equal(1L, Database_ColumnStatistics_RangeCount(table, Weight, 1, 3, True, True, Nothing, 2, 2))
            Assert.Equal(1L, Database_ColumnStatistics_ValueCount(table, "Name", "beta", True, Nothing, 1, 5))
            Assert.Equal(1L, Database_ColumnStatistics_OutlierCount(table, "Count", 1.5, True, Nothing, 1, 2))

            ' the checksum of a refresh query changes with the rows and only then
            Dim query As String = "SELECT [Name], [Count], [" & Weight & "] FROM " & table & " ORDER BY [Name]"
            ' The same query read twice must give the same checksum; an update of one row must
            ' change it.
            Dim before As Long = g_DBAccess.ChecksumForSelectQuery(query)
            Assert.Equal(before, g_DBAccess.ChecksumForSelectQuery(query))
            Assert.True(g_DBAccess.ExecuteSQL("UPDATE " & table & " SET [" & Weight & "] = 7 WHERE [Name] = 'beta'"))
            Dim after As Long = g_DBAccess.ChecksumForSelectQuery(query)
            Assert.NotEqual(before, after)
            Assert.NotEqual(-1L, after)
            Assert.NotEqual(-1L, g_DBAccess.ChecksumForSelectQuery("SELECT TOP 1 [Name] FROM " & table & " ORDER BY [Name]"))
            ' A query that matches no rows gives a checksum of 0.
            Assert.Equal(0L, g_DBAccess.ChecksumForSelectQuery("SELECT [Name] FROM " & table & " WHERE [Name] = 'none'"))
        Finally
            g_DBAccess.DeleteTable(table)
            source.Storage_Delete()
        End Try
    End Sub

End Class

' Change Database (Engine_ChangeDatabase, modDPEngine.vb) from the settings panel of the main
' window, with its timer and the engine's heartbeat running, through the server selection dialog
' answered as a user would: another server entry, SQL Server authentication, login and password,
' Connect, and Yes to creating the database when the server has none; then once more, cancelled.
' The program always uses the database named SelraDor on the chosen server.
Public Class ChangeDatabaseTests

    ''' <summary>
    ''' Runs Change Database twice on the main form, once through Connect and once cancelled; after
    ''' each run the window must answer again and the heartbeat must go on writing to the database
    ''' in use, and the Finally puts back the main thread, the computer settings and the test
    ''' connection.
    ''' </summary>
    <Fact>
    Public Sub ChangeDatabaseAndItsCancelLeaveTheWindowAndTheHeartbeatRunning()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' The main form's thread is the main thread: the engine's waits let the main timer tick.
        Dim mainThread As FieldInfo = BehindTheGate.MainThreadField
        ' The engine's main-thread field is pointed at this test thread, so the engine treats it
        ' as the UI thread and pumps messages while it waits; the old value is restored in the
        ' Finally.
        Dim mainThreadID As Object = mainThread.GetValue(Nothing)
        mainThread.SetValue(Nothing, CurrentThreadID())
        Dim message As String = ""
        Assert.True(form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageSettings, , , , message, True), message)
        ' The settings panel is taken from the form's private panel array, indexed by panel type.
        Dim settings As Object = CType(BehindTheGate.Field(form, "m_Panel"), Array).GetValue(CInt(ctlDPPanel.PanelTypeEnum.ManageSettings))
        Dim before As String = g_DBAccess.DatabasePath
        ' the dialog saves the choice in the computer settings; they are put back afterwards
        Dim settingNames() As String = {"Last Database", "Last AuthType", "Last Login", "Last Settings"}
        ' The dialog writes these four computer settings; their old values are saved here and
        ' written back in the Finally.
        Dim savedSettings() As String = settingNames.Select(Function(n) GetComputerSetting(n, "", False, False)).ToArray()
        Dim cancelling As Boolean = False
        Dim answered As frmDPServerSelect = Nothing
        Dim localOffered As Boolean = False
        Dim connectEnabled As Boolean = False
        Dim failure As String = ""
        ' A timer on this thread answers the dialogs that Change Database opens modally, since the
        ' click does not return while they are shown.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       Dim serverSelect = TryCast(open, frmDPServerSelect)
                                       ' Each server-selection dialog instance is answered once;
                                       ' without the check against answered, the dialog still open
                                       ' on later ticks would be filled and clicked again.
                                       If serverSelect IsNot Nothing AndAlso serverSelect IsNot answered AndAlso serverSelect.Visible Then
                                           answered = serverSelect
                                           Dim button As Button = serverSelect.btnCancel
                                           ' Only the first run fills in the fields; in the
                                           ' cancelled run the button stays btnCancel.
                                           If Not cancelling Then
                                               ' the dialog found this machine's instance through the SQL Server Browser
                                               localOffered = serverSelect.rdoLocalServer.Enabled
                                               serverSelect.rdoRemoteServer.Checked = True
                                               serverSelect.cmbServer.Text = BehindTheGate.SERVER
                                               ' Index 1 of the authentication list is chosen for
                                               ' SQL Server authentication.
                                               serverSelect.cmbAuthentication.SelectedIndex = 1
                                               serverSelect.txtLogin.Text = BehindTheGate.LOGIN
                                               serverSelect.txtPassword.Text = BehindTheGate.PASSWORD
                                               connectEnabled = serverSelect.btnConnect.Enabled
                                               ' Connect is clicked only when it is enabled;
                                               ' otherwise the dialog is cancelled, and the
                                               ' assertion on connectEnabled reports it.
                                               If connectEnabled Then button = serverSelect.btnConnect
                                           End If
                                           ' clicked after this tick ends: the click opens further dialogs
                                           serverSelect.BeginInvoke(New Action(Sub() button.PerformClick()))
                                       ElseIf TypeOf open Is frmDPPromptYesNo AndAlso open.Visible Then
                                           ' Every yes/no prompt gets Yes, which covers creating
                                           ' the database when the server has none.
                                           CType(open, frmDPPromptYesNo).btnYes.PerformClick()
                                       ElseIf TypeOf open Is frmDPPromptOk AndAlso open.Visible Then
                                           ' Any OK prompt's text is gathered into failure, so the
                                           ' assertions can show an error message the program
                                           ' reported.
                                           failure &= CType(open, frmDPPromptOk).rtbMessage.Text
                                           CType(open, frmDPPromptOk).btnOK.PerformClick()
                                       End If
                                   Next
                               End Sub
        ' as frmDPMain_Load starts it; its ticks start the engine's heartbeat (with the test
        ' database's experiments paused)
        Engine_Pause()
        form.tmrMain.Enabled = True
        ' Waits until the background-timer thread controller exists and is in use, so the
        ' heartbeat already runs before the database is changed.
        Pump(30, Function() BehindTheGate.GetEngineField("l_ThreadController_BackgroundTimer") IsNot Nothing AndAlso
                                CType(BehindTheGate.GetEngineField("l_ThreadController_BackgroundTimer"), clsDPThreadController).IsInUse)
        timer.Start()
        Try
            ClickChangeDatabase(settings)
            Assert.True(connectEnabled)
            Assert.Equal("", failure)
            Assert.True(localOffered)
            Assert.Equal("SelraDor", g_DBAccess.DatabasePath)
            ' The server name comes back upper-cased, while the saved Last Database setting keeps
            ' the text as typed.
            Assert.Equal(BehindTheGate.SERVER.ToUpper, g_DBAccess.ServerName)
            Assert.Equal(BehindTheGate.SERVER, GetComputerSetting("Last Database", "", False, True))
            WindowAndHeartbeatRun(form)

            ' cancelled: the engine starts again on the database in use
            cancelling = True
            ' The second run cancels the dialog; the database stays the same and the engine must
            ' start again on it.
            ClickChangeDatabase(settings)
            Assert.Equal("", failure)
            Assert.Equal("SelraDor", g_DBAccess.DatabasePath)
            WindowAndHeartbeatRun(form)
        Finally
            ' Cleanup goes in this order: the answering timer and the main timer stop before the
            ' engine threads, then the main thread and the settings are restored before Reopen
            ' brings back the test connection.
            timer.Stop()
            form.tmrMain.Enabled = False
            Engine_StopAllThreads()
            mainThread.SetValue(Nothing, mainThreadID)
            For i As Integer = 0 To settingNames.Length - 1
                SetComputerSetting(settingNames(i), savedSettings(i), False)
            Next
            BehindTheGate.Reopen()
        End Try
        ' After the reopen the connection is on the database it used before the test.
        Assert.Equal(before, g_DBAccess.DatabasePath)
    End Sub

    ''' <summary>The main window answers again, its timer runs, and this computer's record on the
    ''' database in use shows the heartbeat: its state and a later LastStatusTime.</summary>
    Private Shared Sub WindowAndHeartbeatRun(form As frmDPMain)
        ' Waits until the form is no longer disabled, as it may still be right after the change.
        Pump(5, Function() Not form.IsDisabled())
        Assert.False(form.IsDisabled())
        Assert.True(form.tmrMain.Enabled)
        Dim computerID As Integer = CInt(BehindTheGate.GetEngineField("l_MyComputerID"))
        Dim first As Date = Database_ComputerForComputerID(computerID).LastStatusTime
        ' Waits for a LastStatusTime later than the one just read, which only the running
        ' heartbeat writes.
        Pump(10, Function() Database_ComputerForComputerID(computerID).LastStatusTime > first)
        Dim record As clsDPComputer = Database_ComputerForComputerID(computerID)
        Assert.True(record.LastStatusTime > first)
        ' Any state but Offline will do.
        Assert.NotEqual(clsDPComputer.ComputerStateEnum.Offline, record.State)
    End Sub

    ''' <summary>Clicks Change Database while a processing thread runs that takes a second to stop
    ''' once asked, as a work unit does: the engine's shutdown waits for it and lets the main
    ''' window's messages through meanwhile.</summary>
    Private Shared Sub ClickChangeDatabase(settings As Object)
        ' A ProcessWork controller marked as entered gives the engine's shutdown a running
        ' processing thread to wait for.
        Dim worker As clsDPThreadController = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.ProcessWork)
        worker.HandleThreadEntry()
        Dim slowStop As New Thread(Sub()
                                       ' The thread polls every 100 ms for the stop request, then
                                       ' waits one second more before it marks the controller
                                       ' exited.
                                       Do Until worker.StopRequested
                                           Thread.Sleep(100)
                                       Loop
                                       Thread.Sleep(1000)
                                       worker.HandleThreadExit()
                                   End Sub)
        slowStop.Start()
        ' The click runs on this thread and returns only after the nested dialogs have been
        ' answered by the timer.
        BehindTheGate.Click(settings, "btnChangeDatabase_Click")
    End Sub

End Class
