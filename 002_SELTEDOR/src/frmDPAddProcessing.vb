''' <summary>
''' Dialog for choosing one processing definition to add to a clsDPProcessingList. On Load it fills
''' tvListTree in two passes over one database connection. The first pass loads folders recursively
''' from the tree-node table, and the second hangs every definition except internal-support ones
''' under its folder; empty folders are then pruned and the rest labeled with counts. Folder nodes
''' are keyed by their negated ID and definition nodes by their positive ID, so the node Name alone
''' tells them apart. OK is enabled only for a positive selection, and the dialog closes with OK
''' only once a new list item accepts the chosen definition ID.
''' </summary>
Friend Class frmDPAddProcessing

    ''' <summary>
    ''' The list the dialog works on; it supplies the name for the title, and the ID and suggested
    ''' definition used in btnOK_Click.
    ''' </summary>
    Protected m_ProcessingList As clsDPProcessingList = Nothing

    'Display variables
    Protected m_InitializingDisplay As Boolean = False
    ''' <summary>
    ''' m_InitializingDisplay and m_UpdatingDisplay are True only while LoadListTree or
    ''' UpdateDisplay runs, and they are reset in Finally blocks even if those throw.
    ''' </summary>
    Protected m_UpdatingDisplay As Boolean = False
    ''' <summary>
    ''' Parsed from the selected node's Name: a positive value is a definition ID, a negative value
    ''' is a folder (folders are keyed by their negated ID), and 0 means nothing is selected yet.
    ''' Any value of 0 or less keeps OK disabled.
    ''' </summary>
    Protected m_SelectedDefID As Integer = 0

    ''' <summary>
    ''' Values are image indexes for tree nodes, and their order matters: folder must be 0 and the
    ''' nn_ entries must come after the fn_ entries, because LoadListTree_DefinitionCount treats any
    ''' leaf index of nn_low or higher as a topology.
    ''' </summary>
    Private Enum TreeImageEnum
        folder = 0
        fn_low
        fn_regular
        fn_high
        nn_low
        nn_regular
        nn_high
        parm_static
        parm_low
        parm_regular
        parm_high
    End Enum

    ''' <summary>
    ''' procList must not be Nothing, since its Name is read here for the title.
    ''' </summary>
    Public Sub New(ByVal procList As clsDPProcessingList)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_ProcessingList = procList
        Me.lblTitle.Text = "Add Processing to " & Me.m_ProcessingList.Name()
    End Sub

    ''' <summary>
    ''' The tree is filled before UpdateDisplay runs, so OK starts disabled while nothing is
    ''' selected. An exception from LoadListTree is caught here and only turns into a failed result
    ''' passed to General_GenerateFailMessage.
    ''' </summary>
    Private Sub frmDPModifyProcessing_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim success As Boolean = True

        'Fill out the display
        Me.m_InitializingDisplay = True
        Try
            If Not Me.LoadListTree() Then success = False
        Catch ex As Exception
            success = False
        Finally
            Me.m_InitializingDisplay = False
        End Try
        UpdateDisplay()

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Only definition nodes have positive IDs, so folders and the empty selection do nothing
        ' here.
        If Me.m_SelectedDefID > 0 Then
            Dim genDef As clsDPProcessingDefinition = Me.m_ProcessingList.NextSuggestedProcessingDef

            Dim listItem As New clsDPProcessingListItem(Me.m_ProcessingList.ID(), genDef)
            ' The dialog closes with OK only if the new item accepts the selected ID; if
            ' SetProcessingDefinitionID returns False, the form stays open.
            If listItem.SetProcessingDefinitionID(Me.m_SelectedDefID) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub tvListTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvListTree.AfterSelect
        ' Every node Name is written from an integer, so the conversion succeeds; selecting a
        ' folder yields a negative value, which disables OK.
        Me.m_SelectedDefID = CInt(e.Node.Name)
        UpdateDisplay()
    End Sub

    Private Sub tvListTree_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvListTree.DoubleClick
        ' m_SelectedDefID was already set by AfterSelect on the first click, so double-clicking a
        ' definition acts like OK while double-clicking a folder does nothing here.
        If Me.m_SelectedDefID > 0 Then
            Me.btnOK.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes control state from m_SelectedDefID; it runs once after loading and again on every
    ''' selection change.
    ''' </summary>
    Private Function UpdateDisplay() As Boolean

        Dim success As Boolean = True

        Me.m_UpdatingDisplay = True

        Try

            Me.btnOK.Enabled = (Me.m_SelectedDefID > 0)

        Catch ex As Exception
            success = False
        Finally
            Me.m_UpdatingDisplay = False
        End Try

        UpdateDisplay = success

    End Function

    Private Function LoadListTree() As Boolean

        Dim success As Boolean = True
        Dim failReason As String = ""
        Dim localConnection As clsDPDatabaseConnectionWrapper = Nothing
        Dim myConnLocal As Boolean = False

        ' The flag filled here records whether this call opened the connection. The same pair goes
        ' to Database_CloseConnectionIfNeeded in Finally, so the connection is released on every
        ' path out of the Try.
        If Database_OpenConnectionIfNeeded(localConnection, myConnLocal, True) Then
            '**** All functions that can be wrapped in a transaciton should be within this Try-Catch
            Try
                Me.tvListTree.Nodes.Clear()
                ' Folders must exist before definitions are read, because each definition is
                ' attached by looking up its folder node. The root call asks for folders whose
                ' parent ID is 0.
                If Me.LoadListTree_LoadTreeBranches(Me.tvListTree.Nodes, 0) Then

                    Dim defQueryString As String = clsDPProcessingDefinition.QueryStringForAllDefinitions()
                    ' An empty query string fails the load without giving a reason text.
                    If defQueryString <> "" Then
                        Dim dataReader As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(defQueryString, localConnection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
                        If dataReader IsNot Nothing Then
                            Try
                                Dim currentDef As clsDPProcessingDefinition
                                Dim currentTreeID As Integer
                                While Not dataReader.EOF()
                                    currentDef = New clsDPProcessingDefinition(dataReader)
                                    ' Internal-support definitions are never offered for
                                    ' selection.
                                    If currentDef.ProcessingType <> clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                                        currentTreeID = currentDef.ProcessingTreeNodeID
                                        If currentTreeID > 0 Then
                                            ' The lookup key is the negated folder ID, matching
                                            ' how LoadListTree_LoadTreeBranches names folder
                                            ' nodes. Definitions with a tree node ID of 0 or less,
                                            ' or whose folder is not in the tree, are skipped
                                            ' without failing the load.
                                            Dim parentNode As TreeNode = Me.LoadListTree_TreeViewNodeFromID(-currentTreeID, localConnection)
                                            If parentNode IsNot Nothing Then
                                                Dim newNode As New TreeNode(currentDef.FullName)
                                                ' The positive definition ID is the key, so
                                                ' AfterSelect reads it back as a selectable item.
                                                newNode.Name = currentDef.ID
                                                ' Only Function_Internal gets the fn image; every
                                                ' other type gets nn_regular, which later counts as
                                                ' a topology.
                                                If currentDef.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                                                    newNode.ImageIndex = TreeImageEnum.fn_regular
                                                    newNode.SelectedImageIndex = TreeImageEnum.fn_regular
                                                Else
                                                    newNode.ImageIndex = TreeImageEnum.nn_regular
                                                    newNode.SelectedImageIndex = TreeImageEnum.nn_regular
                                                End If
                                                parentNode.Nodes.Add(newNode)
                                            End If
                                        End If
                                    End If
                                    dataReader.MoveNext()
                                End While
                            Catch ex As Exception
                                success = False
                                failReason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
                            Finally
                                ' Closing in Finally releases the reader even if building a
                                ' definition throws partway through the rows.
                                dataReader.Close()
                                dataReader = Nothing
                            End Try
                        Else
                            success = False
                        End If
                    Else
                        success = False
                    End If
                Else
                    success = False
                    failReason = "Load tree branches failed."
                End If

                ' Counting and pruning run only after a fully successful load, so a failed load
                ' keeps its empty folders and plain labels.
                If success Then
                    If Not Me.LoadListTree_HandleBranchCounts(Me.tvListTree.Nodes) Then
                        success = False
                        failReason = "Could not clear empty branches."
                    End If
                End If

            Catch ex As Exception
                success = False
                failReason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection")
            Finally
                Database_CloseConnectionIfNeeded(localConnection, myConnLocal, True)
            End Try
        Else
            success = False
            failReason = "Could not get connection."
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failReason)

        LoadListTree = success

    End Function

    ''' <summary>Handles hiding empty branchs and adding counts to non-empty branches</summary>
    ''' <param name="parentCollection">The collection of child nodes to the parent node.</param>
    ''' <returns>Success or failure</returns>
    Private Function LoadListTree_HandleBranchCounts(ByRef parentCollection As TreeNodeCollection) As Boolean

        Dim success As Boolean = True
        Dim removeNodes As New List(Of TreeNode)
        For Each treeNode As TreeNode In parentCollection
            If treeNode.ImageIndex = TreeImageEnum.folder Then
                ' The recursive call finishes its own pruning before it returns, so when this
                ' folder is counted, its empty subfolders are already gone.
                If Not Me.LoadListTree_HandleBranchCounts(treeNode.Nodes) Then
                    success = False
                    Exit For
                End If

                Dim hasNetwork As Boolean = False
                Dim defCount As Integer = Me.LoadListTree_DefinitionCount(treeNode.Nodes, hasNetwork)

                If defCount = 0 Then
                    ' Folders are only collected here and removed after the loop, because removing
                    ' items from a collection while For Each walks it throws.
                    removeNodes.Add(treeNode)
                Else
                    If treeNode.Text.EndsWith("}") AndAlso treeNode.Text.LastIndexOf("   {") >= 0 Then
                        ' Strips a count label added earlier, so running this again does not stack
                        ' two counts.
                        treeNode.Text = treeNode.Text.Substring(0, treeNode.Text.LastIndexOf("   {"))
                    End If

                    ' Example: a folder with two Function_Internal leaves and a subfolder holding
                    ' one other leaf becomes "Name   {3 topologies}", because a single topology
                    ' leaf anywhere in the branch switches the wording.
                    treeNode.Text = treeNode.Text & "   {" & defCount
                    If defCount = 1 Then
                        If hasNetwork Then
                            treeNode.Text = treeNode.Text & " topology}"
                        Else
                            treeNode.Text = treeNode.Text & " function}"
                        End If
                    Else
                        If hasNetwork Then
                            treeNode.Text = treeNode.Text & " topologies}"
                        Else
                            treeNode.Text = treeNode.Text & " functions}"
                        End If
                    End If

                    'Expand the folders
                    If Me.LoadListTree_FolderCount(treeNode.Nodes) > 0 Then
                        ' Only folders that keep at least one direct subfolder after pruning are
                        ' expanded; folders holding only definitions stay collapsed.
                        treeNode.Expand()
                    End If
                End If

            End If
        Next

        For Each nodeToRemove As TreeNode In removeNodes
            parentCollection.Remove(nodeToRemove)
        Next

        LoadListTree_HandleBranchCounts = success

    End Function

    ''' <summary>Calculates the number of processing definitions in the collection of tree nodes</summary>
    ''' <param name="parentCollection">The collection of child nodes to the parent node.</param>
    ''' <returns>Number of processing definitions in the collection of nodes</returns>
    Private Function LoadListTree_DefinitionCount(ByRef parentCollection As TreeNodeCollection, ByRef hasNetwork As Boolean) As Integer

        Dim retVal As Integer = 0
        ' Counts leaves at every depth, not only direct children; hasNetwork becomes True if any
        ' leaf in the branch has an image index of nn_low or higher.
        hasNetwork = False
        For Each treeNode As TreeNode In parentCollection
            If treeNode.ImageIndex = TreeImageEnum.folder Then
                Dim branchHasNetwork As Boolean = False
                retVal += Me.LoadListTree_DefinitionCount(treeNode.Nodes, branchHasNetwork)
                If branchHasNetwork Then hasNetwork = True
            Else
                retVal += 1
                If treeNode.ImageIndex >= TreeImageEnum.nn_low Then hasNetwork = True
            End If
        Next

        LoadListTree_DefinitionCount = retVal

    End Function

    ''' <summary>Calculates the number of folders in the collection of tree nodes</summary>
    ''' <param name="parentCollection">The collection of child nodes to the parent node.</param>
    ''' <returns>Number of folders in the collection of nodes</returns>
    Private Function LoadListTree_FolderCount(ByRef parentCollection As TreeNodeCollection) As Integer

        Dim retVal As Integer = 0
        For Each treeNode As TreeNode In parentCollection
            ' Only direct children are counted; folders nested deeper are not.
            If treeNode.ImageIndex = TreeImageEnum.folder Then retVal += 1
        Next

        LoadListTree_FolderCount = retVal

    End Function

    ''' <summary>Recursively loads the folder structure into the specified tree node collection</summary>
    ''' <param name="parentCollection">The Nodes collection of the parent treenode.</param>
    ''' <returns>Success or failure</returns>
    Private Function LoadListTree_LoadTreeBranches(ByRef parentCollection As TreeNodeCollection, ByVal parentID As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim failReason As String = ""
        Dim queryString As String = clsDPProcessingTreeNode.QueryStringForParentNodeID(parentID)

        If queryString <> "" Then
            Dim dataReader As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If dataReader IsNot Nothing Then
                Try
                    Dim currentFolder As clsDPProcessingTreeNode
                    While Not dataReader.EOF()
                        currentFolder = New clsDPProcessingTreeNode(dataReader)

                        'Add Treenode
                        Dim treeNode As New TreeNode(currentFolder.Name)
                        ' The folder ID is negated and stored as the node's string Name, keeping
                        ' folder keys apart from the positive definition keys.
                        treeNode.Name = -currentFolder.ID
                        treeNode.ImageIndex = TreeImageEnum.folder
                        treeNode.SelectedImageIndex = TreeImageEnum.folder
                        ' Each folder's children load depth-first before MoveNext, so a nested
                        ' reader is open while this one still is. The recursive calls pass no
                        ' connection argument, so they run with connection Nothing. A failing
                        ' child marks the result failed, but its siblings keep loading.
                        parentCollection.Add(treeNode)

                        'Recurse
                        If Not Me.LoadListTree_LoadTreeBranches(treeNode.Nodes, currentFolder.ID) Then success = False

                        'Get the next node
                        dataReader.MoveNext()
                    End While

                Catch ex As Exception
                    success = False
                    failReason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
                Finally
                    dataReader.Close()
                    dataReader = Nothing
                End Try
            Else
                success = False
                failReason = "Could not open query."
            End If
        Else
            success = False
            failReason = "Could not get query."
        End If

        ' Each recursion level calls General_GenerateFailMessage with its own outcome and reason.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failReason)

        LoadListTree_LoadTreeBranches = success

    End Function

    Private Function LoadListTree_TreeViewNodeFromID(ByVal treeNodeID As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As TreeNode

        Dim retVal As TreeNode = Nothing

        ' The integer key is converted to a string and matched against node Names across the whole
        ' tree. The first match wins, and Nothing is returned when no node has that key.
        Dim availableNodes() As TreeNode = Me.tvListTree.Nodes.Find(treeNodeID, True)

        If availableNodes.Count > 0 Then
            retVal = availableNodes(0)
        End If

        LoadListTree_TreeViewNodeFromID = retVal

    End Function

End Class
