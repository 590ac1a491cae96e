''' <summary>
''' Dialog with a title, a read-only message and the buttons Yes and No. ShowDialog returns
''' DialogResult.Yes or DialogResult.No; Enter answers Yes, Esc and closing the window answer No.
''' </summary>
Public Class frmDPPromptYesNo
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

  Private Sub frmDPPromptYesNo_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    lblTitle.Text = m_Title
    rtbMessage.Text = m_Description

    Interface_AdjustLabelFont(lblTitle, 0)
  End Sub

  Private Sub btnYes_Click(sender As System.Object, e As System.EventArgs) Handles btnYes.Click
    Me.DialogResult = vbYes
    Me.Close()
  End Sub

  Private Sub btnNo_Click(sender As System.Object, e As System.EventArgs) Handles btnNo.Click
    Me.DialogResult = vbNo
    Me.Close()
  End Sub

  ''' <summary>
  ''' Closing the window by its title bar counts as No, so callers comparing with No see it.
  ''' </summary>
  Private Sub frmDPPromptYesNo_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    If Me.DialogResult <> DialogResult.Yes Then Me.DialogResult = DialogResult.No
  End Sub

#End Region ' Construction

End Class
