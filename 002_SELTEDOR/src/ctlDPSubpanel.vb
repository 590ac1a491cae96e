''' <summary>
''' Generic control for panel parts that reside in [FormDataPlot].
''' </summary>
''' <remarks>
''' ctlDPSubpanel resides in ctlDPPanel, which resides in [FormDataPlot].
'''
''' Note on the parent and child control relationship:
''' This child control should only play the role of a panel-chunk, whose tasks are:
''' (1) display its own data with the help of "repair" functions given by
''' its parent controls (2)send event signals to parent so that other panel
''' chunks can interact with one another (parent-mediated)
''' </remarks>
Friend Class ctlDPSubpanel

#Region "Fields"
    ''' <summary>
    ''' Info for parent ctlDPPanel
    ''' </summary>
    Protected m_Container As ctlDPPanel = Nothing
#End Region

#Region "Constructor"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Interface - Functions for clsISQLPanel"

    ''' <summary>
    ''' Every helper in this class works through the container stored here. Until this runs, they
    ''' return False or 0, and ChangeDisplay has no container to call.
    ''' </summary>
    Public Overridable Function InitializeResources(ByVal container As ctlDPPanel, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim bolSuccess As Boolean = True
        'Make a pointer for the panel
        m_Container = container

        Return bolSuccess
    End Function

    ''' <summary>
    ''' Default cosmetic settings on a dataGrid in the panel
    ''' </summary>
    Protected Function InitializeResources_DataGridView(ByVal dataGrid As DataGridView, Optional ByVal autoGenerateColumns As Boolean = True, Optional hideSelection As Boolean = False) As Boolean
        Dim bolSuccess As Boolean = True
        ' Without a container, no grid setup happens and False is returned, so callers can tell
        ' the grid was not set up.
        If Not m_Container Is Nothing Then
            ' 1 - Initialize the basic dataGrid
            bolSuccess = m_Container.InitializeResources_DataGridView(dataGrid, autoGenerateColumns, hideSelection)
        Else
            bolSuccess = False
        End If
        Return bolSuccess
    End Function

    ''' <summary>
    ''' Not sure if all classes will need a timer.
    ''' This is here to leave it up to the children to decide.
    ''' </summary>
    Public Overridable Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' The base version does nothing and reports success, so subclasses without a timer need no
        ' override.
        Dim bolSuccess As Boolean = True

        Return bolSuccess
    End Function

    ''' <summary>
    ''' Wrapper for form's refresh_datagrid_view function
    ''' </summary>
    Protected Function Refresh_DataGridView(ByRef dataGrid As DataGridView, ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim bolSuccess As Boolean = True
        ' The grid is only refreshed through the container. Without one, the grid and wrapper are
        ' left unchanged and False is returned.
        If Not m_Container Is Nothing Then
            bolSuccess = m_Container.Refresh_DataGridView(dataGrid, dataWrapper)
        Else
            bolSuccess = False
        End If
        Return bolSuccess
    End Function

    ''' <summary>
    ''' Virtual function to update the panel
    ''' </summary>
    Public Overridable Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim bolSuccess As Boolean = True

        Return bolSuccess
    End Function

    ''' <summary>
    ''' Wrapper
    ''' </summary>
    Protected Function UpdateContext_DataGridView(ByVal dataGrid As DataGridView, ByRef dataWrapper As clsDPDataSetWrapper, ByVal sqlQuery As String, Optional ByVal comboColumns As List(Of clsNDComboColumn) = Nothing) As Boolean
        Dim bolSuccess As Boolean = True

        If Not m_Container Is Nothing Then
            ' Subpanels always pass True as the last argument, so a subclass cannot choose a
            ' different value through this wrapper.
            bolSuccess = m_Container.UpdateContext_DataGridView(dataGrid, dataWrapper, sqlQuery, comboColumns, True)
        Else
            bolSuccess = False
        End If

        Return bolSuccess
    End Function


    ''' <summary>
    ''' Not sure that I want to give all classes this forced behavior
    ''' This is here to leave it up to the children to decide.
    ''' (DataGrid's and timers mostly...)
    ''' </summary>
    Public Overridable Function ReleaseResources() As Boolean
        Dim bolSuccess As Boolean = True
        'Release resources
        Return bolSuccess
    End Function
#End Region

#Region "Interaction with container"

    Public Property CurrentProductionDefinitionID As Integer
        Get
            Dim intID As Integer
            ' With no container this returns 0, so callers cannot tell a missing container from an
            ' ID of 0.
            If Not m_Container Is Nothing Then
                intID = m_Container.CurrentProductionDefinitionID
            Else
                intID = 0
            End If
            Return intID
        End Get
        Set(intNewID As Integer)
            ' Without a container the new ID is dropped silently and no error is raised.
            If Not m_Container Is Nothing Then
                m_Container.CurrentProductionDefinitionID = intNewID
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only here, so a subpanel cannot change the experiment through this property.
    ''' </summary>
    Public ReadOnly Property CurrentExperimentID As Integer
        Get
            Dim intID As Integer
            If Not m_Container Is Nothing Then
                intID = m_Container.CurrentExperimentID
            Else
                intID = 0
            End If
            Return intID
        End Get
    End Property

    Public Property CurrentModelID As Integer
        Get
            Dim intID As Integer
            If Not m_Container Is Nothing Then
                intID = m_Container.CurrentModelID
            Else
                intID = 0
            End If
            Return intID
        End Get
        Set(intNewID As Integer)
            If Not m_Container Is Nothing Then
                m_Container.CurrentModelID = intNewID
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only here, so a subpanel cannot change the project through this property.
    ''' </summary>
    Public ReadOnly Property CurrentProjectID As Integer
        Get
            Dim intID As Integer
            If Not m_Container Is Nothing Then
                intID = m_Container.CurrentProjectID
            Else
                intID = 0
            End If
            Return intID
        End Get
    End Property

    ''' <summary>
    ''' Change the display of the current panel
    ''' </summary>
    Protected Function ChangeDisplay(ByVal panelType As ctlDPPanel.PanelTypeEnum, Optional ByVal contextProjectID As Integer = 0, Optional ByVal contextExperimentID As Integer = 0, Optional ByVal tabNumber As Integer = 0) As Boolean
        ' This call has no Nothing check, so InitializeResources must have stored a container
        ' first.
        Return m_Container.ChangeDisplay(panelType, contextProjectID, contextExperimentID, tabNumber)
    End Function
#End Region

    Private Sub ctlDPSubpanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

End Class
