' Deploys a production definition into a target folder. On load the form fills in the target
' folder, the list of external data sources and the evaluation-limit display. On Deploy it exports
' the definition as a .nid file and copies the support DLL, the TLB and the required support files
' from a source path chosen by the 32-bit checkbox. It then installs the stub as gpuapi.dll, can
' write the chosen external data to a CSV file, and creates a shortcut to the test program. The
' shared state is the definition passed to the constructor plus the control values; the 32-bit
' checkbox decides every source path as well as the folder suffix.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO

Partial Friend Class frmDPDeployProduction

    ''' <summary>
    ''' The deployment fails if either the DLL or the TLB named here is missing from the deployment
    ''' source path; if both are there, both are copied into the target folder.
    ''' </summary>
    Public Const DEPLOY_DLLNAME As String = "GarbeNo.dll"
    Public Const DEPLOY_TLBNAME As String = "GarbeNo.tlb"
    Public Const DEPLOY_TESTPROGRAM As String = "GarbeNoInspector.exe"
    ''' <summary>
    ''' Prefixes for the test program's arguments, each followed by a quoted path, e.g.
    ''' DEF="D:\Out\Model\Model.nid" DATA="D:\Out\Model\Source.csv".
    ''' </summary>
    Public Const DEPLOY_TESTPROGRAM_DEFINITION As String = "DEF="
    Public Const DEPLOY_TESTPROGRAM_DATAFILE As String = "DATA="

    ''' <summary>
    ''' The 32-bit checkbox appends this suffix to the target folder text when checked and removes
    ''' it when unchecked, so "D:\Out\Model" becomes "D:\Out\Model (32-Bit)".
    ''' </summary>
    Public Const DEPLOY_32BIT_SUFFIX As String = " (32-Bit)"


    ''' <summary>
    ''' The caller supplies this definition. It is read for its name, its last external data source
    ''' ID, its export and its list of support files, and every handler dereferences it without
    ''' checking for Nothing.
    ''' </summary>
    Private m_ProductionDefinition As clsDPProductionDefinition = Nothing

    ''' <summary>
    ''' Stores the definition after designer setup so that the Load handler and later handlers can
    ''' read it.
    ''' </summary>
    Public Sub New(ByRef def As clsDPProductionDefinition)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_ProductionDefinition = def

    End Sub

    Private Sub frmDPDeployProduction_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dbQueryString As String

        ' Initialize controls and settings.

        Me.txtModelName.Text = m_ProductionDefinition.Name
        ' The default target is a subfolder named after the model, placed under the remembered
        ' deployment root.
        Me.txtTargetFolder.Text = FileSystem_PathNameOfFileInFolder(Folder_DeploymentTarget(True), m_ProductionDefinition.Name)

        Me.cboExternalData.Items.Clear()
        dbQueryString = clsDPExternalDataSource.QueryStringForState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable)
        ' An empty query string skips the lookup and leaves the combo with no items.
        If dbQueryString <> "" Then
            Dim nextDS As clsDPExternalDataSource
            Dim dsWrapper As clsDPDataSetWrapper
            Dim colWrapper As clsDPDatabaseConnectionWrapper = Nothing

            ' This is a read-only query; if it returns Nothing, the combo stays empty.
            dsWrapper = g_DBAccess.GetDataSetWrapper(dbQueryString, colWrapper, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If dsWrapper IsNot Nothing Then
                Try
                    ' Collects integer ID and display-name pairs first, then binds them to the
                    ' combo box all at once.
                    Dim cboSource As New clsNDComboColumn("", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
                    Dim bHasName As Boolean = False
                    While Not dsWrapper.EOF
                        nextDS = New clsDPExternalDataSource(dsWrapper)
                        cboSource.AddComboValue(nextDS.ID, nextDS.DisplayName)
                        ' Records whether the last-used source is still among the available ones,
                        ' so that only a listed ID is assigned to SelectedValue.
                        If nextDS.ID = m_ProductionDefinition.LastExternalDataSourceID Then
                            bHasName = True
                        End If
                        dsWrapper.MoveNext()
                    End While
                    cboSource.InitializeComboBox(Me.cboExternalData)
                    If bHasName Then
                        Me.cboExternalData.SelectedValue = m_ProductionDefinition.LastExternalDataSourceID
                    Else
                        ' If the last-used source is no longer listed, the first available source
                        ' is chosen instead.
                        Me.cboExternalData.SelectedIndex = 0
                    End If
                Catch ex As Exception
                    ' Ignore.
                Finally
                    ' Runs whether filling succeeded or an exception was ignored, so the data set
                    ' is always closed.
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            End If
        End If

        ' With no selection, SelectedValue does not compare as greater than zero, so including
        ' data is both disabled and unchecked, and the combo is disabled too.
        Me.chkIncludeData.Enabled = (Me.cboExternalData.SelectedValue > 0)
        Me.chkIncludeData.Checked = Me.chkIncludeData.Enabled
        Me.cboExternalData.Enabled = Me.chkIncludeData.Checked

        ' Offers the launch option only when the test executable exists in the source folder for
        ' the current 32-bit choice, and checks it by default in that case.
        Me.chkLaunchTestProgram.Enabled = FileSystem_FileExists(FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_TESTPROGRAM), False, 10, 1.0F, True)
        Me.chkLaunchTestProgram.Checked = Me.chkLaunchTestProgram.Enabled

        Me.txtEvaluationWarning.Visible = Not (Engine_IsDeploymentLicensed())

        ' The evaluation warning and the remaining count are shown only when deployment is
        ' unlicensed; a count of 0 disables Deploy.
        If Engine_IsDeploymentLicensed() Then

            Me.txtEvaluationWarning.Visible = False
            Me.lblEvaluationCount.Visible = False

        Else

            Me.txtEvaluationWarning.Visible = True
            Me.lblEvaluationCount.Visible = True

            Dim cnt As Integer
            cnt = Engine_DeploymentEvaluationsRemaining()
            Me.lblEvaluationCount.Text = "Time-Limited Deployments Remaining: " & cnt
            Me.btnDeploy.Enabled = (cnt > 0)

        End If

        ' The reset button becomes visible only in this mode and otherwise keeps its designer
        ' state.
        If Engine_InNDMode() Then
            Me.btnResetEvaluation.Visible = True
        End If

        Me.lblEvaluationCount.Visible = Not (Engine_IsDeploymentLicensed())

    End Sub

    ''' <summary>
    ''' The combo is enabled only while data inclusion is checked and there is at least one source
    ''' to pick.
    ''' </summary>
    Private Sub UpdateControls()

        Me.cboExternalData.Enabled = (Me.chkIncludeData.Checked AndAlso Me.cboExternalData.Items.Count > 0)

    End Sub

    Private Sub btnFileSelection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFileSelection.Click

        Try

            Dim f As New FolderBrowserDialog()
            f.Description = "Select a folder for the deployed model."
            f.RootFolder = Environment.SpecialFolder.Personal
            f.SelectedPath = txtTargetFolder.Text
            f.ShowNewFolderButton = True

            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The model name is appended to the chosen folder, so picking "D:\Out" gives
                ' "D:\Out\<model name>".
                txtTargetFolder.Text = FileSystem_PathNameOfFileInFolder(f.SelectedPath, m_ProductionDefinition.Name)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs the deployment as a chain of stages, each guarded by bSuccess, so the first failure
    ''' skips every later stage and its message is kept for the report. The form closes afterwards
    ''' whatever the outcome.
    ''' </summary>
    Private Sub btnDeploy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeploy.Click

        Dim bSuccess As Boolean = True
        Dim sMessage As String = ""
        Dim definitionPath As String = ""
        Dim dataPath As String = ""
        Dim commandLine As String = ""
        Dim shortcutPath As String

        ' For a model named "Model" in "D:\Out\Model", the definition is written to
        ' "D:\Out\Model\Model.nid".
        definitionPath = FileSystem_PathNameOfFileInFolder(txtTargetFolder.Text, m_ProductionDefinition.Name & ".nid")
        dataPath = ""
        commandLine = ""

        Me.Cursor = Windows.Forms.Cursors.WaitCursor

        Try

            If (txtTargetFolder.Text = "") Then

                bSuccess = False
                sMessage = "Target folder name needed."

            Else

                ' If the folder check fails, deployment stops with a folder message.
                If Not FileSystem_FolderExists(txtTargetFolder.Text, True, False, 10, 1.0F, True) Then

                    bSuccess = False
                    sMessage = "Could not create folder '" & txtTargetFolder.Text & "'."

                End If

            End If

            If bSuccess Then

                ' sMessage is passed by reference to the export and gets the export's own reason,
                ' which is then prefixed here.
                If Not (m_ProductionDefinition.ExportDefinitionToFile(definitionPath, True, sMessage, Nothing)) Then

                    bSuccess = False
                    sMessage = "The export file could not be created: " & sMessage

                End If

            End If

            If bSuccess Then

                ' A missing source DLL and a failed copy produce different messages; the TLB stage
                ' below follows the same pattern.
                If FileSystem_FileExists((FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_DLLNAME)), False, 10, 1.0F, True) Then

                    If Not FileSystem_CopyFile(FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_DLLNAME), FileSystem_PathNameOfFileInFolder(txtTargetFolder.Text, DEPLOY_DLLNAME), "", False, 10, 1.0F, False, False) Then

                        bSuccess = False
                        sMessage = "The deployment support DLL could not be copied."

                    End If

                Else

                    bSuccess = False
                    sMessage = "The deployment support DLL could not be found."

                End If

            End If

            If bSuccess Then

                If FileSystem_FileExists((FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_TLBNAME)), False, 10, 1.0F, True) Then

                    If Not FileSystem_CopyFile(FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_TLBNAME), FileSystem_PathNameOfFileInFolder(txtTargetFolder.Text, DEPLOY_TLBNAME), "", False, 10, 1.0F, False, False) Then

                        bSuccess = False
                        sMessage = "The deployment support TLB could not be copied."

                    End If

                Else

                    bSuccess = False
                    sMessage = "The deployment support TLB could not be found."

                End If

            End If

            If bSuccess Then

                ' The definition's support list for the chosen bitness is extended with two GPU
                ' API DLLs taken from CSWDLLPath.
                Dim neededFiles As List(Of String) = m_ProductionDefinition.RequiredSupportFileList(Me.chkGenerate32Bit.Checked, Nothing)
                neededFiles.Add(FileSystem_PathNameOfFileInFolder(CSWDLLPath(Me.chkGenerate32Bit.Checked), "gpuapi_DeploymentStub.dll"))
                neededFiles.Add(FileSystem_PathNameOfFileInFolder(CSWDLLPath(Me.chkGenerate32Bit.Checked), "gpuapi_multigpucontrol.dll"))

                For Each fl As String In neededFiles

                    If FileSystem_FileExists(fl, False, 10, 1.0F, True) Then

                        Dim destinationPath As String
                        ' Each file keeps its own name in the target folder.
                        destinationPath = FileSystem_PathNameOfFileInFolder(Me.txtTargetFolder.Text, FileSystem_ExtractFileNameFromFilePath(fl, False))

                        ' If the copy fails, its reason comes back through sMessage, and the loop
                        ' stops at the first failure.
                        If Not FileSystem_CopyFile(fl, destinationPath, sMessage, False, 10, 1.0F, False, False) Then
                            bSuccess = False
                            Exit For
                        End If

                    Else

                        bSuccess = False
                        sMessage = "Required file not found: " & fl
                        Exit For

                    End If

                Next

                ' The stub copied above takes the name gpuapi.dll. Any existing gpuapi.dll is
                ' removed first so that the rename can succeed, and the rename is skipped if that
                ' removal fails.
                If bSuccess Then

                    Dim bProblemWithGpuApiDll As Boolean = False

                    If FileSystem_FileExists(FileSystem_PathNameOfFileInFolder(Me.txtTargetFolder.Text, "gpuapi.dll"), False, 10, 1.0F, True) Then
                        If Not FileSystem_RemoveFile(FileSystem_PathNameOfFileInFolder(Me.txtTargetFolder.Text, "gpuapi.dll"), "", False) Then
                            bProblemWithGpuApiDll = True
                            bSuccess = False
                            sMessage = "The existing gpuapi.dll in the target folder could not be removed."
                        End If
                    End If

                    If Not bProblemWithGpuApiDll Then
                        ' On failure, the rename reports its reason through sMessage.
                        If Not FileSystem_RenameFile(FileSystem_PathNameOfFileInFolder(Me.txtTargetFolder.Text, "gpuapi_DeploymentStub.dll"), FileSystem_PathNameOfFileInFolder(Me.txtTargetFolder.Text, "gpuapi.dll"), sMessage, False) Then
                            bSuccess = False
                        End If
                    End If

                End If

            End If

            ' dataPath is set only in this stage, so the shortcut and launch command lines include
            ' DATA= only after a CSV has been written.
            If bSuccess AndAlso Me.chkIncludeData.Checked Then

                ' This checks the selection again, because the checkbox can be on while nothing is
                ' selected.
                If Me.cboExternalData.SelectedValue > 0 Then

                    Dim extID As Integer = Me.cboExternalData.SelectedValue
                    Dim extDS As clsDPExternalDataSource
                    Dim dbQuery As String
                    Dim dt As DataTable
                    Dim colIfAny As clsDPDatabaseConnectionWrapper = Nothing

                    extDS = Database_ExternalDataSourceForID(extID, colIfAny)
                    dbQuery = clsDPExternalDataSource.QueryStringForDataTableExport(extDS)

                    If dbQuery <> "" Then

                        dt = g_DBAccess.GetDataTable(dbQuery, Nothing)
                        If dt IsNot Nothing Then
                            ' The CSV is named after the source's display name, e.g. "Sales"
                            ' becomes "Sales.csv" in the target folder.
                            dataPath = FileSystem_PathNameOfFileInFolder(txtTargetFolder.Text, extDS.DisplayName & ".csv")
                            If Not FileSystem_WriteDataTableToCSVFile(dt, dataPath, sMessage, False, True) Then
                                bSuccess = False
                            End If
                        Else
                            bSuccess = False
                            sMessage = "Could not get data for export."
                        End If
                    Else
                        bSuccess = False
                        sMessage = "Could not generate data query."
                    End If
                Else
                    bSuccess = False
                    sMessage = "No external data selected."
                End If

            End If

            ' Make shortcuts to test program with relevant parameters.

            If bSuccess Then

                ' The paths are quoted so that spaces, such as the " (32-Bit)" suffix, stay within
                ' one argument.
                commandLine = DEPLOY_TESTPROGRAM_DEFINITION & """" & definitionPath & """"

                If dataPath <> "" Then
                    commandLine = commandLine & " " & DEPLOY_TESTPROGRAM_DATAFILE & """" & dataPath & """"
                End If

                shortcutPath = FileSystem_PathNameOfFileInFolder(txtTargetFolder.Text, "QuickDeploy Inspector.lnk")

                ' Any existing shortcut is deleted so the new one replaces it. The results of the
                ' removal and the creation are not checked, so neither one changes bSuccess.
                If FileSystem_FileExists(shortcutPath, False, 10, 1.0F, True) Then
                    FileSystem_RemoveFile(shortcutPath, "", False)
                End If

                FileSystem_CreateShortcut(shortcutPath, FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_TESTPROGRAM), commandLine, txtTargetFolder.Text, "QuickDeploy Inspector", "")

            End If

        Catch ex As Exception

            ' Any unexpected exception fails the whole deployment and replaces the message with
            ' generated exception text.
            bSuccess = False
            sMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

        Finally

            ' The wait cursor is restored on both success and failure paths.
            Me.Cursor = Windows.Forms.Cursors.Default

        End Try

        If bSuccess Then

            ' The parent folder is remembered, so deploying to "D:\Out\Model" stores "D:\Out", and
            ' the next load proposes "D:\Out\<name>".
            Folder_DeploymentTarget_Update(FileSystem_ParentPathOfPath(txtTargetFolder.Text))

            ' An evaluation is counted only after a successful unlicensed deployment.
            If Not Engine_IsDeploymentLicensed() Then
                Engine_DeploymentEvaluationsIncrement()
            End If

            Dim msg As String
            If Engine_IsDeploymentLicensed() Then
                msg = "The production model has been deployed as a definition file."
            Else
                msg = "The production model has been deployed as a time-limited definition file."
            End If
            msg = msg & vbCrLf & vbCrLf & "All files required to access it as a .NET DLL have been copied to the target directory."
            If chkLaunchTestProgram.Checked Then
                msg = msg & "The QuickDeploy Inspector program will now be launched."
            End If
            Dim f As New frmDPPromptOk("Model Deployed", msg)
            f.ShowDialog()

            ' The launch happens after the confirmation dialog closes, using the same executable
            ' and command line as the shortcut.
            If chkLaunchTestProgram.Checked Then

                Try
                    Process.Start(FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(chkGenerate32Bit.Checked), DEPLOY_TESTPROGRAM), commandLine)
                Catch ex As Exception
                    ' A launch failure is not shown in a dialog here; it reaches
                    ' General_GenerateFailMessage through bSuccess and sMessage.
                    bSuccess = False
                    sMessage = "Failed to launch test program: " & ex.Message
                End Try

            End If

        Else

            Dim ff As New frmDPPromptOk("Could Not Deploy Model", "The production model could not be deployed." & vbCrLf & vbCrLf & sMessage)
            ff.ShowDialog()

        End If

        ' The form closes before the final flag and message are passed on, whether deployment
        ' succeeded or failed.
        Me.Close()
        General_GenerateFailMessage(bSuccess, System.Reflection.MethodInfo.GetCurrentMethod(), sMessage, "")

    End Sub

    ''' <summary>
    ''' Clears the evaluation count in this mode and refreshes the label and Deploy button from the
    ''' new remaining count.
    ''' </summary>
    Private Sub btnResetEvaluation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetEvaluation.Click

        If Engine_InNDMode() Then

            Engine_DeploymentEvaluationsClear()
            Dim cnt As Integer
            cnt = Engine_DeploymentEvaluationsRemaining()
            Me.lblEvaluationCount.Text = "ND: Time-Limited Deployments Remaining: " & cnt
            Me.btnDeploy.Enabled = (cnt > 0)

        End If

    End Sub

    Private Sub chkIncludeData_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncludeData.CheckedChanged

        UpdateControls()

    End Sub

    ''' <summary>
    ''' Keeps the folder suffix and the launch option consistent with the chosen bitness, because
    ''' every source path depends on this checkbox.
    ''' </summary>
    Private Sub chkGenerate32Bit_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkGenerate32Bit.CheckedChanged

        If Me.chkGenerate32Bit.Checked Then

            ' The Contains check stops the suffix from being added twice when the box is toggled
            ' repeatedly.
            If Not Me.txtTargetFolder.Text.Contains(DEPLOY_32BIT_SUFFIX) Then
                Me.txtTargetFolder.Text &= DEPLOY_32BIT_SUFFIX
            End If

        Else

            If Me.txtTargetFolder.Text.Contains(DEPLOY_32BIT_SUFFIX) Then
                ' Replace removes every occurrence of the suffix, not just a trailing one.
                Me.txtTargetFolder.Text = Me.txtTargetFolder.Text.Replace(DEPLOY_32BIT_SUFFIX, "")
            End If

        End If

        ' The test executable is looked up again for the new bitness. If it is not available the
        ' option is unchecked, but becoming available does not check it again.
        Me.chkLaunchTestProgram.Enabled = FileSystem_FileExists(FileSystem_PathNameOfFileInFolder(DeploymentSourcePath(Me.chkGenerate32Bit.Checked), DEPLOY_TESTPROGRAM), False, 10, 1.0F, True)

        If Not Me.chkLaunchTestProgram.Enabled Then
            Me.chkLaunchTestProgram.Checked = False
        End If

    End Sub
End Class
