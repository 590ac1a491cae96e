''' <summary>
''' Shows the customer's licensed products in a checked list and lets the user claim or release
''' licenses on this machine by toggling items. On load the list is fetched through the shared
''' clsNDLicensing object and rebuilt, with each item checked when it is held locally. If the fetch
''' fails, a label appears whose tooltip and click reveal the error text. Toggling an item claims or
''' releases one license; for multi-activation products it asks for a count and claims or releases
''' the difference, then rebuilds the list. Flags set on mouse-down and during rebuilding decide
''' whether an ItemCheck event is acted on, and whether any license is held locally decides if the
''' change-email button is enabled.
''' </summary>
Friend Class frmDPRegistrationSelect
    Private m_Licensing As clsNDLicensing
    ''' <summary>
    ''' Set on every mouse-down in the list; while False, ItemCheck events make no licensing calls.
    ''' </summary>
    Private m_AcceptItemCheck As Boolean = True
    ''' <summary>
    ''' True while the list is being rebuilt, so that adding pre-checked items does not trigger
    ''' claims or releases.
    ''' </summary>
    Private m_UpdatingChecklist As Boolean = False
    ''' <summary>
    ''' Recomputed from HeldLocally on each list fetch; while True, changing the email is blocked.
    ''' </summary>
    Private m_HaveLocalLicense As Boolean = False
    ''' <summary>
    ''' Holds the last fetch error; the label's tooltip and clipboard copy both read it.
    ''' </summary>
    Private m_ErrorMessage As String = ""
    Public Sub New(ByRef licensing As clsNDLicensing)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_Licensing = licensing
    End Sub

    Private Sub frmDPRegistrationSelect_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateProductCheckList()
    End Sub

    ''' <summary>
    ''' With updateLocalFlag True, this refetches the product list and recomputes
    ''' m_HaveLocalLicense, returning False only when no list comes back. With False, it reuses the
    ''' current flag and only sets the button state.
    ''' </summary>
    Private Function UpdateControls(Optional ByVal updateLocalFlag As Boolean = True) As Boolean
        Me.Cursor = Cursors.WaitCursor
        UpdateControls = True

        If (updateLocalFlag) Then
            m_HaveLocalLicense = False
            Dim ProductList As List(Of clsNDLicensing.NDProductListElement) = m_Licensing.GetCustomerProductList(False, "", False)
            If (ProductList IsNot Nothing) Then
                For Each productel As clsNDLicensing.NDProductListElement In ProductList
                    If (productel.HeldLocally()) Then
                        m_HaveLocalLicense = True
                    End If
                Next
            Else
                UpdateControls = False
            End If
        End If

        Me.btnChangeEmail.Enabled = Not m_HaveLocalLicense

        Me.Cursor = Cursors.Default
    End Function

    Private Function UpdateProductCheckList() As Boolean
        Me.Cursor = Cursors.WaitCursor
        Dim Status As Boolean
        Dim ProductList As List(Of clsNDLicensing.NDProductListElement)

        UpdateProductCheckList = True
        m_HaveLocalLicense = False
        m_ErrorMessage = ""

        Status = False
        ProductList = m_Licensing.GetCustomerProductList(Status, m_ErrorMessage, True)
        ' Status is read back after the call, and the result is its negation, so a True left in
        ' Status marks failure.
        UpdateProductCheckList = Not Status

        If (ProductList IsNot Nothing) AndAlso (ProductList.Count > 0) Then
            m_UpdatingChecklist = True
            Try
                Dim SelectedIndex As Integer
                ' The old selection is kept so it can be restored after Clear; it is clamped to
                ' the new item count, so index 5 in a three-item list becomes 2.
                SelectedIndex = Me.clbProducts.SelectedIndex

                Me.clbProducts.Items.Clear()
                For Index As Integer = 0 To ProductList.Count - 1
                    Dim NSProduct As clsNDLicensing.NDProductListElement
                    NSProduct = ProductList(Index)

                    ' Items are added in list order, so item index i corresponds to
                    ' ProductList(i); ItemCheck relies on this when it refetches the list.
                    Me.clbProducts.Items.Add(NSProduct.Description(True), NSProduct.HeldLocally)
                    If (NSProduct.HeldLocally()) Then
                        m_HaveLocalLicense = True
                    End If

                Next Index

                If (Me.clbProducts.Items.Count > 0) Then
                    If (SelectedIndex < 0) Then
                        Me.clbProducts.SelectedIndex = 0
                    Else
                        If (SelectedIndex >= Me.clbProducts.Items.Count) Then
                            Me.clbProducts.SelectedIndex = Me.clbProducts.Items.Count - 1
                        Else
                            Me.clbProducts.SelectedIndex = SelectedIndex
                        End If
                    End If
                End If
            Catch ex As Exception
                UpdateProductCheckList = False
                m_ErrorMessage = m_ErrorMessage & " Exception: " & ex.Message
            Finally
                m_UpdatingChecklist = False
            End Try
        Else
            ' A message already set by a failed fetch is kept; this text is only used when the
            ' fetch reported success but returned no products.
            If (UpdateProductCheckList) Then
                UpdateProductCheckList = False
                m_ErrorMessage = "Product list not available."
            End If
        End If
        Me.lblIssuesEncountered.Visible = Not UpdateProductCheckList
        If (Not UpdateProductCheckList) Then
            ' This guarantees the tooltip and clipboard always have non-empty text when the label
            ' is shown.
            If (m_ErrorMessage = "") Then
                m_ErrorMessage = "Error message not set."
            End If
            Dim toolTip As New ToolTip
            toolTip.SetToolTip(Me.lblIssuesEncountered, m_ErrorMessage)
        End If
        ' Uses the m_HaveLocalLicense value computed in the loop above, so no second fetch is
        ' made.
        UpdateControls(updateLocalFlag:=False)
        Me.Cursor = Cursors.Default
    End Function

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim message As String = ""
        Call Engine_EnableAcceleratorIfNew(message)
        Me.Close()
    End Sub

    Private Sub clbProducts_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles clbProducts.ItemCheck
        Dim message As String
        message = ""

        ' Events raised while the list is rebuilt, or after a click at X of 20 or more, are
        ' ignored.
        If (m_UpdatingChecklist = False) AndAlso (m_AcceptItemCheck = True) Then
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim Index As Integer

                Index = e.Index

                Dim ProductList As List(Of clsNDLicensing.NDProductListElement)
                ProductList = m_Licensing.GetCustomerProductList(False, "", True)
                If (Index >= 0) AndAlso (Index < ProductList.Count) Then
                    Dim NSProduct As clsNDLicensing.NDProductListElement
                    NSProduct = ProductList(Index)

                    If (NSProduct.AllowsMultipleActivations()) Then
                        Dim MultiForm As frmDPRegistrationMulti
                        ' The upper limit is the smaller of the processor maximum and the locally
                        ' available activations; with 8 and 3, the dialog allows up to 3.
                        MultiForm = New frmDPRegistrationMulti(NSProduct.m_ActivationsHeldLocally, Math.Min(Engine_NumberOfProcessors_Maximum(), NSProduct.MaximumActivationsAvailableLocally()))
                        If (MultiForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                            Dim Delta As Integer

                            ' If 1 activation is held and 3 are selected, Delta is 2 and two
                            ' licenses are claimed; selecting 0 gives -1 and one release. A
                            ' failure stops the loop, so earlier claims or releases remain.
                            Delta = MultiForm.SelectedLicenses() - NSProduct.m_ActivationsHeldLocally
                            If (Delta > 0) Then
                                For I As Integer = 1 To Delta
                                    If (m_Licensing.ClaimLicenseIDForProduct(NSProduct, message)) Then
                                        m_HaveLocalLicense = True
                                    Else
                                        If (message = "") Then
                                            message = "ClaimLicenseIDForProduct failed."
                                        End If
                                        Exit For
                                    End If
                                Next I
                            ElseIf (Delta < 0) Then
                                For I As Integer = 1 To (-Delta)
                                    If (Not m_Licensing.ReleaseLicenseIDForProduct(NSProduct, message)) Then
                                        If (message = "") Then
                                            message = "ClaimLicenseIDForProduct failed."
                                        End If
                                        Exit For
                                    End If
                                Next I
                            End If
                        Else
                            ' Cancelling leaves message empty, so no prompt is shown, but the list
                            ' is still refreshed.
                            GoTo Cleanup
                        End If
                    ElseIf (e.NewValue = CheckState.Checked) Then
                        If (m_Licensing.ClaimLicenseIDForProduct(NSProduct, message) = True) Then
                            m_HaveLocalLicense = True
                        Else
                            GoTo Cleanup
                        End If
                    Else
                        ' The release result is not checked; any text left in message is still
                        ' shown at Cleanup.
                        m_Licensing.ReleaseLicenseIDForProduct(NSProduct, message)
                    End If
                Else
                    message = "Product reference could not be found."
                End If
            Catch ex As Exception
                message = "An exception occurred: " & ex.Message
            Finally
                Cursor.Current = Cursors.Default
            End Try
Cleanup:
            If (Not (message = "")) Then
                Dim promptForm As New frmDPPromptOk("License Failed", message)
                promptForm.ShowDialog()
                ' Restores the item's previous check state whenever a message was produced. The
                ' rebuild below then sets every check from HeldLocally.
                e.NewValue = e.CurrentValue
            End If

            ' Recomputes the local-license flag before the list is rebuilt from a fresh fetch.
            UpdateControls(updateLocalFlag:=True)
            UpdateProductCheckList()
        End If
    End Sub

    Private Sub clbProducts_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles clbProducts.MouseDown
        ' Only clicks within 20 pixels of the list's left edge are treated as requests to toggle a
        ' license.
        m_AcceptItemCheck = (e.X < 20)
    End Sub

    Private Sub btnPurchase_Click(sender As Object, e As EventArgs) Handles btnPurchase.Click
        Call FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
    End Sub

    Private Sub btnChangeEmail_Click(sender As Object, e As EventArgs) Handles btnChangeEmail.Click
        ' Repeats the enabled-state rule in case the button is clicked while a local license is
        ' held.
        If (m_HaveLocalLicense = False) Then
            Call Engine_ClearLicenseServerPasswordConfirmed()
            Me.Close()
        End If
    End Sub

    Private Sub lblIssuesEncountered_Click(sender As Object, e As EventArgs) Handles lblIssuesEncountered.Click
        ' Exceptions raised by the clipboard or the dialog are caught and discarded, so the click
        ' has no further effect.
        Try
            System.Windows.Forms.Clipboard.Clear()
            System.Windows.Forms.Clipboard.SetText(m_ErrorMessage)
            Dim msgForm As New frmDPPromptOk("Error Message Copied", "The following message was copied to the clipboard:" & vbCrLf & vbCrLf & m_ErrorMessage)
            msgForm.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub
End Class
