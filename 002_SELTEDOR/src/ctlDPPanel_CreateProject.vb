' Declares the designer-created child controls and the state fields of a project-creation panel
' built on ctlDPPanel, along with the limits for the outlier threshold measured in standard
' deviations. The fields hold the grid and data wrappers, the loaded project and external source,
' cached null and outlier counts, pending-update and re-entry flags, and raw column data guarded
' by a semaphore. Dispose frees the component container before handing off to the base panel.
Imports System.Data.SqlClient
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ctlDPPanel_CreateProject
	Inherits ctlDPPanel

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents dgvHighestValues As System.Windows.Forms.DataGridView
	Friend WithEvents dgvLowestValues As System.Windows.Forms.DataGridView
	Friend WithEvents pbUpdate As System.Windows.Forms.ProgressBar
	Friend WithEvents lblProjectValidityWarning As System.Windows.Forms.Label
	Friend WithEvents pnlLeft As System.Windows.Forms.Panel
	Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
	Friend WithEvents pnlBottomLeft As System.Windows.Forms.Panel
	Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
	Friend WithEvents pnlBottomRight As System.Windows.Forms.Panel
	Friend WithEvents pnlTop2 As System.Windows.Forms.Panel
	Friend WithEvents pnlBottom2 As System.Windows.Forms.Panel
	Friend WithEvents cboPredictionType As System.Windows.Forms.ComboBox
	Friend WithEvents pnlRight As System.Windows.Forms.Panel
	Friend WithEvents chtLeaveNOutBarChart As System.Windows.Forms.DataVisualization.Charting.Chart
	Friend WithEvents lblAllocationType As System.Windows.Forms.Label
	Friend WithEvents rtbProjectDelay As ctlDPLinkedTextBox

#Region " Constants "

	''' <summary>
	''' The threshold starts at 5.0 standard deviations and moves in 0.5 steps between 0.5 and 10.0,
	''' which gives 20 possible values, with the default ten steps up.
	''' </summary>
	Public Const OUTLIER_STANDARDDEVIATIONS_DEFAULT As Double = 5.0
	Public Const OUTLIER_STANDARDDEVIATIONS_STEP As Double = 0.5
	''' <summary>
	''' The minimum is tied to the step, so the smallest threshold is always one step above zero and
	''' changes whenever the step changes.
	''' </summary>
	Public Const OUTLIER_STANDARDDEVIATIONS_MINIMUM As Double = OUTLIER_STANDARDDEVIATIONS_STEP
	Public Const OUTLIER_STANDARDDEVIATIONS_MAXIMUM As Double = 10.0
	''' <summary>
	''' A multiplier of 2.0 turns each 0.5 step into a whole unit, so the default 5.0 maps to 10 and
	''' the range 0.5 to 10.0 maps to 1 to 20.
	''' </summary>
	Public Const OUTLIER_STANDARDDEVIATIONS_CONTROL_MULTIPLIER As Double = 2.0
#End Region

#Region " Local Variables, Constructor, Dispose "

	Private m_CleaningSectionState As CleaningSectionStateEnum
	Private m_State As ProjectStateEnum = ProjectStateEnum.NoDataSelected

	Private m_GridWrapper_ExternalData As clsDPDataGridViewWrapper = Nothing
	Private m_GridWrapper_HighestValues As clsDPDataGridViewWrapper = Nothing
	Private m_GridWrapper_LowestValues As clsDPDataGridViewWrapper = Nothing
	Private m_DataWrapper_ProjectColumns As clsDPDataSetWrapper = Nothing

	Private m_Project As clsDPProject = Nothing
	Private m_ExternalDataSource As clsDPExternalDataSource = Nothing
	Private m_PendingStateControlUpdate As Boolean = False
	Private m_PendingColumnControlUpdate As Boolean = False

	Private m_ThreadController_UpdateStatistics As clsDPThreadController = Nothing

	''' <summary>
	''' These counts start at -1, a value no real row, null or outlier count can take.
	''' </summary>
	Private m_RowCount As Integer = -1
	Private m_OverallNullCount As Integer = -1
	Private m_RemoveNullCount As Integer = -1

	Private m_OverallOutlierCount As Integer = -1
	Private m_RemoveOutlierCount As Integer = -1

	' Additional project settings, these are previously stored in the project table
	Private m_OutlierDeviations As Double = OUTLIER_STANDARDDEVIATIONS_DEFAULT
	''' <summary>
	''' Rows with missing values are removed and outliers are clipped to the threshold unless other
	''' settings replace these defaults.
	''' </summary>
	Private m_NullProcessing As clsDPProjectColumn.MissingValueProcessingTypeEnum = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow
	Private m_OutlierProcessing As clsDPProjectColumn.OutlierProcessingTypeEnum = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold

	''' <summary>
	''' These two flags start false and mark when a grid edit is being handled or grid changes are
	''' being saved.
	''' </summary>
	Private m_HandlingGridEdit As Boolean = False
	Private m_SavingGridChanges As Boolean = False

	Private m_DataAllocationCombo As clsNDComboColumn = Nothing

	Private m_SelectedProjectColumnID As Int64 = 0

	' Multi-desired
	Private m_MultipleDesiredDisplayed As Boolean = False

	Public Sub New()
		InitializeComponent()

	End Sub

	Private m_RawProjectColumns As List(Of clsDPProjectColumn) = Nothing
	Private m_RawProjectDataTable As clsDPProjectDataTable = Nothing
	Private m_Semaphore_RawProjectData As New clsDPSemaphore("Raw Project Data", 60)
	Private m_RawProjectDataLastUpdate As Date = New Date(599264352000000000L)


	Private m_SelectedColumnName As String = ""

	Private m_UpdateStatisticsProgress As Integer = 0
	Private m_DeferForcingDesired As Boolean = False
	Private m_UpdatingDataSelection As Boolean = False
	Private m_PendingNewDataID As Integer = 0
	Private m_UpdateStatistics_TimeRemaining_Seconds As Integer = 0
	Private m_UpdateStatistics_TimeRemaining_LastText As String = ""

#End Region

#Region " UserControl overrides dispose to clean up the component list. ("

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			' Components are freed only on an explicit dispose and only if the container was
			' created.
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			' This runs in Finally, so the base panel is still disposed even if freeing the
			' components throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub

#End Region

End Class
