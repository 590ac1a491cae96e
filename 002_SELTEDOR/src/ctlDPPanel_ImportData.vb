' Declares one part of a partial Windows Forms panel, derived from ctlDPPanel, that holds the
' child controls and per-instance state for an import screen offering text file, Excel and
' database table sources. The constructor calls InitializeComponent first, so the WithEvents
' control fields are usable only after construction. The state fields start in a "file, no data
' selected" state with nothing pending. Dispose releases the designer's component container before
' handing off to the base class.
Imports System.ComponentModel
Imports Microsoft.SqlServer

''' <summary>
''' Control used to display the Import Data interface.
''' </summary>
''' <remarks></remarks>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class ctlDPPanel_ImportData
    Inherits ctlDPPanel

    'Wire in dispose to clean up components
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure MyBase.Dispose still runs if releasing the component
        ' container throws.
        Try
            ' Managed components are released only on an explicit Dispose call (disposing True),
            ' not from a finalizer. The Nothing check covers a panel whose designer added no
            ' components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal runs last, after this panel's own components are gone.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets event handlers attach to them through Handles
    ''' clauses. Each field stays Nothing until InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents txtDataName As System.Windows.Forms.TextBox
    Friend WithEvents lblDataName As System.Windows.Forms.Label
    Friend WithEvents btnImportData As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents sptFull As System.Windows.Forms.SplitContainer
    Friend WithEvents sptTopMain As System.Windows.Forms.SplitContainer
    Friend WithEvents grpFileImport As ctlDPGroupBox
    Friend WithEvents chkFileLocationCurrent As System.Windows.Forms.CheckBox
    Friend WithEvents txtFileLocation As System.Windows.Forms.TextBox
    Friend WithEvents btnFileSelection As System.Windows.Forms.Button
    Friend WithEvents grpDataType As ctlDPGroupBox
    Friend WithEvents rdoDatabaseTable As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExcel As System.Windows.Forms.RadioButton
    Friend WithEvents rdoTextFile As System.Windows.Forms.RadioButton
    Friend WithEvents grpFormat As ctlDPGroupBox
    Friend WithEvents cboDateFormat As System.Windows.Forms.ComboBox
    Friend WithEvents nudLastRow As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblFirstRow As System.Windows.Forms.Label
    Friend WithEvents lblLastRow As System.Windows.Forms.Label
    Friend WithEvents cboDecimalSymbol As System.Windows.Forms.ComboBox
    Friend WithEvents nudFirstRow As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblColumnDelimiter As System.Windows.Forms.Label
    Friend WithEvents chkFirstRowHeaders As System.Windows.Forms.CheckBox
    Friend WithEvents lblDecimalSymbol As System.Windows.Forms.Label
    Friend WithEvents cboColumnDelimiter As System.Windows.Forms.ComboBox
    Friend WithEvents grpDataView As ctlDPGroupBox
    Friend WithEvents dgvDataTable As System.Windows.Forms.DataGridView
    Friend WithEvents chkDataIsSequential As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents chkCombineDateTime As System.Windows.Forms.CheckBox
    Friend WithEvents cboTimeFormat As System.Windows.Forms.ComboBox
    Friend WithEvents prgLoadData As System.Windows.Forms.ProgressBar
    Friend WithEvents grpDatabaseImport As ctlDPGroupBox
    Friend WithEvents cboTableName As System.Windows.Forms.ComboBox
    Friend WithEvents lblTableName As System.Windows.Forms.Label
    Friend WithEvents cboDatabaseName As System.Windows.Forms.ComboBox
    Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
    Friend WithEvents grpServer As ctlDPGroupBox
    Friend WithEvents chkAlternateServer As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatabaseServer As System.Windows.Forms.Label
    Friend WithEvents grpAuthentication As ctlDPGroupBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents cboAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblLogin As System.Windows.Forms.Label
    Friend WithEvents lblAuthentication As System.Windows.Forms.Label
    Friend WithEvents cboDatabaseServer As System.Windows.Forms.ComboBox
    Friend WithEvents btnLocateServers As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblUpdateImportDirectory As ctlNDRolloverLabel
    Friend WithEvents lblSampleDateTime As System.Windows.Forms.Label
    Friend WithEvents lblSampleDateTimeLabel As System.Windows.Forms.Label
    Friend WithEvents chkDateTimeFormat As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatusReason As System.Windows.Forms.Label
    Friend WithEvents btnRetryImport As System.Windows.Forms.Button
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlTopLeft As System.Windows.Forms.Panel
    Friend WithEvents pnlTopRight As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel

#Region " Private Const Values "

    ''' <summary>
    ''' Non-database sources get a fixed number of sample rows for checking the column delimiter: 20
    ''' here, against 200 for the format check below.
    ''' </summary>
    Private Const NON_DATABASE_ROWS_TO_CONFIRM_DELIMITER As Integer = 20
    Private Const NON_DATABASE_ROWS_TO_CONFIRM_FORMAT As Integer = 200
    ''' <summary>
    ''' This is an estimating rate, so at 500000 values per second an import of 1,000,000 values is
    ''' estimated at 2 seconds.
    ''' </summary>
    Private Const BULKIMPORT_ESTIMATED_VALUES_PER_SECOND As Integer = 500000 'May be very slightly off in some cases...Seems to import a bit faster off of a FLATFILE connection
    ''' <summary>
    ''' This uses the same 500000 rate as the bulk import estimate, so both phases give equal
    ''' estimates for the same number of values.
    ''' </summary>
    Private Const CONVERSION_ESTIMATED_VALUES_PER_SECOND As Integer = 500000 'Processing rate during the "Converting Data" phase (method importdata())

    'Stored as a global state, not a setting, as we don't want to load the old value when importing a database.
    Public Const GLOBALSTATE_LASTDBIMPORT_TABLE As String = "Last DB Import Table"
    ''' <summary>
    ''' Each string here is the key under which a value is stored, so changing the text changes
    ''' which stored value is found.
    ''' </summary>
    Public Const GLOBALSTATE_LASTDBIMPORT_DATABASE As String = "Last DB Import Database"
    Public Const GLOBALSTATE_LASTDBIMPORT_SERVER As String = "Last DB Import Server"
    Public Const GLOBALSTATE_LASTDBIMPORT_AUTH As String = "Last DB Import Auth"
    Public Const GLOBALSTATE_LASTDBIMPORT_USERNAME As String = "Last DB Import Username"
    Public Const GLOBALSTATE_LASTDBIMPORT_PASSWORD As String = "Last DB Import Settings" 'Legacy setting naming

    ''' <summary>
    ''' The literal text "null" is held as a string constant.
    ''' </summary>
    Public Const HARDCODED_NULL As String = "null"

    'This value is used when working with the filename
    Public Const TEMPDATAFILENAME As String = "TempData.csv"
#End Region

#Region " Control State "

    ''' <summary>
    ''' A new panel starts with file import and no data selected. The reason text is empty.
    ''' </summary>
    Private m_State As ImportStateEnum = ImportStateEnum.File_NoDataSelected
    Private m_StateReason As String = ""
    ''' <summary>
    ''' The start time defaults to 12/30/1899, the OLE Automation zero date, until a state change
    ''' sets it.
    ''' </summary>
    Private m_StateStartUTCTime As Date = #12/30/1899#

    ''' <summary>
    ''' An empty status string and False flags mean no status, data or state control refresh is
    ''' queued.
    ''' </summary>
    Private m_PendingStatusUpdate As String = ""
    Private m_PendingDataControlUpdate As Boolean = False
    Private m_PendingStateControlUpdate As Boolean = False

#End Region

#Region " Private Members "

    ''' <summary>
    ''' The thread controller, external data source and grid wrapper are Nothing until assigned.
    ''' </summary>
    Private m_ThreadController_ImportData As clsDPThreadController = Nothing
    Private m_ExternalDataSource As clsDPExternalDataSource = Nothing
    Private m_AlternateServerChecked As Boolean = False

    Private m_GridWrapper_DataTable As clsDPDataGridViewWrapper = Nothing

    ''' <summary>
    ''' Progress starts at 0 with an empty status text.
    ''' </summary>
    Private m_ImportProgress As Double = 0
    Private m_ImportStatus As String = ""

    ''' <summary>
    ''' The source stays Unset until a data type is chosen.
    ''' </summary>
    Private m_ImportSource As ImportSourceEnum = ImportSourceEnum.Unset

    ''' <summary>
    ''' The database controls start uninitialized, with no connected linked server name and no
    ''' server or login state.
    ''' </summary>
    Private m_DatabaseControlsInitialized As Boolean = False
    Private m_LinkedServer_ConnectedName As String = ""
    Private m_LinkedServer_ServerState As LinkedServerStateEnum = LinkedServerStateEnum.None
    Private m_LinkedServer_LoginState As LinkedServerLoginStateEnum = LinkedServerLoginStateEnum.None

    ''' <summary>
    ''' This flag starts False, meaning no data control update is in progress.
    ''' </summary>
    Private m_UpdatingDataControls As Boolean = False

#End Region

    ''' <summary>
    ''' InitializeComponent has to run before the panel is used, because it creates the child
    ''' controls the WithEvents fields refer to.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
