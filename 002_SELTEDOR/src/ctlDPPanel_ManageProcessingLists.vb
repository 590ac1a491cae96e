' Manages processing lists in a panel: a grid lists them, the chosen list's name and status appear
' in a group box, and a tree shows its processing items sorted into database-defined folders with
' their parameters beneath. Grid selection, timer polling and context updates all lead into
' HandleNewProcessingListSelection. It loads the list by ID, stores it in CurrentProcessingListID
' and calls UpdateModifyControls, which in turn rebuilds the tree through LoadSelectedListTree.
' Tree node Name strings carry IDs: folders use the negated tree node ID, and items and parameters
' use their own positive IDs; the selection and state-restoring code relies on that sign split.
' The item dialogs and item delete act on the held list object, and each is followed by a tree
' reload that re-reads the list from the database.
Partial Friend Class ctlDPPanel_ManageProcessingLists
    Inherits ctlDPPanel


#Region "Class Wide Variables"
    ' Enum for tree image indexes.
    Private Enum TreeImageEnum
        ''' <summary>
        ''' Values are image indexes for the tree view. Folder must stay 0, because branch counting
        ''' recognizes folders by ImageIndex = folder. Network indexes must stay at or above nn_low
        ''' and function indexes below it, because LoadSelectedListTree_DefinitionCount treats any
        ''' non-folder node at nn_low or higher as a topology.
        ''' </summary>
        folder = 0

        fn_low = 1
        fn_regular = 2
        fn_high = 3

        nn_low = 4
        nn_regular = 5
        nn_high = 6

        parm_static = 7
        parm_low = 8
        parm_regular = 9
        parm_high = 10
    End Enum

    ' Grid wrapper for the processing lists
    Private m_GridWrapper_ProcessingLists As clsDPDataGridViewWrapper = Nothing

    ' The processing list that is current selected
    Private m_SelectedProcessingList As clsDPProcessingList = Nothing

    ' The ID of the selected processing list's item that is selected (when available)
    Private m_SelectedProcessingListItemID As Integer = 0
#End Region


#Region "Overrides: clsDPPanel"
    Public Overrides Function PanelReturnsToStack() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs the base initialization first and keeps its result; a failure while setting up the grid
    ''' only lowers success to False and is never rethrown to the caller.
    ''' </summary>
    Public Overrides Function InitializeResources(ByVal container As frmDPMain, _
                                                  Optional ByRef errorMessage As String = "", _
                                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        'Initialize resources.
        Dim success As Boolean = MyBase.InitializeResources(container, errorMessage, connection)

        Try
            ' HandleTimer calls this wrapper's Refresh and the SelectionChanged handler reads its
            ' SelectedID, so both expect this setup to have succeeded.
            m_GridWrapper_ProcessingLists = New clsDPDataGridViewWrapper(dgvProcessingLists, False, Nothing)
            m_GridWrapper_ProcessingLists.SetQuery(clsDPProcessingList.QueryStringForDisplay(), _
                                                    connection, _
                                                    False, _
                                                    False)

        Catch ex As Exception
            success = False
            ' The exception text goes back through the ByRef errorMessage for the caller to
            ' report.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, _
                                                                        System.Reflection.MethodBase.GetCurrentMethod, _
                                                                        "", _
                                                                        "")
        End Try


        Return success
    End Function

    ''' <summary>
    ''' Leaving the panel takes the same cancel path as the Close button, so the held list is
    ''' dropped and the next UpdateContext reloads it from CurrentProcessingListID.
    ''' </summary>
    Public Overrides Function ExitingCurrentPanel() As Boolean
        If HandleCancel() Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the in-memory selection; success is never lowered here, so callers take their proceed
    ''' branch.
    ''' </summary>
    Protected Function HandleCancel() As Boolean
        Dim success As Boolean = True
        If success Then
            m_SelectedProcessingList = Nothing
        End If

        Return success
    End Function

    ''' <summary>
    ''' Polls while the panel is visible. It refreshes the grid, keeping CurrentProcessingListID
    ''' selected. If the held saved list still reports RequiresUpdate, it reloads that list with
    ''' reloadSelection True and updateGridSelection False, so the status text and tree follow the
    ''' update without moving the grid.
    ''' </summary>
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = MyBase.HandleTimer(connection)

        Try
            If PanelIsVisible() Then
                m_GridWrapper_ProcessingLists.Refresh(CurrentProcessingListID, False, True, False, connection)

                If m_SelectedProcessingList IsNot Nothing AndAlso m_SelectedProcessingList.ID > 0 AndAlso _
                   m_SelectedProcessingList.RequiresUpdate Then
                    success = HandleNewProcessingListSelection(CInt(m_SelectedProcessingList.ID), False, True)
                End If
            End If

        Catch ex As Exception
            success = False
        End Try
        ' An exception or a failed reload is reported through GenerateFailMessage, not rethrown.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        Return success
    End Function

    ''' <summary>
    ''' Routes close requests through the Close button's handler so the same cancel and display
    ''' change happen.
    ''' </summary>
    Public Overrides Sub RequestCurrentDisplayClose()
        btnClose.PerformClick()
    End Sub


    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Make parent perform generic functions first.
        Dim success As Boolean = MyBase.UpdateContext(connection)

        ' Update display.
        If PanelIsVisible() Then
            ' Reset the info box
            If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ManageProcessingLists, frmDPMain.InfoBoxLocationEnum.TopRight) Then
                success = False
            End If


            ' A load happens only when the stored ID is non-zero and differs from the held list,
            ' or no list is held (for example after HandleCancel set it to Nothing). An ID of 0
            ' skips loading.
            If CurrentProcessingListID <> 0 Then
                If m_SelectedProcessingList Is Nothing OrElse _
                   m_SelectedProcessingList.ID <> CurrentProcessingListID Then
                    success = HandleNewProcessingListSelection(CurrentProcessingListID, True, False)
                End If
            End If
        End If

        Return success
    End Function

#End Region

#Region "General Button Controls"
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' Add needs a saved list (ID not 0) as its starting point; with nothing selected or an
        ' unsaved list the click does nothing.
        If m_SelectedProcessingList Is Nothing OrElse m_SelectedProcessingList.ID = 0 Then
            ' Nothing selected.  Do nothing.
            Return
        End If

        ' Handle NOT being able to save current list before creating a new section.
        Dim abort As Boolean = False

        If abort Then Return

        ' ChangeToNewCopy changes the held object in place (Copy passes False). The ID passed next
        ' is read from that same object, so with reloadSelection False the call takes its
        ' same-list branch and only resets the group title. UpdateModifyControls then refreshes
        ' the name, buttons and tree.
        m_SelectedProcessingList.ChangeToNewCopy(True)
        HandleNewProcessingListSelection(CInt(m_SelectedProcessingList.ID), True, False)
        UpdateModifyControls()
    End Sub

    ''' <summary>
    ''' The second add button shares the first button's handler and its guards.
    ''' </summary>
    Private Sub btnAdd2_Click(sender As Object, e As EventArgs) Handles btnAdd2.Click
        btnAdd_Click(sender, e)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' HandleCancel succeeds here, so Close clears the selection and then calls
        ' ChangeDisplayOnReturn with Unset and zero IDs.
        If HandleCancel() Then
            ' Exit the display.
            ChangeDisplayOnReturn(ctlDPPanel.PanelTypeEnum.Unset, 0, 0)
        Else
            ' Cancel handled other workflow.
        End If
    End Sub

    Private Sub btnDeleteSelection_Click(sender As Object, e As EventArgs) Handles btnDeleteSelection.Click
        ' Delete and revert both need edit rights; a missing or read-only list ignores the click.
        If m_SelectedProcessingList Is Nothing OrElse Not m_SelectedProcessingList.UserCanEdit(Nothing) Then
            Return
        End If

        ' With ID 0, no storage delete is made. Instead, the held object is replaced by reloading
        ' CurrentProcessingListID, with the grid selection updated to match.
        If m_SelectedProcessingList.ID = 0 Then
            If CurrentProcessingListID <> 0 Then
                ' Revert to the current processing list.
                HandleNewProcessingListSelection(CurrentProcessingListID, True, False)
            Else
                ' No list selected and no database item to revert to!
            End If
        Else
            Dim dlg As New frmDPPromptYesNo("Delete Selection?", _
                                            "Do you want to delete '" & m_SelectedProcessingList.Name & "'?")
            If dlg.ShowDialog() = DialogResult.Yes Then
                ' User selected yes so delete.
                Dim id As Integer = CInt(m_SelectedProcessingList.ID)

                ' The local id was captured first because the reference is set to Nothing next;
                ' CurrentProcessingListID is cleared only when it pointed at the deleted list.
                m_SelectedProcessingList.Storage_Delete("", Nothing, Nothing)
                m_SelectedProcessingList = Nothing

                If CurrentProcessingListID = id Then
                    CurrentProcessingListID = 0
                End If
                ' The controls still show the deleted list until they are updated for no list.
                UpdateModifyControls()
            Else
                ' User selected no so do nothing.
            End If
        End If

        ' Runs on every path, including No and revert. It re-applies the info box and loads
        ' CurrentProcessingListID when that ID is non-zero and differs from the held list. After
        ' the current list is deleted the ID is 0, so the panel stays empty.
        UpdateContext(Nothing)
    End Sub

    ''' <summary>
    ''' Only positive grid IDs start a switch. updateGridSelection is False because the grid already
    ''' holds the user's selection, and setting it again from inside its own SelectionChanged event
    ''' is avoided.
    ''' </summary>
    Private Sub dgvProcessingLists_SelectionChanged(sender As Object, e As EventArgs) Handles dgvProcessingLists.SelectionChanged
        Dim currentID As Integer = m_GridWrapper_ProcessingLists.SelectedID
        If currentID <= 0 Then Return

        ' Handle NOT being able to save current list before selecting another.
        Dim abort As Boolean = False

        If abort = False Then
            ' Okay to switch.
            HandleNewProcessingListSelection(currentID, False, False)
        End If
    End Sub

    Private Sub btnCopySelection_Click(sender As Object, e As EventArgs) Handles btnCopySelection.Click
        ' Only a missing list is rejected here; UpdateModifyControls disables the button itself
        ' when the ID is 0.
        If m_SelectedProcessingList Is Nothing Then Return

        ' As in btnAdd_Click, the selection call sees the same ID and only resets the title, so
        ' UpdateModifyControls does the refresh.
        m_SelectedProcessingList.ChangeToNewCopy(False)
        HandleNewProcessingListSelection(CInt(m_SelectedProcessingList.ID), True, False)
        UpdateModifyControls()
    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged
        ' TextChanged also fires when UpdateModifyControls assigns the loaded name, so SetName
        ' then receives the name the list already has; a read-only list never gets SetName.
        If m_SelectedProcessingList Is Nothing OrElse Not m_SelectedProcessingList.UserCanEdit(Nothing) Then
            Exit Sub
        End If

        m_SelectedProcessingList.SetName(txtName.Text, Nothing)
    End Sub


#End Region

#Region "List Selection Workflow"
    ''' <summary>
    ''' Central switch for the selected list. It returns True without doing anything while the grid
    ''' wrapper ignores selection changes, and it loads only for a non-zero ID that differs from the
    ''' held list, or when reloadSelection is True. Example: held ID 7, called with 7 and no reload,
    ''' gives a title reset only. Called with 9, it selects grid row 9 (if asked), sets
    ''' CurrentProcessingListID to 9, reads the list from the database and rebuilds the controls and
    ''' tree.
    ''' </summary>
    Public Function HandleNewProcessingListSelection(ByVal processingListID As Integer, _
                                                     Optional ByVal updateGridSelection As Boolean = True, _
                                                     Optional ByVal reloadSelection As Boolean = False) As Boolean
        Dim success As Boolean = True

        If m_GridWrapper_ProcessingLists.IgnoreSelectionChanges Then
            ' Ignore the event.
            Return True
        End If

        If m_SelectedProcessingList Is Nothing OrElse _
           m_SelectedProcessingList.ID <> processingListID OrElse _
                reloadSelection Then

            If processingListID <> 0 Then
                ' Update the grid's selection to match the new list.
                If updateGridSelection Then
                    ' Rows are matched on the ID column. The loop stops at the first match whose
                    ' cell 1 is visible, and making that cell current brings the row into view.
                    ' Setting Selected can raise SelectionChanged, which re-enters this method
                    ' with updateGridSelection False.
                    For Each row As DataGridViewRow In dgvProcessingLists.Rows
                        If row.Cells("ID").Value = processingListID Then
                            row.Selected = True
                            If row.Cells(1).Visible Then
                                dgvProcessingLists.CurrentCell = row.Cells(1)
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' The ID is stored before the load, so later UpdateContext calls compare against
                ' it.
                CurrentProcessingListID = processingListID
                ' Update the selected processing list
                m_SelectedProcessingList = modDPDatabase.Database_ProcessingListForID(processingListID, Nothing)

                grpModifyList.Text = "Selected Processing List: " + m_SelectedProcessingList.Name

                ' The result is that of UpdateModifyControls, which includes the tree rebuild.
                success = UpdateModifyControls()
            Else
                ' No list selected; ID = 0
            End If
        Else
            ' Event ignored so do not clear info controls.
            grpModifyList.Text = "Selected Processing List"
        End If

        Return success
    End Function

    ''' <summary>
    ''' Brings every control in the modify group into line with the held list, then rebuilds the
    ''' tree without re-reading the list. With no list, it disables the group, copy, delete and tree
    ''' buttons, leaves Add enabled and returns False; that False also skips the tree load at
    ''' ShowTree.
    ''' </summary>
    Public Function UpdateModifyControls() As Boolean
        Dim success As Boolean = True
        If m_SelectedProcessingList Is Nothing Then
            success = False
            grpModifyList.ClearText2()
            grpModifyList.Enabled = False
            btnCopySelection.Enabled = False
            btnDeleteSelection.Enabled = False

            btnAdd.Enabled = True
            btnAdd2.Enabled = True

            btnTreeAdd.Enabled = False
            btnTreeDelete.Enabled = False
            btnTreeModify.Enabled = False
            GoTo ShowTree
        End If

        grpModifyList.Enabled = True

        ' Update Settings display area.
        txtName.Text = m_SelectedProcessingList.Name

        ' Edit rights are read once and drive the delete and tree-add buttons; the name box uses
        ' the system-list flag instead.
        Dim canEditList As Boolean = m_SelectedProcessingList.UserCanEdit(Nothing)

        ' Show if the list is being updated.
        If m_SelectedProcessingList.RequiresUpdate Then
            ' Status text priority is: update pending, then system list, then in use, else blank.
            ' A custom list (DefaultType None) that needs an update is marked up to date right
            ' here, and no status text is set for it in this pass. Other lists show 'Updating...'
            ' when DatabaseVersion is above -1 and 'Generating...' otherwise.
            If m_SelectedProcessingList.DefaultType = clsDPProcessingList.DefaultTypeEnum.None Then
                ' Custom list that is out of the date; mark the list as updated.
                ' Note: Handling using the objects to save time (they must already be
                '       handling data, so just let them).
                m_SelectedProcessingList.MarkUpToDate(Nothing)
            ElseIf m_SelectedProcessingList.DatabaseVersion > -1 Then
                ' Updating the database
                grpModifyList.SetText2("Updating...", Color.OrangeRed)
            Else
                ' Generating the list
                grpModifyList.SetText2("Generating...", Color.OrangeRed)
            End If
        ElseIf m_SelectedProcessingList.IsSystemProcessingList Then
            grpModifyList.SetText2("Non-Modifiable System Processing List", Color.OrangeRed)
        ElseIf m_SelectedProcessingList.IsInUse(Nothing) Then
            grpModifyList.SetText2("Processing List Referenced By Experiment", Color.OrangeRed)
        Else
            grpModifyList.ClearText2()
        End If

        txtName.Enabled = Not m_SelectedProcessingList.IsSystemProcessingList

        ' Delete needs edit rights and a saved ID; copy and both add buttons need only a saved ID.
        btnDeleteSelection.Enabled = (canEditList AndAlso _
                                      m_SelectedProcessingList.ID <> 0)
        btnCopySelection.Enabled = (m_SelectedProcessingList.ID <> 0)

        btnAdd.Enabled = (m_SelectedProcessingList.ID <> 0)
        btnAdd2.Enabled = (m_SelectedProcessingList.ID <> 0)

        btnTreeAdd.Enabled = canEditList
        ' Tree modify and delete start disabled. They are re-enabled through
        ' tvListTree_AfterSelect when the rebuild reselects the previous item node or the user
        ' picks one.
        btnTreeDelete.Enabled = False
        btnTreeModify.Enabled = False

ShowTree:
        If success Then
            ' refreshList False: the tree is rebuilt from the held object, not from a new database
            ' read.
            success = LoadSelectedListTree(False)
        End If

        Return success
    End Function
#End Region

#Region "List Selection Workflow: Process Tree"
    ''' <summary>
    ''' The dialog works on the held list object; afterwards the list is re-read from the database
    ''' (refreshList True) so the tree shows what is stored now.
    ''' </summary>
    Private Sub btnTreeAdd_Click(sender As Object, e As EventArgs) Handles btnTreeAdd.Click
        Dim dlg As New frmDPAddProcessing(m_SelectedProcessingList)
        dlg.ShowDialog()
        LoadSelectedListTree(True)
    End Sub

    Private Sub btnTreeModify_Click(sender As Object, e As EventArgs) Handles btnTreeModify.Click
        ' m_SelectedProcessingListItemID is 0 when nothing or a folder is selected. On a parameter
        ' node it holds the parent item's ID, so the dialog opens on that item.
        If m_SelectedProcessingListItemID = 0 Then Return

        Dim dlg As New frmDPModifyParameters(m_SelectedProcessingList, m_SelectedProcessingListItemID)
        dlg.ShowDialog()
        LoadSelectedListTree(True)
    End Sub

    Private Sub btnTreeDelete_Click(sender As Object, e As EventArgs) Handles btnTreeDelete.Click
        If m_SelectedProcessingListItemID = 0 Then Return

        ' The ID is looked up again in the held list; a missing item ends the click without a
        ' prompt.
        Dim listItem As clsDPProcessingListItem = m_SelectedProcessingList.ProcessingListItemForID(m_SelectedProcessingListItemID)
        If listItem Is Nothing Then Return

        Dim dlg As New frmDPPromptYesNo("Delete Processing?", _
                                        "Delete " & vbCrLf + _
                                        vbCrLf + listItem.Description(Nothing) + _
                                            vbCrLf + vbCrLf + _
                                        " from this list?")
        If dlg.ShowDialog() <> DialogResult.Yes Then Return

        ' Deletion goes through the list object, then the list is re-read so the tree reflects it.
        m_SelectedProcessingList.DeleteProcessingListItemID(m_SelectedProcessingListItemID)
        LoadSelectedListTree(True)
    End Sub

    ''' <summary>
    ''' Folder names are negative, so their listItemID of 0 or less disables the item buttons. A
    ''' positive name that is not an item of the list is taken as a parameter, and the parent item's
    ''' ID is used instead. Example: parameter node '42' under item node '7' gives listItemID 7 and
    ''' onParameter True.
    ''' </summary>
    Private Sub tvListTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvListTree.AfterSelect
        Dim listItemID As Integer = CInt(e.Node.Name)
        Dim onParameter As Boolean = False
        If listItemID > 0 AndAlso m_SelectedProcessingList.ProcessingListItemForID(listItemID) Is Nothing Then
            listItemID = 0
            If e.Node.Parent IsNot Nothing Then
                listItemID = CInt(e.Node.Parent.Name)
                onParameter = True
            End If
        End If
        HandleProcessingListItemSelection(listItemID, onParameter)
    End Sub

    Private Sub tvListTree_DoubleClick(sender As Object, e As EventArgs) Handles tvListTree.DoubleClick
        ' PerformClick raises Click only when the button can be selected, so a double-click does
        ' nothing while Modify is disabled.
        btnTreeModify.PerformClick()
    End Sub

    Private Function HandleProcessingListItemSelection(ByVal listItemID As Integer, onParameter As Boolean) As Boolean
        Dim success As Boolean = True

        ' The ID is recorded first, even when the list is missing or the ID is 0 or negative, so
        ' the Modify and Delete guards always read the latest selection.
        m_SelectedProcessingListItemID = listItemID

        If m_SelectedProcessingList Is Nothing OrElse listItemID <= 0 Then
            btnTreeModify.Enabled = False
            btnTreeDelete.Enabled = False
            GoTo Done
        End If

        ' Editors get Modify. On a parameter node, Add and Delete are disabled because the stored
        ' ID refers to the parent item. Read-only users keep the button enabled but labelled for
        ' viewing.
        If m_SelectedProcessingList.UserCanEdit(Nothing) Then
            btnTreeAdd.Enabled = Not onParameter
            btnTreeModify.Enabled = True
            btnTreeModify.Text = "Modify Parameters..."
            btnTreeDelete.Enabled = Not onParameter
        Else
            btnTreeAdd.Enabled = False
            btnTreeModify.Enabled = True
            btnTreeModify.Text = "View Parameters..."
            btnTreeDelete.Enabled = False
        End If


Done:
        Return success
    End Function

    ''' <summary>
    ''' Rebuilds the tree. It opens a connection if needed and optionally re-reads the list. It
    ''' saves the expanded and visible branch state keyed by node name, then clears the tree and
    ''' reloads folders from the database. Each item is hung under its folder with its parameters
    ''' beneath. Finally it adds counts, drops empty folders and restores the saved state. Failures
    ''' are reported through General_GenerateFailMessage and returned as False.
    ''' </summary>
    Private Function LoadSelectedListTree(Optional ByVal refreshList As Boolean = False) As Boolean
        Dim success As Boolean = True ' Overall success variable.
        Dim failureMessage As String = ""

        If m_SelectedProcessingList Is Nothing Then
            ' With no list, the tree is cleared and the method returns True.
            tvListTree.Nodes.Clear()
            GoTo Done
        End If


        ' Get a database connection.
        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        Dim preExistingConnection As Boolean = False
        ' preExistingConnection records whether a connection was already open, so the Finally
        ' block closes only one this call opened.
        If Not Database_OpenConnectionIfNeeded(connection, preExistingConnection, True, True, "", 0) Then
            success = False
            failureMessage = "Could not get connection."
            GoTo Done
        End If
        Try
            ' Refresh the list (reloads items).
            If refreshList Then m_SelectedProcessingList = _
                modDPDatabase.Database_ProcessingListForID(CInt(m_SelectedProcessingList.ID), connection)

            ' Get old tree state.
            Dim oldTreeState As New Dictionary(Of Integer, Boolean)
            Dim oldTreeVisibleState As New Dictionary(Of Integer, Boolean)
            ' State must be captured before Nodes.Clear, since it is read from the live nodes.
            LoadSelectedListTree_GetTreeState(tvListTree.Nodes, oldTreeState, oldTreeVisibleState)

            ' Reload tree.
            tvListTree.Nodes.Clear()
            ' Folders are loaded from the root (parent ID 0) downward before any items, because
            ' each item is placed by finding its folder node.
            If LoadSelectedListTree_LoadTreeBranches(tvListTree.Nodes, 0, Nothing) Then

                ' Add the items.
                For Each item As clsDPProcessingListItem In m_SelectedProcessingList.Items(connection)
                    ' An item without a positive folder ID, or whose folder is not in the tree,
                    ' sets success False, but the loop continues. The remaining items are still
                    ' shown, while the count and restore steps below are skipped.
                    Dim parentID As Integer = item.ProcessingTreeNodeID(Nothing)
                    If parentID > 0 Then
                        Dim branchNode As TreeNode = LoadSelectedListTree_TreeViewNodeFromID(parentID, connection)
                        If branchNode IsNot Nothing Then
                            Dim itemNode As New TreeNode(item.Description(connection))
                            ' The item ID stored as a positive name lets AfterSelect and the state
                            ' dictionaries tell items from folders.
                            itemNode.Name = CStr(item.ID)

                            ' Determine image
                            If item.ProcessingType(Nothing) = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                                itemNode.ImageIndex = TreeImageEnum.fn_regular
                                itemNode.SelectedImageIndex = TreeImageEnum.fn_regular
                            Else
                                itemNode.ImageIndex = TreeImageEnum.nn_regular
                                itemNode.SelectedImageIndex = TreeImageEnum.nn_regular
                            End If

                            branchNode.Nodes.Add(itemNode)
                            ' Reselecting the previously selected item raises AfterSelect, which
                            ' re-enables the item buttons that UpdateModifyControls disabled.
                            If item.ID = m_SelectedProcessingListItemID Then tvListTree.SelectedNode = itemNode

                            ' Add parameters to item.
                            If item.Parameters(connection) IsNot Nothing Then
                                For Each param As clsDPProcessingListItemParameter In item.Parameters(connection)
                                    ' Parameters whose definition is an internal static value are
                                    ' left out of the tree. The rest get an image chosen by
                                    ' VaryParameter, with both static kinds sharing parm_static.
                                    If param.OptimizableType(connection) <> clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InternalStaticValue Then
                                        ' Do not add default internal static items to the list.

                                        ' Add parameter to node.
                                        Dim paramNode As TreeNode = New TreeNode(param.Description(connection))
                                        paramNode.Name = CStr(param.ID)
                                        Select Case param.VaryParameter
                                            Case clsDPProcessingListItemParameter.VaryParameterPriorityEnum.InternalStaticValue
                                                ' Should never occur
                                                paramNode.ImageIndex = TreeImageEnum.parm_static
                                                paramNode.SelectedImageIndex = TreeImageEnum.parm_static
                                            Case clsDPProcessingListItemParameter.VaryParameterPriorityEnum.ModifiableStaticValue
                                                paramNode.ImageIndex = TreeImageEnum.parm_static
                                                paramNode.SelectedImageIndex = TreeImageEnum.parm_static
                                            Case clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_LowPriority
                                                paramNode.ImageIndex = TreeImageEnum.parm_low
                                                paramNode.SelectedImageIndex = TreeImageEnum.parm_low
                                            Case clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority
                                                paramNode.ImageIndex = TreeImageEnum.parm_regular
                                                paramNode.SelectedImageIndex = TreeImageEnum.parm_regular
                                            Case clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority
                                                paramNode.ImageIndex = TreeImageEnum.parm_high
                                                paramNode.SelectedImageIndex = TreeImageEnum.parm_high
                                        End Select

                                        itemNode.Nodes.Add(paramNode)
                                    End If
                                Next
                            End If
                        Else
                            success = False
                        End If
                    Else
                        success = False
                    End If
                Next
            Else
                ' Load tree branches failed.
                success = False
                failureMessage = "Load tree branches failed."
            End If


            If success Then
                ' Runs only when the whole build succeeded; it removes folders with no items and
                ' appends counts to the others.
                If Not LoadSelectedListTree_HandleBranchCounts(tvListTree.Nodes) Then
                    success = False
                    failureMessage = "Could not clear empty branches."
                End If
            End If

            ' Expanded state is restored first, then the first branch that was visible before the
            ' reload becomes the top node.
            If success Then
                ' Restore previous state.
                LoadSelectedListTree_RestoreTreeExpanded(tvListTree.Nodes, oldTreeState)
                LoadSelectedListTree_RestoreTreeTopNode(tvListTree.Nodes, oldTreeVisibleState, False)
            End If

        Catch ex As Exception
            success = False
            failureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, _
                                                                      "connection", _
                                                                      "")
        Finally
            ' Closes the connection only when this call opened it, even after an exception.
            Database_CloseConnectionIfNeeded(connection, preExistingConnection, True)
        End Try

        ' Performing the update.
Done:
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), failureMessage, "")

        Return success
    End Function

    ''' <summary>
    ''' Walks the whole tree and records, for each node with a non-zero name and children (folders,
    ''' and items with parameters), whether it was expanded and visible. Keys are the integer names,
    ''' so folder 5 (key -5) and item 5 (key 5) do not collide. Only the first entry for a key is
    ''' kept.
    ''' </summary>
    Private Function LoadSelectedListTree_GetTreeState(ByRef parentCollection As TreeNodeCollection, ByRef treeNodeExpanded As Dictionary(Of Integer, Boolean), ByRef treeNodeVisible As Dictionary(Of Integer, Boolean)) As Boolean
        Dim success As Boolean = True ' Overall success variable.

        For Each node As TreeNode In parentCollection
            If CDbl(node.Name) <> 0 AndAlso node.Nodes IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                ' Store for expanded nodes that are branches
                If treeNodeExpanded.ContainsKey(CInt(node.Name)) = False Then
                    treeNodeExpanded.Add(CInt(node.Name), node.IsExpanded)
                End If
                If treeNodeVisible.ContainsKey(CInt(node.Name)) = False Then
                    treeNodeVisible.Add(CInt(node.Name), node.IsVisible)
                End If
            End If

            If node.Nodes IsNot Nothing Then LoadSelectedListTree_GetTreeState(node.Nodes, treeNodeExpanded, treeNodeVisible)
        Next

        Return success
    End Function

    ''' <summary>
    ''' Expands branches saved as expanded, recursing only into branches. A node with no saved key
    ''' stays as it is, so folders expanded by branch counting remain open.
    ''' </summary>
    Private Function LoadSelectedListTree_RestoreTreeExpanded(ByRef parentCollection As TreeNodeCollection, ByRef treeNodeExpanded As Dictionary(Of Integer, Boolean)) As Boolean
        Dim success As Boolean = True ' Overall success variable.

        For Each node As TreeNode In parentCollection
            If CDbl(node.Name) <> 0 AndAlso node.Nodes IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                ' Expand nodes that were expanded
                If treeNodeExpanded.ContainsKey(CInt(node.Name)) AndAlso treeNodeExpanded(CInt(node.Name)) Then
                    node.Expand()
                End If

                LoadSelectedListTree_RestoreTreeExpanded(node.Nodes, treeNodeExpanded)
            End If
        Next

        Return success
    End Function

    ''' <summary>
    ''' Sets TopNode to the first branch, in tree order, that was visible before the reload.
    ''' topFound is passed ByRef through the recursion, so no later branch at any depth can replace
    ''' the first.
    ''' </summary>
    Private Function LoadSelectedListTree_RestoreTreeTopNode(ByRef parentCollection As TreeNodeCollection, ByRef treeNodeVisible As Dictionary(Of Integer, Boolean), Optional ByRef topFound As Boolean = False) As Boolean
        Dim success As Boolean = True ' Overall success variable.

        For Each node As TreeNode In parentCollection
            If CDbl(node.Name) <> 0 AndAlso node.Nodes IsNot Nothing AndAlso node.Nodes.Count > 0 Then
                ' Make the first previously visible branch the top node
                If topFound = False AndAlso treeNodeVisible.ContainsKey(CInt(node.Name)) AndAlso _
                   treeNodeVisible(CInt(node.Name)) Then
                    tvListTree.TopNode = node
                    topFound = True
                End If

                LoadSelectedListTree_RestoreTreeTopNode(node.Nodes, treeNodeVisible, topFound)
            End If
        Next

        Return success
    End Function

    ''' <summary>
    ''' Post-order pass over folders: a folder's subfolders are handled first, so empty inner
    ''' folders are already removed when the folder itself is counted. A folder with no items is
    ''' queued for removal. Others get a suffix such as '   {3 functions}', or '   {1 topology}' if
    ''' any counted item is a network.
    ''' </summary>
    Private Function LoadSelectedListTree_HandleBranchCounts(ByRef parentCollection As TreeNodeCollection) As Boolean
        Dim success As Boolean = True ' Overall success variable.
        ' Removal is deferred until after the loop because the collection cannot change while For
        ' Each walks it; only this level's nodes are removed.
        Dim clearNodes As New Generic.List(Of TreeNode)


        For Each node As TreeNode In parentCollection
            ' Get the counts for each folder.
            If node.ImageIndex = TreeImageEnum.folder Then
                ' A failed child pass stops this level, but nodes already queued are still removed
                ' after the loop.
                If LoadSelectedListTree_HandleBranchCounts(node.Nodes) = False Then
                    success = False
                    Exit For
                End If

                Dim hasNetwork As Boolean = False
                Dim count As Integer = LoadSelectedListTree_DefinitionCount(node.Nodes, hasNetwork)
                If count = 0 Then
                    ' Mark for deletion.
                    clearNodes.Add(node)
                Else
                    ' Add the count.
                    If node.Text.EndsWith("}") Then
                        ' An existing suffix is cut back at the last '   {' before the new count
                        ' is added, so the count replaces the suffix instead of stacking on it.
                        node.Text = node.Text.Substring(0, node.Text.LastIndexOf("   {"))
                    End If
                    node.Text = node.Text & "   {" & CStr(count)
                    If count = 1 Then
                        If hasNetwork Then
                            node.Text = node.Text & " topology}"
                        Else
                            node.Text = node.Text & " function}"
                        End If
                    Else
                        If hasNetwork Then
                            node.Text = node.Text & " topologies}"
                        Else
                            node.Text = node.Text & " functions}"
                        End If
                    End If

                    ' Force expansion if subfolders have items.
                    If LoadSelectedListTree_FolderCount(node.Nodes) > 0 Then
                        ' A folder that still has subfolders after their empty ones were removed
                        ' is expanded.
                        node.Expand()
                    End If
                End If
            End If
        Next

        ' Remove empty nodes.
Done:
        For Each node As TreeNode In clearNodes
            parentCollection.Remove(node)
        Next

        Return success
    End Function

    ''' <summary>
    ''' Counts non-folder nodes within folders, descending through subfolders but not into item
    ''' nodes, so parameters are never counted. Example: a folder with one function item and a
    ''' subfolder holding two network items returns 3 with hasNetwork True. hasNetwork is reset at
    ''' entry, so each caller gets only its own subtree's result.
    ''' </summary>
    Private Function LoadSelectedListTree_DefinitionCount(ByRef parentCollection As TreeNodeCollection, ByRef hasNetwork As Boolean) As Integer
        Dim count As Integer = 0

        hasNetwork = False

        For Each node As TreeNode In parentCollection
            If node.ImageIndex = TreeImageEnum.folder Then
                Dim subHasNetwork As Boolean = False
                count += LoadSelectedListTree_DefinitionCount(node.Nodes, subHasNetwork)
                If subHasNetwork Then
                    hasNetwork = True
                End If
            Else
                count += 1
                ' Network items use nn_regular, at or above nn_low; function items use fn_regular,
                ' below it.
                If node.ImageIndex >= TreeImageEnum.nn_low Then
                    hasNetwork = True
                End If
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Counts only direct folder children, not nested ones.
    ''' </summary>
    Private Function LoadSelectedListTree_FolderCount(ByRef parentCollection As TreeNodeCollection) As Integer
        Dim count As Integer = 0
        For Each node As TreeNode In parentCollection
            If node.ImageIndex = TreeImageEnum.folder Then
                count += 1
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Loads one level of folders for parentID with one query, then recurses per folder, so a tree
    ''' of N folders runs N+1 queries. Folder names are the negated tree node ID (ID 12 becomes
    ''' '-12'), which TreeViewNodeFromID searches for. Child calls pass Nothing as the connection.
    ''' </summary>
    Private Function LoadSelectedListTree_LoadTreeBranches(ByRef parentCollection As TreeNodeCollection, _
                                                           ByVal parentID As Integer, _
                                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True ' Overall success variable.
        Dim failureMessage As String = ""


        Dim sqlStr As String = clsDPProcessingTreeNode.QueryStringForParentNodeID(parentID)
        ' An empty query string counts as failure before any database access.
        If sqlStr = "" Then
            ' Error getting query.
            success = False
            failureMessage = "Could not get query."
            GoTo Done
        End If

        ' Get the data set.

        Dim ds As clsDPDataSetWrapper = _
            g_DBAccess.GetDataSetWrapper(sqlStr, _
                                        connection, _
                                        clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                                        30, _
                                        True, _
                                        False)
        If ds IsNot Nothing Then
            Try
                While Not ds.EOF()
                    Dim processingTreeNode As New clsDPProcessingTreeNode(ds)

                    Dim newNode As New TreeNode(processingTreeNode.Name)
                    newNode.Name = CStr(-1 * processingTreeNode.ID)
                    newNode.ImageIndex = TreeImageEnum.folder
                    newNode.SelectedImageIndex = TreeImageEnum.folder
                    parentCollection.Add(newNode)

                    ' A child failure marks this level failed, but the remaining sibling rows are
                    ' still read.
                    If LoadSelectedListTree_LoadTreeBranches(newNode.Nodes, CInt(processingTreeNode.ID), Nothing) = False Then
                        success = False
                    End If

                    ds.MoveNext()
                End While
            Catch ex As Exception
                success = False
                failureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, _
                                                                           "", _
                                                                           "")
            Finally
                ' This will close the connection if the original call was 
                '   responsible for creating it.
                ds.Close()
                ds = Nothing
            End Try
        Else
            ' Data set was nothing.
            success = False
            failureMessage = "Could not open query."
        End If

        ' Performing the update.
Done:
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), failureMessage, "")

        Return success
    End Function

    Private Function LoadSelectedListTree_TreeViewNodeFromID(ByVal treeNodeID As Integer, _
                                                             Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As TreeNode
        Dim node As TreeNode = Nothing

        ' Searches the whole tree for the name '-ID' (folders are stored negated) and returns the
        ' first match, or Nothing when that folder was not loaded.
        Dim nodeArray() As TreeNode = tvListTree.Nodes.Find(CStr(-1 * treeNodeID), True)
        If nodeArray.Count > 0 Then
            node = nodeArray(0)
        End If

        Return node
    End Function
#End Region
End Class
