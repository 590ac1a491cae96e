Imports System.Reflection
Imports ClosedXML.Excel

' Import data (text/CSV file, Excel sheet, table of another database; refusal of files it
' can't read) and manage imported data (show, rename, delete), behind the licence gate, driven
' through the panels' own handlers. The data files are written into a temp folder by the tests.
Public Class ImportDataTests
    Implements IDisposable

    ''' <summary>
    ''' Each xUnit test runs on a fresh instance of this class, so every test gets its own temp
    ''' folder named from a new GUID, and Dispose removes that folder afterwards.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "SELTEDOR.ImportData." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The main-thread field's value from before the test, kept as Object because it is read and
    ''' written through reflection; Dispose writes it back.
    ''' </summary>
    Private ReadOnly m_MainThreadID As Object
    ''' <summary>
    ''' The main form's current data-source ID at the start, put back in Dispose.
    ''' </summary>
    Private ReadOnly m_ExternalDataSourceID As Integer

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
        ' An import selects its entry in the main form; the tests delete their entries, so the
        ' selection is put back afterwards (a panel shown later would look for a deleted entry).
        m_ExternalDataSourceID = BehindTheGate.OpenMainForm().CurrentExternalDataSourceID
        ' The panel's state changes reach its controls only on the program's main thread.
        m_MainThreadID = BehindTheGate.MainThreadField.GetValue(Nothing)
        ' The old value is read before it is overwritten, so Dispose can restore it; from here on
        ' the test thread counts as the program's main thread.
        BehindTheGate.MainThreadField.SetValue(Nothing, CurrentThreadID())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restores the shared state first, so a failure while deleting the folder cannot leave the
        ' thread ID or the selection changed.
        BehindTheGate.MainThreadField.SetValue(Nothing, m_MainThreadID)
        BehindTheGate.OpenMainForm().CurrentExternalDataSourceID = m_ExternalDataSourceID
        Try
            ' The delete is recursive, so it also removes the "shared" subfolder and every data
            ' file written here. An IOException, such as a file still held open, is swallowed and
            ' only leaves the folder behind.
            Directory.Delete(m_Folder, True)
        Catch ex As IOException
        End Try
    End Sub

    ' ---- import data ------------------------------------------------------------------------------

    <Fact>
    Public Sub TextFileImportsAsNewDataSource()
        ' WriteCsv writes 40 rows with Time 0 to 39 and Label "L" & Time. That gives MAX(Time) =
        ' 39, and the row with Time = 7 has Label "L7". The Unique suffix keeps this name apart
        ' from entries left by other runs.
        Dim entry As clsDPExternalDataSource = ImportFile(Function(p) p.rdoTextFile, WriteCsv("sensors.csv", 40), "Imported text " & Unique())
        Try
            Dim table As DataTable = StoredData(entry)
            Assert.Equal(40, table.Rows.Count)
            Assert.Equal({"Time", "Temp", "Pressure", "Label"}, ColumnNames(table))
            ' Compute returns an Object whose type follows the stored column, so it is converted
            ' with CDbl before comparing.
            Assert.Equal(39.0, CDbl(table.Compute("MAX(Time)", "")))
            Assert.Equal("L7", CStr(table.Select("Time = 7")(0)("Label")))
        Finally
            ' Deleting in Finally removes the entry and its stored data even when an assertion
            ' above fails.
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    ' With a shared import folder set, the file is copied there and bulk loaded by the server.
    <Fact>
    Public Sub TextFileBulkLoadsThroughTheSharedImportFolder()
        ' The shared folder sits inside the test folder, so Dispose deletes it together with the
        ' copied file.
        Dim importFolder As String = Path.Combine(m_Folder, "shared")
        Directory.CreateDirectory(importFolder)
        ' The previous setting is restored in the outer Finally, so later tests load through the
        ' normal path again.
        Dim before As String = g_DBAccess.ImportSharedDirectory
        g_DBAccess.ImportSharedDirectory = importFolder
        Try
            ' Only messages with a higher ID than this are counted below, so entries from earlier
            ' runs cannot fail the check.
            Dim lastMessage As Long = g_DBAccess.GetSingleValueAsLong("SELECT MAX(ID) FROM Messages")
            Dim entry As clsDPExternalDataSource = ImportFile(Function(p) p.rdoTextFile, WriteCsv("bulk.csv", 40), "Imported bulk " & Unique())
            Try
                ' The bulk load reported no failure, so the row-by-row load was not needed.
                Assert.Equal(0L, g_DBAccess.GetSingleValueAsLong("SELECT COUNT(*) FROM Messages WHERE ID > " & lastMessage & " AND Text LIKE '%BulkToTemp%'"))
                Dim table As DataTable = StoredData(entry)
                Assert.Equal(40, table.Rows.Count)
                Assert.Equal("L7", CStr(table.Select("Time = 7")(0)("Label")))
            Finally
                entry.Storage_Delete("", Nothing, Nothing)
            End Try
        Finally
            g_DBAccess.ImportSharedDirectory = before
        End Try
    End Sub

    ' Format detection: semicolon columns, decimal comma, ISO dates, an empty value stored as NULL.
    <Fact>
    Public Sub SemicolonFileWithDecimalCommaAndDatesImports()
        ' Semicolons separate the columns. Day is an ISO date, Level uses a decimal comma, and
        ' Count equals the row index.
        Dim text As New Text.StringBuilder("Day;Level;Count" & vbCrLf)
        For row As Integer = 0 To 29
            ' Row r is 2024-03-01 plus r days; Level is r*0.5 in de-DE, so row 15 gives "7,5" and
            ' row 5 gives an empty value. The assertions below read Count = 15 as 2024-03-16 with
            ' Level 7.5, and Count = 5 with Level NULL.
            text.Append(New Date(2024, 3, 1).AddDays(row).ToString("yyyy-MM-dd") & ";" & If(row = 5, "", (row * 0.5).ToString(Globalization.CultureInfo.GetCultureInfo("de-DE"))) & ";" & row & vbCrLf)
        Next
        Dim fileName As String = Path.Combine(m_Folder, "levels.txt")
        File.WriteAllText(fileName, text.ToString())

        Dim entry As clsDPExternalDataSource = ImportFile(Function(p) p.rdoTextFile, fileName, "Imported dates " & Unique())
        Try
            Dim table As DataTable = StoredData(entry)
            Assert.Equal(30, table.Rows.Count)
            Assert.Equal({"Day", "Level", "Count"}, ColumnNames(table))
            Assert.Equal(7.5, CDbl(table.Select("Count = 15")(0)("Level")))
            Assert.Equal(New Date(2024, 3, 16), CDate(table.Select("Count = 15")(0)("Day")))
            Assert.True(IsDBNull(table.Select("Count = 5")(0)("Level")))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    ' A file chosen after one with a decimal point is read with its own decimal comma.
    <Fact>
    Public Sub FileChosenAfterAnotherReadsItsOwnDecimalComma()
        ' A comma-separated file with decimal points is loaded and settled first, so the panel has
        ' already detected a format when the second file is chosen.
        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        panel.rdoTextFile.Checked = True
        panel.txtFileLocation.Text = WriteCsv("point.csv", 40)
        WaitUntilSettled(panel)

        ' The second file uses semicolons and decimal commas; row 15 is "15;7,5", which reads as
        ' 7.5 only if the panel detects the new file's own format.
        Dim text As New Text.StringBuilder("Count;Level" & vbCrLf)
        For row As Integer = 0 To 29
            text.Append(row & ";" & (row * 0.5).ToString(Globalization.CultureInfo.GetCultureInfo("de-DE")) & vbCrLf)
        Next
        Dim fileName As String = Path.Combine(m_Folder, "comma.txt")
        File.WriteAllText(fileName, text.ToString())
        ' No wait here: ImportWhenReady settles the panel before it checks the state.
        panel.txtFileLocation.Text = fileName

        Dim entry As clsDPExternalDataSource = ImportWhenReady(panel, "Imported comma " & Unique())
        Try
            Assert.Equal(7.5, CDbl(StoredData(entry).Select("Count = 15")(0)("Level")))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    ' A title line above the header stays out of the data when a format setting is changed.
    <Fact>
    Public Sub TitleLineStaysSkippedAfterAFormatChange()
        Dim fileName As String = WriteCsv("titled.csv", 40)
        ' The title line goes above the existing header and its 40 data rows, so the expected
        ' result is unchanged: 40 rows under Time, Temp, Pressure and Label.
        File.WriteAllText(fileName, "Sensor readings" & vbCrLf & File.ReadAllText(fileName))

        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        panel.rdoTextFile.Checked = True
        panel.txtFileLocation.Text = fileName
        WaitUntilSettled(panel)
        ' Turning headers off and then on again makes the panel re-read the file twice. The wait
        ' after the first change lets that pass finish before the second change.
        panel.chkFirstRowHeaders.Checked = False
        WaitUntilSettled(panel)
        panel.chkFirstRowHeaders.Checked = True

        Dim entry As clsDPExternalDataSource = ImportWhenReady(panel, "Imported titled " & Unique())
        Try
            Dim table As DataTable = StoredData(entry)
            Assert.Equal(40, table.Rows.Count)
            Assert.Equal({"Time", "Temp", "Pressure", "Label"}, ColumnNames(table))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ExcelSheetImportsAsNewDataSource()
        ' The sheet has its header in row 1 and data in rows 2 to 31. Temp is 20 + r*0.5, so its
        ' maximum at r = 29 is 34.5.
        Dim fileName As String = Path.Combine(m_Folder, "sensors.xlsx")
        Using book As New XLWorkbook()
            Dim sheet As IXLWorksheet = book.Worksheets.Add("Readings")
            sheet.Cell(1, 1).Value = "Time" : sheet.Cell(1, 2).Value = "Temp" : sheet.Cell(1, 3).Value = "Label"
            For row As Integer = 0 To 29
                sheet.Cell(row + 2, 1).Value = row
                sheet.Cell(row + 2, 2).Value = 20 + row * 0.5
                sheet.Cell(row + 2, 3).Value = "L" & row
            Next
            book.SaveAs(fileName)
        End Using

        Dim entry As clsDPExternalDataSource = ImportFile(Function(p) p.rdoExcel, fileName, "Imported excel " & Unique())
        Try
            Dim table As DataTable = StoredData(entry)
            Assert.Equal(30, table.Rows.Count)
            Assert.Equal({"Time", "Temp", "Label"}, ColumnNames(table))
            Assert.Equal(34.5, CDbl(table.Compute("MAX(Temp)", "")))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TableOfAnotherDatabaseImportsAsNewDataSource()
        ' The source table has 25 rows with Level = Reading*0.25, so Reading 10 has Level 2.5.
        Dim sourceDatabase As String = WriteSourceTable("Readings", 25)

        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        ' With the alternate server off, the database list comes from the program's own server,
        ' where WriteSourceTable created the source database.
        panel.chkAlternateServer.Checked = False
        panel.rdoDatabaseTable.Checked = True
        Dim databases As ComboBox = panel.cboDatabaseName
        ' Checking the list first gives a clear failure message if the database is not offered,
        ' instead of a failure later in the import.
        Assert.Contains(sourceDatabase, databases.Items.Cast(Of String))
        databases.SelectedItem = sourceDatabase
        Dim tables As ComboBox = panel.cboTableName
        Assert.Contains("Readings", tables.Items.Cast(Of String))
        tables.SelectedItem = "Readings"

        Dim entry As clsDPExternalDataSource = ImportWhenReady(panel, "Imported table " & Unique())
        Try
            ' The data is copied into a local table rather than read in place; the database name
            ' is compared without regard to case.
            Assert.Equal(clsDPExternalDataSource.ExternalDataSourceTypeEnum.CopiedExternalTable, entry.Type)
            Assert.Equal(sourceDatabase, entry.Database_Name, ignoreCase:=True)
            Dim table As DataTable = StoredData(entry)
            Assert.Equal(25, table.Rows.Count)
            Assert.Equal({"Reading", "Level"}, ColumnNames(table))
            Assert.Equal(2.5, CDbl(table.Select("Reading = 10")(0)("Level")))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TableOnAnAlternateServerImportsThroughALinkedServer()
        Dim sourceDatabase As String = WriteSourceTable("Readings", 25)
        ' The linked server's state before the test is recorded, so the check after the import
        ' compares against it rather than assuming no linked server existed.
        Dim linkedBefore As Boolean = Database_LinkedServers_ServerExists(BehindTheGate.SERVER)

        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        panel.rdoDatabaseTable.Checked = True
        panel.txtLogin.Text = BehindTheGate.LOGIN
        panel.txtPassword.Text = BehindTheGate.PASSWORD
        panel.cboDatabaseServer.Text = BehindTheGate.SERVER
        panel.cboAuthentication.SelectedIndex = 1
        ' The alternate-server box is checked only after the login, password and server are filled
        ' in; the wait then lets the connection test finish.
        panel.chkAlternateServer.Checked = True
        WaitUntilSettled(panel)

        ' Once the connection is tested, the server's databases and tables are listed through the
        ' linked server (the last imported table is chosen again by itself).
        Assert.Contains(sourceDatabase, panel.cboDatabaseName.Items.Cast(Of String))
        panel.cboDatabaseName.SelectedItem = sourceDatabase
        panel.cboTableName.SelectedItem = "Readings"

        Dim entry As clsDPExternalDataSource = ImportWhenReady(panel, "Imported linked " & Unique())
        Try
            Assert.Equal(BehindTheGate.SERVER, entry.Database_Server)
            Assert.Equal(25, StoredData(entry).Rows.Count)
            ' A linked server the panel entered is dropped again.
            Assert.Equal(linkedBefore, Database_LinkedServers_ServerExists(BehindTheGate.SERVER))
        Finally
            entry.Storage_Delete("", Nothing, Nothing)
        End Try
    End Sub

    <Theory>
    <InlineData("empty", "Data format not valid.")>
    <InlineData("missing", "File not found.")>
    <InlineData("short", "Data format not valid.")>
    Public Sub FileThatCannotBeReadIsRefused(kind As String, message As String)
        ' "missing" writes nothing, so the path does not exist. "empty" writes a zero-length file.
        ' "short" writes a header and only 5 rows, which the panel refuses, while the 30-row files
        ' in other tests import.
        Dim fileName As String = Path.Combine(m_Folder, kind & ".csv")
        If kind = "empty" Then File.WriteAllText(fileName, "")
        ' WriteCsv builds the same path from the same folder and name, so its return value is not
        ' needed.
        If kind = "short" Then WriteCsv(kind & ".csv", 5)

        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        panel.rdoTextFile.Checked = True
        panel.txtFileLocation.Text = fileName
        WaitUntilSettled(panel)

        Assert.Equal(message, panel.lblStatus.Text)
        Assert.False(panel.btnImportData.Enabled)

        ' Cancel removes the entry the panel made for the refused file.
        Dim entryID As Integer = CType(Field(panel, "m_ExternalDataSource"), clsDPExternalDataSource).ID
        Click(panel, "btnCancel_Click")
        Assert.Null(Database_GetExternalDataSourceEntryForID(entryID, Nothing))
    End Sub

    ' ---- manage imported data ---------------------------------------------------------------------

    <Fact>
    Public Sub ImportedDataShowsRenamesAndDeletes()
        Dim name As String = "Imported manage " & Unique()
        ' A 30-row file, so the lower grid below must show 30 data rows.
        Dim entry As clsDPExternalDataSource = ImportFile(Function(p) p.rdoTextFile, WriteCsv("manage.csv", 30), name)

        ' Show: after the import its entry is highlighted in the upper grid and its rows fill the lower grid.
        Dim panel As ctlDPPanel_ManageExternalData = ShowPanel(Of ctlDPPanel_ManageExternalData)(ctlDPPanel.PanelTypeEnum.ManageExternalData)
        Dim list As DataGridView = panel.dgvExternalData
        Assert.Equal(entry.ID, CInt(list.SelectedRows(0).Cells("ID").Value))
        Assert.Equal(name, CStr(list.SelectedRows(0).Cells("Name").Value))
        ' The lower grid is filled during the panel's timer handling, so one pass is run before
        ' its rows are counted.
        Assert.True(panel.HandleTimer())
        ' The grid's placeholder row for new entries is left out of the count.
        Assert.Equal(30, panel.dgvSelectedData.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Dim nameBox As TextBox = panel.txtDataName
        Assert.Equal(name, nameBox.Text)

        ' Rename.
        Dim newName As String = name & " renamed"
        nameBox.Text = newName
        Assert.True(panel.btnChangeName.Enabled)
        ' The new name is checked in the database, not in the grid, so the rename is known to be
        ' stored.
        Click(panel, "btnChangeName_Click")
        Assert.Equal(newName, Database_GetExternalDataSourceEntryForID(entry.ID, Nothing).DisplayName)

        ' Delete: another import from the panel's Add comes back highlighted; Delete asks for that
        ' entry, and it and its table go while the renamed one stays.
        Click(panel, "btnAdd_Click")
        Dim other As clsDPExternalDataSource = ImportFile(Function(p) p.rdoTextFile, WriteCsv("other.csv", 30), name & " other")
        Assert.True(BehindTheGate.OpenMainForm().PanelIsVisible(panel))
        Assert.Equal(other.ID, CInt(list.SelectedRows(0).Cells("ID").Value))
        Assert.True(panel.btnDelete.Enabled)
        Dim question As String = ""
        ' The yes/no prompt shown by the Delete click is answered Yes, and its text is kept for
        ' the check below.
        SettingsAdminTests.Answering(Of frmDPPromptYesNo)(Sub(f)
                                                              question = f.rtbMessage.Text
                                                              f.DialogResult = DialogResult.Yes
                                                          End Sub, Sub() Click(panel, "btnDelete_Click"))
        Assert.Equal("Do you want to delete '" & name & " other'?", question)
        Assert.Null(Database_GetExternalDataSourceEntryForID(other.ID, Nothing))
        ' The entry's local table is dropped together with its database entry.
        Assert.False(g_DBAccess.TableExists(other.LocalDataTableName))
        Assert.DoesNotContain(list.Rows.Cast(Of DataGridViewRow), Function(r) CInt(r.Cells("ID").Value) = other.ID)
        Assert.Equal(newName, Database_GetExternalDataSourceEntryForID(entry.ID, Nothing).DisplayName)
        ' The renamed entry is removed last, once the delete has been shown to leave it in place.
        entry.Storage_Delete("", Nothing, Nothing)
    End Sub

    ' A source that reads its table in place has no local table to drop; it deletes all the same.
    <Fact>
    Public Sub AccessedTableSourceDeletes()
        ' Built directly, without an import, as an entry that reads its table in place on this
        ' computer. Storage_Delete must return True even though no local table exists.
        Dim entry As New clsDPExternalDataSource("Accessed " & Unique(), clsDPExternalDataSource.ExternalDataSourceTypeEnum.AccessedExternalTable, "", FileSystem_GetComputerName())
        Assert.True(entry.Storage_Delete("", Nothing, Nothing))
        Assert.Null(Database_GetExternalDataSourceEntryForID(entry.ID, Nothing))
    End Sub

#Region " Helpers "

    Private Shared Function Unique() As String
        ' Eight hex characters of a new GUID are enough to keep names from separate runs apart.
        Return Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>rows data rows under a header: Time, Temp, Pressure, Label.</summary>
    Private Function WriteCsv(fileName As String, rows As Integer) As String
        ' Row r is written as r, 20 + r*0.5, 1000 - r and "L" & r. For example, row 7 is
        ' "7,23.5,993,L7".
        Dim text As New Text.StringBuilder("Time,Temp,Pressure,Label" & vbCrLf)
        For row As Integer = 0 To rows - 1
            ' The invariant culture always writes a decimal point, so the comma stays a column
            ' separator whatever the machine's culture.
            text.Append(row & "," & (20 + row * 0.5).ToString(Globalization.CultureInfo.InvariantCulture) & "," & (1000 - row) & ",L" & row & vbCrLf)
        Next
        Dim fullName As String = Path.Combine(m_Folder, fileName)
        File.WriteAllText(fullName, text.ToString())
        Return fullName
    End Function

    ''' <summary>A database beside the test database on the server, with a table of rows rows.</summary>
    Private Shared Function WriteSourceTable(tableName As String, rows As Integer) As String
        ' Every call uses the same database name, so the table is dropped and created again each
        ' time to start from known rows.
        Dim databaseName As String = BehindTheGate.DatabaseName & "Source"
        Dim source As New clsDPDatabaseAccess_SQLServer(BehindTheGate.SERVER, clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication, BehindTheGate.LOGIN, BehindTheGate.PASSWORD, databaseName)
        Dim errorMessage As String = ""
        Assert.True(source.DatabaseExistsOnServer(True, Nothing, errorMessage), errorMessage)
        source.DeleteTable(tableName)
        ' Reading is NOT NULL and Level may be NULL; the column names are the ones the import
        ' tests expect.
        Assert.True(source.ExecuteSQL("CREATE TABLE " & tableName & " (Reading int NOT NULL, Level float NULL)", errorMessage), errorMessage)
        Dim values As New List(Of String)
        For row As Integer = 0 To rows - 1
            values.Add("(" & row & ", " & (row * 0.25).ToString(Globalization.CultureInfo.InvariantCulture) & ")")
        Next
        ' All rows go into one INSERT with a VALUES list, which SQL Server limits to 1000 rows.
        Assert.True(source.ExecuteSQL("INSERT INTO " & tableName & " (Reading, Level) VALUES " & String.Join(", ", values), errorMessage), errorMessage)
        Return databaseName
    End Function

    ''' <summary>Chooses the source radio and the file, waits for the data and imports it.</summary>
    Private Shared Function ImportFile(sourceRadio As Func(Of ctlDPPanel_ImportData, RadioButton), fileName As String, dataName As String) As clsDPExternalDataSource
        Dim panel As ctlDPPanel_ImportData = ShowPanel(Of ctlDPPanel_ImportData)(ctlDPPanel.PanelTypeEnum.ImportData)
        ' The source kind is chosen before the file name is set.
        sourceRadio(panel).Checked = True
        panel.txtFileLocation.Text = fileName
        Return ImportWhenReady(panel, dataName)
    End Function

    Private Shared Function ImportWhenReady(panel As ctlDPPanel_ImportData, dataName As String) As clsDPExternalDataSource
        WaitUntilSettled(panel)
        ' On failure, the message shows the panel's status and reason texts, to tell why the data
        ' never became ready.
        Assert.True(Field(panel, "m_State").ToString() = "DataReady", panel.lblStatus.Text & " " & panel.lblStatusReason.Text)
        Assert.True(panel.btnImportData.Enabled)
        ' A non-empty preview grid shows that the data was actually read, not just that the state
        ' was set.
        Assert.True(panel.dgvDataTable.Rows.Count > 0)

        panel.txtDataName.Text = dataName
        Click(panel, "btnImportData_Click")
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' A successful import hides the panel, and the new entry becomes the main form's current
        ' entry, which is how it is found next.
        Assert.False(form.PanelIsVisible(panel))
        Dim entry As clsDPExternalDataSource = Database_GetExternalDataSourceEntryForID(form.CurrentExternalDataSourceID, Nothing)
        Assert.NotNull(entry)
        Assert.Equal(dataName, entry.DisplayName)
        ' DataAvailable means the data was stored; the name is checked too, so a stale current
        ' entry cannot pass.
        Assert.Equal(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable, entry.State)
        Return entry
    End Function

    ''' <summary>Runs the panel's timer until its analysis thread is idle in a state that waits
    ''' for the user (between the fast and the row-by-row load the thread is still busy).</summary>
    Private Shared Sub WaitUntilSettled(panel As ctlDPPanel_ImportData)
        ' The states in which the panel waits for the user, including the refusal and failure
        ' states, so tests of unreadable files also settle.
        Dim waiting() As String = {"DataReady", "File_NoDataSelected", "File_DataNotFound", "File_FormatNotValid", "Database_SettingsNeeded",
                                   "Database_ConnectionTested", "Database_ConnectionFailed", "Database_DataAccessNotEnabled", "InternalError"}
        ' The limit is measured in UTC time. At a 100 ms sleep, that allows about 1200 passes.
        Dim deadline As Date = Date.UtcNow.AddSeconds(120)
        Do
            ' Pending messages are processed first, so that work the analysis thread posted back
            ' to the panel is handled.
            Application.DoEvents()
            panel.HandleTimer()
            ' The private thread check is found through reflection. Both conditions must hold,
            ' because the state can look settled while the thread is still busy.
            Dim busy As Boolean = CBool(panel.GetType().GetMethod("DataAnalysisThread_IsInUse", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(panel, Nothing))
            If Not busy AndAlso waiting.Contains(Field(panel, "m_State").ToString()) Then
                ' One more timer pass after settling, before callers read the panel's labels and
                ' buttons.
                panel.HandleTimer()
                Return
            End If
            Threading.Thread.Sleep(100)
        Loop While Date.UtcNow < deadline
        ' The failure message includes the last state and its reason.
        Assert.Fail("The import did not settle: " & Field(panel, "m_State").ToString() & " " & panel.lblStatusReason.Text)
    End Sub

    Private Shared Function StoredData(entry As clsDPExternalDataSource) As DataTable
        ' The data is read back through the program's own export query for the entry, so the tests
        ' see what the program would export.
        Dim table As DataTable = g_DBAccess.GetDataTable(clsDPExternalDataSource.QueryStringForDataTableExport(entry))
        Assert.NotNull(table)
        Return table
    End Function

    Private Shared Function ColumnNames(table As DataTable) As String()
        ' The names keep the table's column order, so the array assertions also check order.
        Return table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
    End Function

    Private Shared Function ShowPanel(Of T As ctlDPPanel)(panelType As ctlDPPanel.PanelTypeEnum) As T
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        Dim message As String = ""
        ' On failure, ChangeDisplay fills in the message, which then appears in the assertion.
        Assert.True(form.ChangeDisplay(panelType, , , , message, True), message)
        ' The form keeps its panels in a private array indexed by the panel type's value; the cast
        ' fails if the panel there is not of type T.
        Dim panels As Array = CType(Field(form, "m_Panel"), Array)
        Return CType(panels.GetValue(CInt(panelType)), T)
    End Function

#End Region

End Class
