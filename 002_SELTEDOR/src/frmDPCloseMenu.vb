''' <summary>
''' Shows a closing dialog where the user picks whether processing continues, is deferred until idle
''' or stops, and whether maintenance runs on stop. Load resets the stored choice and preselects
''' Continue; OK copies the radio selection into fields that callers read afterwards through
''' CloseAction and MaintenanceRequested.
''' </summary>
Public Class frmDPCloseMenu
    ' --------------------------------------------------------------------------------
    Protected m_CloseAction As CloseActionEnum
    Public Enum CloseActionEnum
        ContinueProcessing
        DeferProcessingUntilIdle
        StopProcessing
    End Enum

    Protected m_MaintenanceRequested As Boolean

    ' --------------------------------------------------------------------------------
    Private Sub frmDPStatusWindowClose_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_CloseAction = CloseActionEnum.ContinueProcessing
        m_MaintenanceRequested = False

        rdoContinueProcessing.Checked = True

        Interface_AdjustLabelFont(lblTitle, 0)
        ' Pre-ticks maintenance only when it is both possible and required; UpdateControls decides
        ' whether the box can be changed.
        chkPerformMaintenance.Checked = Database_CanPerformMaintenance(Nothing) AndAlso
                                        Database_RequiresMaintenance(Nothing, True, False)

        UpdateControls()
    End Sub

    ' --------------------------------------------------------------------------------
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        m_CloseAction = CloseActionEnum.ContinueProcessing
        If (rdoDeferUntilIdle.Checked) Then
            m_CloseAction = CloseActionEnum.DeferProcessingUntilIdle
        ElseIf (rdoStopProcessing.Checked) Then
            m_CloseAction = CloseActionEnum.StopProcessing
            ' The maintenance flag is taken only with Stop, so a ticked box under another choice
            ' stays False.
            m_MaintenanceRequested = chkPerformMaintenance.Checked
        End If
        ' Closing any other way leaves the values set on load.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ' --------------------------------------------------------------------------------
    Public ReadOnly Property CloseAction() As CloseActionEnum
        Get
            Return m_CloseAction
        End Get
    End Property
    Public ReadOnly Property MaintenanceRequested() As Boolean
        Get
            Return m_MaintenanceRequested
        End Get
    End Property
    Public Sub UpdateControls()
        ' Runs on load and on every Stop toggle, so the box is editable only while Stop is
        ' selected.
        chkPerformMaintenance.Enabled = rdoStopProcessing.Checked AndAlso
                                        Database_CanPerformMaintenance(Nothing)

    End Sub

    ' --------------------------------------------------------------------------------
    Private Sub rdoStopProcessing_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoStopProcessing.CheckedChanged
        ' CheckedChanged fires on both selecting and clearing Stop, so the box is re-enabled or
        ' disabled either way.
        UpdateControls()
    End Sub
    ' --------------------------------------------------------------------------------

End Class
