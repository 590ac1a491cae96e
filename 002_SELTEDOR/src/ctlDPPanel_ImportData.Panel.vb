' Drives a panel that imports external data from a text file, an Excel workbook or a SQL Server
' table into a new external data source entry. Each user selection writes its settings into
' m_ExternalDataSource and calls RequestDataAnalysis, which sets an ImportStateEnum state and
' starts a background analysis thread. If a thread is still running, it only asks that thread to
' stop and records a PendingStop state. HandleTimer, on the main thread, applies the control and
' status updates recorded off that thread, restarts stopped runs and moves LoadingDisplay on to
' DataReady. Importing keeps the entry and returns to the calling panel; cancelling stops the
' thread and deletes the entry.
Partial Friend Class ctlDPPanel_ImportData
    Inherits ctlDPPanel

#Region "Constants"

#End Region

#Region "Attributes - General"

#End Region

#Region "Enumerations"

    ''' <summary>
    ''' UpdateStateControls indexes this array and ImportStateEnumCanRetry by m_State, so each array
    ''' holds 23 entries in enum order. A new state needs an entry at the same position in both
    ''' arrays, or the wrong text shows or the index runs out of range.
    ''' </summary>
    Public Shared ImportStateEnumString() As String = { _
        "Select the file to import.", "File not found.", "Detecting format...", "Detecting format...", _
        "Updating format...", "Updating format...", "Data format not valid.", "Select the database table to import.", _
        "Locating servers...", "Testing connection...", "Testing connection...", "Connection tested.", _
        "Connection failed.", "Data access not enabled on server.", "Loading data...", "Loading data...", _
        "Loading data...", "Converting data...", "Loading data row by row...", "Loading display...", _
        "Data ready to import.", "Data imported.", "Import failed."}
    ' Retry is offered where the same selection can succeed on a second try.
    Public Shared ImportStateEnumCanRetry() As Boolean = { _
        False, True, False, False, False, False, True, False, False, False, False, False, _
        True, True, False, False, False, False, False, False, False, False, True}

#End Region

#Region "Panel Launching Methods"

    Public Overrides Function PanelReturnsToStack() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base result is kept, and errorMessage names the first of the two local steps that
    ''' failed; UpdateStateControls runs only when InitializeDataControls succeeds.
    ''' </summary>
    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = MyBase.InitializeResources(container, errorMessage, connection)

        ' The grid wrapper must exist before any selection handler runs, because
        ' HandleNewSourceSelection, HandleNewFileSelection and HandleNewTableSelection all call
        ' Clear on it.
        m_GridWrapper_DataTable = New clsDPDataGridViewWrapper(dgvDataTable, False, Nothing)
        If Not InitializeDataControls() Then
            success = False
            errorMessage = "InitializeDataControls failed."
        ElseIf Not UpdateStateControls() Then
            success = False
            errorMessage = "UpdateStateControls failed."
        End If

        Return success
    End Function

    ''' <summary>
    ''' Each time the panel is shown without a source in progress, a new import starts from the
    ''' source the radio buttons show.
    ''' </summary>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = MyBase.UpdateContext(connection)

        If PanelIsVisible() Then
            If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ImportData, frmDPMain.InfoBoxLocationEnum.TopRight) Then success = False
            ' A Nothing source means no import is in progress. If the path box held text, clearing
            ' it raises TextChanged, which already runs HandleNewFileSelection and creates the
            ' entry; the call below then reuses that entry.
            If m_ExternalDataSource Is Nothing Then
                txtFileLocation.Text = ""
                If Not HandleNewSourceSelection() Then success = False
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' The analysis thread only records its changes; the controls follow them here, on the main
    ''' thread. A run stopped for a new request is restarted once the old thread has ended.
    ''' </summary>
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = MyBase.HandleTimer(connection)

        Try
            If PanelIsVisible() Then

                ' The pending flags are set when UpdateStateControls or SetStatus run off the main
                ' thread. The state text goes first, so a queued status on the next line replaces
                ' it in the same tick.
                If m_PendingStateControlUpdate AndAlso Not UpdateStateControls() Then success = False
                If m_PendingStatusUpdate <> "" AndAlso Not SetStatus(m_PendingStatusUpdate) Then success = False
                ' UpdateDataControls clears its flag only when it gets past its assignments, so an
                ' update that throws is tried again on each tick.
                If m_PendingDataControlUpdate AndAlso m_ExternalDataSource IsNot Nothing AndAlso Not UpdateDataControls() Then success = False

                ' A PendingStop state waits until the old thread is no longer in use.
                ' RequestDataAnalysis then takes its idle branch, sets the matching running state
                ' and starts a new thread. The database and loading states are only set for the
                ' database source, where forAutodetect is not read; only format updating restarts
                ' with False.
                Select Case m_State
                    Case ImportStateEnum.File_AutodetectingFormatPendingStop, ImportStateEnum.Database_AutotestingConnectionPendingStop, ImportStateEnum.LoadingDataPendingStop
                        If Not DataAnalysisThread_IsInUse() AndAlso Not RequestDataAnalysis(True) Then success = False
                    Case ImportStateEnum.File_UpdatingFormatPendingStop
                        If Not DataAnalysisThread_IsInUse() AndAlso Not RequestDataAnalysis(False) Then success = False
                    Case ImportStateEnum.Database_ConnectionTested
                        ' The databases of a newly tested server are listed once.
                        If cboDatabaseName.Items.Count = 0 AndAlso Not UpdateDatabaseNameCombo(g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_DATABASE)) Then
                            SetState(ImportStateEnum.Database_ConnectionFailed, "Could not list the databases of the server.")
                        End If
                    Case ImportStateEnum.LoadingData, ImportStateEnum.ConvertingData, ImportStateEnum.LoadingData_Slow
                        ' A negative progress means the amount is not known.
                        prgLoadData.Visible = (m_ImportProgress >= 0)
                        ' The fraction is clamped to 0..1 and scaled by Maximum. With Maximum 100,
                        ' a progress of 0.35 gives 35, 1.7 gives 100, and -1 gives 0 with the bar
                        ' hidden.
                        prgLoadData.Value = CInt(Math.Min(Math.Max(m_ImportProgress, 0), 1) * prgLoadData.Maximum)
                    Case ImportStateEnum.LoadingDisplay
                        ' The grid shows the loaded table through the display query. Only on
                        ' success does the state become DataReady, which is the one state that
                        ' enables the import button.
                        If m_GridWrapper_DataTable.SetQuery(clsDPExternalDataSource.QueryStringForDataTableDisplay(m_ExternalDataSource), connection, True, False) Then
                            SetState(ImportStateEnum.DataReady)
                        Else
                            SetState(ImportStateEnum.InternalError, "Could not display the loaded data.")
                        End If
                End Select

            End If
        Catch ex As Exception
            ' Any exception fails only this tick; GenerateFailMessage below reports it, and the
            ' next tick runs again.
            success = False
        End Try

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())

        Return success
    End Function

    Public Overrides Function ExitingCurrentPanel() As Boolean
        ' Leaving the panel by any route does the same cleanup as the cancel button.
        Return HandleCancel()
    End Function

    Public Overrides Sub RequestCurrentDisplayClose()
        ' Closing is routed through the cancel button, so a close also runs HandleCancel and the
        ' return to the previous panel.
        btnCancel.PerformClick()
    End Sub

    Public Overrides Function ReleaseResources() As Boolean
        ' And, not AndAlso, so all three steps run even when an earlier one fails. Unlike
        ' HandleCancel, this does not delete the stored entry.
        Return MyBase.ReleaseResources() And DataAnalysisThread_Stop() And ReleaseExternalDataSource()
    End Function

    ''' <summary>
    ''' Stops the analysis and removes the entry and table of data that was not imported.
    ''' </summary>
    Protected Function HandleCancel() As Boolean

        ' DataAnalysisThread_Stop only requests the stop and does not wait. The result returned
        ' comes only from ReleaseExternalDataSource.
        DataAnalysisThread_Stop()
        If m_ExternalDataSource IsNot Nothing Then m_ExternalDataSource.Storage_Delete("", Nothing, Nothing)

        Return ReleaseExternalDataSource()
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' The panel stays open when the release fails, which can only happen when dropping the
        ' linked server fails.
        If HandleCancel() Then
            ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' The loaded data becomes available to projects under the name shown, and the panel that
    ''' opened this one is shown again with the new data selected.
    ''' </summary>
    Private Sub btnImportData_Click(sender As Object, e As EventArgs) Handles btnImportData.Click

        ' AndAlso stops at the first setter that fails. The entry becomes DataAvailable only after
        ' its name and sequential flag are set; on failure the message is shown and the source
        ' stays in place.
        If m_ExternalDataSource.SetDisplayName(txtDataName.Text) AndAlso m_ExternalDataSource.SetDataIsSequential(chkDataIsSequential.Checked) _
            AndAlso m_ExternalDataSource.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable) AndAlso SetState(ImportStateEnum.DataImported) Then

            ' Only database imports save their settings. InitializeDatabaseControls reads them
            ' back, and the saved database and table are preselected by UpdateDatabaseNameCombo
            ' and cboDatabaseName_SelectedIndexChanged. The password goes through Encrypt here and
            ' Decrypt there with the same second argument, so the two calls must change together.
            If m_ImportSource = ImportSourceEnum.SQLServerDatabase Then
                g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_SERVER) = m_ExternalDataSource.Database_Server
                g_DBAccess.GlobalStateAsLong(GLOBALSTATE_LASTDBIMPORT_AUTH) = cboAuthentication.SelectedIndex
                g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_USERNAME) = txtLogin.Text
                g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_PASSWORD) = Encrypt(txtPassword.Text, "PASSWORD")
                g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_DATABASE) = m_ExternalDataSource.Database_Name
                g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_TABLE) = m_ExternalDataSource.Database_Table
            End If

            ' The ID is read before the release, because ReleaseExternalDataSource sets
            ' m_ExternalDataSource to Nothing; the stored entry itself is kept.
            CurrentExternalDataSourceID = m_ExternalDataSource.ID
            ReleaseExternalDataSource()
            ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
        Else
            GenerateFailMessage(False, System.Reflection.MethodBase.GetCurrentMethod())
        End If

    End Sub

    Private Sub btnRetryImport_Click(sender As Object, e As EventArgs) Handles btnRetryImport.Click

        ' The current selection is handled again from the start.
        If m_ImportSource = ImportSourceEnum.SQLServerDatabase Then
            HandleNewTableSelection()
        Else
            HandleNewFileSelection()
        End If

    End Sub

#End Region

#Region "EventHandlers - Source"

    Private Sub rdoSource_CheckedChanged(sender As Object, e As EventArgs) Handles rdoTextFile.CheckedChanged, rdoExcel.CheckedChanged, rdoDatabaseTable.CheckedChanged

        ' The button being cleared raises the event too; only the one checked acts. The designer's
        ' check arrives before the panel is shown, and UpdateContext handles it then.
        If DirectCast(sender, RadioButton).Checked AndAlso PanelIsVisible() Then HandleNewSourceSelection()

    End Sub

    ''' <summary>
    ''' Maps the checked radio button to m_ImportSource, shows the matching group and starts the new
    ''' source. InitializeDatabaseControls runs before m_ImportSource becomes the database source,
    ''' so the SelectedIndexChanged it raises on cboAuthentication, when coming from a file source,
    ''' only updates enabled states. The server is then handled once by the explicit call below.
    ''' </summary>
    Private Function HandleNewSourceSelection() As Boolean

        If rdoDatabaseTable.Checked Then
            InitializeDatabaseControls()
            m_ImportSource = ImportSourceEnum.SQLServerDatabase
        ElseIf rdoExcel.Checked Then
            m_ImportSource = ImportSourceEnum.ExcelFile
        Else
            m_ImportSource = ImportSourceEnum.TextFile
        End If

        grpDatabaseImport.Visible = rdoDatabaseTable.Checked
        grpFileImport.Visible = Not rdoDatabaseTable.Checked
        chkFileLocationCurrent.Visible = rdoExcel.Checked
        ' Setting Checked to False raises that box's CheckedChanged, which re-enables the path
        ' controls and runs HandleNewFileSelection. A text source with the box still checked would
        ' make HandleNewFileSelection return False.
        If rdoTextFile.Checked Then chkFileLocationCurrent.Checked = False
        m_GridWrapper_DataTable.Clear()

        If rdoDatabaseTable.Checked Then
            ' Nothing is loaded yet for a database source. DatabaseServer_Changed clears both
            ' lists and runs HandleNewServerSelection, whose result is not passed back here.
            DatabaseServer_Changed(Nothing, Nothing)
            HandleNewSourceSelection = True
        Else
            HandleNewSourceSelection = HandleNewFileSelection()
        End If

    End Function

#End Region

#Region "Subroutines"

    ''' <summary>
    ''' Drops the linked server only when this panel created it. If the drop fails, the state stays
    ''' Created so a later release tries again. m_ExternalDataSource is cleared in every case, so
    ''' the next selection creates a new entry.
    ''' </summary>
    Private Function ReleaseExternalDataSource() As Boolean

        ReleaseExternalDataSource = True

        If m_LinkedServer_ServerState = LinkedServerStateEnum.Created Then

            If Not (Database_LinkedServers_DropServer(m_LinkedServer_ConnectedName, "", Nothing)) Then
                ReleaseExternalDataSource = False
            Else
                m_LinkedServer_ServerState = LinkedServerStateEnum.None
            End If

        End If

        m_ExternalDataSource = Nothing

    End Function

    Private Function SetState(ByVal value As ImportStateEnum, Optional ByVal reason As String = "") As Boolean

        SetState = True

        ' Setting the current state again does nothing: the status is not redrawn and the start
        ' time is not reset.
        If m_State <> value Then
            m_State = value
            ' InternalError without a reason keeps the reason already shown. Every other state
            ' replaces the reason, even with "", so stale reasons disappear.
            If (value <> ImportStateEnum.InternalError) OrElse (reason <> "") Then
                m_StateReason = reason
            End If
            m_StateStartUTCTime = Date.UtcNow
            ' Off the main thread this only flags the update for HandleTimer and returns True.
            SetState = UpdateStateControls()
        End If

    End Function

    Private Function ClearStatus() As Boolean

        ClearStatus = SetStatus("")

    End Function

    ''' <summary>
    ''' Shows the status text, and the reason line only when a reason is given. Off the main thread
    ''' only the text is recorded, and HandleTimer later shows it with no reason line.
    ''' </summary>
    Private Function SetStatus(ByVal value As String, Optional ByVal reason As String = "") As Boolean

        SetStatus = True

        If IsMainThread(0) = True Then

            If value = "" Then
                lblStatus.Visible = False
                lblStatusReason.Visible = False
            Else
                lblStatus.Visible = True
                If reason <> "" Then
                    lblStatusReason.Visible = True
                    lblStatusReason.Text = reason
                Else
                    lblStatusReason.Visible = False
                End If
            End If
            lblStatus.Text = value

            ' The queue is cleared only when it holds this same text. A different queued text
            ' stays and replaces this one on the next timer tick.
            If m_PendingStatusUpdate = value Then m_PendingStatusUpdate = ""
        Else
            m_PendingStatusUpdate = value
        End If

    End Function

    ''' <summary>
    ''' Every control's enabled or visible state is derived here from m_State and m_ImportSource
    ''' alone, so a state change is enough to refresh the panel.
    ''' </summary>
    Private Function UpdateStateControls() As Boolean

        UpdateStateControls = True

        If IsMainThread() = True Then

            SetStatus(ImportStateEnumString(m_State), m_StateReason)

            btnRetryImport.Visible = ImportStateEnumCanRetry(m_State)

            ' This relies on the enum order: only states declared after File_DataNotFound enable the
            ' format group.
            grpFormat.Enabled = (m_State > ImportStateEnum.File_DataNotFound)
            grpDataView.Enabled = (m_State = ImportStateEnum.DataReady)

            btnImportData.Enabled = (m_State = ImportStateEnum.DataReady)
            chkDataIsSequential.Enabled = (m_State = ImportStateEnum.DataReady)

            ' File selection is blocked while formats are detected or updated, including their
            ' PendingStop states. This overrides the enabling done by
            ' chkFileLocationCurrent_CheckedChanged on the next state change.
            btnFileSelection.Enabled = (m_State <> ImportStateEnum.File_AutodetectingFormat) AndAlso (m_State <> ImportStateEnum.File_AutodetectingFormatPendingStop) AndAlso (m_State <> ImportStateEnum.File_UpdatingFormat) AndAlso (m_State <> ImportStateEnum.File_UpdatingFormatPendingStop)

            ' Each state change hides the bar; HandleTimer shows it again while one of the loading
            ' states is current.
            prgLoadData.Visible = False

            ' The link to settings appears only for a text file whose path's computer differs from
            ' the database server's computer; the g_DBAccess check comes first so that
            ' ServerComputer is never read from Nothing.
            lblUpdateImportDirectory.Visible = (m_ImportSource = ImportSourceEnum.TextFile) AndAlso (txtFileLocation.Text <> "") AndAlso (g_DBAccess IsNot Nothing) AndAlso (FileSystem_ComputerNameOfPath(txtFileLocation.Text) <> g_DBAccess.ServerComputer)

            m_PendingStateControlUpdate = False

        Else
            m_PendingStateControlUpdate = True
        End If

    End Function

#End Region

#Region "EventHandlers - File"

    Private Sub btnFileSelection_Click(sender As Object, e As EventArgs) Handles btnFileSelection.Click

        Dim FileDialog As OpenFileDialog

        FileDialog = New OpenFileDialog
        FileDialog.CheckFileExists = True
        FileDialog.CheckPathExists = True
        If (m_ImportSource = ImportSourceEnum.ExcelFile) Then
            FileDialog.Filter = "Excel files (*.xlsx;*.xls)|*.xlsx;*.xls|All files (*.*)|*.*"
        Else
            FileDialog.Filter = "Text files (*.csv;*.txt)|*.csv;*.txt;*.data|All files (*.*)|*.*"
        End If
        FileDialog.FilterIndex = 1
        ' The dialog starts in the folder saved by the last successful pick, or in My Documents
        ' when no folder is saved.
        FileDialog.InitialDirectory = GetComputerSetting("Last Import Folder", Microsoft.VisualBasic.FileIO.SpecialDirectories.MyDocuments, False, True)
        FileDialog.Multiselect = False
        FileDialog.Title = "Select File To Import"

        If FileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Setting the path raises TextChanged, which starts handling the new file. Cancelling
            ' the dialog changes nothing and saves no folder.
            txtFileLocation.Text = FileDialog.FileName
            chkFileLocationCurrent.Checked = False
            SetComputerSetting("Last Import Folder", FileSystem_ExtractFilePathFromFileName(FileDialog.FileName), False)
        End If

    End Sub

    Private Sub chkFileLocationCurrent_CheckedChanged(sender As Object, e As EventArgs) Handles chkFileLocationCurrent.CheckedChanged

        ' Checked means the active workbook is used, so the path controls are disabled; either way
        ' the selection is handled again.
        txtFileLocation.Enabled = Not (chkFileLocationCurrent.Checked)
        btnFileSelection.Enabled = Not (chkFileLocationCurrent.Checked)

        Call HandleNewFileSelection()

    End Sub

    Private Sub txtFileLocation_TextChanged(sender As Object, e As EventArgs) Handles txtFileLocation.TextChanged

        ' Every edit of the path, each keystroke included, restarts selection handling and its
        ' existence check.
        Call HandleNewFileSelection()

    End Sub

#End Region

#Region "EventHandlers - Changing Data Source Link"

    Private Sub lblUpdateImportDirectory_Click(sender As Object, e As EventArgs) Handles lblUpdateImportDirectory.Click

        Call ChangeDisplay(PanelTypeEnum.ManageSettings, 0, 0, 0)

    End Sub

#End Region

#Region "EventHandlers - Changing Format"

    ''' <summary>
    ''' Setting each SelectedIndex raises that combo's change handler, which does nothing unless an
    ''' entry exists. The function has no failing path and returns True.
    ''' </summary>
    Public Function InitializeDataControls() As Boolean

        InitializeDataControls = True

        'Column Delimiter

        cboColumnDelimiter.Items.Clear()
        ' Every enum value from Comma to Space is added in enum order, so SelectedIndex 0 is
        ' Comma.
        For DelimiterIndex As StandardColumnDelimitersEnum = StandardColumnDelimitersEnum.Comma To StandardColumnDelimitersEnum.Space
            cboColumnDelimiter.Items.Add(StandardColumnDelimitersEnumDisplayString(DelimiterIndex))
        Next DelimiterIndex
        cboColumnDelimiter.SelectedIndex = 0

        ' Decimal Character

        cboDecimalSymbol.Items.Clear()
        ' As with delimiters, items follow enum order from Period to Comma, so index 0 is Period.
        For SymbolIndex As StandardDecimalSymbolsEnum = StandardDecimalSymbolsEnum.Period To StandardDecimalSymbolsEnum.Comma
            cboDecimalSymbol.Items.Add(StandardDecimalSymbolsEnumDisplayString(SymbolIndex))
        Next SymbolIndex
        cboDecimalSymbol.SelectedIndex = 0

        'Date and Time formats

        cboDateFormat.Items.Clear()
        For Each FormatString As String In StandardDateFormats
            cboDateFormat.Items.Add(FormatString)
        Next
        cboDateFormat.SelectedIndex = 0

        cboTimeFormat.Items.Clear()
        For Each FormatString As String In StandardTimeFormats
            cboTimeFormat.Items.Add(FormatString)
        Next
        cboTimeFormat.SelectedIndex = 0

    End Function

    Private Function UpdateDataControls() As Boolean

        UpdateDataControls = True

        Dim Reason As String = ""

        If m_ExternalDataSource IsNot Nothing Then

            ' While this flag is set, the format handlers ignore their events. Copying values from
            ' the source into the controls therefore writes nothing back and starts no new
            ' analysis. Finally resets the flag even when an assignment throws.
            m_UpdatingDataControls = True

            Try

                ' A NumericUpDown throws when given a value outside its Minimum and Maximum. The
                ' exception is caught, and the pending flag stays set for the next tick.
                nudFirstRow.Value = m_ExternalDataSource.NonDatabase_FirstRow
                nudLastRow.Value = m_ExternalDataSource.NonDatabase_LastRow

                chkFirstRowHeaders.Checked = m_ExternalDataSource.NonDatabase_FirstRowHeaders

                chkDataIsSequential.Checked = m_ExternalDataSource.DataIsSequential

                ' The delimiter, decimal and date/time controls are filled only for text files;
                ' other sources keep whatever the controls last showed.
                If m_ImportSource = ImportSourceEnum.TextFile Then

                    cboColumnDelimiter.Text = m_ExternalDataSource.TextFile_ColumnSeparatorDisplayText
                    cboDecimalSymbol.Text = m_ExternalDataSource.TextFile_DecimalCharacterDisplayText

                    cboDateFormat.Text = m_ExternalDataSource.TextFile_DateFormat
                    cboTimeFormat.Text = m_ExternalDataSource.TextFile_TimeFormat
                    chkCombineDateTime.Checked = m_ExternalDataSource.TextFile_DateTimeCombined
                    ' The date/time box is checked only when a sample date exists. Its
                    ' CheckedChanged is not blocked by the updating flag, so it also runs
                    ' UpdateDateTimeControls.
                    chkDateTimeFormat.Checked = (m_ExternalDataSource.SampleDateString <> "")

                    If Not (UpdateDateTimeControls()) Then
                        UpdateDataControls = False
                        Reason = "UpdateDateTimeControls failed."
                    End If

                End If

                m_PendingDataControlUpdate = False

            Catch ex As Exception
                UpdateDataControls = False
                Reason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                m_UpdatingDataControls = False
            End Try

        Else
            UpdateDataControls = False
            Reason = "ExternalDataSource not set."
        End If

        Call GenerateFailMessage(UpdateDataControls, System.Reflection.MethodBase.GetCurrentMethod(), Reason)

    End Function

    ''' <summary>
    ''' Enables the date and time controls only while the date/time box is checked. The sample
    ''' labels appear only when the source holds a sample string.
    ''' </summary>
    Private Function UpdateDateTimeControls() As Boolean

        UpdateDateTimeControls = True

        If chkDateTimeFormat.Checked = True Then

            cboDateFormat.Enabled = True
            cboTimeFormat.Enabled = True
            chkCombineDateTime.Enabled = True

            lblSampleDateTimeLabel.Visible = (m_ExternalDataSource.SampleDateString <> "")
            lblSampleDateTime.Visible = (m_ExternalDataSource.SampleDateString <> "")
            lblSampleDateTime.Text = m_ExternalDataSource.SampleDateString

        Else
            chkDateTimeFormat.Checked = False

            cboDateFormat.Enabled = False
            cboTimeFormat.Enabled = False
            chkCombineDateTime.Enabled = False

            lblSampleDateTimeLabel.Visible = False
            lblSampleDateTime.Visible = False

        End If

    End Function

    ''' <summary>
    ''' Each format handler below follows one pattern: it writes the control's value into the
    ''' source, then requests a re-analysis. The guard skips events with no source, and events
    ''' raised by UpdateDataControls.
    ''' </summary>
    Private Sub cboColumnDelimiter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboColumnDelimiter.SelectedIndexChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetTextFile_ColumnSeparatorFromDisplayText(cboColumnDelimiter.Text, Nothing)
            Call HandleFormattingChange()

        End If

    End Sub

    Private Sub cboDecimalSymbol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDecimalSymbol.SelectedIndexChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetTextFile_DecimalCharacterFromDisplayText(cboDecimalSymbol.Text, Nothing)
            HandleFormattingChange()

        End If

    End Sub

    Private Sub nudFirstRow_ValueChanged(sender As Object, e As EventArgs) Handles nudFirstRow.ValueChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            ' The row number is passed as a first row that counts the header row.
            m_ExternalDataSource.SetNonDatabase_FirstRowIncludingHeader(CInt(nudFirstRow.Value), Nothing)
            HandleFormattingChange()

        End If

    End Sub

    Private Sub chkFirstRowHeaders_CheckedChanged(sender As Object, e As EventArgs) Handles chkFirstRowHeaders.CheckedChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetNonDatabase_FirstRowHeaders(chkFirstRowHeaders.Checked, Nothing)
            HandleFormattingChange()

        End If

    End Sub

    Private Sub nudLastRow_ValueChanged(sender As Object, e As EventArgs) Handles nudLastRow.ValueChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetNonDatabase_LastRow(CInt(nudLastRow.Value), Nothing)
            HandleFormattingChange()

        End If

    End Sub

    Private Sub cboDateFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDateFormat.SelectedIndexChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetTextFile_DateFormat(cboDateFormat.Text, Nothing)
            Call HandleFormattingChange()

        End If

    End Sub

    Private Sub cboTimeFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTimeFormat.SelectedIndexChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetTextFile_TimeFormat(cboTimeFormat.Text, Nothing)
            Call HandleFormattingChange()

        End If

    End Sub

    Private Sub chkCombineDateTime_CheckedChanged(sender As Object, e As EventArgs) Handles chkCombineDateTime.CheckedChanged

        If (m_ExternalDataSource IsNot Nothing) AndAlso (m_UpdatingDataControls = False) Then

            m_ExternalDataSource.SetTextFile_DateTimeCombined(chkCombineDateTime.Checked, Nothing)
            HandleFormattingChange()

        End If

    End Sub

    Private Sub chkDateTimeFormat_CheckedChanged(sender As Object, e As EventArgs) Handles chkDateTimeFormat.CheckedChanged

        ' Toggling date/time parsing only changes which controls are enabled; it neither changes
        ' the source nor starts an analysis.
        Call UpdateDateTimeControls()

    End Sub

    ''' <summary>
    ''' Passes forAutodetect False, so file sources take the UpdatingFormat states rather than
    ''' AutodetectingFormat.
    ''' </summary>
    Private Function HandleFormattingChange() As Boolean

        HandleFormattingChange = True

        If RequestDataAnalysis(False) = False Then
            HandleFormattingChange = False
        End If

    End Function

    Private Function HandleNewFileSelection() As Boolean

        ' Requires:  SetStatus
        '            DataAnalysisThread_Stop
        '            DataAnalysisThread_Start

        HandleNewFileSelection = True

        m_GridWrapper_DataTable.Clear()

        ' The entry is created and stored once per import; later selections reuse and overwrite
        ' it. A failed Storage_Add makes the result False, which skips the path branch and the
        ' analysis start.
        If m_ExternalDataSource Is Nothing Then
            m_ExternalDataSource = New clsDPExternalDataSource()
            m_ExternalDataSource.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.EntryCreated, Nothing)
            m_ExternalDataSource.SetImportingComputerName(FileSystem_GetComputerName(), Nothing)
            HandleNewFileSelection = m_ExternalDataSource.Storage_Add(Nothing, "")
        End If

        If HandleNewFileSelection AndAlso (chkFileLocationCurrent.Checked = False) Then

            Dim FilePath As String

            Dim ExternalDataSourceType As clsDPExternalDataSource.ExternalDataSourceTypeEnum
            Dim CouldExpandPath As Boolean

            Dim Network_Name As String

            FilePath = txtFileLocation.Text

            ExternalDataSourceType = clsDPExternalDataSource.ExternalDataSourceTypeEnum.LocalFile
            CouldExpandPath = False

            ' The length check guards Substring. A path such as \\srv\d\a.csv is kept as a network
            ' file. For any other path, a mapped network name replaces the stored path when one is
            ' found; otherwise the file stays local.
            If txtFileLocation.Text.Length > 2 Then
                ' Converted to UNC to handle mapped drive situations
                If txtFileLocation.Text.Substring(0, 2) = "\\" Then
                    ExternalDataSourceType = clsDPExternalDataSource.ExternalDataSourceTypeEnum.NetworkFile
                Else
                    Network_Name = FileSystem_NetworkNameOfPath(txtFileLocation.Text)
                    If Network_Name <> "" Then
                        FilePath = Network_Name
                        ExternalDataSourceType = clsDPExternalDataSource.ExternalDataSourceTypeEnum.NetworkFile
                    End If
                End If
            End If

            ' The stored path may be the network name, while txtFileLocation keeps the typed path;
            ' the existence check below uses the typed path.
            m_ExternalDataSource.SetType(ExternalDataSourceType, Nothing)
            m_ExternalDataSource.SetNonDatabase_SourceFilePath(FilePath, Nothing)
            ' The display name is rebuilt from the new source, replacing whatever was in the name
            ' box.
            m_ExternalDataSource.SetDisplayNameToDefault(False)
            txtDataName.Text = m_ExternalDataSource.DisplayName
        ElseIf m_ImportSource = ImportSourceEnum.ExcelFile Then

            Dim FilePath As String = ""
            Dim SheetName As String = ""
            Dim Network_Name As String

            m_ExternalDataSource.SetType(clsDPExternalDataSource.ExternalDataSourceTypeEnum.ExcelSpreadsheet, Nothing)

            ' XLGetActiveSheetInformation fills FilePath and SheetName by reference. When it
            ' fails, the placeholder path below is stored instead.
            If XLGetActiveSheetInformation(FilePath, SheetName, True) Then
                Network_Name = FileSystem_NetworkNameOfPath(FilePath)
                If Network_Name <> "" Then
                    m_ExternalDataSource.SetNonDatabase_SourceFilePath(Network_Name, Nothing)
                Else
                    m_ExternalDataSource.SetNonDatabase_SourceFilePath(FilePath, Nothing)
                End If
                txtDataName.Text = SheetName
            Else
                m_ExternalDataSource.SetNonDatabase_SourceFilePath("(Active Spreadsheet)", Nothing)
                txtDataName.Text = "Excel Data"
            End If

            m_ExternalDataSource.SetDisplayNameToDefault(False)
            txtDataName.Text = m_ExternalDataSource.DisplayName

        Else
            ' A text source with the active-workbook box checked has nothing to load, so the
            ' selection fails.
            HandleNewFileSelection = False
        End If

        ' Stop current data load and formatting load if active. Do this even if operation has already failed.
        If DataAnalysisThread_Stop() = False Then
            HandleNewFileSelection = False
        End If

        'Start, unless operation already failed.
        If HandleNewFileSelection Then
            ' The active workbook is analysed without an existence check. A typed path is checked
            ' first, and a missing file sets File_DataNotFound, which offers a retry.
            If (chkFileLocationCurrent.Checked = True) Then
                If RequestDataAnalysis(True) = False Then
                    HandleNewFileSelection = False
                End If
            ElseIf txtFileLocation.Text = "" Then
                HandleNewFileSelection = SetState(ImportStateEnum.File_NoDataSelected)
            ElseIf FileSystem_FileExists(txtFileLocation.Text, False, 10, 1.0F, True) Then
                If RequestDataAnalysis(True) = False Then
                    HandleNewFileSelection = False
                End If
            Else
                HandleNewFileSelection = SetState(ImportStateEnum.File_DataNotFound)
            End If
        End If

    End Function

#End Region

#Region "EventHandlers - Changing Database Connection"

    ''' <summary>
    ''' Creates the entry on first use as HandleNewFileSelection does. The type set here is not
    ''' AccessedExternalTable, so RequestDataAnalysis deletes the entry's table data before each
    ''' run.
    ''' </summary>
    Private Function SetExternalDataSourceFromDatabaseControls(ByVal includeDatabaseAndTable As Boolean) As Boolean

        SetExternalDataSourceFromDatabaseControls = True

        If m_ExternalDataSource Is Nothing Then
            m_ExternalDataSource = New clsDPExternalDataSource()
            m_ExternalDataSource.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.EntryCreated, Nothing)
            m_ExternalDataSource.SetImportingComputerName(FileSystem_GetComputerName(), Nothing)
            SetExternalDataSourceFromDatabaseControls = m_ExternalDataSource.Storage_Add(Nothing, "")
        End If

        m_ExternalDataSource.SetType(clsDPExternalDataSource.ExternalDataSourceTypeEnum.CopiedExternalTable, Nothing)

        ' An alternate server stores its name and credentials, with authentication index 0 meaning
        ' Windows. Without one, the server name is "", which DatabaseSettingsValid treats as
        ' readable without a connection test.
        If chkAlternateServer.Checked = True Then
            m_ExternalDataSource.SetDatabase_Server(cboDatabaseServer.Text, Nothing)
            If cboAuthentication.SelectedIndex = 0 Then
                m_ExternalDataSource.SetDatabase_Server_AuthenticationType(clsDPDatabaseAccess.AuthenticationTypeEnum.WindowsAuthentication, Nothing)
            Else
                m_ExternalDataSource.SetDatabase_Server_AuthenticationType(clsDPDatabaseAccess.AuthenticationTypeEnum.SQLServerAuthentication, Nothing)
            End If
            m_ExternalDataSource.SetDatabase_Server_Login(txtLogin.Text, Nothing)
            m_ExternalDataSource.SetDatabase_Server_Password(txtPassword.Text, Nothing)
        Else
            m_ExternalDataSource.SetDatabase_Server("", Nothing)
        End If

        ' After a server change, the database and table are cleared so no stale table is kept.
        ' DatabaseSettingsValid then returns False, and a request for that server starts a
        ' connection test instead of a load.
        If includeDatabaseAndTable = True Then
            m_ExternalDataSource.SetDatabase_Name(cboDatabaseName.Text, Nothing)
            m_ExternalDataSource.SetDatabase_Table(cboTableName.Text, Nothing)
        Else
            m_ExternalDataSource.SetDatabase_Name("", Nothing)
            m_ExternalDataSource.SetDatabase_Table("", Nothing)
        End If

        m_ExternalDataSource.SetDisplayNameToDefault(False)
        txtDataName.Text = m_ExternalDataSource.DisplayName

        GenerateFailMessage(SetExternalDataSourceFromDatabaseControls, System.Reflection.MethodBase.GetCurrentMethod())

    End Function

    ''' <summary>
    ''' Fills the authentication combo (index 0 Windows, 1 SQL Server, as
    ''' SetExternalDataSourceFromDatabaseControls reads it) and the settings of the last database
    ''' import, once.
    ''' </summary>
    Private Sub InitializeDatabaseControls()

        If Not m_DatabaseControlsInitialized Then
            cboAuthentication.Items.Add("Windows Authentication")
            cboAuthentication.Items.Add("SQL Server Authentication")
            ' The stored index must be 0 or 1; any other value makes setting SelectedIndex throw.
            cboAuthentication.SelectedIndex = CInt(g_DBAccess.GlobalStateAsLong(GLOBALSTATE_LASTDBIMPORT_AUTH))
            cboDatabaseServer.Text = g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_SERVER)
            txtLogin.Text = g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_USERNAME)
            txtPassword.Text = Decrypt(g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_PASSWORD), "PASSWORD")
            m_DatabaseControlsInitialized = True
        End If

    End Sub

    ''' <summary>
    ''' Leave is handled as well as SelectedIndexChanged so that a server name typed into the combo
    ''' takes effect when focus moves away.
    ''' </summary>
    Private Sub DatabaseServer_Changed(sender As Object, e As EventArgs) Handles chkAlternateServer.CheckedChanged, cboDatabaseServer.SelectedIndexChanged, cboDatabaseServer.Leave, cboAuthentication.SelectedIndexChanged

        ' Server settings apply only to an alternate server, login and password only to SQL Server
        ' authentication.
        grpServer.Enabled = chkAlternateServer.Checked
        txtLogin.Enabled = (cboAuthentication.SelectedIndex <> 0)
        txtPassword.Enabled = txtLogin.Enabled

        ' Only the database source reacts, since InitializeDatabaseControls raises this handler
        ' before that source is set.
        If m_ImportSource = ImportSourceEnum.SQLServerDatabase Then
            ' The database list is emptied so that HandleTimer, which fills it only when empty,
            ' lists the databases of the newly tested server.
            cboDatabaseName.Items.Clear()
            cboTableName.Items.Clear()
            HandleNewServerSelection()
        End If

    End Sub

    Private Sub btnLocateServers_Click(sender As Object, e As EventArgs) Handles btnLocateServers.Click

        ' Refresh paints the new state before the server search, which runs on this thread and
        ' blocks the UI until it returns.
        SetState(ImportStateEnum.Database_LocatingServers)
        Me.Refresh()

        cboDatabaseServer.Items.Clear()
        cboDatabaseServer.Items.AddRange(clsDPDatabaseAccess_SQLServer.LocalServerNameList(False).ToArray())

        SetState(ImportStateEnum.Database_SettingsNeeded)

    End Sub

    Private Sub cboDatabaseName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDatabaseName.SelectedIndexChanged

        Dim tableList As List(Of String) = Nothing

        cboTableName.Items.Clear()
        ' An alternate server is read through its linked server entry.
        If cboDatabaseName.SelectedIndex >= 0 AndAlso g_DBAccess.TableListForDatabase(tableList, cboDatabaseName.Text, If(chkAlternateServer.Checked, m_LinkedServer_ConnectedName, "")) Then
            cboTableName.Items.AddRange(tableList.ToArray())
            ' The table of the last database import is selected again when listed.
            If cboTableName.Items.Contains(g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_TABLE)) Then cboTableName.SelectedItem = g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_TABLE)
        End If
        ' Clearing the table list also clears its selection; the table handler ignores index -1,
        ' so no load starts from that.
        cboTableName.Enabled = (cboTableName.Items.Count > 0)

    End Sub

    Private Sub cboTableName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTableName.SelectedIndexChanged

        If cboTableName.SelectedIndex >= 0 Then HandleNewTableSelection()

    End Sub

    Private Function HandleNewServerSelection(Optional ByVal deferDatabaseComboUpdate As Boolean = False) As Boolean

        HandleNewServerSelection = True

        ' The state is reset first, so a failure below leaves the panel waiting for settings
        ' rather than showing an older result.
        SetState(ImportStateEnum.Database_SettingsNeeded)

        If SetExternalDataSourceFromDatabaseControls(False) Then

            'Populate listings of Database Names and tables at selected server.

            If deferDatabaseComboUpdate = False Then

                ' The program's own server lists its databases at once. An alternate server first
                ' goes through RequestDataAnalysis, which starts a connection test because no
                ' table is set yet; HandleTimer fills the list after the test.
                If chkAlternateServer.Checked = False Then

                    If UpdateDatabaseNameCombo(g_DBAccess.GlobalStateAsString(GLOBALSTATE_LASTDBIMPORT_DATABASE)) = False Then
                        HandleNewServerSelection = False
                    End If

                Else

                    If RequestDataAnalysis(True) = False Then
                        HandleNewServerSelection = False
                    End If

                End If

            End If

        Else
            HandleNewServerSelection = False
        End If

        GenerateFailMessage(HandleNewServerSelection, System.Reflection.MethodBase.GetCurrentMethod())

    End Function

    Private Function HandleNewTableSelection() As Boolean

        HandleNewTableSelection = True

        m_GridWrapper_DataTable.Clear()

        If SetExternalDataSourceFromDatabaseControls(True) Then
            ' With a table set, the program's own server loads at once. An alternate server loads
            ' only when its login was tested under the same name; otherwise the connection is
            ' tested first.
            HandleNewTableSelection = RequestDataAnalysis(True)
        Else
            HandleNewTableSelection = False
        End If

    End Function

    ''' <summary>
    ''' Fills the database combo with the databases of the chosen server (an alternate server
    ''' through its linked server entry) and selects preferredDatabase when listed, else the first
    ''' one. Returns False when the list cannot be read; the combo is then empty.
    ''' </summary>
    Private Function UpdateDatabaseNameCombo(ByVal preferredDatabase As String) As Boolean

        UpdateDatabaseNameCombo = True

        cboDatabaseName.Items.Clear()

        Dim database_List As List(Of String) = Nothing
        If g_DBAccess.DatabaseListForServer(database_List, If(chkAlternateServer.Checked, m_LinkedServer_ConnectedName, "")) Then
            For Each database As String In database_List
                cboDatabaseName.Items.Add(database)
            Next
            cboDatabaseName.Enabled = (cboDatabaseName.Items.Count > 0)
            ' Selecting a database raises cboDatabaseName_SelectedIndexChanged, which lists that
            ' database's tables. When the last imported table is listed, that handler selects it,
            ' which starts loading through HandleNewTableSelection.
            If cboDatabaseName.Items.Contains(preferredDatabase) Then
                cboDatabaseName.SelectedItem = preferredDatabase
            ElseIf cboDatabaseName.Items.Count > 0 Then
                cboDatabaseName.SelectedIndex = 0
            End If
        Else
            cboDatabaseName.Enabled = False
            UpdateDatabaseNameCombo = False
        End If

    End Function

    ''' <summary>
    ''' True when a table is named and it can be read without testing the connection first: on the
    ''' program's own server always, on an alternate server once the linked-server login for that
    ''' server name has been Tested. A loginState other than None is checked in place of the
    ''' panel's own login state.
    ''' </summary>
    Private Function DatabaseSettingsValid(ByVal loginState As LinkedServerLoginStateEnum) As Boolean

        ' LinkedServerLoginStateEnum.None means the caller passes no state of its own.
        If loginState = LinkedServerLoginStateEnum.None Then loginState = m_LinkedServer_LoginState

        If m_ExternalDataSource Is Nothing OrElse m_ExternalDataSource.Database_Table = "" Then
            DatabaseSettingsValid = False
        ElseIf m_ExternalDataSource.Database_Server = "" Then
            DatabaseSettingsValid = True
        Else
            ' Example: with server SRV2, the result is True only if the login is Tested and
            ' m_LinkedServer_ConnectedName is SRV2. A login tested for an earlier server name
            ' gives False, so changing server forces a new test.
            DatabaseSettingsValid = (loginState = LinkedServerLoginStateEnum.Tested) AndAlso (m_LinkedServer_ConnectedName = m_ExternalDataSource.Database_Server)
        End If

    End Function

#End Region

#Region "Thread Wrappers"

    ''' <summary>
    ''' Requires m_ExternalDataSource to be set. A busy thread is only asked to stop, and the
    ''' matching PendingStop state lets HandleTimer repeat the request later. When idle, previously
    ''' loaded table data is deleted, the state is set and a thread is started. A failure there sets
    ''' InternalError with a reason.
    ''' </summary>
    Private Function RequestDataAnalysis(ByVal forAutodetect As Boolean) As Boolean

        RequestDataAnalysis = True

        If DataAnalysisThread_IsInUse() = True Then
            If DataAnalysisThread_Stop() = True Then
                ' A database source loads when its settings are valid, and otherwise tests the
                ' connection first. A file source detects or updates the format according to
                ' forAutodetect.
                If (m_ImportSource = ImportSourceEnum.SQLServerDatabase) Then
                    If DatabaseSettingsValid(LinkedServerLoginStateEnum.None) Then
                        RequestDataAnalysis = SetState(ImportStateEnum.LoadingDataPendingStop)
                    Else
                        RequestDataAnalysis = SetState(ImportStateEnum.Database_AutotestingConnectionPendingStop)
                    End If
                ElseIf forAutodetect Then
                    RequestDataAnalysis = SetState(ImportStateEnum.File_AutodetectingFormatPendingStop)
                Else
                    RequestDataAnalysis = SetState(ImportStateEnum.File_UpdatingFormatPendingStop)
                End If
            Else
                RequestDataAnalysis = False
            End If
        Else

            If m_ExternalDataSource.Type <> clsDPExternalDataSource.ExternalDataSourceTypeEnum.AccessedExternalTable Then
                RequestDataAnalysis = m_ExternalDataSource.Storage_Delete_DataTable("", Nothing)
            End If

            If RequestDataAnalysis = True Then
                If (m_ImportSource = ImportSourceEnum.SQLServerDatabase) Then
                    If DatabaseSettingsValid(LinkedServerLoginStateEnum.None) Then
                        RequestDataAnalysis = SetState(ImportStateEnum.LoadingData)
                    Else
                        RequestDataAnalysis = SetState(ImportStateEnum.Database_AutotestingConnection)
                    End If
                ElseIf (forAutodetect = True) Then
                    RequestDataAnalysis = SetState(ImportStateEnum.File_AutodetectingFormat)
                Else
                    RequestDataAnalysis = SetState(ImportStateEnum.File_UpdatingFormat)
                End If
            End If

            If RequestDataAnalysis = True Then
                RequestDataAnalysis = DataAnalysisThread_Start()
            End If

            If RequestDataAnalysis = False Then
                SetState(ImportStateEnum.InternalError, "Request for Data Analysis Failed")
            End If

        End If

    End Function

    Private Function DataAnalysisThread_IsInUse() As Boolean

        ' No controller means no thread was ever started, so nothing is in use.
        If m_ThreadController_ImportData IsNot Nothing Then
            DataAnalysisThread_IsInUse = m_ThreadController_ImportData.IsInUse
        Else
            DataAnalysisThread_IsInUse = False
        End If

    End Function

    Private Function DataAnalysisThread_Start() As Boolean

        DataAnalysisThread_Start = True

        ' Refuses to start while a thread is in use. The first start creates the controller, and
        ' later starts reuse it only when Reuse succeeds.
        If DataAnalysisThread_IsInUse() Then
            DataAnalysisThread_Start = False
        Else
            If m_ThreadController_ImportData Is Nothing Then
                m_ThreadController_ImportData = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.ImportData)
            Else
                DataAnalysisThread_Start = m_ThreadController_ImportData.Reuse()
            End If
            If DataAnalysisThread_Start = True Then
                Dim NewThread As Threading.Thread
                ' The thread runs Thread_AnalyzeData with the controller as its argument and takes
                ' its name from the controller.
                NewThread = New Threading.Thread(AddressOf Thread_AnalyzeData)
                NewThread.Name = m_ThreadController_ImportData.Name
                NewThread.Start(m_ThreadController_ImportData)
            End If
        End If

    End Function

    Private Function DataAnalysisThread_Stop() As Boolean

        ' Only asks the thread to stop, without waiting, and returns True in every case. Callers
        ' learn that the thread has ended through DataAnalysisThread_IsInUse, as HandleTimer does.
        If m_ThreadController_ImportData Is Nothing Then
        Else
            m_ThreadController_ImportData.RequestStop()
        End If

        DataAnalysisThread_Stop = True

    End Function

#End Region

End Class
