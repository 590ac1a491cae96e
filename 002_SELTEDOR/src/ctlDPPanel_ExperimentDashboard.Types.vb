' Builds the experiment dashboard's status sentences and holds the nested types and enumerations
' the dashboard uses. The active-work method reads the experiment's active work units, gives each
' row a weight, adds that weight to several category tallies, and picks one phrase by testing
' those tallies against the total in a fixed order. The best-model method loads the model at
' BestModelID and reports its testing-set accuracy or correlation, depending on the project type.
' Both methods hand their optional connection to every database call they make. Clicks on the
' status box become a RichTextActionEnum passed to HandleRichTextAction, and SearchTreeNode keeps
' its children sorted by descending importance, with links back to the parent.
Partial Friend Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

    ''' <summary>
    ''' Returns an empty string when there is no experiment or no weight was counted: the query
    ''' returned nothing, it returned no rows, or an exception reset the total. Otherwise it returns
    ''' a single sentence of the form "Focused on &lt;phrase&gt;.".
    ''' </summary>
    Private Function UpdateExperimentStatus_ActiveWorkStatusString( _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Dim MyWork As clsDPWorkUnit
        Dim QueyString As String
        Dim WorkItems As clsDPDataSetWrapper
        Dim TotalWork As Integer
        Dim WorkByTask As Dictionary(Of Integer, Integer)
        Dim LargestWorkValue As Integer
        Dim LargestWorkID As Integer
        Dim PreprocessWork As Integer
        Dim InitializeWork As Integer
        Dim SearchWork As Integer
        Dim PlateauWork As Integer
        Dim PotentialWork As Integer
        Dim defaultWorkUnits As Integer
        Dim CurrentWorkUnits As Integer
        Dim ProcessClass As clsDPTask.ProcessingClassEnum
        Dim EvolutionType As clsDPTask.EvolutionTypeEnum
        Dim PartialIndex As Integer
        Dim TaskID As Integer
        Dim SpecialCaseType As clsDPTask.SpecialCaseTypeEnum

        ' default value
        UpdateExperimentStatus_ActiveWorkStatusString = ""

        ' sanity checks
        If m_Experiment Is Nothing Then Exit Function

        ' initialize work
        TotalWork = 0
        WorkByTask = New Dictionary(Of Integer, Integer)
        LargestWorkValue = 0
        LargestWorkID = 0
        PreprocessWork = 0
        InitializeWork = 0
        SearchWork = 0
        PlateauWork = 0
        PotentialWork = 0

        ' load active work units
        QueyString = clsDPWorkUnit.QueryStringForActiveAnalysis(m_Experiment.ProjectID, CInt(m_Experiment.ID))
        WorkItems = g_DBAccess.GetDataSetWrapper(QueyString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

        ' evaluate work units
        If Not WorkItems Is Nothing Then
            Try

                ' Weight for the first row; it drops by one per row down to a floor of 1, so
                ' earlier rows in query order count more. Rows 1 to 20 weigh 20 down to 1, and
                ' every later row weighs 1.
                defaultWorkUnits = 20
                While Not WorkItems.EOF

                    ' get values (column order doesn't matter)
                    TaskID = CInt(WorkItems("SourceTaskID", False))
                    PartialIndex = CInt(WorkItems("ModelPartialIndex", False))
                    EvolutionType = CType(CInt(WorkItems("EvolutionType", False)), clsDPTask.EvolutionTypeEnum)
                    ProcessClass = CType(CInt(WorkItems("EvolutionClass", False)), clsDPTask.ProcessingClassEnum)
                    SpecialCaseType = CType(CInt(WorkItems("SpecialCaseType", False)), clsDPTask.SpecialCaseTypeEnum)
                    Dim state As clsDPWorkUnit.WorkUnitStateEnum = CType(CInt(WorkItems("State", False)), clsDPWorkUnit.WorkUnitStateEnum)

                    ' Running units get double weight
                    CurrentWorkUnits = defaultWorkUnits
                    ' Only this row's weight is doubled; the decreasing base is untouched. For
                    ' example, three rows with the first running weigh 40, 19 and 18, for a total
                    ' of 77.
                    If state = clsDPWorkUnit.WorkUnitStateEnum.Running Then
                        CurrentWorkUnits *= 2
                    End If

                    ' count the work
                    TotalWork += CurrentWorkUnits
                    ' Per-task tallies only cover positive task IDs, of any processing class.
                    ' LargestWorkID follows the task whose running tally is highest; because the
                    ' test is strictly greater, a tie keeps the task that got there first.
                    If TaskID > 0 Then
                        Dim existingWork As Integer = CurrentWorkUnits
                        If WorkByTask.ContainsKey(TaskID) Then
                            ' The tally is replaced by Remove then Add, because Add throws on a
                            ' key that is already present.
                            existingWork = CInt(WorkByTask(TaskID)) + CurrentWorkUnits
                            WorkByTask.Remove(TaskID)
                        End If
                        WorkByTask.Add(TaskID, existingWork)
                        If existingWork > LargestWorkValue Then
                            LargestWorkValue = existingWork
                            LargestWorkID = TaskID
                        End If
                    End If
                    ' Every non-preprocessing row adds to InitializeWork, which is the base for
                    ' the later ratios; the other three tallies are subsets of it. Preprocessing
                    ' rows only count toward PotentialWork, and only when their special case is
                    ' Potential, so InitializeWork plus all preprocessing weight equals TotalWork.
                    If ProcessClass <> clsDPTask.ProcessingClassEnum.Preprocessing Then
                        InitializeWork += CurrentWorkUnits
                        If PartialIndex <> 0 Then SearchWork += CurrentWorkUnits
                        If EvolutionType = clsDPTask.EvolutionTypeEnum.Parameters OrElse EvolutionType = clsDPTask.EvolutionTypeEnum.Topology Then
                            PlateauWork += CurrentWorkUnits
                        End If
                        If TaskID > 0 Then PreprocessWork += CurrentWorkUnits
                    Else
                        If SpecialCaseType = clsDPTask.SpecialCaseTypeEnum.Potential Then
                            PotentialWork += CurrentWorkUnits
                        End If
                    End If

                    ' reduce default work value for running tasks, unless at minimum
                    If defaultWorkUnits > 1 Then defaultWorkUnits -= 1

                    ' onto the next work unit
                    WorkItems.MoveNext()

                End While

            Catch ex As Exception
                General_GenerateExceptionMessage(ex, Reflection.MethodBase.GetCurrentMethod())
                ' A failed read gives no status text rather than a partial one; Finally still
                ' closes the data set whether the loop finished or threw.
                TotalWork = 0

            Finally
                WorkItems.Close()
                WorkItems = Nothing
            End Try
        End If

        ' get status text
        If TotalWork > 0 Then
            ' The checks run in this order and the first match wins. With a total of 77 and 40
            ' potential weight, 40 > 38.5 selects raw input potential. Otherwise,
            ' non-preprocessing weight under half the total means preprocessing variations. Then
            ' come partial-model search above half, and source-task weight under half, both
            ' measured against InitializeWork.
            If (PotentialWork > TotalWork / 2.0#) Then
                UpdateExperimentStatus_ActiveWorkStatusString = "calculating raw input potential"
            ElseIf (InitializeWork < TotalWork / 2.0#) Then
                UpdateExperimentStatus_ActiveWorkStatusString = "testing input preprocessing variations"
            ElseIf (SearchWork > InitializeWork / 2.0#) Then
                UpdateExperimentStatus_ActiveWorkStatusString = "training partial models"
            ElseIf (PreprocessWork < InitializeWork / 2.0#) Then
                UpdateExperimentStatus_ActiveWorkStatusString = "training initial models"
            Else
                Dim ModelText As String = ""

                ' A model is named only when its task holds more than a quarter of InitializeWork.
                ' For example, 20 > 60/4 = 15 names it. LargestWorkValue can include preprocessing
                ' rows of that task, which InitializeWork does not.
                If LargestWorkID > 0 AndAlso LargestWorkValue > InitializeWork / 4.0# Then
                    ' If no model is found for the task, the text falls back to the same generic
                    ' wording used when no task dominates.
                    Dim CurrentModel As clsDPModel = Database_ModelForTaskID(LargestWorkID, 0, connection)
                    If Not CurrentModel Is Nothing Then
                        ModelText = "Model #" & CurrentModel.LocalModelNumber
                    Else
                        ModelText = "previous models"
                    End If
                Else
                    ModelText = "previous models"
                End If

                ' check if varying inputs or parameters, unless in Preprocessing
                If PlateauWork < InitializeWork / 2.0# Then
                    ModelText = "varying inputs to " & ModelText
                Else
                    ModelText = "varying parameters to " & ModelText
                End If

                UpdateExperimentStatus_ActiveWorkStatusString = ModelText

            End If

            UpdateExperimentStatus_ActiveWorkStatusString = "Focused on " & UpdateExperimentStatus_ActiveWorkStatusString & "."
        End If

    End Function

    ''' <summary>
    ''' Returns an empty string when BestModelID is not positive or no model loads for it. Otherwise
    ''' it gives one sentence using testing-set statistics: "P1" shows a fraction as a percentage
    ''' with one decimal (0.8765 becomes about 87.7 %, spacing per culture), and "F3" gives three
    ''' decimals (0.91234 becomes 0.912).
    ''' </summary>
    Private Function UpdateExperimentStatus_BestModelStatusString( _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Dim CurrentModel As clsDPModel

        ' default value
        UpdateExperimentStatus_BestModelStatusString = ""

        If BestModelID() > 0 Then

            ' get best model
            CurrentModel = Database_ModelForModelID(BestModelID(), connection)
            If Not CurrentModel Is Nothing Then

                ' set return text
                If CurrentModel.ProjectType = clsDPProject.ProjectTypeEnum.Classification Then
                    UpdateExperimentStatus_BestModelStatusString = "Best model classifies correctly " & CurrentModel.Statistics_PercentCorrect(clsDPDataAllocation.DataAllocationSetEnum.Testing, Nothing).ToString("P1") & " of the time."
                Else
                    UpdateExperimentStatus_BestModelStatusString = "Best model has a correlation of " & CurrentModel.Statistics_AverageCorrelation(clsDPDataAllocation.DataAllocationSetEnum.Testing, Nothing).ToString("F3") & " to desired."
                End If

                ' release resources
                CurrentModel.ReleaseResources()

            End If

        End If

    End Function

#Region "Rich Text URLs"

    Private Sub rtbExperimentStatus_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles rtbExperimentStatus.MouseClick
        ' The click point in control coordinates is resolved to an action; a click that lands on
        ' no link is still passed on.
        HandleRichTextAction(rtbExperimentStatus.ActionForPoint(e.X, e.Y, 0, 0, ""))
    End Sub

    ''' <summary>
    ''' Pairs a status-text action with the start and end character indexes of the text it covers.
    ''' </summary>
    Public Class RichTextLink
        Public m_StartIndex As Integer
        Public m_EndIndex As Integer
        Public m_Action As RichTextActionEnum
        ''' <summary>Constructor</summary>
        Public Sub New(ByVal action As RichTextActionEnum, ByVal startIndex As Integer, ByVal endIndex As Integer)
            m_Action = action
            m_StartIndex = startIndex
            m_EndIndex = endIndex
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' NumberOfTabs comes after the seven tabs, so its value 7 is their count.
    ''' </summary>
    Public Enum TabEnum As Integer
        Overview
        PotentialModels
        PotentialInputs
        WorkQueue
        WorkHistory
        SearchTree
        Settings
        NumberOfTabs
    End Enum

    Public Enum RichTextActionEnum As Integer
        None
        AddBestToProduction
        CreateNewExperiment
        ResumeProcessing
        ShowBestModel
        ViewInputs
        ViewProjectDashboard
        ViewWorkQueue
        ViewSettings
        ContactSupport
        ''' <summary>
        ''' The status text passes these two as layout requests. ctlDPLinkedTextBox knows no layout
        ''' actions and makes every nonzero action a link, so they equal None: the text is added
        ''' plain, not as a link that does nothing.
        ''' </summary>
        IndentText = None
        RemoveLastCarriageReturn = None
    End Enum

    ''' <summary>
    ''' The status text (UpdateExperimentStatus) passes this as the third argument of
    ''' ctlDPLinkedTextBox.AddText, which is the count of line breaks before the text: each
    ''' sentence passed with ItalicText starts on a line of its own, and -1 adds none.
    ''' </summary>
    Public Enum RichTextFontEnum As Integer
        ItalicText = 1
    End Enum

    ''' <summary>
    ''' Node of the search tree, holding a task or a model. Children are kept in descending
    ''' importance order through CompareTo, and each child points back to its parent.
    ''' </summary>
    Protected Class SearchTreeNode
        Implements IComparable(Of SearchTreeNode)

        ' child node list
        Private m_NodeName As String
        Private m_NodeID As Integer
        Private m_NodeList As List(Of SearchTreeNode)
        Private m_NodeImportance As Double
        Private m_NodeIsModel As Boolean
        Private m_NodeTaskState As clsDPTask.TaskStateEnum
        Private m_ParentNode As SearchTreeNode

        ''' <summary>
        ''' Initialize a search tree node object
        ''' </summary>
        Public Sub New(ByVal id As Integer, ByVal name As String, ByVal importance As Double, ByVal taskState As clsDPTask.TaskStateEnum, ByVal isModel As Boolean)

            ' set values
            m_NodeID = id
            m_NodeName = name
            m_NodeImportance = importance
            m_NodeTaskState = taskState
            m_NodeIsModel = isModel
            m_NodeList = New List(Of SearchTreeNode)
            m_ParentNode = Nothing

        End Sub

        ''' <summary>Add child node</summary>
        Public Sub AddChild(ByVal node As SearchTreeNode)

            ' add node to list
            node.m_ParentNode = Me
            ' Adding re-sorts the whole child list so it stays in descending importance order.
            ' Duplicate IDs are not checked: two children may share an ID, and lookups then return
            ' the first one in sorted order.
            m_NodeList.Add(node)
            m_NodeList.Sort()

        End Sub

        ''' <summary> Find child node with the specified key value. Returns Nothing if not present.</summary>
        Default Public ReadOnly Property ChildWithKey(ByVal key As Integer) As SearchTreeNode
            Get
                ' Scans only direct children, in their current sort order; NodeForID searches the
                ' whole branch.
                Dim currentChild As SearchTreeNode = Nothing

                ' check if present
                For Each node As SearchTreeNode In m_NodeList
                    If node.ID = key Then
                        currentChild = node
                        Exit For
                    End If
                Next

                ' return the result
                Return currentChild

            End Get
        End Property

        ''' <summary>
        ''' Erase branch from this node
        ''' </summary>
        Public Function Clear() As Boolean

            ' Recursively empties every descendant's child list. The children's parent links are
            ' left as they were, and the result is always True.
            For Each node As SearchTreeNode In m_NodeList
                node.Clear()
            Next
            m_NodeList.Clear()

            ' done
            Return True

        End Function

        ''' <summary>Implements the IComparable interface</summary>
        Public Function CompareTo(ByVal otherInput As SearchTreeNode) As Integer Implements System.IComparable(Of SearchTreeNode).CompareTo

            ' Subtracts this node's importance from the other node's, so higher importance sorts
            ' first. For example, this 0.2 and other 0.5 gives Sign(0.3) = 1, placing this node
            ' after the other. Equal importances give 0, and List.Sort does not keep ties in a
            ' fixed order. Math.Sign throws on NaN.
            Return Math.Sign(otherInput.m_NodeImportance - m_NodeImportance)

        End Function

        ''' <summary>Does the list contain the specified key</summary>
        Public ReadOnly Property ContainsKey(ByVal key As Integer) As Boolean
            Get
                Return (Not ChildWithKey(key) Is Nothing)
            End Get
        End Property

        ''' <summary>Get node ID</summary>
        Public ReadOnly Property ID() As Integer
            Get
                Return m_NodeID
            End Get
        End Property

        ''' <summary>Get/set node importance</summary>
        Public Property Importance() As Double
            Get
                Return m_NodeImportance
            End Get
            Set(ByVal value As Double)
                ' Changing importance does not reorder the parent's list; call SortNodes on the
                ' parent afterwards to restore the order.
                m_NodeImportance = value
            End Set
        End Property

        ''' <summary>Get if this is a model (vs task)</summary>
        Public ReadOnly Property IsModel() As Boolean
            Get
                Return m_NodeIsModel
            End Get
        End Property

        ''' <summary>Get/set name</summary>
        Public Property Name() As String
            Get
                Return m_NodeName
            End Get
            Set(ByVal value As String)
                m_NodeName = value
            End Set
        End Property

        ''' <summary>Return the node that contains the specified desired ID</summary>
        Public ReadOnly Property NodeForID(ByVal desiredID As Integer) As SearchTreeNode
            Get

                Dim node As SearchTreeNode
                Dim foundNode As SearchTreeNode

                ' check myself
                node = Nothing
                ' Depth-first search: this node is tested first, then each child's branch in
                ' sorted order, stopping at the first match. Returns Nothing when the ID is not in
                ' the branch.
                If m_NodeID = desiredID Then
                    node = Me
                Else

                    ' check children
                    Dim ChildIndex As Integer = 0
                    While ChildIndex < m_NodeList.Count AndAlso node Is Nothing
                        foundNode = m_NodeList(ChildIndex)
                        node = foundNode.NodeForID(desiredID)
                        ChildIndex += 1
                    End While

                End If

                ' done
                Return node

            End Get
        End Property

        ''' <summary>Get node list</summary>
        Public ReadOnly Property Nodes() As List(Of SearchTreeNode)
            Get
                ' Returns the live list, so callers that add to it directly skip the parent link
                ' and the sorting that AddChild applies.
                Return m_NodeList
            End Get
        End Property

        ''' <summary>Return the parent node if any</summary>
        Public ReadOnly Property ParentNode() As SearchTreeNode
            Get
                Return m_ParentNode
            End Get
        End Property

        ''' <summary>Sort the nodes</summary>
        Public Sub SortNodes()
            m_NodeList.Sort()
        End Sub

        ''' <summary>Set task state</summary>
        Public Property TaskState() As clsDPTask.TaskStateEnum
            Get
                Return m_NodeTaskState
            End Get
            Set(ByVal value As clsDPTask.TaskStateEnum)

                m_NodeTaskState = value

            End Set
        End Property

    End Class

#Region "Enumerations"

    ''' <summary>
    ''' Records where the current item selection came from; Unset is the zero value.
    ''' </summary>
    Private Enum ItemSelectionSourceEnum As Integer
        Unset
        AutoselectBest
        OverviewGrid
        PageGrid
        SearchTree
        RelatedItemSelection
    End Enum

    ''' <summary>
    ''' NumberOfStatistics follows the eleven statistics, so its value 11 is their count.
    ''' </summary>
    Private Enum ExperimentStatisticsEnum As Integer
        ElapsedTime
        ModelsOverall
        TimeSinceBest
        ModelsSinceBest
        TimeInPlateau
        ModelsDuringPlateau
        BestModelScore
        ImprovementFromParent
        VariationsOfBest
        TopInputsTriedWithBest
        InputRemovalsTriedWithBest
        NumberOfStatistics
    End Enum

    ''' <summary>
    ''' NumberOfScales is 5, the count of the time scales before it.
    ''' </summary>
    Private Enum BestOverTimeScaleEnum As Integer
        Seconds
        Minutes
        Hours
        Days
        Weeks
        NumberOfScales
    End Enum

    ''' <summary>
    ''' NumberOfCharts is 6, the count of the chart kinds before it.
    ''' </summary>
    Private Enum BestOverTimeChartEnum As Integer
        Score
        PercentCorrect
        AreaUnderROC
        Correlation
        NRMSE
        NMAE
        NumberOfCharts
    End Enum

#End Region

End Class
