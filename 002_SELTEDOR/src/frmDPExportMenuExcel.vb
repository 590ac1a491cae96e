' Builds a dialog that exports a chosen set of worksheets into one Excel workbook, for either a
' model or a work unit. The two constructors store one of these, and the Load handler enables,
' disables and presets the check boxes to suit it. Two CheckedChanged handlers tie dependent
' options to their parent option. The Export click opens a database connection, starts a report,
' and runs each checked Export_ routine in a fixed order against the same workbook. It then
' finishes the report, releases the connection, closes the dialog and reports any failure.
Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      ' The Finally block runs the base Dispose even if disposing the component container throws.
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDPExportMenuExcel))
      Me.btnCancel = New System.Windows.Forms.Button()
      Me.btnExport = New System.Windows.Forms.Button()
      Me.grpExportSelection = New ctlDPGroupBox()
      Me.chkRawData = New System.Windows.Forms.CheckBox()
      Me.chkInputsWithOutputs = New System.Windows.Forms.CheckBox()
      Me.chkTagForTraining = New System.Windows.Forms.CheckBox()
      Me.chkDesiredActual = New System.Windows.Forms.CheckBox()
      Me.chkPreprocessedValues = New System.Windows.Forms.CheckBox()
      Me.chkCleanedData = New System.Windows.Forms.CheckBox()
      Me.chkModelOverview = New System.Windows.Forms.CheckBox()
      Me.chkExperimentOverview = New System.Windows.Forms.CheckBox()
      Me.lblTitle = New System.Windows.Forms.Label()
      Me.grpExportSelection.SuspendLayout()
      Me.SuspendLayout()
      '
      'btnCancel
      '
      Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.btnCancel.Location = New System.Drawing.Point(394, 191)
      Me.btnCancel.Name = "btnCancel"
      Me.btnCancel.Size = New System.Drawing.Size(75, 23)
      Me.btnCancel.TabIndex = 3
      Me.btnCancel.Text = "Cancel"
      Me.btnCancel.UseVisualStyleBackColor = True
      '
      'btnExport
      '
      Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.btnExport.Location = New System.Drawing.Point(313, 191)
      Me.btnExport.Name = "btnExport"
      Me.btnExport.Size = New System.Drawing.Size(75, 23)
      Me.btnExport.TabIndex = 2
      Me.btnExport.Text = "Export"
      Me.btnExport.UseVisualStyleBackColor = True
      '
      'grpExportSelection
      '
      Me.grpExportSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.grpExportSelection.Controls.Add(Me.chkRawData)
      Me.grpExportSelection.Controls.Add(Me.chkInputsWithOutputs)
      Me.grpExportSelection.Controls.Add(Me.chkTagForTraining)
      Me.grpExportSelection.Controls.Add(Me.chkDesiredActual)
      Me.grpExportSelection.Controls.Add(Me.chkPreprocessedValues)
      Me.grpExportSelection.Controls.Add(Me.chkCleanedData)
      Me.grpExportSelection.Controls.Add(Me.chkModelOverview)
      Me.grpExportSelection.Controls.Add(Me.chkExperimentOverview)
      Me.grpExportSelection.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.grpExportSelection.ForeColor2 = System.Drawing.Color.Empty
      Me.grpExportSelection.Location = New System.Drawing.Point(12, 44)
      Me.grpExportSelection.Name = "grpExportSelection"
      Me.grpExportSelection.Size = New System.Drawing.Size(457, 130)
      Me.grpExportSelection.TabIndex = 2
      Me.grpExportSelection.TabStop = False
      Me.grpExportSelection.Text = "Excel Worksheets to Create:"
      Me.grpExportSelection.Text2 = ""
      '
      'chkRawData
      '
      Me.chkRawData.AutoSize = True
      Me.chkRawData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkRawData.Location = New System.Drawing.Point(235, 99)
      Me.chkRawData.Name = "chkRawData"
      Me.chkRawData.Size = New System.Drawing.Size(75, 17)
      Me.chkRawData.TabIndex = 7
      Me.chkRawData.Text = "Raw Data"
      Me.chkRawData.UseVisualStyleBackColor = True
      '
      'chkInputsWithOutputs
      '
      Me.chkInputsWithOutputs.AutoSize = True
      Me.chkInputsWithOutputs.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkInputsWithOutputs.Location = New System.Drawing.Point(35, 99)
      Me.chkInputsWithOutputs.Name = "chkInputsWithOutputs"
      Me.chkInputsWithOutputs.Size = New System.Drawing.Size(172, 17)
      Me.chkInputsWithOutputs.TabIndex = 3
      Me.chkInputsWithOutputs.Text = "Include Inputs with Outputs"
      Me.chkInputsWithOutputs.UseVisualStyleBackColor = True
      '
      'chkTagForTraining
      '
      Me.chkTagForTraining.AutoSize = True
      Me.chkTagForTraining.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkTagForTraining.Location = New System.Drawing.Point(255, 53)
      Me.chkTagForTraining.Name = "chkTagForTraining"
      Me.chkTagForTraining.Size = New System.Drawing.Size(192, 17)
      Me.chkTagForTraining.TabIndex = 5
      Me.chkTagForTraining.Text = "Tag for NeuroSolutions for Excel"
      Me.chkTagForTraining.UseVisualStyleBackColor = True
      '
      'chkDesiredActual
      '
      Me.chkDesiredActual.AutoSize = True
      Me.chkDesiredActual.Checked = True
      Me.chkDesiredActual.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkDesiredActual.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkDesiredActual.Location = New System.Drawing.Point(15, 76)
      Me.chkDesiredActual.Name = "chkDesiredActual"
      Me.chkDesiredActual.Size = New System.Drawing.Size(208, 17)
      Me.chkDesiredActual.TabIndex = 2
      Me.chkDesiredActual.Text = "Desired Outputs vs. Actual Outputs"
      Me.chkDesiredActual.UseVisualStyleBackColor = True
      '
      'chkPreprocessedValues
      '
      Me.chkPreprocessedValues.AutoSize = True
      Me.chkPreprocessedValues.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkPreprocessedValues.Location = New System.Drawing.Point(235, 30)
      Me.chkPreprocessedValues.Name = "chkPreprocessedValues"
      Me.chkPreprocessedValues.Size = New System.Drawing.Size(121, 17)
      Me.chkPreprocessedValues.TabIndex = 4
      Me.chkPreprocessedValues.Text = "Preprocessed Data"
      Me.chkPreprocessedValues.UseVisualStyleBackColor = True
      '
      'chkCleanedData
      '
      Me.chkCleanedData.AutoSize = True
      Me.chkCleanedData.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkCleanedData.Location = New System.Drawing.Point(235, 76)
      Me.chkCleanedData.Name = "chkCleanedData"
      Me.chkCleanedData.Size = New System.Drawing.Size(95, 17)
      Me.chkCleanedData.TabIndex = 6
      Me.chkCleanedData.Text = "Cleaned Data"
      Me.chkCleanedData.UseVisualStyleBackColor = True
      '
      'chkModelOverview
      '
      Me.chkModelOverview.AutoSize = True
      Me.chkModelOverview.Checked = True
      Me.chkModelOverview.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkModelOverview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkModelOverview.Location = New System.Drawing.Point(15, 53)
      Me.chkModelOverview.Name = "chkModelOverview"
      Me.chkModelOverview.Size = New System.Drawing.Size(109, 17)
      Me.chkModelOverview.TabIndex = 1
      Me.chkModelOverview.Text = "Model Overview"
      Me.chkModelOverview.UseVisualStyleBackColor = True
      '
      'chkExperimentOverview
      '
      Me.chkExperimentOverview.AutoSize = True
      Me.chkExperimentOverview.Checked = True
      Me.chkExperimentOverview.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkExperimentOverview.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.chkExperimentOverview.Location = New System.Drawing.Point(15, 30)
      Me.chkExperimentOverview.Name = "chkExperimentOverview"
      Me.chkExperimentOverview.Size = New System.Drawing.Size(133, 17)
      Me.chkExperimentOverview.TabIndex = 0
      Me.chkExperimentOverview.Text = "Experiment Overview"
      Me.chkExperimentOverview.UseVisualStyleBackColor = True
      '
      'lblTitle
      '
      Me.lblTitle.AutoSize = True
      Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblTitle.Location = New System.Drawing.Point(7, 5)
      Me.lblTitle.Name = "lblTitle"
      Me.lblTitle.Size = New System.Drawing.Size(412, 30)
      Me.lblTitle.TabIndex = 0
      Me.lblTitle.Text = "Export Data and Reports to Microsoft Excel"
      '
      'frmDPExportMenuExcel
      '
      Me.AcceptButton = Me.btnExport
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.CancelButton = Me.btnCancel
      Me.ClientSize = New System.Drawing.Size(481, 226)
      Me.Controls.Add(Me.lblTitle)
      Me.Controls.Add(Me.grpExportSelection)
      Me.Controls.Add(Me.btnExport)
      Me.Controls.Add(Me.btnCancel)
      Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "frmDPExportMenuExcel"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "NeuroSolutions Infinity"
      Me.TopMost = True
      Me.grpExportSelection.ResumeLayout(False)
      Me.grpExportSelection.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents on these fields lets the Handles clauses below bind the Load, click and
    ''' CheckedChanged handlers to the controls.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents grpExportSelection As ctlDPGroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents chkTagForTraining As System.Windows.Forms.CheckBox
    Friend WithEvents chkDesiredActual As System.Windows.Forms.CheckBox
    Friend WithEvents chkPreprocessedValues As System.Windows.Forms.CheckBox
    Friend WithEvents chkCleanedData As System.Windows.Forms.CheckBox
    Friend WithEvents chkModelOverview As System.Windows.Forms.CheckBox
    Friend WithEvents chkExperimentOverview As System.Windows.Forms.CheckBox
    Friend WithEvents chkInputsWithOutputs As System.Windows.Forms.CheckBox
    Friend WithEvents chkRawData As System.Windows.Forms.CheckBox

  Private Const OVERTIME_WIDTH As Integer = 15
  Private Const OVERTIME_HEIGHT As Integer = 15
  Private Const HISTOGRAM_WIDTH As Integer = 6
  Private Const HISTOGRAM_HEIGHT As Integer = 10

  ''' <summary>
  ''' The constructors set only one of m_Model and m_WorkUnit. The Load handler checks m_Model
  ''' first, then m_WorkUnit. If both are Nothing, export is disabled.
  ''' </summary>
  Private m_Model As clsDPModel = Nothing
  Private m_WorkUnit As clsDPWorkUnit = Nothing
  ''' <summary>
  ''' Only the model constructor can set this to True. When it is True, the Load handler picks the
  ''' options and runs the export itself, with no user input.
  ''' </summary>
  Private m_AutoExport As Boolean = False

  ''' <summary>
  ''' InitializeComponent runs before the fields are stored, so the controls exist by the time Load
  ''' reads m_Model and m_AutoExport.
  ''' </summary>
  Public Sub New(ByRef model As clsDPModel,
                 Optional autoExportForNSForExcel As Boolean = False)

    MyBase.New
    InitializeComponent()

    m_Model = model
    m_AutoExport = autoExportForNSForExcel
  End Sub


  ''' <summary>
  ''' Auto-export is always off here, so a work-unit dialog always waits for the user to press
  ''' Export.
  ''' </summary>
  Public Sub New(ByRef workUnit As clsDPWorkUnit)

    MyBase.New()
    InitializeComponent()

    m_WorkUnit = workUnit
    m_AutoExport = False
  End Sub


  ''' <summary>
  ''' This handler configures the options according to which source object the dialog was built
  ''' with.
  ''' </summary>
  Private Sub frmDPExportMenuExcel_Load(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles Me.Load

    If (Not (m_Model Is Nothing)) Then
      grpExportSelection.Enabled = True
      btnExport.Enabled = True

      ' An ExperimentID of 0 is treated as "no experiment", so the experiment overview option is
      ' disabled for that model.
      If (m_Model.ExperimentID = 0) Then
        chkExperimentOverview.Enabled = False
      Else
        chkExperimentOverview.Enabled = True
      End If

      ' Tagging for training is only offered when NDProduct_NSExcel_IsInstalled reports the add-in
      ' as installed.
      If (modNDProducts.NDProduct_NSExcel_IsInstalled()) Then
        chkTagForTraining.Enabled = True
      Else
        chkTagForTraining.Enabled = False
      End If

      If (m_AutoExport) Then
        ' chkDesiredActual starts checked, so clearing it fires chkDesiredActual_CheckedChanged,
        ' which also clears and disables chkInputsWithOutputs.
        chkDesiredActual.Checked = False
        chkExperimentOverview.Checked = False
        chkInputsWithOutputs.Checked = False
        chkModelOverview.Checked = False
        ' Setting this to True fires chkPreprocessingValues_CheckedChanged, which checks and
        ' enables chkTagForTraining when the add-in is installed.
        chkPreprocessedValues.Checked = True
        chkRawData.Checked = False
        chkTagForTraining.Checked = True
        ' PerformClick raises btnExport_Click while Load is still running. That handler ends by
        ' closing the form, so an auto-export dialog closes once the export finishes.
        btnExport.PerformClick()
      End If
    ElseIf Not m_WorkUnit Is Nothing Then
      ' A work unit has no model, so only the data-sheet options stay available.
      grpExportSelection.Enabled = True
      btnExport.Enabled = True
      ' The options that need a model are unchecked and disabled here. Export_DesiredVersusActual
      ' fails with "Model not available." when m_Model is Nothing.
      chkExperimentOverview.Checked = False
      chkExperimentOverview.Enabled = False
      chkModelOverview.Checked = False
      chkModelOverview.Enabled = False
      chkDesiredActual.Checked = False
      chkDesiredActual.Enabled = False
      chkInputsWithOutputs.Checked = False
      chkInputsWithOutputs.Enabled = False
      ' The box starts unchecked, so this change fires chkPreprocessingValues_CheckedChanged. The
      ' lines below then set the tag option explicitly to the same add-in-dependent state.
      chkPreprocessedValues.Checked = True

      If NDProduct_NSExcel_IsInstalled() Then
        chkTagForTraining.Enabled = True
        chkTagForTraining.Checked = True
      Else
        chkTagForTraining.Checked = False
        chkTagForTraining.Enabled = False
      End If
    Else
      ' With no model and no work unit, the group and Export are disabled, leaving only Cancel.
      grpExportSelection.Enabled = False
      btnExport.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' The tag option depends on the preprocessed-data option. Checking that option checks and
  ''' enables tagging if the add-in is installed. Unchecking it clears and disables tagging, so
  ''' tagging is never requested without that sheet.
  ''' </summary>
  Private Sub chkPreprocessingValues_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles chkPreprocessedValues.CheckedChanged

    If chkPreprocessedValues.Checked AndAlso modNDProducts.NDProduct_NSExcel_IsInstalled() Then
      chkTagForTraining.Checked = True
      chkTagForTraining.Enabled = True
    Else
      chkTagForTraining.Checked = False
      chkTagForTraining.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' Inputs can only be included with the desired-versus-actual sheet. Checking it preselects the
  ''' inputs, and unchecking it clears and locks them.
  ''' </summary>
  Private Sub chkDesiredActual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles chkDesiredActual.CheckedChanged
    If chkDesiredActual.Checked Then
      chkInputsWithOutputs.Checked = True
      chkInputsWithOutputs.Enabled = True
    Else
      chkInputsWithOutputs.Checked = False
      chkInputsWithOutputs.Enabled = False
    End If
  End Sub

  Private Sub btnExport_Click(ByVal sender As Object,
                              ByVal e As System.EventArgs) _
    Handles btnExport.Click
    ' Any failure leaves success False, but each later failure overwrites strErrMsg. If two sheets
    ' fail, only the message of the later one is reported. Later sheets are still attempted after
    ' an earlier one fails.
    Dim success As Boolean = True
    Dim strErrMsg As String = ""
    Dim objXLWorkbook As Object = Nothing
    Dim objXLApplication As Object = Nothing

    Dim connection As clsDPDatabaseConnectionWrapper = Nothing
    Dim createdConnection As Boolean = False
    ' createdConnection is passed back to Database_CloseConnectionIfNeeded in the Finally block,
    ' so the close depends on whether this call opened the connection.
    If (modDPDatabase.Database_OpenConnectionIfNeeded(connection, createdConnection, True, True, "", 0)) Then
      Try
        ' XLReportStart returns the application and workbook objects by reference. Every sheet
        ' below is added to this one workbook.
        If (XLReportStart(objXLApplication,
                          objXLWorkbook,
                          strErrMsg,
                          True)) Then

          ' Export experiment overview
          If (chkExperimentOverview.Checked) Then
            ' Sheets are added in this order: experiment overview, model overview, model outputs,
            ' preprocessed data, cleaned data, raw data.
            If (Not Export_ExperimentOverview(objXLWorkbook,
                                              connection)) Then
              success = False
              strErrMsg = "Export_ExperimentOverview failed."
            End If
          Else
            'nothing to do
          End If

          ' Export model overview
          If (chkModelOverview.Checked) Then
            If (Not Export_ModelOverview(objXLWorkbook,
                                         connection)) Then
              success = False
              strErrMsg = "Export_ModelOverview failed."
            End If
          Else
            'Nothing to do
          End If

          ' Export desired versus actual outputs
          If (chkDesiredActual.Checked) Then
            If (Not Export_DesiredVersusActual(objXLWorkbook,
                                               chkInputsWithOutputs.Checked,
                                               connection)) Then
              success = False
              strErrMsg = "Export_DesiredVersusActual failed."
            End If
          Else
            'Nothing to do
          End If

          ' Export preprocessed data
          If (chkPreprocessedValues.Checked) Then
            If (Not Export_PreprocessedInputs(objXLWorkbook,
                                              chkTagForTraining.Checked,
                                              connection)) Then
              success = False
              strErrMsg = "Export_PreprocessedInputs failed."
            End If
          Else
            'Nothing to do
          End If

          ' Export cleaned data
          If (chkCleanedData.Checked) Then
            If (Not Export_CleanedData(objXLWorkbook,
                                       connection)) Then
              success = False
              strErrMsg = "Export_CleanedData failed."
            End If
          Else
            'Nothing to do
          End If

          ' Export raw data
          If (chkRawData.Checked) Then
            If (Not Export_RawData(objXLWorkbook,
                                   connection)) Then
              success = False
              strErrMsg = "Export_RawData failed."
            End If
          Else
            'Nothing to do
          End If

          ' The report is finished after every selected sheet has been tried, including ones that
          ' failed and wrote an error cell.
          If (XLReportFinish(objXLApplication,
                             objXLWorkbook,
                             "",
                             True)) Then
            ' Nothing to do
          Else
            success = False
            strErrMsg = "Could not close report."
          End If
        Else
          success = False
          strErrMsg = "XLReportStart failed."
        End If
      Catch ex As Exception
        ' An exception skips the remaining sheets and XLReportFinish, and its generated text
        ' replaces any earlier message.
        success = False
        strErrMsg = clsDPMessage.GenerateExceptionMessageText(ex,
                                                              MethodBase.GetCurrentMethod,
                                                              "connection",
                                                              "")
      Finally
        ' The connection is released on every path through the Try, including exceptions.
        Database_CloseConnectionIfNeeded(connection, createdConnection, True)
      End Try
    Else
      ' We could not get the database connection
      success = False
      strErrMsg = "Could not get connection."
    End If

    ' The dialog closes before General_GenerateFailMessage is called. This runs whether the export
    ' succeeded, failed or never got a connection.
    Close()

    General_GenerateFailMessage(success,
                                MethodBase.GetCurrentMethod,
                                strErrMsg,
                                "")
  End Sub


  ''' <summary>
  ''' Adds a "Cleaned Data" sheet. It finds the project's table of usage type ExternalData_Clean for
  ''' ProjectID, runs the table's recall query, and writes the result starting at row 1, column 1,
  ''' then autofits the columns. It returns False if any step fails.
  ''' </summary>
  Protected Function Export_CleanedData(ByRef objXLWorkbook As Object,
                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim strErrMsg As String = ""
    Dim objXLWorksheet As Object = Nothing

    Try

      ' Add a worksheet to the workbook for this data
      objXLWorksheet = XLAddSheet(objXLWorkbook)

      If Not objXLWorksheet Is Nothing Then

        objXLWorksheet.Name = "Cleaned Data"

        ' Get the data from the database
        Dim projectDataTable As clsDPProjectDataTable
        projectDataTable = Database_ProjectDataTableForProjectID(ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)

        If Not projectDataTable Is Nothing Then
          Dim strQuery As String = projectDataTable.RecallQuery(connection)
          ' An empty recall query counts as a failure, and no database call is made for it.
          If Not strQuery = "" Then
            Dim dataTable As DataTable = g_DBAccess.GetDataTable(strQuery, connection)
            If Not dataTable Is Nothing Then
              ' success here is whatever XLFillCellsFromDataTable returns, so a fill failure also
              ' triggers the error text below.
              success = XLFillCellsFromDataTable(objXLWorksheet, dataTable, 1, 1, True, True, False)
              objXLWorksheet.Columns.Autofit()
            Else
              success = False
              strErrMsg = "Could not get data table for: " & strQuery
            End If
          Else
            success = False
            strErrMsg = "Could not create recall query."
          End If
        Else
          success = False
          strErrMsg = "Could not access project data table."
        End If

        ' On failure the reason is written into cell (1,1) of the new sheet, so the workbook shows
        ' why the sheet is empty or incomplete.
        If Not success Then
          XLFillCell("Error generating 'Cleaned Data' sheet: " & strErrMsg, objXLWorksheet, 1, 1)
        End If

      Else
        success = False
        strErrMsg = "Could not add 'Cleaned Data' sheet."
      End If
    Catch ex As Exception
      success = False
      strErrMsg = clsDPMessage.GenerateExceptionMessageText(ex,
                                                            MethodBase.GetCurrentMethod,
                                                            "",
                                                            "")
    End Try

    ' The routine passes its own result to General_GenerateFailMessage and also returns it to
    ' btnExport_Click, which sets its own summary message from that return value.
    General_GenerateFailMessage(success,
                                MethodBase.GetCurrentMethod,
                                strErrMsg,
                                "")

    Return success
  End Function


  ''' <summary>
  ''' Adds a "Model Outputs" sheet. After Data_Initialize succeeds, it runs the recall query for the
  ''' Predicted allocation set and writes the rows from cell (1,1). includeInputs goes to both
  ''' Data_Initialize and RecallQuery, so the query includes input columns only when requested.
  ''' </summary>
  Protected Function Export_DesiredVersusActual(ByRef objXLWorkbook As Object,
                                                Optional ByVal includeInputs As Boolean = False,
                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim strErrMsg As String = ""
    Dim objXLWorksheet As Object = Nothing

    Try
      ' This check returns False before any sheet is added when there is no model, as in the
      ' work-unit case.
      If Not m_Model Is Nothing Then

        ' Add a worksheet to the workbook for this data
        objXLWorksheet = XLAddSheet(objXLWorkbook)

        If Not objXLWorksheet Is Nothing Then

          objXLWorksheet.Name = "Model Outputs"

          ' Get the data from the database
          If Data_Initialize(includeInputs, connection) Then
            Dim strQuery As String = Data.RecallQuery(clsDPDataAllocation.DataAllocationSetEnum.Predicted,
                                                      includeInputs,
                                                      True,
                                                      True,
                                                      True,
                                                      True,
                                                      "",
                                                      connection)
            If Not strQuery = "" Then
              Dim dataTable As DataTable = g_DBAccess.GetDataTable(strQuery, connection)
              If Not dataTable Is Nothing Then
                success = XLFillCellsFromDataTable(objXLWorksheet, dataTable, 1, 1, True, True, False)
                objXLWorksheet.Columns.Autofit()
              Else
                success = False
                strErrMsg = "Could not get data table for: " & strQuery
              End If
            Else
              success = False
              strErrMsg = "Could not create recall query."
            End If
          Else
            success = False
            strErrMsg = "Data_Initialize failed."
          End If

          ' As in Export_CleanedData, the failure reason goes into cell (1,1) of the sheet that
          ' was added.
          If Not success Then
            XLFillCell("Error generating 'Model Outputs' sheet: " & strErrMsg, objXLWorksheet, 1, 1)
          End If

        Else
          success = False
          strErrMsg = "Could not add 'Model Outputs' sheet."
        End If
      Else
        success = False
        ' Here no sheet exists, so the message is only reported and not written into the workbook.
        strErrMsg = "Model not available."
      End If
    Catch ex As Exception
      success = False
      strErrMsg = clsDPMessage.GenerateExceptionMessageText(ex,
                                                            MethodBase.GetCurrentMethod,
                                                            "",
                                                            "")
    End Try

    General_GenerateFailMessage(success,
                                MethodBase.GetCurrentMethod,
                                strErrMsg,
                                "")

    Return success
  End Function

End Class
