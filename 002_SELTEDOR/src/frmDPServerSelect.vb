Imports System.Data.SqlClient
Imports System.Management
Imports Microsoft.SqlServer.Management.Smo
Imports clsDPDatabaseAccess
Imports SelraDor.clsDPDatabaseConnection
Imports System.Reflection

''' <summary>
''' Presents users with a list of server names
''' and allows the user to select one, or locate
''' Server names on the network by browsing.
''' </summary>
''' <remarks></remarks>
Friend Class frmDPServerSelect
#Region "Private Class Vars"
    ' Variable to hold the current computer name;
    ' We don't change the database to this name unless
    ' absolutely required.
    Private m_LocalServerName As String

    ' Variable indicating the selection status of the database.
    ' Specifically this is designed to remember important info
    ' in between the periode of the OK button click (which initiates
    ' info checking) and the Form Close Event.
    Private m_SelectionState As SelectionStateEnum

    ' Track if a new database was created
    ' or the selected database was previously created
    Private m_IsNewDatabase As Boolean
#End Region

#Region "Form Events"
    Private Sub frmDPServerSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Basic Title
        Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase)

        ' Initialize Variables
        m_SelectionState = SelectionStateEnum.NoServerSelected
        m_IsNewDatabase = False

        ' Fill the Authentication Combo Box
        cmbAuthentication.Items.Clear()
        ' The item order is the contract: index 0 is Windows and index 1 is SQL Server.
        ' AuthenticationType tests index 0, and the index is saved as "Last AuthType".
        cmbAuthentication.Items.Add("Windows Authentication")
        cmbAuthentication.Items.Add("SQL Server Authentication")
        LoadSettingsFromRegistry()

        ' Set initial selection
        Dim localDBSelected As Boolean = False
        ' The saved server equals the LocalDB name only when LocalDB was the last choice, because
        ' SaveSettingsToRegistry stores the Server property. The text is cleared so the name is
        ' not shown in the combo or treated as a server name below. The literal must match the
        ' ones in Server and btnConnect_Click.
        If cmbServer.Text = "(localdb)\SelraDor" Then
            localDBSelected = True
            cmbServer.Text = ""
        End If

        ' A server counts as local when its name contains the computer name, so "PC1\SQLEXPRESS"
        ' on PC1 is local. An empty or remote selection triggers a scan for local instances.
        If cmbServer.Text = "" OrElse
            cmbServer.Text.Contains(FileSystem_GetComputerName()) = False Then

            ' No Selection set? (or not local server)
            ' -> Try to get local names first
            Dim localSQLNames As List(Of String) = clsDPDatabaseAccess_SQLServer.LocalServerNameList(True)

            ' With no local instances, m_LocalServerName stays Nothing. VB treats Nothing = "" as
            ' True, which disables the local server option further down.
            If localSQLNames.Count > 0 Then ' At least one Local SQL Installed

                ' If there are local SQL servers, then try to select one with the correct computer name
                Dim foundCurrentComputer As Boolean = False
                For Each strEntry In localSQLNames
                    ' The first entry containing the computer name wins. This is a substring
                    ' match, unlike the exact match in UpdateSQLServerCombo.
                    If strEntry.Contains(FileSystem_GetComputerName) Then
                        foundCurrentComputer = True
                        m_LocalServerName = strEntry
                        Exit For
                    End If
                Next

                If foundCurrentComputer = False Then
                    ' If no current computers were available, just set it to the first instance.
                    m_LocalServerName = localSQLNames(0)
                End If

                ' If no current selection and no remote names, add in local names to allow quick connection
                If cmbServer.Text = "" AndAlso cmbServer.Items.Count = 0 Then
                    ' The combo is filled only when it has neither text nor items, so a saved
                    ' remote name is never replaced.
                    For Each strEntry In localSQLNames
                        cmbServer.Items.Add(strEntry)
                    Next

                    ' Select Default
                    cmbServer.SelectedIndex = 0
                End If
            End If
        Else
            ' Set the Local Server Name Based on Current Selection
            m_LocalServerName = cmbServer.Text
        End If

        ' Update Options Based On Selection
        If localDBSelected Then
            ' Setting Checked raises CheckedChanged only on a change. rdoLocalDB is already
            ' checked by the designer, so UpdateControls is called explicitly afterwards.
            rdoLocalDB.Checked = True
            rdoLocalDB.Enabled = True
        Else
            ' A saved server that equals the resolved local name reselects the local option; any
            ' other name is treated as remote.
            If m_LocalServerName <> "" AndAlso cmbServer.Text = m_LocalServerName Then
                rdoLocalServer.Checked = True
                rdoLocalServer.Enabled = True
            Else
                rdoRemoteServer.Checked = True
                rdoLocalServer.Enabled = If(m_LocalServerName = "", False, True)
            End If
        End If
        UpdateControls()

        ' The button is shown only in ND mode, and its click handler checks the mode again.
        If Engine_InNDMode() Then
            btnClearEvaluation.Visible = True
        End If

        ' Log completion of splash screen's last item (IF we were run from splash screen)
        Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.DatabaseSelectionDisplayed)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        'Check User Selection
        If Server = "" Then
            MsgBox("Please enter or select an available SQL Server installation.", _
                    MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Select SQL Server")
            Exit Sub
        ElseIf RequiresLoginInfo() Then
            ' This check repeats the rule in UpdateControls, so a click still cannot proceed with
            ' missing credentials.
            If txtLogin.Text = "" OrElse txtPassword.Text = "" Then
                MsgBox("Please enter or Login and Password information for '" & Server & "' server.", _
                    MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Enter Authentication")
                Exit Sub
            End If
        End If

        'Save setting
        SaveSettingsToRegistry()

        'Update Server State Info so Form Properties Work
        UpdateServerState()

        'See if the database exists on the selected server
        'and AUTOMATICALLY exit IF we can connect.
        Dim serverAccessible As Boolean = True
        Dim errorMessage As String = ""
        ' serverAccessible starts True and is cleared only when the server cannot be reached. That
        ' gives three outcomes: database found, server unreachable, or server reached with no
        ' database. The settings were already saved above, so a failed attempt still remembers the
        ' choices.
        If DatabaseExistsOnSelectedServer(serverAccessible, errorMessage) Then
            'Return to calling program to view the database.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' Did we get to the server?
            If serverAccessible = False Then
                ' No. Server not found
                Dim errorDB As New frmDPPromptOk("Could Not Access Server", "Could not access the '" & Server & "' server:" & _
                                                vbCrLf & vbCrLf & errorMessage)
                errorDB.ShowDialog()
            Else
                ' Yes. We got to the database!!
                ' Offer to create a new one...
                Dim serverName As String = Server
                ' LocalDB is shown to the user as "Local" instead of its instance name.
                If serverName = "(localdb)\SelraDor" Then
                    serverName = "Local"
                Else
                    serverName = "'" & serverName & "'"
                End If

                Dim newDB As New frmDPPromptYesNo("Create New Database?", "A CaldeNex Infinity database does not exist on the " & serverName & " server." & vbCrLf & vbCrLf & _
                                                    "Would you like to create one?")
                newDB.ShowDialog()

                If newDB.DialogResult = Windows.Forms.DialogResult.Yes Then
                    ' Clock Wait Status
                    Me.Cursor = Cursors.WaitCursor
                    ' serverAccessible is reused here to mean that the database was created.
                    serverAccessible = CreateDatabaseOnSelectedServer(errorMessage)
                    Me.Cursor = Cursors.Default

                    If serverAccessible = True Then
                        ' Return to calling program to view the database.
                        m_IsNewDatabase = True
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        Dim errorDB As New frmDPPromptOk("Could Not Create Database", "Could not create database on the '" & Server & "' server:" & _
                                               vbCrLf & vbCrLf & errorMessage)
                        errorDB.ShowDialog()
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub btnLocateServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLocateServers.Click
        UpdateSQLServerCombo(False)
    End Sub

    Private Sub cmbAuthentication_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAuthentication.SelectedIndexChanged
        UpdateControls()
    End Sub

    Private Sub cmbServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServer.SelectedIndexChanged
        UpdateControls()
    End Sub

    Private Sub cmbServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServer.TextChanged, txtLogin.TextChanged, txtPassword.TextChanged
        UpdateControls()
    End Sub

    Private Sub ClearEvaluation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearEvaluation.Click
        If Engine_InNDMode() Then
            ' Ask if we should clear the user info.
            Me.TopMost = False
            Dim clearUserInfo = MsgBox("ND: Clearing evaluation status." + vbCrLf + vbCrLf + _
                                      "Would you like to clear user registration information, as well?", _
                                      MsgBoxStyle.YesNoCancel, "Clear Registration?")

            ' Cancel leaves everything as it is. Yes also clears the registration information, and
            ' No clears only the evaluation status.
            If clearUserInfo <> MsgBoxResult.Cancel Then
                Engine_ClearEvaluationMode(clearUserInfo = MsgBoxResult.Yes)
                Me.Close()
            End If
        End If
    End Sub
#End Region

#Region "Control Events"
    Private Sub rdoLocalDB_CheckedChanged(sender As Object, e As EventArgs) Handles rdoLocalDB.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub rdoLocalServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoLocalServer.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub rdoRemoteServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoRemoteServer.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub lblInstallLink_Click(sender As Object, e As EventArgs) Handles lblInstallLink.Click
        FileSystem_DisplayURLInBrowser("http://www.product-help.example/infinity/help/index.html?SelectingaDatabaseOption.html", True)
    End Sub
#End Region

#Region "Form Properties"
    ''' <summary>
    ''' Returns the Authentication IDType for accessing
    ''' the currently selected server.
    ''' </summary>
    Public ReadOnly Property AuthenticationType() As AuthenticationTypeEnum
        Get
            ' LocalDB always uses Windows authentication, whatever the combo shows. No selection
            ' (-1) counts as SQL Server authentication.
            If cmbAuthentication.SelectedIndex = 0 OrElse _
               rdoLocalDB.Checked = True Then
                Return AuthenticationTypeEnum.WindowsAuthentication
            Else
                Return AuthenticationTypeEnum.SQLServerAuthentication
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a true if a new database was created
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Calling Program can use to confirm sample
    ''' files should be copied</remarks>
    Public ReadOnly Property IsNewDatabase As Boolean
        Get
            Return m_IsNewDatabase
        End Get
    End Property


    ''' <summary>
    ''' Returns the selected database login.
    ''' </summary>
    Public ReadOnly Property Login() As String
        Get
            ' LocalDB ignores the login and password boxes, even when they hold saved values.
            If rdoLocalDB.Checked Then
                Return ""
            Else
                Return txtLogin.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the selected SQL Password
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            If rdoLocalDB.Checked Then
                Return ""
            Else
                Return txtPassword.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the selected database installation name.
    ''' </summary>
    Public ReadOnly Property Server() As String
        Get
            If rdoLocalDB.Checked Then
                Return "(localdb)\SelraDor"
            ElseIf rdoLocalServer.Checked Then
                ' An empty local name falls back to the bare computer name.
                If m_LocalServerName <> "" Then
                    Return m_LocalServerName
                Else
                    Return FileSystem_GetComputerName()
                End If
            Else
                Return cmbServer.Text
            End If
        End Get
    End Property
#End Region

#Region "Class Functions"
    ''' <summary>
    ''' Attemps to create a database on the selected server.
    ''' </summary>
    ''' <param name="errorMessage">Optional error string
    ''' passed in that may be populated if an error occurs.</param>
    ''' <returns>True if the connection was succesful, 
    ''' False if no database was created or an error occured.</returns>
    ''' <remarks></remarks>
    Private Function CreateDatabaseOnSelectedServer(ByRef errorMessage As String) As Boolean
        Dim success As Boolean = True

        ' Clock Wait Status
        Dim previousCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        lblStatus.Text = "Creating database..."
        lblStatus.Visible = True
        ' Refresh repaints the status label and cursor before the blocking call that follows on
        ' the UI thread.
        Me.Refresh()

        ' Check the server for our database
        Try
            success = Database_CreateDatabaseOnServer(Server, AuthenticationType,
                                                    Login, Password, errorMessage)
        Catch ex As Exception
            General_GenerateExceptionMessage(ex, MethodBase.GetCurrentMethod, "", "")
            success = False
        End Try

        ' Clock Wait Status
        lblStatus.Visible = False
        Me.Cursor = previousCursor

        ' Return Results
        Return success
    End Function

    ''' <summary>
    ''' Attemps to connect to the database on the selected server.
    ''' </summary>
    ''' <param name="errorMessage">Optional error string
    ''' passed in that may be populated if an error occurs.</param>
    ''' <returns>True if the connection was succesful, 
    ''' False if no database was found or an error occured.</returns>
    ''' <remarks></remarks>
    Private Function DatabaseExistsOnSelectedServer(ByRef success As Boolean,
                                                    Optional ByRef errorMessage As String = "") As Boolean
        ' The return value says whether the database was found. success separately reports whether
        ' the server was reached.
        Dim infinityDatabaseFound As Boolean = False

        ' Clock Wait Status
        Dim previousCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        lblStatus.Text = "Checking database..."
        lblStatus.Visible = True
        Me.Refresh()

        ' Check the server for our database
        Try
            infinityDatabaseFound = Database_DatabaseExistsOnServer(Server, AuthenticationType,
                                                                     Login, Password, success, errorMessage)
        Catch ex As Exception
            ' The exception becomes message text for the caller's own prompt instead of being
            ' shown here. It is reported as an unreachable server.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
            success = False
        End Try

        ' Clock Wait Status
        lblStatus.Visible = False
        Me.Cursor = previousCursor

        Return infinityDatabaseFound
    End Function


    ''' <summary>
    ''' Loads the settings information from the registry
    ''' </summary>
    Private Function LoadSettingsFromRegistry() As Boolean
        Dim success As Boolean = True
        Try
            ' Without a saved value, the default index 1 selects SQL Server authentication. An
            ' out-of-range saved index throws here, and the remaining values are then not loaded.
            cmbAuthentication.SelectedIndex = GetComputerSetting("Last AuthType", 1)
            cmbServer.Text = GetComputerSetting("Last Database", "", False, True)
            txtLogin.Text = GetComputerSetting("Last Login", "", False, True)
            ' The password is stored under "Last Settings", and it is the only value read and
            ' written with the third argument True.
            txtPassword.Text = GetComputerSetting("Last Settings", "", True, True)
        Catch ex As Exception
            success = False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Saves the settings information to the registry.
    ''' </summary>
    Private Function SaveSettingsToRegistry() As Boolean
        Dim success As Boolean = True
        Try
            If SetComputerSetting("Last AuthType", cmbAuthentication.SelectedIndex) = False Then
                success = False
            End If
            ' Server is saved, not the combo text. LocalDB is therefore stored under its fixed
            ' name and recognised on the next load, and a local server is stored as
            ' m_LocalServerName so Load can match it.
            If SetComputerSetting("Last Database", Server, False) = False Then
                success = False
            End If
            If SetComputerSetting("Last Login", txtLogin.Text, False) = False Then
                success = False
            End If
            If SetComputerSetting("Last Settings", txtPassword.Text, True) = False Then
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Determines whether or not a user login and password
    ''' are REQUIRED to access the current server connection
    ''' authentication type.
    ''' </summary>
    Private Function RequiresLoginInfo() As Boolean
        ' This is derived from AuthenticationType, so LocalDB never requires a login.
        Return (AuthenticationType = AuthenticationTypeEnum.SQLServerAuthentication)
    End Function

    ''' <summary>
    ''' Adjusts the states of controls based on the current settings
    ''' </summary>
    Private Sub UpdateControls()
        ' Set control enable settings
        lblDatabase.Enabled = rdoRemoteServer.Checked
        ' The server name can be edited only for the remote option; the other two options take
        ' their names from Server.
        cmbServer.Enabled = rdoRemoteServer.Checked
        btnLocateServers.Enabled = rdoRemoteServer.Checked

        If rdoLocalDB.Checked = True Then
            ' Disabling the group disables its children without changing their own Enabled flags,
            ' so they come back as they were.
            grpAuthentication.Enabled = False
        Else
            grpAuthentication.Enabled = True
            txtLogin.Enabled = RequiresLoginInfo()
            txtPassword.Enabled = RequiresLoginInfo()
        End If

        'Do not allow connection until all information is filled in
        If rdoRemoteServer.Checked AndAlso cmbServer.Text = "" Then
            ' These conditions match the ones in UpdateServerState and btnConnect_Click; keep all
            ' three in step.
            btnConnect.Enabled = False
        ElseIf RequiresLoginInfo() AndAlso
            (txtLogin.Text = "" OrElse txtPassword.Text = "") Then
            btnConnect.Enabled = False
        Else
            btnConnect.Enabled = True
        End If

        ' Show Limitations if trial
        lblTrialLimitations.Visible = Engine_IsInEvaluationMode() AndAlso Not rdoLocalDB.Checked
    End Sub

    ''' <summary>
    ''' Updates the current selection state based on the 
    ''' database and userinfo selection.
    ''' </summary>
    Private Sub UpdateServerState()
        ' This state also goes to the server, so it costs a database round trip on every connect.
        If rdoRemoteServer.Checked AndAlso cmbServer.Text = "" Then
            m_SelectionState = SelectionStateEnum.NoServerSelected
        ElseIf RequiresLoginInfo() AndAlso
                (txtLogin.Text = "" OrElse txtPassword.Text = "") Then
            m_SelectionState = SelectionStateEnum.LoginInformationMissing
        Else
            ' If possible check the database
            Dim serverAccessible As Boolean = True
            If DatabaseExistsOnSelectedServer(serverAccessible) Then
                m_SelectionState = SelectionStateEnum.DatabaseExists_Ready
            Else
                If serverAccessible = True Then
                    m_SelectionState = SelectionStateEnum.ServerExists_NoDatabase
                Else
                    m_SelectionState = SelectionStateEnum.ServerExists_CannotAccess
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Attempts to locate local SQL servers matching the criteria,
    ''' unless local only is specified...
    ''' </summary>
    ''' <param name="localOnly"></param>
    ''' <remarks></remarks>
    Private Sub UpdateSQLServerCombo(Optional localOnly As Boolean = False)
        ' Clock Wait Status
        Dim previousCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        lblStatus.Text = "Locating servers..."
        lblStatus.Visible = True
        Me.Refresh()

        ' Show and update status
        Dim statusForm As frmDPPromptStatus = Nothing
        If localOnly = False Then
            statusForm = New frmDPPromptStatus("Locating Servers", "CaldeNex Infinity is scanning your local area network for available SQL Server databases.", False, Nothing)
            statusForm.Show()
            statusForm.SetStatusMaximum(51)
            Status_Sleep(0.1, "", False, False, Nothing)
        End If

        ' Load passes True and the Locate button passes False.
        Dim localNames As List(Of String) = clsDPDatabaseAccess_SQLServer.LocalServerNameList(localOnly)

        Dim indexToSelect As Integer = 0
        Dim currentIndex As Integer = 0
        ' Clearing the list also drops any server name the user typed.
        cmbServer.Items.Clear()

        For Each localName In localNames
            cmbServer.Items.Add(localName)
            ' An exact match prefers the default instance named after the computer. For example,
            ' ["PC1\SQLEXPRESS", "PC1"] on PC1 selects index 1; with no match, index 0 is
            ' selected.
            If localName = FileSystem_GetComputerName() Then
                indexToSelect = currentIndex
            End If
            currentIndex += 1
        Next
        ' Setting SelectedIndex raises SelectedIndexChanged, which runs UpdateControls.
        If cmbServer.Items.Count > 0 Then cmbServer.SelectedIndex = indexToSelect


        lblStatus.Visible = False
        If statusForm Is Nothing = False Then statusForm.Close()

        Me.Cursor = previousCursor
    End Sub
#End Region

#Region "Public CLasses and Enumerations"
    ''' <summary>
    ''' Available State for Server Selection
    ''' </summary>
    Enum SelectionStateEnum
        NoServerSelected
        LoginInformationMissing
        ServerExists_CannotAccess
        ServerExists_NoDatabase
        DatabaseExists_Ready
        DatabaseExists_RequiresConversion
        DatabaseExists_TrialProhibited
    End Enum

#End Region

End Class
