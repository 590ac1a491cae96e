Public Class frmDPSplashScreen

    ''' <summary>
    ''' Set only by UpdateDisplay after it appends the ndmode tag, so neither place adds it a second
    ''' time.
    ''' </summary>
    Private m_DisplayedNDMode As Boolean = False

    Private Sub frmDPSplashScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        lblVersion.Text = "Version: " & System.Windows.Forms.Application.ProductVersion
        If Engine_IsBetaVersion() Then
            lblVersion.Text &= " (Beta)"
        End If
        ' Load rebuilds the version text from scratch, so if UpdateDisplay already added the tag
        ' before the form first loaded (for example when its own Visible = True triggers Load), it
        ' would be lost without this check.
        If m_DisplayedNDMode Then
            lblVersion.Text &= " - ndmode"
        End If
        lblVersion.Visible = True

        lblCopyright.Text = My.Application.Info.Copyright
        lblCopyright.Visible = True

    End Sub


    Public Enum SplashScreenStatus

        None = 0
        CheckingLicense = 1
        LicensePanelDisplayed = 2
        CheckingDatabase = 3
        DatabaseSelectionDisplayed = 4
        AccessingDatabase = 5
        CheckingDatabase_RegisterClient = 6
        CheckingDatabase_DatabaseVersion = 7
        CheckingDatabase_VerifyProcessing = 8
        CheckingDatabase_DataAllocations = 9
        LoadingInterface = 10
        ShowingApplication = 11
        MainDisplayed = 12

    End Enum

    Private Delegate Sub UpdateDisplayDelegate(ByVal value As SplashScreenStatus)

    Public Sub UpdateDisplay(ByVal value As SplashScreenStatus)

        ' Invoke blocks until the UI thread has run the same method again with the same value,
        ' where InvokeRequired is then False.
        If Me.InvokeRequired Then
            Me.Invoke(New UpdateDisplayDelegate(AddressOf UpdateDisplay), value)
        Else

            If Engine_InNDMode() AndAlso m_DisplayedNDMode = False Then
                lblVersion.Text = lblVersion.Text & " - ndmode"
                m_DisplayedNDMode = True
            End If

            Select Case value
                Case SplashScreenStatus.AccessingDatabase
                    Me.Visible = True
                    lblStatus.Text = "Accessing Database"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingDatabase
                    Me.Visible = True
                    lblStatus.Text = "Checking Database"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingDatabase_DataAllocations
                    Me.Visible = True
                    lblStatus.Text = "Checking Data Allocations"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingDatabase_DatabaseVersion
                    Me.Visible = True
                    lblStatus.Text = "Checking Database Version"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingDatabase_RegisterClient
                    Me.Visible = True
                    lblStatus.Text = "Registering Client"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingDatabase_VerifyProcessing
                    Me.Visible = True
                    lblStatus.Text = "Verifying Processing"
                    lblStatus.Visible = True

                Case SplashScreenStatus.CheckingLicense
                    Me.Visible = True
                    lblStatus.Text = "Checking License"
                    lblStatus.Visible = True

                Case SplashScreenStatus.LoadingInterface
                    Me.Visible = True
                    lblStatus.Text = "Loading Interface"
                    lblStatus.Visible = True

                ' While another panel is up the splash is hidden but lblStatus is left alone; any
                ' later status shows the form again with new text.
                Case SplashScreenStatus.LicensePanelDisplayed, SplashScreenStatus.DatabaseSelectionDisplayed
                    Me.Visible = False

                Case SplashScreenStatus.MainDisplayed
                    Me.Visible = False

                ' Covers None, ShowingApplication and any undefined number: the form is shown with
                ' the status line hidden.
                Case Else
                    Me.Visible = True
                    lblStatus.Visible = False
            End Select
        End If

    End Sub

End Class
