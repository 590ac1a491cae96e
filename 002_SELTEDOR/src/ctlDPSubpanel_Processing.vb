' Shows the local computer's processing state and a grid with one row group per computer and one
' cell per processor showing work unit progress. Each timer tick runs HandleTimer, which refreshes
' the status label and then UpdateComputerGrid. UpdateComputerGrid loads computer records from the
' database into m_ComputerList, fills local processor slots from the thread controller and remote
' slots from a running-work-unit query, and then paints the grid. m_ComputerList is shared by
' these steps, and each step takes and releases m_Semaphore_ComputerList on its own. The nested
' clsStatusComputer and clsStatusProcessor classes hold per-computer and per-processor slots; a
' scan marks every slot unfound, updates the ones it matches and empties the rest. HandleResize
' decides how many processor columns fit in a row, and UpdateDisplayGridFromLists adds or removes
' columns to match that count.
Imports System.Reflection.MethodBase

Friend Class ctlDPSubpanel_Processing
  Private Const DATAGRIDVIEW_MARGIN As Integer = 10
  ''' <summary>
  ''' Floor for the number of processor columns per grid row; HandleResize raises any smaller
  ''' computed value to this.
  ''' </summary>
  Private Const MINIMUM_PROCESSORS_PER_GRIDROW As Integer = 8
  Private Const MINIMUM_PROCESSORS_PER_GRIDROWGROUP As Integer = 4
  Private Const DEFAULT_HEADER_FONT_SIZE As Double = 9.0#
  Private Const DEFAULT_NAME_FONT_SIZE As Double = 8.0#
  Private Const DEFAULT_COLUMN_FONT_SIZE As Double = 7.0#
  Private Const DEFAULT_HEADER_SCALE As Double = 10.0#
  Private Const DEFAULT_COLUMN_SCALE As Double = 4.0#

  ''' <summary>
  ''' The m_Last* fields record what the status label last showed, so UpdateProcessingStatus redraws
  ''' only when one of them changes.
  ''' </summary>
  Private m_LastComputerState As clsDPComputer.ComputerStateEnum = clsDPComputer.ComputerStateEnum.Offline
  Private m_LastExperimentCount As Integer = 0
  Private m_LastNumberOfThreads As Integer = -1
  Private m_LastThrottlingNeeded As Boolean = False
  ''' <summary>
  ''' Set only when "Processing (Busy)" is shown and not cleared in this class, so from then on
  ''' every UpdateProcessingStatus call redraws the label.
  ''' </summary>
  Private m_LastDisplayedStateHasCondition As Boolean = False
  Private m_LoadedExperimentID As Integer = 0
  Private m_NumberOfRowsAtLastReset As Integer = 0

  Private m_GridWrapper_Computers As clsDPDataGridViewWrapper = Nothing

  ''' <summary>
  ''' Status objects for every computer seen in the database, kept sorted by
  ''' clsStatusComputer.CompareTo so the local computer comes first; read and written only while
  ''' m_Semaphore_ComputerList is held.
  ''' </summary>
  Private m_ComputerList As New List(Of clsStatusComputer)
  ''' <summary>
  ''' Created with a count of 1, so it works as a mutual-exclusion lock around m_ComputerList.
  ''' </summary>
  Private m_Semaphore_ComputerList As New clsDPSemaphore("Computer List", 1)
  ''' <summary>
  ''' HandleResize only acts once processor columns exist, and these are first added during the
  ''' first timer tick, so the first tick calls it once explicitly.
  ''' </summary>
  Private m_InitialResizeHandled As Boolean = False
  ''' <summary>
  ''' Processor columns per row, set by HandleResize to a multiple of 4 that is at least 8;
  ''' UpdateDisplayGridFromLists and UpdateDisplayGrid both read it.
  ''' </summary>
  Private m_ProcessorsPerGridRow As Integer = MINIMUM_PROCESSORS_PER_GRIDROW

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub ctlDPSubpanel_Processing_Load(sender As Object, e As EventArgs) Handles Me.Load
    Interface_AdjustLabelFont(Me.lblWorkersUnits, 0)
  End Sub

  ''' <summary>
  ''' Starts from the base class result, so a base failure stays False even when the grid setup
  ''' succeeds; a grid failure or an exception also sets errorMessage.
  ''' </summary>
  Public Overrides Function InitializeResources(ByVal container As ctlDPPanel, _
                                                Optional ByRef errorMessage As String = "", _
                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim result As Boolean = MyBase.InitializeResources(container, errorMessage, connection)

    Try

      If InitializeComputerGrid() = False Then
        errorMessage = "InitializeComputerGrid failed."
        result = False

      End If

    Catch ex As Exception
      result = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, GetCurrentMethod, "", "")

    End Try

    Return result
  End Function

  ''' <summary>
  ''' Runs each tick: the base handler first, then the secondary header text, the status label, the
  ''' grid, and on the first tick only a resize. Any False result, or an exception, makes the whole
  ''' call return False.
  ''' </summary>
  Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim result As Boolean

    result = MyBase.HandleTimer(connection)

    Try
      ' The header's second caption names the single-user case only when the database access
      ' object reports a local database; otherwise it is blanked.
      If g_DBAccess IsNot Nothing AndAlso g_DBAccess.IsLocalDB = True Then
        Me.grpProcessing.Text2 = "Single User Database"
      Else
        Me.grpProcessing.Text2 = ""
      End If

      If UpdateProcessingStatus(connection) = False Then
        result = False
      End If

      If UpdateComputerGrid(connection) = False Then
        result = False
      End If

      ' Running this after UpdateComputerGrid matters, because by then the processor columns exist
      ' and HandleResize's column-count check passes.
      If m_InitialResizeHandled = False Then
        m_InitialResizeHandled = True
        HandleResize()
      End If

    Catch ex As Exception
      result = False

    End Try

    ' Failures caught above only set result, so this call is where a failed tick is reported.
    General_GenerateFailMessage(result, GetCurrentMethod, "", "")

    Return result
  End Function

  Private Sub btnProcMinus_Click(sender As System.Object, e As System.EventArgs) Handles btnProcMinus.Click
    ' Lowers the processor count through the engine, then refreshes the label at once instead of
    ' waiting for the next timer tick.
    Engine_NumberOfProcessors_Adjust(False, False)
    Me.UpdateProcessingStatus()
  End Sub

  Private Sub btnProcPlus_Click(sender As System.Object, e As System.EventArgs) Handles btnProcPlus.Click
    ' Same as the minus button but raising the count.
    Engine_NumberOfProcessors_Adjust(True, False)
    Me.UpdateProcessingStatus()
  End Sub

  Private Sub btnPausePlay_Click(sender As System.Object, e As System.EventArgs) Handles btnPausePlay.Click

    ' Toggles the engine: a waiting or processing state pauses, and either paused state resumes.
    ' Any other state, such as maintenance or hibernating, does nothing apart from the label
    ' refresh.
    Select Case Engine_Status_LocalState()
      Case clsDPComputer.ComputerStateEnum.Connected_Waiting, clsDPComputer.ComputerStateEnum.Connected_Processing
        Engine_Pause(False)

      Case clsDPComputer.ComputerStateEnum.Connected_Paused, clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle
        Engine_Resume(False, False)

    End Select

    Me.UpdateProcessingStatus()
  End Sub

  Private Sub lblProcessingStatus_Click(sender As Object, e As EventArgs) Handles lblProcessingStatus.Click
    ' Clicking the status label has the same effect as the pause/play button.
    Me.btnPausePlay.PerformClick()
  End Sub

  ''' <summary>
  ''' Rebuilds the worker count, status text, colour and button image, but only when the engine
  ''' state, the processing experiment count, the throttling flag or the thread count differs from
  ''' the last shown values.
  ''' </summary>
  Private Function UpdateProcessingStatus(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    UpdateProcessingStatus = True

    If g_DBAccess IsNot Nothing Then
      ' Counts experiments in the Processing state through a generated query; a count is fetched
      ' every call even when nothing is redrawn.
      Dim experimentCount As Integer = CInt(g_DBAccess.CountForSelectQuery(clsDPExperiment.QueryStringForState(clsDPExperiment.ExperimentStateEnum.Processing, clsDPExperiment.ExperimentStateEnum.Unset), connection))
      Dim numberOfThreads As Integer = Engine_NumberOfProcessors_ForNormalProcessing(False, False)
      ' Example: last shown 4 threads and now 4, same state, count and throttling, and no busy
      ' condition shown before, then forceUpdate is False and the label is left as it is.
      Dim forceUpdate As Boolean = Engine_Status_LocalState() <> m_LastComputerState OrElse _
                                   experimentCount <> m_LastExperimentCount OrElse _
                                   Engine_ThrottlingNeeded() <> m_LastThrottlingNeeded OrElse _
                                   (numberOfThreads <> m_LastNumberOfThreads OrElse m_LastDisplayedStateHasCondition = True)

      If forceUpdate = True Then
        m_LastNumberOfThreads = numberOfThreads
        m_LastComputerState = Engine_Status_LocalState()
        m_LastExperimentCount = experimentCount
        m_LastThrottlingNeeded = Engine_ThrottlingNeeded()

        ' Shows running threads over available processors, for example "3/8", with a trailing "*"
        ' when fewer processors are available than the engine maximum, as in "3/8*" for a maximum
        ' of 12.
        Me.lblWorkersCount.Text = numberOfThreads & "/" & Engine_NumberOfProcessors_Available()
        If Engine_NumberOfProcessors_Available() < Engine_NumberOfProcessors_Maximum() Then
          Me.lblWorkersCount.Text &= "*"
        End If
        Interface_AdjustLabelFont(Me.lblWorkersCount, 0)
        ' Both controls start disabled; each state below enables only what it allows, so states
        ' not re-enabling them leave pause/play unclickable.
        Me.lblProcessingStatus.Enabled = False
        Me.btnPausePlay.Enabled = False

        Select Case m_LastComputerState
          Case clsDPComputer.ComputerStateEnum.PendingStartup
            Me.lblProcessingStatus.Text = "Initializing"
            Me.lblProcessingStatus.ForeColor = Color.DarkOrange
            Me.btnPausePlay.Image = My.Resources.grayPause

          Case clsDPComputer.ComputerStateEnum.StartupFailed
            Me.lblProcessingStatus.Text = "Startup Failed"
            Me.lblProcessingStatus.ForeColor = Color.DarkRed
            Me.btnPausePlay.Image = My.Resources.grayPause

          Case clsDPComputer.ComputerStateEnum.Connected_Paused
            Me.lblProcessingStatus.Text = "Processing Paused"
            Me.lblProcessingStatus.Enabled = True
            Me.btnPausePlay.Enabled = True
            Me.btnPausePlay.Image = My.Resources.grayPlay
            Me.lblProcessingStatus.ForeColor = Color.DarkOrange

          ' Maintenance pauses show the play image but keep both controls disabled, so the user
          ' cannot resume from here.
          Case clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance
            Me.lblProcessingStatus.Text = "Paused for Maintenance"
            Me.lblProcessingStatus.Enabled = False
            Me.btnPausePlay.Enabled = False
            Me.btnPausePlay.Image = My.Resources.grayPlay
            Me.lblProcessingStatus.ForeColor = Color.DarkOrange

          Case clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle
            Me.lblProcessingStatus.Text = "Processing Paused Until Idle"
            Me.lblProcessingStatus.Enabled = True
            Me.btnPausePlay.Enabled = True
            Me.btnPausePlay.Image = My.Resources.grayPlay
            Me.lblProcessingStatus.ForeColor = Color.DarkOrange

          Case clsDPComputer.ComputerStateEnum.Connected_Processing
            Me.lblProcessingStatus.Enabled = True

            ' Within Processing the checks go in order: no processors first, then throttling, then
            ' the experiment count, so a throttled engine shows "Busy" whatever the count.
            If numberOfThreads = 0 Then
              Me.lblProcessingStatus.Text = "No Processors Enabled"
              Me.lblProcessingStatus.ForeColor = Color.DarkOrange

            ElseIf Engine_ThrottlingNeeded() = True Then
              Me.lblProcessingStatus.Text = "Processing (Busy)"
              Me.lblProcessingStatus.ForeColor = Color.SaddleBrown
              m_LastDisplayedStateHasCondition = True

            ElseIf experimentCount = 1 Then
              Me.lblProcessingStatus.Text = "Processing 1 Experiment"
              Me.lblProcessingStatus.ForeColor = Color.DarkGreen

            ElseIf experimentCount = 0 Then
              Me.lblProcessingStatus.Text = "Waiting for Experiments"
              Me.lblProcessingStatus.ForeColor = Color.DarkGreen

            Else
              Me.lblProcessingStatus.Text = "Processing " & experimentCount & " Experiments"
              Me.lblProcessingStatus.ForeColor = Color.DarkGreen

            End If

            Me.btnPausePlay.Enabled = True
            Me.btnPausePlay.Image = My.Resources.grayPause

          Case clsDPComputer.ComputerStateEnum.Connected_Waiting
            Me.lblProcessingStatus.Enabled = True
            Me.btnPausePlay.Enabled = True
            Me.btnPausePlay.Image = My.Resources.grayPause
            Me.lblProcessingStatus.Text = "Waiting for Experiments"
            Me.lblProcessingStatus.ForeColor = Color.DarkGreen

          Case clsDPComputer.ComputerStateEnum.ShutdownRequested
            Me.lblProcessingStatus.Text = "Shutting Down"
            Me.lblProcessingStatus.ForeColor = Color.DarkOrange
            Me.btnPausePlay.Image = My.Resources.grayPause

          ' All hibernating states share one branch; their text comes from the computer state's
          ' own string conversion, and only the label is re-enabled.
          Case clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError, _
            clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull, _
            clsDPComputer.ComputerStateEnum.Hibernating_Memory, _
            clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail, _
            clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit
            Me.lblProcessingStatus.Text = clsDPComputer.ComputerStateEnumString(m_LastComputerState)
            Me.lblProcessingStatus.ForeColor = Color.DarkRed
            Me.lblProcessingStatus.Enabled = True
            Me.btnPausePlay.Image = My.Resources.grayPlay

          Case Else
            Me.lblProcessingStatus.Text = "Unknown State"
            Me.btnPausePlay.Image = My.Resources.grayPause

        End Select

      End If
    End If

    General_GenerateFailMessage(UpdateProcessingStatus, GetCurrentMethod, "", "")
  End Function

  ''' <summary>
  ''' Rebuilds the grid with exactly two fixed columns: name at index 0 and CPU meter at index 1.
  ''' Processor columns are added later by UpdateDisplayGridFromLists, and HandleResize and
  ''' UpdateDisplayGridRow rely on these two indexes.
  ''' </summary>
  Private Function InitializeComputerGrid() As Boolean
    InitializeComputerGrid = True

    Me.dgvProcessing.DefaultCellStyle.SelectionBackColor = Me.dgvProcessing.DefaultCellStyle.BackColor
    Me.dgvProcessing.DefaultCellStyle.SelectionForeColor = Me.dgvProcessing.DefaultCellStyle.ForeColor
    Me.dgvProcessing.AutoGenerateColumns = False
    Me.dgvProcessing.AllowUserToResizeColumns = False
    Me.dgvProcessing.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 9.0!)
    Me.dgvProcessing.DefaultCellStyle.Font = New Font("Segoe UI", 7.0!)
    ' Cells can be changed only by code, so clicks never open an editor on the read-only display.
    Me.dgvProcessing.EditMode = DataGridViewEditMode.EditProgrammatically
    Me.dgvProcessing.ForeColor = SystemColors.ControlText
    Me.dgvProcessing.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
    Me.dgvProcessing.DefaultCellStyle.SelectionBackColor = SystemColors.GradientInactiveCaption


    ' Clearing first lets a repeated call end with the same two columns instead of adding
    ' duplicates.
    Me.dgvProcessing.Columns.Clear()

    Dim computerNameColumn As New DataGridViewTextBoxColumn
    computerNameColumn.Name = "Computer"
    computerNameColumn.ReadOnly = True
    computerNameColumn.MinimumWidth = 80
    computerNameColumn.Width = 80
    computerNameColumn.DefaultCellStyle.Font = New Font("Segoe UI", DEFAULT_NAME_FONT_SIZE)
    computerNameColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
    Me.dgvProcessing.Columns.Add(computerNameColumn)

    Dim CPUMeterColumn As New ctlDPDataGridViewCPUMeterColumn
    CPUMeterColumn.Name = "CPU"
    CPUMeterColumn.ReadOnly = True
    CPUMeterColumn.MinimumWidth = 28
    CPUMeterColumn.Width = 28
    CPUMeterColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
    Me.dgvProcessing.Columns.Add(CPUMeterColumn)
    ' Sets the CPU column's header font by indexing the column just added, since it is the last in
    ' the collection.
    Me.dgvProcessing.Columns(Me.dgvProcessing.Columns.Count - 1).HeaderCell.Style.Font = New Font("Segoe UI", 6.0#)

  End Function

  Private Sub dgvProcessing_Resize(sender As Object, e As EventArgs) Handles dgvProcessing.Resize
    HandleResize()
  End Sub

  ''' <summary>
  ''' Fits whole groups of four processor columns into the width left after the name and CPU
  ''' columns, then gives the name column whatever width remains so the row fills the grid.
  ''' </summary>
  Private Sub HandleResize()
    ' More than two columns means processor columns exist; before that there is nothing to size.
    If Me.dgvProcessing.Columns.Count > 2 Then
      Dim computerNameWidth As Integer
      Dim CPUMeterWidth As Integer
      Dim dgvWidth As Integer
      Dim miscWidth As Integer
      Dim processorsWidth As Integer
      Dim groupsWidth As Integer

      'When resizing a DataGridView, VScrollBar is not included in Me.dgvProcessing.Width.
      'Source: http://stackoverflow.com/questions/1100780/vertical-scroll-bars-visibility-change-datagridview-width

      computerNameWidth = 80
      CPUMeterWidth = 28
      ' Four pixels are held back from the grid width before the columns are fitted.
      dgvWidth = Me.dgvProcessing.Width - 4

      ' The grid's vertical scroll bar is found among its child controls; when it is visible its
      ' width is taken off as well.
      Dim vertScrollBarDIHOSTPROC As VScrollBar = Me.dgvProcessing.Controls.OfType(Of VScrollBar).SingleOrDefault
      If vertScrollBarDIHOSTPROC IsNot Nothing AndAlso vertScrollBarDIHOSTPROC.Visible = True Then
        dgvWidth -= vertScrollBarDIHOSTPROC.Width
      End If

      miscWidth = dgvWidth - (computerNameWidth + CPUMeterWidth)
      ' Example: grid width 600 with no scroll bar gives 596, minus 108 for the fixed columns
      ' leaves 488; 488 / 28 is about 17.4, / 4 is about 4.36, floored to 4 and times 4 gives 16
      ' columns. Width 400 gives 2 groups, that is 8 columns.
      m_ProcessorsPerGridRow = CInt(Math.Floor(miscWidth / 28 / 4) * 4)

      If m_ProcessorsPerGridRow < MINIMUM_PROCESSORS_PER_GRIDROW Then
        m_ProcessorsPerGridRow = MINIMUM_PROCESSORS_PER_GRIDROW
      End If

      processorsWidth = CInt(m_ProcessorsPerGridRow * 28.0#)
      ' Continuing the 600 example: 596 - (28 + 16 * 28) = 120, which becomes the name column
      ' width, so the name column absorbs the slack left by rounding down to whole groups.
      groupsWidth = dgvWidth - (CPUMeterWidth + processorsWidth)

      Me.dgvProcessing.Columns(0).MinimumWidth = groupsWidth
      Me.dgvProcessing.Columns(0).Width = groupsWidth
    End If

  End Sub

  ''' <summary>
  ''' Linear search of m_ComputerList by ID; returns Nothing when no entry matches. As the name
  ''' says, the caller must already hold m_Semaphore_ComputerList.
  ''' </summary>
  Private Function StatusComputerForComputerID_InSemaphore(computerID As Integer) As clsStatusComputer
    StatusComputerForComputerID_InSemaphore = Nothing

    For Each statusComputer As clsStatusComputer In m_ComputerList
      If statusComputer.ComputerID = computerID Then
        StatusComputerForComputerID_InSemaphore = statusComputer
        Exit For
      End If
    Next

  End Function

  ''' <summary>
  ''' Runs the four steps in order: refresh the computer list so new computers have entries, fill
  ''' local slots, fill remote slots, then paint. Every step runs even after an earlier one fails,
  ''' and errorMessage keeps only the text of the last failure.
  ''' </summary>
  Private Function UpdateComputerGrid(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    UpdateComputerGrid = True
    Dim errorMessage As String = ""

    If Me.UpdateComputerList(connection) = False Then
      UpdateComputerGrid = False
      errorMessage = "UpdateComputerList failed."

    End If

    If Me.UpdateLocalProcessingStatuses() = False Then
      UpdateComputerGrid = False
      errorMessage = "UpdateLocalProcessingStatuses failed."

    End If

    If Me.UpdateRemoteProcessingStatuses(connection) = False Then
      UpdateComputerGrid = False
      errorMessage = "UpdateRemoteProcessingStatuses failed."

    End If

    If Me.UpdateDisplayGridFromLists() = False Then
      UpdateComputerGrid = False
      errorMessage = "UpdateDisplayGridFromLists failed."

    End If

    General_GenerateFailMessage(UpdateComputerGrid, GetCurrentMethod, errorMessage, "")
  End Function

  ''' <summary>
  ''' Merges the computer table into m_ComputerList: known IDs get their record replaced, new IDs
  ''' get a new entry, and the list is re-sorted. It also counts active computers for the engine.
  ''' </summary>
  Private Function UpdateComputerList(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    UpdateComputerList = True

    ' If this thread already holds the semaphore the method does nothing and returns True, so the
    ' list is not refreshed on that call.
    If Me.m_Semaphore_ComputerList.HeldByCurrentThread = False Then
      If Me.m_Semaphore_ComputerList.WaitOne(GetCurrentMethod, "", False) = True Then
        Try
          Dim activeComputerCount As Integer = 0
          Dim parentComputerCount As Integer = 0
          Dim totalAcceleratorComputers As Integer = 0

          Dim query As String = clsDPComputer.QueryStringForAllComputers()
          If query <> "" Then
            Dim DataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If DataSet IsNot Nothing Then
              Try
                ' The loop stops at the first record whose Update returns False, leaving the rest
                ' of the data set unread.
                While DataSet.EOF = False AndAlso UpdateComputerList

                  Dim computerRecord As New clsDPComputer(DataSet)

                  Dim computerFound As Boolean = False
                  For Each statusComputer As clsStatusComputer In m_ComputerList
                    If statusComputer.ComputerID = computerRecord.ID Then
                      computerFound = True
                      UpdateComputerList = statusComputer.Update(computerRecord)
                      Exit For

                    End If
                  Next

                  ' Entries are only added or updated here, so a computer absent from the result
                  ' keeps its last record in the list.
                  If computerFound = False Then
                    Dim statusComputer As New clsStatusComputer(computerRecord)
                    m_ComputerList.Add(statusComputer)

                  End If

                  ' Only active computers are counted; of those, the agent-type computers add to
                  ' the parent count and accelerator-enabled ones add to the accelerator count.
                  If computerRecord.IsActive = True Then
                    activeComputerCount += 1
                    If computerRecord.ComputerType = clsDPComputer.ComputerTypeEnum.AgentOnly OrElse computerRecord.ComputerType = clsDPComputer.ComputerTypeEnum.AgentAndInterface Then parentComputerCount += 1
                    If computerRecord.AcceleratorState = clsDPComputer.AcceleratorStateEnum.Enabled Then totalAcceleratorComputers += 1
                  End If

                  DataSet.MoveNext()
                End While

              Catch ex As Exception
                UpdateComputerList = False

              Finally
                ' The data set is closed in Finally so a failure while reading still releases it.
                DataSet.Close()
                DataSet = Nothing
              End Try

              ' Sorting puts the local computer first, then ranks by StateRank and name, which
              ' sets the grid row order.
              m_ComputerList.Sort()
            Else
              UpdateComputerList = False

            End If
          Else
            UpdateComputerList = False
          End If

          ' Counts go to the engine only after a fully successful read, so a partial pass never
          ' reports low totals.
          If UpdateComputerList = True Then
            Engine_HandleActiveComputerCounts(activeComputerCount, parentComputerCount, totalAcceleratorComputers)
          End If


        Catch ex As Exception
          UpdateComputerList = False

        Finally
          ' Released in Finally so an exception cannot leave other grid steps unable to take the
          ' lock.
          m_Semaphore_ComputerList.Release()
        End Try
      Else
        UpdateComputerList = False
      End If
    End If

  End Function

  ''' <summary>
  ''' Makes the processor column count equal m_ProcessorsPerGridRow, paints every computer's rows in
  ''' list order, then deletes leftover rows at the bottom.
  ''' </summary>
  Private Function UpdateDisplayGridFromLists() As Boolean
    UpdateDisplayGridFromLists = True

    Dim errorMessages As String = ""

    ' Columns minus the two fixed ones is the number of processor columns. A new column is named
    ' from the count before adding, so with 2 columns the first processor column is "1" at index
    ' 2, and processor column k is named "k".
    While m_ProcessorsPerGridRow > (dgvProcessing.Columns.Count - 2)
      Dim progressColumn As New ctlDPDataGridViewProgressColumn
      progressColumn.Name = CStr(dgvProcessing.Columns.Count - 1)
      progressColumn.ReadOnly = True
      progressColumn.MinimumWidth = 28
      progressColumn.Width = 28
      progressColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      progressColumn.DefaultCellStyle.Font = New Font("Segoe UI", DEFAULT_COLUMN_FONT_SIZE)
      progressColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
      dgvProcessing.Columns.Add(progressColumn)

    End While

    ' The last column sits at index Count - 1 and, by the naming rule above, is named Count - 2,
    ' so removal by that name always takes the last processor column.
    While m_ProcessorsPerGridRow < (dgvProcessing.Columns.Count - 2)
      dgvProcessing.Columns.Remove(CStr(dgvProcessing.Columns.Count - 2))
    End While

    If m_Semaphore_ComputerList.WaitOne(GetCurrentMethod, "", False) Then
      Try

        ' Row numbers are 1-based; UpdateDisplayGridRow converts them to grid indexes.
        Dim rowNumber As Integer = 1

        For Each statusComputer As clsStatusComputer In Me.m_ComputerList
          Dim rowsUsed As Integer = 0

          If statusComputer.UpdateDisplayGrid(dgvProcessing, m_ProcessorsPerGridRow, rowNumber, rowsUsed) = False Then
            UpdateDisplayGridFromLists = False
            errorMessages = "UpdateDisplayGrid failed."
          End If

          ' Each computer takes at least one row even when it reports none, so rows never overlap.
          If rowsUsed < 1 Then rowsUsed = 1
          rowNumber += rowsUsed

        Next

        ' After the loop rowNumber is one past the last row used. Example: three computers using
        ' 1, 2 and 1 rows give rowNumber 5, so a grid with 6 rows loses rows 6 and 5.
        While rowNumber <= dgvProcessing.RowCount
          Me.dgvProcessing.Rows.RemoveAt(dgvProcessing.RowCount - 1)
        End While

      Catch ex As Exception
        UpdateDisplayGridFromLists = False
        errorMessages = clsDPMessage.GenerateExceptionMessageText(ex, GetCurrentMethod, "", "")

      Finally
        m_Semaphore_ComputerList.Release()

      End Try

    Else
      UpdateDisplayGridFromLists = False
      errorMessages = "Could not get semaphore."

    End If

    General_GenerateFailMessage(UpdateDisplayGridFromLists, GetCurrentMethod, errorMessages, "")
  End Function

  ''' <summary>
  ''' Fills the local computer's processor slots from the thread controller's in-memory list of
  ''' active work units instead of the database.
  ''' </summary>
  Private Function UpdateLocalProcessingStatuses() As Boolean
    UpdateLocalProcessingStatuses = True

    If m_Semaphore_ComputerList.WaitOne(GetCurrentMethod, "", False) Then
      Try

        Dim statusComputer As clsStatusComputer = StatusComputerForComputerID_InSemaphore(MyComputerID)

        ' The local entry must already be in the list with a record, so this step returns False
        ' until UpdateComputerList has loaded it.
        If statusComputer IsNot Nothing AndAlso statusComputer.ProcessorList IsNot Nothing AndAlso statusComputer.Computer IsNot Nothing Then

          ' Start resizes and unmarks the slots, each work unit then claims or refreshes a slot,
          ' and End empties any slot left unmarked.
          If statusComputer.StartWorkUnitScan() = False Then
            UpdateLocalProcessingStatuses = False
          End If

          Dim workUnitList As List(Of clsDPWorkUnit) = clsDPThreadController.ActiveWorkUnitList()

          For Each workUnit As clsDPWorkUnit In workUnitList
            If statusComputer.UpdateWorkUnit(workUnit) = False Then
              UpdateLocalProcessingStatuses = False
            End If

          Next

          If statusComputer.EndWorkUnitScan() = False Then
            UpdateLocalProcessingStatuses = False
          End If

        Else
          UpdateLocalProcessingStatuses = False
        End If


      Catch ex As Exception
        UpdateLocalProcessingStatuses = False

      Finally
        Me.m_Semaphore_ComputerList.Release()
      End Try

    Else
      UpdateLocalProcessingStatuses = False
    End If
  End Function

  ''' <summary>
  ''' Fills processor slots of every non-local computer from a query of running work units,
  ''' following the same start, update, end scan as the local step.
  ''' </summary>
  Private Function UpdateRemoteProcessingStatuses(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    UpdateRemoteProcessingStatuses = True

    Dim query As String = clsDPWorkUnit.QueryStringForRunning(MyComputerID)

    If query <> "" Then
      Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

      If dataSet IsNot Nothing Then
        Try

          ' The data set is opened before the lock is taken, and the outer Finally closes it even
          ' if the semaphore cannot be acquired.
          If Me.m_Semaphore_ComputerList.WaitOne(GetCurrentMethod, "", False) = True Then
            Try

              For Each computer As clsStatusComputer In Me.m_ComputerList

                If computer.ComputerID <> MyComputerID Then
                  If computer.StartWorkUnitScan() = False Then
                    UpdateRemoteProcessingStatuses = False

                  End If

                End If

              Next

              While dataSet.EOF = False
                Dim workUnit As New clsDPWorkUnit(dataSet)
                ' Work units whose computer ID has no entry in the list are skipped.
                Dim computer As clsStatusComputer = StatusComputerForComputerID_InSemaphore(workUnit.ComputerID)

                If computer IsNot Nothing Then
                  If computer.UpdateWorkUnit(workUnit) = False Then
                    UpdateRemoteProcessingStatuses = False

                  End If
                End If

                ' Each work unit's resources are released after use, once its slot has taken it.
                workUnit.ReleaseResources()
                dataSet.MoveNext()
              End While

              For Each computer As clsStatusComputer In Me.m_ComputerList

                If computer.ComputerID <> MyComputerID Then
                  If computer.EndWorkUnitScan() = False Then
                    UpdateRemoteProcessingStatuses = False

                  End If

                End If

              Next

            Catch ex As Exception
              UpdateRemoteProcessingStatuses = False

            Finally
              Me.m_Semaphore_ComputerList.Release()
            End Try
          Else
            UpdateRemoteProcessingStatuses = False
          End If

        Catch ex As Exception
          UpdateRemoteProcessingStatuses = False

        Finally
          dataSet.Close()
          dataSet = Nothing
        End Try

      Else
        UpdateRemoteProcessingStatuses = False
      End If
    Else
      UpdateRemoteProcessingStatuses = False
    End If
  End Function

  Private Sub dgvProcessing_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs)

  End Sub

  ''' <summary>
  ''' One processor slot of a computer: holds the work unit shown in that slot, or Nothing when
  ''' empty, plus a flag saying whether the current scan has seen it. Read properties return empty
  ''' defaults when there is no work unit.
  ''' </summary>
  Private Class clsStatusProcessor

    Public Sub New()
      Me.Clear()
    End Sub

    Public Sub Clear()
      m_WorkUnit = Nothing
      m_FoundOnPass = False
    End Sub

    Public ReadOnly Property DisplayName() As String
      Get
        If m_WorkUnit Is Nothing Then
          Return ""
        Else
          Return m_WorkUnit.DisplayName()
        End If
      End Get
    End Property

    Public Property FoundOnPass As Boolean
      Get
        Return m_FoundOnPass
      End Get
      Set(value As Boolean)
        m_FoundOnPass = value
      End Set
    End Property

    Public ReadOnly Property IsNeuralPotential As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return Nothing
        Else
          Return m_WorkUnit.IsNeuralPotential
        End If
      End Get
    End Property

    Public ReadOnly Property IsNeuralProcessing As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return False
        Else
          Return m_WorkUnit.IsNeuralProcessing
        End If
      End Get
    End Property

    Public ReadOnly Property IsPartialModel As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return Nothing
        Else
          Return m_WorkUnit.IsPartialModel
        End If
      End Get
    End Property

    Public ReadOnly Property IsProjectProcessing As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return Nothing
        Else
          Return m_WorkUnit.IsProjectProcessing
        End If
      End Get
    End Property

    Public ReadOnly Property IsUsingAccelerator() As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return Nothing
        Else
          Return m_WorkUnit.IsUsingAccelerator()
        End If
      End Get
    End Property

    Public ReadOnly Property IsWaitingForHeavyCPUSection() As Boolean
      Get
        If m_WorkUnit Is Nothing Then
          Return Nothing
        Else
          Return m_WorkUnit.IsWaitingForHeavyCPUSection
        End If
      End Get
    End Property

    Public ReadOnly Property PercentComplete As Double
      Get
        If m_WorkUnit Is Nothing Then
          Return 0.0#
        Else
          Return m_WorkUnit.PercentComplete
        End If
      End Get
    End Property

    Public ReadOnly Property State As clsDPWorkUnit.WorkUnitStateEnum
      Get
        If m_WorkUnit Is Nothing Then
          Return clsDPWorkUnit.WorkUnitStateEnum.Unset
        Else
          Return m_WorkUnit.State
        End If
      End Get
    End Property

    Public ReadOnly Property ToolTip As String
      Get
        If m_WorkUnit Is Nothing Then
          Return ""
        Else
          Return m_WorkUnit.ToolTip
        End If
      End Get
    End Property

    ''' <summary>
    ''' Also used with Nothing to empty a slot; it still marks the slot found, and the flag is
    ''' cleared again by the next StartWorkUnitScan.
    ''' </summary>
    Public Function Update(workUnit As clsDPWorkUnit) As Boolean
      m_WorkUnit = workUnit
      Me.FoundOnPass = True
      Return True
    End Function

    ''' <summary>
    ''' Zero means an empty slot; UpdateWorkUnit relies on this to find room for a new work unit.
    ''' </summary>
    Public ReadOnly Property WorkUnitID As Integer
      Get
        If m_WorkUnit Is Nothing Then
          Return 0
        Else
          Return CInt(m_WorkUnit.ID)
        End If
      End Get
    End Property

    Private m_WorkUnit As clsDPWorkUnit
    Private m_FoundOnPass As Boolean

  End Class

  ''' <summary>
  ''' Status of one computer: its latest database record, whether it is the local computer, and its
  ''' processor slots. It paints its own grid rows and sorts itself among the others.
  ''' </summary>
  Private Class clsStatusComputer
    Implements IComparable(Of clsStatusComputer)

    Public Sub New(computerRecord As clsDPComputer)
      Me.Clear()

      m_Computer = computerRecord
      ' The local flag is fixed here from the first record's ID; Update replaces the record but
      ' does not recompute it.
      m_IsLocalComputer = (m_Computer.ID = MyComputerID)
    End Sub


    Public Sub Clear()
      m_Computer = Nothing
      m_IsLocalComputer = False
      m_ProcessorList = New List(Of clsStatusProcessor)
    End Sub

    ''' <summary>
    ''' Orders the local computer first, then by StateRank ascending, then by name. Example: an
    ''' active remote "B" sorts before a paused remote "A" because rank 1 is less than 3.
    ''' </summary>
    Public Function CompareTo(otherComputer As clsStatusComputer) As Integer Implements System.IComparable(Of clsStatusComputer).CompareTo
      CompareTo = 0

      If Me.IsLocalComputer = True Then
        CompareTo = -1

      ElseIf otherComputer.IsLocalComputer = True Then
        CompareTo = 1

      ElseIf Me.StateRank < otherComputer.StateRank Then
        CompareTo = -1

      ElseIf Me.StateRank > otherComputer.StateRank Then
        CompareTo = 1

      ElseIf Me.Name < otherComputer.Name Then
        CompareTo = -1

      ElseIf Me.Name > otherComputer.Name Then
        CompareTo = 1

      End If
    End Function

    ''' <summary>
    ''' The local computer reads live flags from the thread controller; remote computers use the
    ''' flags from their last database record.
    ''' </summary>
    Public ReadOnly Property ActiveThreadFlags As Integer
      Get
        If Me.IsLocalComputer = True Then
          Return clsDPThreadController.ActiveThreadFlags()
        ElseIf m_Computer Is Nothing Then
          Return 0
        Else
          Return m_Computer.LastActiveThreadFlags
        End If
      End Get
    End Property

    ''' <summary>
    ''' Walks thread types 0 to 16 and adds one line per type whose flag bit is set in
    ''' ActiveThreadFlags, optionally prefixed with its symbol; types with a zero flag are skipped.
    ''' </summary>
    Public ReadOnly Property ActiveThreadFlagDescription(Optional ByVal includeSymbol As Boolean = True) As String
      Get
        Dim result As String = ""
        Dim threadFlags As Integer = Me.ActiveThreadFlags

        For ThreadTypeCounter As Integer = 0 To 16
          If clsDPThreadController.ThreadTypeEnumFlag(ThreadTypeCounter) <> 0 AndAlso (clsDPThreadController.ThreadTypeEnumFlag(ThreadTypeCounter) And threadFlags) <> 0 Then

            If result <> "" Then
              result &= vbNewLine
            End If

            If includeSymbol = True Then
              result &= clsDPThreadController.ThreadTypeEnumSymbol(ThreadTypeCounter) & ": "
            End If

            result &= clsDPThreadController.ThreadTypeEnumDescriptionString(ThreadTypeCounter)

          End If
        Next

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Same walk as ActiveThreadFlagDescription but joins only the symbols, with no separators.
    ''' </summary>
    Public ReadOnly Property ActiveThreadFlagSymbols As String
      Get
        Dim result As String = ""
        Dim threadFlags As Integer = Me.ActiveThreadFlags

        For ThreadTypeCounter As Integer = 0 To 16
          If clsDPThreadController.ThreadTypeEnumFlag(ThreadTypeCounter) <> 0 AndAlso (clsDPThreadController.ThreadTypeEnumFlag(ThreadTypeCounter) And threadFlags) <> 0 Then

            result &= clsDPThreadController.ThreadTypeEnumSymbol(ThreadTypeCounter)

          End If
        Next

        Return result
      End Get
    End Property

    Public ReadOnly Property Computer As clsDPComputer
      Get
        Return m_Computer
      End Get
    End Property

    Public ReadOnly Property ComputerID As Integer
      Get
        If m_Computer Is Nothing Then
          Return 0
        Else
          Return CInt(m_Computer.ID)
        End If
      End Get
    End Property

    ''' <summary>
    ''' The local value comes live from the performance counters; remote values come from the last
    ''' stored record.
    ''' </summary>
    Public ReadOnly Property CPUUsagePercentage As Single
      Get
        If Me.IsLocalComputer = True Then
          Return Performance_CPUUsagePercent()
        ElseIf m_Computer Is Nothing Then
          Return Nothing
        Else
          Return m_Computer.LastCPUUsagePercentage
        End If
      End Get
    End Property

    ''' <summary>
    ''' Empties every slot the current scan did not mark, so work units that stopped running
    ''' disappear from the grid.
    ''' </summary>
    Public Function EndWorkUnitScan() As Boolean
      Dim result As Boolean = True

      For Each processor In m_ProcessorList
        If processor.FoundOnPass = False Then
          processor.Update(Nothing)
        End If
      Next

      Return result
    End Function

    Public ReadOnly Property IsActive As Boolean
      Get
        If m_Computer Is Nothing Then
          Return Nothing
        Else
          Return m_Computer.IsActive
        End If
      End Get
    End Property

    Public ReadOnly Property IsHibernating As Boolean
      Get
        If m_Computer Is Nothing Then
          Return Nothing
        Else
          Return m_Computer.IsHibernating
        End If
      End Get
    End Property

    Public ReadOnly Property IsLocalComputer As Boolean
      Get
        Return m_IsLocalComputer
      End Get
    End Property

    Public ReadOnly Property IsOffline As Boolean
      Get
        If m_Computer Is Nothing Then
          Return Nothing
        Else
          Return m_Computer.IsOffline
        End If
      End Get
    End Property

    Public ReadOnly Property IsPaused As Boolean
      Get
        If m_Computer Is Nothing Then
          Return Nothing
        Else
          Return m_Computer.IsPaused
        End If
      End Get
    End Property

    Public ReadOnly Property MaximumNumberOfAvailableProcessors As Integer
      Get
        If m_Computer IsNot Nothing Then
          Return m_Computer.MaximumNumberOfAvailableProcessors
        Else
          Return 0
        End If
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        If m_Computer IsNot Nothing Then
          Return m_Computer.ComputerName
        Else
          Return ""
        End If
      End Get
    End Property

    Public ReadOnly Property NumberOfActiveProcessors As Integer
      Get
        If m_Computer IsNot Nothing Then
          Return m_Computer.NumberOfActiveProcessors
        Else
          Return 0
        End If
      End Get
    End Property

    Public ReadOnly Property ProcessorList As List(Of clsStatusProcessor)
      Get
        Return m_ProcessorList
      End Get
    End Property

    ''' <summary>
    ''' Sizes the slot list to NumberOfActiveProcessors, then clears every found flag. Example: 6
    ''' slots and 4 active processors drop the last two slots along with any work units they held.
    ''' </summary>
    Public Function StartWorkUnitScan() As Boolean
      Dim result As Boolean = True

      While Me.m_ProcessorList.Count < Me.NumberOfActiveProcessors
        Me.m_ProcessorList.Add(New clsStatusProcessor())
      End While

      While Me.m_ProcessorList.Count > Me.NumberOfActiveProcessors
        Me.m_ProcessorList.RemoveAt(Me.m_ProcessorList.Count - 1)
      End While

      For Each processor In m_ProcessorList
        processor.FoundOnPass = False
      Next

      Return result
    End Function

    Public ReadOnly Property State As clsDPComputer.ComputerStateEnum
      Get
        If m_Computer IsNot Nothing Then
          Return m_Computer.State
        Else
          Return clsDPComputer.ComputerStateEnum.Offline
        End If
      End Get
    End Property

    ''' <summary>
    ''' Lower ranks sort first. The checks run in order, so a record that reports both active and
    ''' hibernating ranks 1; a missing record ranks 6, after everything else.
    ''' </summary>
    Public ReadOnly Property StateRank As Integer
      Get
        If m_Computer Is Nothing Then
          Return 6
        ElseIf m_Computer.IsActive Then
          Return 1
        ElseIf m_Computer.IsHibernating Then
          Return 2
        ElseIf m_Computer.IsPaused Then
          Return 3
        ElseIf m_Computer.IsOffline Then
          Return 4
        Else
          Return 5
        End If

      End Get
    End Property

    ''' <summary>
    ''' Continuation rows add their row number to the name; an accelerator line is added only for
    ''' the Enabled and NotEnabled states, and then the CPU usage and thread type lines.
    ''' </summary>
    Public ReadOnly Property Tooltip(Optional computerRowNumber As Integer = 1) As String
      Get
        Dim result As String

        result = Me.Name

        If computerRowNumber > 1 Then
          result &= " (Row #" & computerRowNumber & ")"
        End If

        result &= vbNewLine

        Select Case m_Computer.AcceleratorState
          Case clsDPComputer.AcceleratorStateEnum.Enabled
            result &= "Accelerator Enabled" & vbNewLine

          Case clsDPComputer.AcceleratorStateEnum.NotEnabled
            result &= "Accelerator Turned Off" & vbNewLine

        End Select

        result &= "CPU Usage (All Programs): " & CStr(Math.Floor(CPUUsagePercentage)) & "%" & vbNewLine

        result &= Me.ActiveThreadFlagDescription(False)

        Return result
      End Get
    End Property


    ''' <summary>
    ''' Replaces only the record; the processor slots and local flag are kept.
    ''' </summary>
    Public Function Update(computerRecord As clsDPComputer) As Boolean
      m_Computer = computerRecord
      Return True
    End Function


    ''' <summary>
    ''' Rows needed is a ceiling division. Example: 20 slots at 8 per row give (20 - 1) \ 8 + 1 = 3
    ''' rows, with slot offsets 0, 8 and 16. rowNumber is passed by value, so the caller advances by
    ''' rowsUsed.
    ''' </summary>
    Public Function UpdateDisplayGrid(ByRef dgvProcessing As DataGridView, processorsPerGridRow As Integer, rowNumber As Integer, ByRef rowsUsed As Integer) As Boolean
      UpdateDisplayGrid = True
      Dim errorMessages As String = ""

      rowsUsed = 1

      Try
        If m_ProcessorList.Count > processorsPerGridRow Then
          rowsUsed = (m_ProcessorList.Count - 1) \ processorsPerGridRow + 1
        End If

        For rowGroupNumber As Integer = 1 To rowsUsed
          If Me.UpdateDisplayGridRow(dgvProcessing, processorsPerGridRow, rowNumber, rowGroupNumber, (rowGroupNumber - 1) * processorsPerGridRow) = False Then
            UpdateDisplayGrid = False
            errorMessages = "UpdateDisplayGridRow failed."

          End If

          ' Only the local copy of rowNumber advances; it places this computer's next row directly
          ' below the previous one.
          rowNumber += 1
        Next

      Catch ex As Exception
        UpdateDisplayGrid = False
        errorMessages = clsDPMessage.GenerateExceptionMessageText(ex, GetCurrentMethod, "", "")

      End Try

      General_GenerateFailMessage(UpdateDisplayGrid, GetCurrentMethod, errorMessages, "")
    End Function

    ''' <summary>
    ''' Paints one grid row: the name only on the computer's first row, the CPU meter, and one cell
    ''' per processor column for slots starting after firstItemOffset.
    ''' </summary>
    Public Function UpdateDisplayGridRow(ByRef dgvProcessing As DataGridView, processorsPerGridRow As Integer, rowNumber As Integer, computerRowNumber As Integer, firstItemOffset As Integer) As Boolean

      Dim dataGridRow As DataGridViewRow
      Dim nthComputer As Integer
      Dim cell As DataGridViewCell
      Dim processor As clsStatusProcessor
      Dim errorMessages As String = ""

      UpdateDisplayGridRow = True

      Try
        ' Adds empty rows until the target exists, so rows can be painted in order without
        ' building the grid beforehand.
        While dgvProcessing.RowCount < rowNumber
          dgvProcessing.Rows.Add(New DataGridViewRow)
        End While

        dataGridRow = dgvProcessing.Rows(rowNumber - 1)
        If computerRowNumber = 1 Then
          dataGridRow.Cells(0).Value = Me.Name
        Else
          dataGridRow.Cells(0).Value = ""
        End If

        dataGridRow.Cells(0).ToolTipText = Me.Tooltip(computerRowNumber)

        dataGridRow.Cells(1).Value = Me.CPUUsagePercentage

        dataGridRow.Cells(1).ToolTipText = "CPU Usage (All Programs): " & CStr(Math.Floor(CPUUsagePercentage)) & "%"

        For nthComputer = 1 To processorsPerGridRow
          If nthComputer < dataGridRow.Cells.Count Then
            ' Processor n of this row goes in cell n + 1, after the name and CPU cells.
            cell = dataGridRow.Cells(nthComputer + 1)

            ' Positions beyond the slot list are shown empty. Example: 4 slots, 6 available, 8
            ' columns: cells 1-4 show processors, 5-6 show light gray "Disabled", and 7-8 show
            ' dark gray with no tooltip.
            If nthComputer + firstItemOffset > Me.m_ProcessorList.Count Then
              cell.Value = 0

              If nthComputer + firstItemOffset > Me.MaximumNumberOfAvailableProcessors Then
                cell.Style.BackColor = Color.DarkGray
                cell.ToolTipText = ""

              Else
                cell.Style.BackColor = Color.LightGray
                cell.ToolTipText = "Processor (Disabled)"

              End If

            Else
              processor = Me.m_ProcessorList(nthComputer + firstItemOffset - 1)

              ' Computer-wide states are checked before the slot's own state, so an offline,
              ' paused or hibernating computer greys every slot whatever its work unit reports.
              If Me.IsOffline = True Then
                cell.Style.BackColor = Color.LightGray
                cell.Value = 0
                cell.ToolTipText = "Processor (Offline)"
              ElseIf Me.IsPaused = True Then
                cell.Style.BackColor = Color.Wheat
                cell.Value = 0
                cell.ToolTipText = "Processor (Paused)"
              ElseIf Me.IsHibernating = True Then
                cell.Style.BackColor = Color.Tomato
                cell.Value = 0
                cell.ToolTipText = "Processor (Hibernating)"
              ElseIf processor.State <> clsDPWorkUnit.WorkUnitStateEnum.Running Then
                cell.Style.BackColor = Color.DarkSeaGreen
                cell.Value = 0
                cell.ToolTipText = "Processor (Waiting)"
              Else
                ' Running slots are coloured by kind of work: neural work splits into project,
                ' partial and plain, each with waiting and accelerated variants; non-neural work
                ' is either potential or preprocessing.
                If processor.IsNeuralProcessing = True Then
                  If processor.IsProjectProcessing = True Then
                    If processor.IsWaitingForHeavyCPUSection = True Then
                      cell.Style.BackColor = Color.MediumTurquoise
                      cell.ToolTipText = "Processor (Project-Waiting)" & vbNewLine

                    ElseIf processor.IsUsingAccelerator = True Then
                      cell.Style.BackColor = Color.Gold
                      cell.ToolTipText = "Processor (Project-Accelerated)" & vbNewLine

                    Else
                      cell.Style.BackColor = Color.LightSteelBlue
                      cell.ToolTipText = "Processor (Verification)" & vbNewLine

                    End If
                  ElseIf processor.IsPartialModel = True Then
                    If processor.IsWaitingForHeavyCPUSection = True Then
                      cell.Style.BackColor = Color.Plum
                      cell.ToolTipText = "Processor (Partial-Waiting)" & vbNewLine

                    ElseIf processor.IsUsingAccelerator = True Then
                      cell.Style.BackColor = Color.Gold
                      cell.ToolTipText = "Processor (Partial-Accelerated)" & vbNewLine

                    Else
                      cell.Style.BackColor = Color.Lavender
                      cell.ToolTipText = "Processor (Partial)" & vbNewLine

                    End If
                  Else
                    If processor.IsWaitingForHeavyCPUSection = True Then
                      cell.Style.BackColor = Color.MediumTurquoise
                      cell.ToolTipText = "Processor (Neural-Waiting)" & vbNewLine

                    ElseIf processor.IsUsingAccelerator = True Then
                      cell.Style.BackColor = Color.Gold
                      cell.ToolTipText = "Processor (Neural-Accelerated)" & vbNewLine

                    Else
                      cell.Style.BackColor = Color.PaleTurquoise
                      cell.ToolTipText = "Processor (Neural)" & vbNewLine

                    End If

                  End If

                ElseIf processor.IsNeuralPotential = True Then
                  cell.Style.BackColor = Color.LightSteelBlue
                  cell.ToolTipText = "Processor (Potential)" & vbNewLine

                Else
                  cell.Style.BackColor = Color.LightGreen
                  cell.ToolTipText = "Processor (Preprocessing)" & vbNewLine

                End If

                ' PercentComplete is a fraction from 0 to 1; the progress cell takes it scaled to
                ' 0 to 100.
                cell.Value = processor.PercentComplete * 100

                cell.ToolTipText &= processor.ToolTip & vbNewLine

                ' Exactly 0 reads "Initializing", 1 or more reads "Completing", and anything
                ' between shows one decimal, for example 0.4567 gives "45.7% Complete".
                If processor.PercentComplete = 0.0# Then
                  cell.ToolTipText &= "Initializing"
                ElseIf processor.PercentComplete >= 1.0# Then
                  cell.ToolTipText &= "Completing"
                Else
                  cell.ToolTipText &= (processor.PercentComplete * 100).ToString("F1") & "% Complete"
                End If

              End If
            End If

          End If

        Next

      Catch ex As Exception
        UpdateDisplayGridRow = False
        errorMessages = clsDPMessage.GenerateExceptionMessageText(ex, GetCurrentMethod, "", "")

      End Try

      General_GenerateFailMessage(UpdateDisplayGridRow, GetCurrentMethod, errorMessages, "")
    End Function

    ''' <summary>
    ''' Refreshes the slot already holding this work unit ID; otherwise it puts the work unit into
    ''' an empty slot. When no slot is empty the work unit is not shown.
    ''' </summary>
    Public Function UpdateWorkUnit(workUnit As clsDPWorkUnit) As Boolean
      UpdateWorkUnit = True
      Dim errorMessage As String = ""

      Try
        Dim workUnitFoundInList As Boolean = False
        Dim firstOpenSlot As clsStatusProcessor = Nothing

        ' The loop stops only on an ID match, and each empty slot overwrites the earlier pick, so
        ' the slot used is the last empty one in the list.
        For Each processor As clsStatusProcessor In m_ProcessorList
          If processor.WorkUnitID = workUnit.ID Then
            processor.Update(workUnit)
            workUnitFoundInList = True
            Exit For
          ElseIf processor.WorkUnitID = 0 Then
            firstOpenSlot = processor
          End If
        Next

        If workUnitFoundInList = False AndAlso firstOpenSlot IsNot Nothing Then
          firstOpenSlot.Update(workUnit)
        End If

      Catch ex As Exception
        UpdateWorkUnit = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, GetCurrentMethod, "", "")

      End Try

      General_GenerateFailMessage(UpdateWorkUnit, GetCurrentMethod, errorMessage, "")
    End Function

    Private m_Computer As clsDPComputer
    Private m_IsLocalComputer As Boolean
    Private m_ProcessorList As List(Of clsStatusProcessor)

  End Class

End Class
