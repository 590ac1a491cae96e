' Lets the user browse stored external data sources, view one source's data table, rename it,
' delete it, or go to the import panel to add a new one. A change of selection in the upper grid
' goes through HandleNewDataSelection, which loads the entry into m_SelectedExternalData, fills
' the name box and points the lower grid at that entry's data table. m_SelectedExternalData is the
' state the handlers share: its pending changes decide whether leaving the panel or switching rows
' needs confirmation, and UpdateModifyControls reads it to enable the edit and delete controls.
' InitializeResources must run before the timer, context and selection methods, because they use
' the grid wrappers it creates.
Imports System.Reflection

Friend Class ctlDPPanel_ManageExternalData
  Inherits ctlDPPanel

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

  End Sub

#Region " Private Types and Constants "

#End Region

#Region " Panel Launching Methods "

#Region " Return To Stack "

  Public Overrides Function PanelReturnsToStack() As Boolean
    Return True
  End Function

#End Region

#Region " Initialize Resources "

  Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' The base result is kept, so a base failure is still reported even when the setup below
    ' succeeds.
    Dim success As Boolean = MyBase.InitializeResources(container, errorMessage, connection)

    Try

      Dim comboColumns As New List(Of clsNDComboColumn)
      ' The list grid gets a combo column for the source's type, built by the data source class.
      comboColumns.Add(clsDPExternalDataSource.ComboColumnForType())
      m_GridWrapper_ExternalData = New clsDPDataGridViewWrapper(dgvExternalData, False, comboColumns)
      m_GridWrapper_ExternalData.SetQuery(clsDPExternalDataSource.QueryStringForDisplay(), connection, False, False)

      ' The selected-data grid gets no query here; HandleNewDataSelection assigns one once an
      ' entry is loaded.
      m_GridWrapper_SelectedData = New clsDPDataGridViewWrapper(dgvSelectedData, False, Nothing)

      ' With nothing selected yet, this disables the selected-data group and the delete button.
      If Not UpdateModifyControls(connection) Then
        success = False
        errorMessage = "UpdateModifyControls failed."
      End If

    Catch ex As Exception
      ' Any exception during setup turns into a failed result and a generated message, not a
      ' thrown error.
      success = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
    End Try

    Return success
  End Function

#End Region

#Region " Allow Exit "

  Public Overrides Function ExitingCurrentPanel() As Boolean

    ' Leaving the panel is allowed exactly when HandleCancel allows it.
    If HandleCancel() Then
      Return True
    Else
      Return False
    End If

  End Function

  Protected Function HandleCancel() As Boolean

    Dim allowCancel As Boolean = True

    ' The prompt appears only when a loaded entry has unsaved changes; otherwise leaving is
    ' allowed at once.
    If m_SelectedExternalData IsNot Nothing Then
      If m_SelectedExternalData.HasPendingChanges Then
        Dim dial As New frmDPPromptYesNo(frmDPPromptOk.DefaultCancelTitle("Changes"), frmDPPromptOk.DefaultCancelDescription("Manage External Data"))
        ' Only a No answer keeps the panel; any other dialog result discards the changes.
        If dial.ShowDialog = Windows.Forms.DialogResult.No Then
          allowCancel = False
        End If
      End If
    End If

    If allowCancel Then
      ' Dropping the reference discards the pending edits held by the entry.
      m_SelectedExternalData = Nothing
    End If

    Return allowCancel

  End Function

#End Region

#End Region

#Region " Properties "

#End Region

#Region " Update Methods "

  Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = MyBase.HandleTimer(connection)

    Try

      ' Hidden panels skip both refreshes, so the timer costs no queries while another panel is
      ' shown.
      If PanelIsVisible() Then
        If Not m_GridWrapper_ExternalData.Refresh(CurrentExternalDataSourceID, False, False, False, connection) Then success = False
        ' The selected-data grid is refreshed with 0 rather than a source ID.
        If Not m_GridWrapper_SelectedData.Refresh(0, False, False, False, connection) Then success = False
      End If

    Catch ex As Exception
      ' Exceptions are swallowed here and reported only through GenerateFailMessage below.
      success = False
    End Try

    GenerateFailMessage(success, MethodBase.GetCurrentMethod)

    Return success
  End Function

  ''' <summary>
  ''' Sent when the user clicks the close button of the panel.
  ''' The receiving panel should prepare to be closed.
  ''' </summary>
  ''' <remarks>Typically will just cause the close button click event to be called.</remarks>
  Public Overrides Sub RequestCurrentDisplayClose()
    btnClose.PerformClick()
  End Sub

#Region " Update Context "

  Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = MyBase.UpdateContext(connection)

    If PanelIsVisible() Then
      If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ManageExternalData, frmDPMain.InfoBoxLocationEnum.TopRight) Then
        success = False
      End If
      m_GridWrapper_ExternalData.Refresh(CurrentExternalDataSourceID, False, False, False, connection)
      ' The refresh selects its row while selection changes are ignored: the highlighted row is
      ' loaded here as a click on it would load it.
      dgvExternalData_SelectionChanged(dgvExternalData, EventArgs.Empty)
    End If

		Return success
	End Function

#End Region

#End Region

#Region " Button Handles "

  Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

    ' Both add buttons open the import panel with no IDs, so adding a source happens there.
    ChangeDisplay(PanelTypeEnum.ImportData, 0, 0, 0)

  End Sub

  Private Sub btnAdd2_Click(sender As Object, e As EventArgs) Handles btnAdd2.Click

    ChangeDisplay(PanelTypeEnum.ImportData, 0, 0, 0)

  End Sub

  Private Sub btnChangeName_Click(sender As Object, e As EventArgs) Handles btnChangeName.Click

    If m_SelectedExternalData IsNot Nothing Then
      ' Persists the pending name change; afterwards the caption shows the new name and the
      ' change-name button is re-evaluated.
      m_SelectedExternalData.Storage_Write(Nothing, False, False, "")
      grpSelectedData.Text = "Selected Data: " & m_SelectedExternalData.DisplayName
      UpdateModifyControls()
    End If

  End Sub

  Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

    If HandleCancel() Then
      ' Runs only if HandleCancel allowed leaving, so unsaved changes are never dropped without
      ' the prompt.
      ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
    End If

  End Sub

  Private Sub dgvExternalData_SelectionChanged(sender As Object, e As EventArgs) Handles dgvExternalData.SelectionChanged

    Dim id As Integer = m_GridWrapper_ExternalData.SelectedID

    ' An ID of 0 or less means no valid row is selected, and the event is ignored.
    If id > 0 Then

      Dim abortSelection As Boolean = False

      If m_SelectedExternalData IsNot Nothing Then
        If m_SelectedExternalData.HasPendingChanges Then
          Dim dial As New frmDPPromptYesNo("Cancel Changes?", "You have selected new data." & vbCrLf & vbCrLf & "Throw away current changes?")
          ' On No, the loaded entry and its pending changes stay in place.
          If dial.ShowDialog = Windows.Forms.DialogResult.No Then
            abortSelection = True
          End If
        End If
      End If

      If Not abortSelection Then
        HandleNewDataSelection(id, False, False, Nothing)
      End If

    End If

  End Sub

  Public Function HandleNewDataSelection(externalDataID As Integer, Optional updateGridSelection As Boolean = True, Optional reloadSelection As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' While the list grid wrapper ignores selection changes, the call does nothing and returns
    ' True.
    If Not m_GridWrapper_ExternalData.IgnoreSelectionChanges Then

      ' Reloads only when nothing is loaded, the ID differs, or a reload is forced; a repeat
      ' selection of the same entry keeps its state.
      If m_SelectedExternalData Is Nothing OrElse m_SelectedExternalData.ID <> externalDataID OrElse reloadSelection Then

        grpSelectedData.Text = "Selected Data"
        m_GridWrapper_SelectedData.Clear()

        If externalDataID <> 0 Then

          ' With updateGridSelection set, this only moves the grid's selection; the resulting
          ' SelectionChanged event calls back here with False, which does the actual load after
          ' the pending-changes prompt.
          If updateGridSelection Then
            For Each row As DataGridViewRow In dgvExternalData.Rows
              If row.Cells("ID").Value = externalDataID Then
                row.Selected = True
                ' If column 1 is hidden, the row is still selected but the current cell does not
                ' move and the search continues.
                If row.Cells(1).Visible Then
                  dgvExternalData.CurrentCell = row.Cells(1)
                  Exit For
                End If
              End If
            Next
          Else
            ' Recorded so timer and context refreshes of the list keep this ID.
            CurrentExternalDataSourceID = externalDataID
            m_SelectedExternalData = Database_GetExternalDataSourceEntryForID(externalDataID, Nothing)
            If m_SelectedExternalData IsNot Nothing Then

              ' m_SelectedExternalData is already assigned, so setting the text raises
              ' TextChanged, which passes this same name back through SetDisplayName.
              txtDataName.Text = m_SelectedExternalData.DisplayName
              chkSequential.Checked = m_SelectedExternalData.DataIsSequential

              ' The lower grid's query is built from the loaded entry; if it fails the control
              ' states are not updated.
              If Not m_GridWrapper_SelectedData.SetQuery(clsDPExternalDataSource.QueryStringForDataTableDisplay(m_SelectedExternalData), connection, False, True) Then
                success = False
              Else

                If Not UpdateModifyControls(Nothing) Then success = False

              End If

              grpSelectedData.Text = "Selected Data: " & m_SelectedExternalData.DisplayName

            End If
          End If

        End If

      End If

    End If

    Return success
  End Function

#End Region

#Region " Query "

  Public Function UpdateModifyControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    If m_SelectedExternalData IsNot Nothing Then

      grpSelectedData.Enabled = True
      lblDataName.Enabled = True
      txtDataName.Enabled = True
      ' The rename button is usable only while the entry holds an unsaved name change.
      btnChangeName.Enabled = m_SelectedExternalData.HasPendingChanges
      ' A source referenced by projects cannot be deleted, and the group shows a warning line
      ' saying so.
      btnDelete.Enabled = Not m_SelectedExternalData.IsInUse(connection)

      If m_SelectedExternalData.IsInUse(connection) Then
        grpSelectedData.SetText2("Data is referenced by one or more projects.", Color.OrangeRed)
      Else
        grpSelectedData.ClearText2()
      End If

    Else
      ' With no entry loaded, the whole edit group and the delete button are disabled.
      grpSelectedData.Enabled = False
      btnDelete.Enabled = False
    End If

    Return success
  End Function

  Private Sub txtDataName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDataName.TextChanged

    If m_SelectedExternalData IsNot Nothing Then
      ' Each keystroke updates the entry's name in memory; it is persisted only by btnChangeName.
      m_SelectedExternalData.SetDisplayName(txtDataName.Text, True, Nothing)
      UpdateModifyControls()
    End If

  End Sub

  Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

    If m_SelectedExternalData IsNot Nothing Then
      ' The in-use check is repeated here, not only through the button's enabled state.
      If Not m_SelectedExternalData.IsInUse(Nothing) Then
        Dim dial As New frmDPPromptYesNo("Delete Selection?", "Do you want to delete '" & m_SelectedExternalData.DisplayName & "'?")
        If dial.ShowDialog = Windows.Forms.DialogResult.Yes Then
          ' The ID is saved before the reference is cleared because the list refresh below still
          ' needs it.
          Dim dataID As Integer = m_SelectedExternalData.ID
          m_SelectedExternalData.Storage_Delete("", Nothing, Nothing)
          m_SelectedExternalData = Nothing
          grpSelectedData.Text = "Selected Data"
          txtDataName.Text = ""
          UpdateModifyControls(Nothing)
          m_GridWrapper_SelectedData.Clear()
          m_GridWrapper_ExternalData.Refresh(dataID, False, False, False, Nothing)
          ' Reset so later timer refreshes of the list no longer pass the deleted source's ID.
          CurrentExternalDataSourceID = 0
        End If
      End If
    End If

  End Sub

#End Region

#Region " Member Variables "

  Private m_GridWrapper_ExternalData As clsDPDataGridViewWrapper = Nothing
  Private m_GridWrapper_SelectedData As clsDPDataGridViewWrapper = Nothing
  ''' <summary>
  ''' The entry currently shown and edited; Nothing means no selection, and its ID is compared to
  ''' skip redundant reloads.
  ''' </summary>
  Private m_SelectedExternalData As clsDPExternalDataSource = Nothing

#End Region

End Class
