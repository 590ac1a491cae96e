<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ctlDPPanel_CreateExperiment
    Inherits ctlDPPanel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cboAdjustExperiment As System.Windows.Forms.ComboBox
    Friend WithEvents lblHaltExperiment As System.Windows.Forms.Label
    Friend WithEvents cboHaltExperiment As System.Windows.Forms.ComboBox
    Friend WithEvents lblAdjustExperiment As System.Windows.Forms.Label

    ''' <summary>
    ''' This value will determine the maximum number of rows allowed for training, when populating 
    ''' an experiment with a single cluster. In other words, if there is only one training item, no
    ''' more than 5000 rows will be allowed to be selected in the leave-n-out process, when using an
    ''' ANN. This is an arbitrary value, but is necessary to maintain reasonable limits in regard to 
    ''' system performance.
    ''' </summary>
    Private Const MAXIMUM_TRAINING_ROWS_INITIAL_EXPERIMENT As Integer = 5000

    Private m_State As ExperimentStateEnum = ExperimentStateEnum.Unset

    Private m_DataWrapper_ExperimentColumns As clsDPDataSetWrapper = Nothing

    Private m_Experiment As clsDPExperiment = Nothing

    Private m_ThreadController_UpdateStatistics As clsDPThreadController = Nothing

    Private m_HandlingGridEdit As Boolean = False

    Private m_SavingGridChanges As Boolean = False

    Private m_PendingStateControlUpdate As Boolean = False

    Private m_ProcessingComboForGrid As clsNDComboColumn = Nothing
    Private m_ProcessingComboForDefault As clsNDComboColumn = Nothing

    Private m_DataAllocationCombo As clsNDComboColumn = Nothing

    Private m_TerminationCombo As clsNDComboColumn = Nothing


    Private m_EmailSettingsBeingUpdated As Boolean = False

    Private m_AcceptItemCheck As Boolean = True

    Private m_SelectedExperimentColumnID As Long = 0
    Private m_DataAllocationValuesPending As Boolean = False

    Private m_ProcessingListRequiresUpdate As Boolean = False

    Private m_InitializingResources As Boolean = False

    Private m_LoadingDisplay As Boolean = False

    ''' <summary>
    ''' Nothing else runs in this constructor before InitializeComponent, so any constructor code
    ''' added later that touches the controls must come after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes MyBase.Dispose run even if disposing the components throws, so the
        ' base control's own cleanup is never skipped.
        Try
            ' The components container is disposed only on an explicit Dispose call, not on the
            ' finalizer path where disposing is False. It can also be Nothing, so the null check
            ' is needed before using it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
