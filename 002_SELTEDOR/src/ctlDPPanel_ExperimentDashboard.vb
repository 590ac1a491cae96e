Option Strict On

Imports System.Drawing.Design

''' <summary>
''' This is a custom panel that is made specifically to display specific information for an experiment. An experiment is run by the backend
''' and has many models that are in different locations. This is the client end of the experiment and displays a large variety of information,
''' from the quality of the models to the processing status of each of the models.
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuInputsTab_WorkQueue As ToolStripMenuItem
    Friend WithEvents tipToolTip As ToolTip

    Private Const BESTOVERTIME_SCALE_THRESHOLD As Integer = 3

    Private Const LISTVIEW_MARGIN As Integer = 21

    Private Const NRMSE_MAX_VALUE As Double = 1.5
    Private Const NMAE_MAX_VALUE As Double = 1.5

    ''' <summary>
    ''' All the grid wrappers start as Nothing, so any use before assignment needs a Nothing check.
    ''' </summary>
    Private m_GridWrapper_Models As clsDPDataGridViewWrapper = Nothing 'This is the data grid view wrapper that handles filling out the model grid
    Private m_GridWrapper_Inputs As clsDPDataGridViewWrapper = Nothing 'This is the grid wrapper that handles filling out the input grid
    Private m_GridWrapper_WorkHistory As clsDPDataGridViewWrapper = Nothing 'This is the grid wrapper that handles filling out the work history

    Private m_GridWrapper_WorkUnits As clsDPDataGridViewWrapper = Nothing

    Private m_GridWrapper_OverviewModels As clsDPDataGridViewWrapper = Nothing
    Private m_GridWrapper_OverviewInputs As clsDPDataGridViewWrapper = Nothing

    ''' <summary>
    ''' The field initializer runs for each instance before the constructor body, so each panel owns
    ''' its own subpanels before InitializeComponent is called.
    ''' </summary>
    Private m_Subpanel_Processing As New ctlDPSubpanel_Processing
    Private m_Subpanel_Model As New ctlDPSubpanel_Model

    Private m_Experiment As clsDPExperiment = Nothing
    ''' <summary>
    ''' This is the OLE Automation zero date, the same instant as DateTime.FromOADate(0) used below.
    ''' Any real load time compares later than it.
    ''' </summary>
    Private m_ExperimentLastLoadUTCTime As DateTime = New DateTime(1899, 12, 30, 0, 0, 0)

    Private m_BestOverTime_LastSeconds As Integer
    ''' <summary>
    ''' A VB array bound gives the upper index, not the count, so this holds six values at indices 0
    ''' through 5.
    ''' </summary>
    Private m_BestOverTime_BestValue(5) As Double '<-- the length determines what "max" can be.
    Private m_BestOverTime_Scale As BestOverTimeScaleEnum

    Private m_ThreadController_UpdateSearchTree As clsDPThreadController = Nothing   'This is the controller for the thread that updates the search tree

    Private m_InternalSearchTreeBaseNode As SearchTreeNode   'This is the base node for the internal search tree (not the GUI, but the internal representation)
    ''' <summary>
    ''' Starting at OLE Automation zero means any real update time is later, so the first comparison
    ''' against this value treats the internal tree as never updated.
    ''' </summary>
    Private m_LastInternalSearchTreeUpdate As DateTime = DateTime.FromOADate(0)    'This is the last time the internal search tree updated

    ''' <summary>
    ''' Same starting point as the internal tree timestamp, so both trees begin equally out of date.
    ''' </summary>
    Private m_LastVisibleSearchTreeUpdate As DateTime = DateTime.FromOADate(0) 'This is the last time the visible search tree was updated

    Private m_UpdateSearchTreePending As Boolean = False

    Private m_ContextMenuID As Integer = 0

    Private m_LocateID As Integer = 0
    Private m_AutotriggeredTreeForID As Integer = 0

    Private m_PartialModelIndexForModelGrid As Integer = 0

    Private m_AutoselectBestInput As Boolean = True

    Private m_AcceptItemCheck As Boolean = True

    Private m_ProcessingListRequiresUpdate As Boolean = False

    Private m_DataAllocationRequiresUpdate As Boolean = False

    Private m_UpdateSearchTree_PercentComplete As Double = 0.0

    Private m_UpdateSearchTreeUpdating As Boolean = False

    Private m_UpdatingSettingsSectionHeights As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run before any WithEvents control is touched, because they are all
    ''' Nothing until it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' This is the standard dispose pattern. The components container is released only when
    ''' disposing is True, which is the call from Dispose(), not from a finalizer.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base class Dispose run even if releasing the components
        ' throws.
        Try
            ' The components container can be Nothing when no designer component needed one, hence
            ' the check.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
