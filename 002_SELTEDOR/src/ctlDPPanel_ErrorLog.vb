' Shows the stored message log in a grid panel and lets the user clear it or copy all or selected
' rows to the clipboard. InitializeResources builds a grid wrapper bound to the message display
' query, with a severity combo column. While the panel is visible, HandleTimer re-runs that query
' on each tick, so new messages appear without user action. Buttons and context-menu items call
' the same three handlers, so each action behaves the same from either entry point.
' InitializeResources must run before HandleTimer or a right-click, since both use the wrapper it
' creates.
Partial Friend Class ctlDPPanel_ErrorLog
    Inherits ctlDPPanel

    '=================================================================================================

    Private m_GridWrapper_Messages As clsDPDataGridViewWrapper = Nothing

    '=================================================================================================

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    '=================================================================================================

    Public Overrides Function PanelReturnsToStack() As Boolean
        Return True
    End Function

    '=================================================================================================

    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' The base result seeds success, and later steps can only clear it, so a base failure is
        ' still reported even when grid setup works.
        success = MyBase.InitializeResources(container, errorMessage, connection)

        Try

            ' Set up data grid view wrapper.

            ' Columns for the message log.
            Dim columnDefinitionsForDGV As New List(Of clsNDComboColumn)

            ' Severity is the only column given a combo definition here.
            columnDefinitionsForDGV.Add(clsDPMessage.ComboColumnForMessageSeverity())

            ' The wrapper is assigned before SetQuery, so the field holds a wrapper even if the
            ' query cannot be set.
            m_GridWrapper_Messages = New clsDPDataGridViewWrapper(dgvErrorLog, True, columnDefinitionsForDGV)

            ' A SetQuery failure replaces any base error text with this generic message.
            If Not m_GridWrapper_Messages.SetQuery(clsDPMessage.QueryStringForDisplay(), connection, False, False) Then
                success = False
                errorMessage = "Failed to set query."
            End If

        Catch ex As Exception
            success = False
            ' The exception text is built with the current method as context, and it overwrites
            ' any earlier error message.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

        Return success

    End Function

    '=================================================================================================

    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        success = MyBase.HandleTimer(connection)

        ' Refreshing only while visible keeps a hidden panel from querying the database on every
        ' tick.
        If PanelIsVisible() Then
            If Not m_GridWrapper_Messages.Refresh(0, False, False, False, connection) Then
                success = False
            End If
        End If

        ' This call receives the combined outcome on every tick, whether or not the panel was
        ' visible.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        Return success

    End Function

    '=================================================================================================

    Public Overrides Sub RequestCurrentDisplayClose()
        ' Closing by request goes through the button so that it follows the same path as a user
        ' click in btnClose_Click.
        btnClose.PerformClick()
    End Sub

    '=================================================================================================

    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        success = MyBase.UpdateContext(connection)

        If PanelIsVisible() Then
            ' The info box is only set while this panel is showing, so a hidden panel leaves
            ' another panel's info box alone.
            If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ErrorLog, frmDPMain.InfoBoxLocationEnum.TopCenter) Then
                success = False
            End If
        End If

        Return success

    End Function

    '=================================================================================================

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        ' Unset with zero arguments is passed when leaving this panel by its close button.
        ChangeDisplayOnReturn(ctlDPPanel.PanelTypeEnum.Unset, 0, 0)
    End Sub

    Private Sub btnClearLog_Click(sender As System.Object, e As System.EventArgs) Handles btnClearLog.Click
        Call HandleClearLog()
    End Sub

    Private Sub btnCopyLog_Click(sender As System.Object, e As System.EventArgs) Handles btnCopyLog.Click
        Call HandleCopyLog()
    End Sub

    Private Sub btnCopySelection_Click(sender As System.Object, e As System.EventArgs) Handles btnCopySelection.Click
        Call HandleCopySelection()
    End Sub

    Private Sub mnuErrorLog_ClearLog_Click(sender As System.Object, e As System.EventArgs) Handles mnuErrorLog_ClearLog.Click
        Call HandleClearLog()
    End Sub

    Private Sub mnuErrorLog_CopyLog_Click(sender As System.Object, e As System.EventArgs) Handles mnuErrorLog_CopyLog.Click
        Call HandleCopyLog()
    End Sub

    Private Sub mnuErrorLog_CopySelection_Click(sender As System.Object, e As System.EventArgs) Handles mnuErrorLog_CopySelection.Click
        Call HandleCopySelection()
    End Sub

    '=================================================================================================

    Private Sub HandleClearLog()

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Using confirmDialog As New frmDPPromptYesNo("Clear Error Log?", "Are you sure you want to clear the contents of the error log?")

            ' Any result other than Yes, including closing the prompt, returns before the cursor
            ' or the table is touched.
            If confirmDialog.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If

        End Using

        Me.Cursor = Cursors.WaitCursor

        Try

            ' Empties the Messages table that the grid's display query reads.
            g_DBAccess.ClearDatabaseTable("Messages", "", False, Nothing)

            ' Runs only if the clear did not throw, and logs an info message naming the computer,
            ' the application version and the database report string.
            General_GenerateMessage("Log Cleared By: " & FileSystem_GetComputerName() & ", Version: " & Application.ProductVersion & ", " & g_DBAccess.ReportString(), clsDPMessage.MessageSeverity.Severity_Info, Nothing)

        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
        Finally
            Me.Cursor = Cursors.Default
        End Try

        ' The failure dialog is shown after Finally has restored the normal cursor.
        If Not success Then
            Using d As New frmDPPromptOk("Could Not Clear Log", "An error occurred clearing the error log:" & vbCrLf & vbCrLf & errorMessage)
                d.ShowDialog()
            End Using
        End If

    End Sub

    '-------------------------------------------------------------------------------------------------

    Private Sub HandleCopyLog()

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim selectedCells As DataGridViewSelectedCellCollection

        Me.Cursor = Cursors.WaitCursor

        Try

            ' The user's selection is saved here so it can be restored after the select-all used
            ' for copying.
            selectedCells = dgvErrorLog.SelectedCells

            ' Select all and copy contents to clipboard.
            dgvErrorLog.SelectAll()
            Clipboard.Clear()
            ' Passing True to SetDataObject keeps the copied data on the clipboard after the
            ' application exits.
            Clipboard.SetDataObject(dgvErrorLog.GetClipboardContent, True)
            ' Clearing first and then reselecting only the saved cells puts the grid back to the
            ' user's original selection.
            dgvErrorLog.ClearSelection()

            ' Revert selection.
            For Each currentCell As DataGridViewCell In selectedCells
                currentCell.Selected = True
            Next

        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
        Finally
            Me.Cursor = Cursors.Default
        End Try

        If Not success Then
            ' Copying the whole log can fail on a large log, so the dialog suggests copying part
            ' of it instead.
            Using d As New frmDPPromptOk("Could Not Copy Log", "An error occurred copying the error log to the clipboard." & vbCrLf & vbCrLf & "You may need to copy only a subset of the log." & vbCrLf & vbCrLf & errorMessage)
                Call d.ShowDialog()
            End Using
        End If

    End Sub

    '-------------------------------------------------------------------------------------------------

    Private Sub HandleCopySelection()

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Me.Cursor = Cursors.WaitCursor

        Try

            Clipboard.Clear()
            ' Only the cells the user has selected are copied, and the selection is left
            ' unchanged.
            Clipboard.SetDataObject(dgvErrorLog.GetClipboardContent, True)

        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
        Finally
            Me.Cursor = Cursors.Default
        End Try

        If Not success Then
            Using d As New frmDPPromptOk("Could Not Copy Log", "An error occurred copying the error log to the clipboard." & vbCrLf & vbCrLf & "You may need to copy the entire log." & vbCrLf & vbCrLf & errorMessage)
                Call d.ShowDialog()
            End Using
        End If

    End Sub

    Private Sub dgvErrorLog_CellMouseClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvErrorLog.CellMouseClick

        ' Any exception is ignored, so a bad click, such as one outside the data rows where the
        ' row index is negative, just leaves the menu closed.
        Try

            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                ' Right-clicking a row that is not selected selects it first, so the menu acts on
                ' the row under the cursor. Right-clicking a row that is already selected keeps a
                ' multi-row selection.
                If Not dgvErrorLog.Rows(e.RowIndex).Selected Then
                    m_GridWrapper_Messages.SelectRowIndex(e.RowIndex, True)
                End If
                ' The menu opens at the mouse position in screen coordinates, not at coordinates
                ' within the grid.
                mnuErrorLog.Show(System.Windows.Forms.Cursor.Position.X, System.Windows.Forms.Cursor.Position.Y)
            End If

        Catch ex As Exception
        End Try

    End Sub

    '=================================================================================================

End Class
