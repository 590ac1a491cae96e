''' <summary>
''' Shows a prompt with a title and message given to the constructor, fills the label and message
''' box when the form loads, and closes with a Yes result when OK is pressed; two shared helpers
''' build the default title and text for a prompt that confirms leaving a panel without saving.
''' </summary>
Public Class frmDPPromptOk
#Region "Member Variables"
  Protected m_Title As String
  Protected m_Description As Object
#End Region ' Member Variables

#Region "Construction"

  Public Sub New(ByVal title As String, ByVal description As String)
    InitializeComponent()

    m_Title = title
    m_Description = description
  End Sub

  Private Sub frmDPStatusWindowClose_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    lblTitle.Text = m_Title
    rtbMessage.Text = m_Description

    Interface_AdjustLabelFont(lblTitle, 0)
  End Sub

  Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
    ' The Yes result is what a caller of ShowDialog receives.
    Me.DialogResult = vbYes
    Me.Close()
  End Sub

  Private Sub btnNo_Click(sender As System.Object, e As System.EventArgs)
    Me.DialogResult = vbNo
    Me.Close()
  End Sub

#End Region ' Construction


#Region "Static Methods"

  Public Shared Function DefaultCancelTitle(ByVal panelName As String) As String
    Dim title As String = "Cancel " & panelName & "?"

    Return title

  End Function

  ''' <summary>
  ''' For a panel named "Edit" the text reads "You are leaving the Edit panel.", then a blank line,
  ''' then the question.
  ''' </summary>
  Public Shared Function DefaultCancelDescription(ByVal panelName As String) As String
    Dim description As String = "You are leaving the " & panelName & " panel."
    description &= ControlChars.NewLine & ControlChars.NewLine
    description &= "Are you sure you want to leave without saving your changes?"

    Return description
  End Function

#End Region ' Static Methods

End Class
