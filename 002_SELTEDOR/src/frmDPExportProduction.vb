' Exports the rows produced by a production definition's output query to one of three targets: a
' new table in a chosen database, a CSV file, or a new Excel worksheet. Load enables the export
' controls and fills the database list only when a definition was supplied. The radio buttons then
' reshape the name fields through UpdateControls. The Export button opens a connection, builds the
' query and hands it to one HandleExport_ routine. The form closes before any failure is reported.
Imports System.Reflection

Friend Class frmDPExportProduction

#Region " Constants and Members "

    ' Constants
    Private Const OVERTIME_WIDTH As Integer = 15
    Private Const OVERTIME_HEIGHT As Integer = 15
    Private Const HISTOGRAM_WIDTH As Integer = 6
    Private Const HISTOGRAM_HEIGHT As Integer = 10

    ' Members
    Private m_ProductionDefinition As clsDPProductionDefinition = Nothing
    ''' <summary>
    ''' Passed unchanged to OutputQuery when the export query is built.
    ''' </summary>
    Private m_ExternalDataSourceID As Integer = 0

#End Region

#Region " Constructors "
    Public Sub New(ByRef def As clsDPProductionDefinition, ByVal externalDataSourceID As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_ProductionDefinition = def
        m_ExternalDataSourceID = externalDataSourceID

    End Sub
#End Region

#Region " Event Handlers "

    Private Sub frmDPExportProduction_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' With no definition, every export control stays disabled, so the export path that
        ' dereferences m_ProductionDefinition can never be reached from the UI.
        If m_ProductionDefinition IsNot Nothing Then
            grpExportSelection.Enabled = True
            chkIncludeInputs.Enabled = True
            btnExport.Enabled = True
            UpdateDatabaseNameCombo()
            UpdateControls()
        Else
            grpExportSelection.Enabled = False
            chkIncludeInputs.Enabled = False
            btnExport.Enabled = False
        End If

    End Sub

    Private Sub rdoDatabase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoDatabase.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub rdoExcel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoExcel.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub rdoCSVFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCSVFile.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub UpdateControls()

        ' Only a database export uses the database combo. The name box serves as the table name
        ' for a database and as the file path for CSV. Excel takes no name, so both are disabled
        ' for it.
        lblDatabaseName.Enabled = rdoDatabase.Checked
        cboDatabaseName.Enabled = rdoDatabase.Checked
        If rdoCSVFile.Checked Then
            lblExportName.Text = "File Name:"
            ' In CSV mode the text box shrinks to leave room for the browse button plus a 6-pixel
            ' gap; with a 200-pixel combo and a 30-pixel button it becomes 164 pixels wide.
            txtExportName.Width = cboDatabaseName.Width - (btnFileSelection.Width + 6)
        Else
            lblExportName.Text = "Table Name:"
            txtExportName.Width = cboDatabaseName.Width
        End If
        lblExportName.Enabled = rdoDatabase.Checked Or rdoCSVFile.Checked
        txtExportName.Enabled = rdoDatabase.Checked Or rdoCSVFile.Checked
        btnFileSelection.Enabled = rdoCSVFile.Checked
        btnFileSelection.Visible = rdoCSVFile.Checked

    End Sub

    Private Sub btnFileSelection_Click(sender As Object, e As EventArgs) Handles btnFileSelection.Click

        Dim fd As New SaveFileDialog()
        fd.Filter = "CSV File|*.csv"
        fd.Title = "Export Production Data"
        ' The dialog opens on the current text, and the box is then overwritten with the dialog's
        ' FileName without checking the dialog result.
        fd.FileName = txtExportName.Text
        fd.ShowDialog()
        txtExportName.Text = fd.FileName

    End Sub

    ''' <summary>
    ''' Rebuilds the database list from g_DBAccess and tries to keep the earlier choice. Returns
    ''' False only when the list cannot be fetched. An empty list leaves the combo disabled.
    ''' </summary>
    Private Function UpdateDatabaseNameCombo() As Boolean

        Dim retval As Boolean = True

        ' Remember selection
        Dim prevSelection As String = cboDatabaseName.SelectedText

        ' Clear existing list
        cboDatabaseName.Items.Clear()

        Dim database_List As List(Of String) = Nothing
        If (g_DBAccess.DatabaseListForServer(database_List, "")) Then

            For Each database As String In database_List

                ' Add to combo box
                cboDatabaseName.Items.Add(database)

            Next

            If (cboDatabaseName.Items.Count > 0) Then

                ' Enabled
                cboDatabaseName.Enabled = True

                ' Maintain previously selected index
                If ((prevSelection <> "") AndAlso cboDatabaseName.Items.Contains(prevSelection)) Then
                    cboDatabaseName.SelectedText = prevSelection
                Else
                    cboDatabaseName.SelectedIndex = 0
                End If

            Else

                ' None
                cboDatabaseName.Enabled = False

            End If

        Else

            retval = False

        End If

        Return retval

    End Function

    ''' <summary>
    ''' Runs the whole export and reports the result. Failures inside the handlers are reported by
    ''' the handlers themselves, and then a second time here with a short "HandleExport_... failed."
    ''' text.
    ''' </summary>
    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click

        Dim retval As Boolean = True
        Dim message As String = ""

        Me.Cursor = Cursors.WaitCursor

        Try

            ' Get connection to database
            Dim connection_db As clsDPDatabaseConnectionWrapper = Nothing
            Dim connection_db_existingConnection As Boolean = False
            ' The flag filled in here is given back to Database_CloseConnectionIfNeeded in the
            ' inner Finally, so the close step runs whether the export succeeds, fails or throws.
            If (Database_OpenConnectionIfNeeded(connection_db,
                                                connection_db_existingConnection,
                                                True,
                                                True,
                                                "",
                                                0)) Then

                Try

                    ' Get query
                    Dim query As String = m_ProductionDefinition.OutputQuery(m_ExternalDataSourceID, chkIncludeInputs.Checked, False, connection_db)
                    ' An empty query is treated as failure, and no export is attempted.
                    If (query <> "") Then

                        ' A database export runs the query on the server and never loads the rows
                        ' here. The file and Excel exports first pull the full result into a
                        ' DataTable.
                        If (rdoDatabase.Checked = True) Then

                            ' Database export
                            If (HandleExport_Database(query, connection_db) = False) Then
                                retval = False
                                message = "HandleExport_Database failed."
                            End If

                        Else

                            ' Get data table
                            Dim dtab As DataTable = g_DBAccess.GetDataTable(query, connection_db)
                            If (dtab IsNot Nothing) Then

                                If (rdoCSVFile.Checked = True) Then

                                    ' CSV file export
                                    If (HandleExport_CSVFile(dtab) = False) Then
                                        retval = False
                                        message = "HandleExport_CSVFile failed."
                                    End If

                                ElseIf (rdoExcel.Checked = True) Then

                                    ' Excel export
                                    If (HandleExport_Excel(dtab) = False) Then
                                        retval = False
                                        message = "HandleExport_Excel failed."
                                    End If

                                Else

                                    retval = False
                                    message = "No radio checked."

                                End If

                            Else

                                retval = False
                                message = "Could not get data table."

                            End If

                        End If

                    Else

                        retval = False
                        message = "Could not get query."

                    End If

                Catch ex As Exception

                    retval = False
                    message = clsDPMessage.GenerateExceptionMessageText(ex,
                                                                        MethodBase.GetCurrentMethod(),
                                                                        "connection",
                                                                        "")

                Finally

                    Database_CloseConnectionIfNeeded(connection_db,
                                                     connection_db_existingConnection,
                                                     True)

                End Try

            Else

                retval = False
                message = "Could not get connection."

            End If

        Catch ex As Exception

            retval = False
            message = clsDPMessage.GenerateExceptionMessageText(ex,
                                                                MethodBase.GetCurrentMethod(),
                                                                "",
                                                                "")

        Finally

            Me.Cursor = Cursors.Default

        End Try

        ' The form closes before the failure message is built, so any message appears after the
        ' dialog is gone.
        Me.Close()

        General_GenerateFailMessage(retval,
                                    MethodBase.GetCurrentMethod(), message, "")

    End Sub

    Protected Function HandleExport_CSVFile(ByRef dtable As DataTable) As Boolean

        Dim retval As Boolean = True
        Dim message As String = ""

        retval = FileSystem_WriteDataTableToCSVFile(dtable,
                                                    txtExportName.Text,
                                                    message,
                                                    False,
                                                    True)

        General_GenerateFailMessage(retval,
                                    MethodBase.GetCurrentMethod(), message, "")

        Return retval

    End Function

    ''' <summary>
    ''' Turns the SELECT into a SELECT ... INTO by inserting the target before the first
    ''' case-sensitive "FROM". For example, "SELECT a FROM t" with database Prod and table Out
    ''' becomes "SELECT a  INTO [Prod].dbo.[Out] FROM t". A query with no "FROM" fails without
    ''' touching the database.
    ''' </summary>
    Protected Function HandleExport_Database(query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim retval As Boolean = True
        Dim message As String = ""

        Dim indexOfFrom As Integer = query.IndexOf("FROM")
        If (indexOfFrom > -1) Then
            ' Each "]" in the names is doubled, so a name such as a]b stays inside its brackets as
            ' [a]]b].
            query = query.Substring(0, indexOfFrom) + " INTO [" + cboDatabaseName.Text.Replace("]", "]]") + "].dbo.[" + txtExportName.Text.Replace("]", "]]") + "] " + query.Substring(indexOfFrom)
        Else
            retval = False
        End If

        If (retval = True) Then
            Dim rowsAffected As Long = 0
            ' The connection from btnExport_Click is reused, so the statement runs in the same
            ' session that built the query. The count of affected rows is received but not used.
            retval = g_DBAccess.ExecuteSQL(query,
                                           message,
                                           connection,
                                           True,
                                           30,
                                           False,
                                           False,
                                           rowsAffected)
        End If

        General_GenerateFailMessage(retval,
                                    MethodBase.GetCurrentMethod(), message, "")

        Return retval

    End Function

    ''' <summary>
    ''' Writes the DataTable, headers included, into a new sheet named after the definition. If the
    ''' sheet cannot be added or filled, a "Not Available" placeholder goes in cell 1,1.
    ''' XLReportFinish is called whenever XLReportStart succeeded.
    ''' </summary>
    Protected Function HandleExport_Excel(ByRef dtable As DataTable) As Boolean

        Dim retval As Boolean = True
        Dim message As String = ""

        Dim xlAppObj As Object = Nothing
        Dim xlWrkbkObj As Object = Nothing
        If (XLReportStart(xlAppObj, xlWrkbkObj, message, True)) Then

            ' Add sheet
            Dim xlWrksheetObj As Object = XLAddSheet(xlWrkbkObj)
            If (xlWrksheetObj IsNot Nothing) Then

                ' calculations name limited to 31 characters
                Dim sheetName As String = m_ProductionDefinition.Name
                ' Excel sheet names are limited to 31 characters. A long name is first cut at its
                ' last " Model", then hard-truncated. For example, "Quarterly Throughput Forecast
                ' Model A2" (38 characters) becomes "Quarterly Throughput Forecast" (29). The test
                ' against zero leaves a name that begins with " Model" for plain truncation.
                If (sheetName.Length > 31) Then
                    Dim indexOfModel As Integer = sheetName.LastIndexOf(" Model")
                    If (indexOfModel > 0) Then
                        sheetName = sheetName.Substring(0, indexOfModel)
                    End If
                    If (sheetName.Length > 31) Then
                        sheetName = sheetName.Substring(0, 31)
                    End If
                End If
                ' The worksheet is a late-bound object, so Name is resolved at run time.
                xlWrksheetObj.Name = sheetName

                ' Fill with data table
                If (XLFillCellsFromDataTable(xlWrksheetObj, dtable, 1, 1, True, True, False) = False) Then
                    retval = False
                End If

            Else

                retval = False

            End If

            If (retval = False) Then
                XLFillCell("Not Available", xlWrksheetObj, 1, 1)
            End If

            ' A failure to finish overrides an earlier success and replaces any message set before
            ' it.
            If (XLReportFinish(xlAppObj, xlWrkbkObj, "", True) = False) Then
                retval = False
                message = "Could not close report."
            End If

        Else

            retval = False
            message = "XLReportStart failed."

        End If

        General_GenerateFailMessage(retval,
                                    MethodBase.GetCurrentMethod(), message, "")

        Return retval

    End Function
#End Region

End Class
