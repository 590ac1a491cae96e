''' <summary>
''' Shows a progress window for a long task, updated by the task through IncrementStatus,
''' SetStatusValue, SetStatusMaximum and Description. These setters store values in fields and touch
''' the controls directly only when IsMainThread(0) reports the main thread. Otherwise the timer
''' copies the fields into the progress bar and message box; it is started on Load and stopped when
''' the form closes. Cancellation comes either from the Cancel button or from the thread
''' controller's StopRequested. IncrementStatus and SetStatusValue return False once cancelled, so a
''' task loop can stop.
''' </summary>
Friend Class frmDPPromptStatus

#Region "Member Variables"
  Protected m_Title As String
  Protected m_Description As String
  Protected m_IsCancelled As Boolean
  Protected m_Value As Integer
  Protected m_ValueMax As Integer
  ''' <summary>
  ''' Set by every update and cleared only by ResetStatus; it tells the timer whether to show or
  ''' hide the bar.
  ''' </summary>
  Protected m_StatusVisible As Boolean

  ''' <summary>
  ''' When Nothing, only the Cancel button can cancel.
  ''' </summary>
  Protected m_ThreadController As clsDPThreadController
#End Region ' Member Variables


#Region "Construction"

  Public Sub New(ByVal title As String, ByVal description As String, Optional ByVal allowCancel As Boolean = True, Optional ByRef threadController As clsDPThreadController = Nothing)
    InitializeComponent()

    m_Title = title
    m_Description = description
    m_IsCancelled = False

    btnCancel.Visible = allowCancel

    ' Updates
    m_Value = 0
    m_ValueMax = 100
    m_StatusVisible = False
    m_ThreadController = threadController
  End Sub

  Public Property Description() As String
    Get
      Return m_Description
    End Get
    Set(ByVal value As String)
      m_Description = value
      ' Marks the status visible, so the timer pushes text that was set from a worker thread.
      m_StatusVisible = True

      If modDPGlobals.IsMainThread(0) Then
        rtbMessage.Text = m_Description
      End If
    End Set
  End Property

  Public ReadOnly Property IsCancelled() As Boolean
    Get
      ' Allow the cancellation to be controlled from the task or from within this status window.

      Return (m_IsCancelled OrElse (m_ThreadController IsNot Nothing AndAlso m_ThreadController.StopRequested()))
    End Get
  End Property

  Private Sub frmDPPromptStatus_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    ' Stops ticks from updating the controls of a closing form.
    tmrMain.Enabled = False
  End Sub

  Private Sub frmDPPromptStatus_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    lblTitle.Text = m_Title
    rtbMessage.Text = m_Description

    Interface_AdjustLabelFont(lblTitle, 0)

    tmrMain.Enabled = True
  End Sub

  Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
    Me.DialogResult = vbCancel
    m_IsCancelled = True
    ' Disabling the button stops a second click; the task sees the cancel through IsCancelled.
    btnCancel.Enabled = False
  End Sub
#End Region ' Construction


#Region "Methods"

  Public Function IncrementStatus() As Boolean
    Dim success As Boolean = True

    ' Updates
    m_Value += 1
    ' The maximum grows to fit the value: at 100 of 100, an increment gives 101 of 101, so the bar
    ' shows full.
    If (m_Value > m_ValueMax) Then
      m_ValueMax = m_Value
    End If

    m_StatusVisible = True

    If modDPGlobals.IsMainThread(0) Then
      prgStatus.Maximum = m_ValueMax
      prgStatus.Value = m_Value

      prgStatus.Visible = True

    End If

    Return (Not IsCancelled())
  End Function

  Public Function ResetStatus() As Boolean
    ' Updates
    m_Value = 0
    m_ValueMax = 100
    ' Clearing the flag lets the next tick hide the bar.
    m_Description = ""
    m_StatusVisible = False

    If modDPGlobals.IsMainThread(0) Then
      prgStatus.Visible = False
      prgStatus.Value = 0
      prgStatus.Maximum = m_ValueMax
      rtbMessage.Text = ""
    End If

    Return True
  End Function

  Public Function SetStatusMaximum(ByVal count As Integer) As Boolean
    m_ValueMax = count
    ' Lowering the maximum below the current value restarts it: a value of 50 with a new maximum
    ' of 20 becomes 0.
    If (m_Value > m_ValueMax) Then
      m_Value = 0
    End If
    m_StatusVisible = True

    If modDPGlobals.IsMainThread(0) Then
      ' The bar is zeroed before its Maximum is lowered, matching the field reset above.
      If (prgStatus.Value > m_ValueMax) Then
        prgStatus.Value = 0
      End If
      prgStatus.Maximum = m_ValueMax
      prgStatus.Visible = True
    End If

    Return True
  End Function

  Public Function SetStatusValue(ByVal count As Integer) As Boolean
    m_Value = count
    m_StatusVisible = True
    If (m_ValueMax < m_Value) Then
      m_ValueMax = m_Value
    End If

    If modDPGlobals.IsMainThread(0) Then
      prgStatus.Maximum = m_ValueMax
      prgStatus.Value = m_Value
      prgStatus.Visible = True
    End If

    Return (Not IsCancelled())
  End Function

  Public Function SetThreadController(ByRef threadController As clsDPThreadController) As Boolean
    m_ThreadController = threadController

    Return True
  End Function

  Private Sub tmrMain_Tick(sender As System.Object, e As System.EventArgs) Handles tmrMain.Tick
    ' Timer is used to keep all updates on the main thread.
    If m_StatusVisible Then
      prgStatus.Visible = True
      ' Same order as SetStatusMaximum: zero the value before lowering Maximum, then copy the
      ' stored value.
      If (prgStatus.Value > m_ValueMax) Then
        prgStatus.Value = 0
      End If
      If (prgStatus.Maximum <> m_ValueMax) Then
        prgStatus.Maximum = m_ValueMax
      End If

      If (prgStatus.Value <> m_Value) Then
        prgStatus.Value = m_Value
      End If

      ' Assigns only on change, so the message box is not rewritten on every tick.
      If (rtbMessage.Text <> m_Description) Then
        rtbMessage.Text = m_Description
      End If

    ElseIf prgStatus.Visible Then
      ' Runs after ResetStatus, hiding a bar left visible by earlier updates.
      prgStatus.Visible = False
    End If
  End Sub
#End Region ' Methods

End Class
