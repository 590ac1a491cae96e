' Home behind the licence gate (BehindTheGate): navigation (home, breadcrumbs, main menu, help
' links, info boxes, the news list) and the main dashboard's project tree, statistics and notes,
' through frmDPMain's and ctlDPPanel_MainDashboard's own handlers. No browser is started here
' (TestBrowser), so no outside address is reached.
Imports System.Reflection

''' <summary>
''' Each test gets the main form from BehindTheGate and drives it by invoking its private handlers
''' and reading its private fields through reflection. Several tests end by clicking Home, even in
''' Finally blocks, so the form is left on the main dashboard.
''' </summary>
Public Class NavigationTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so TestBrowser.Install runs before
    ''' each test, ahead of any form being opened.
    ''' </summary>
    Public Sub New()
        TestBrowser.Install()
    End Sub

    <Fact>
    Public Sub HomeAndBreadcrumbsFollowThePanels()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' ChangeDisplay returns True when the switch succeeds, and the first breadcrumb label then
        ' carries the panel's display name.
        Assert.True(form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ErrorLog))
        Assert.Equal(ctlDPPanel.PanelTypeEnum.ErrorLog, CurrentPanel(form))
        Assert.Equal("Error Log", form.lblBreadcrumb1.Text)

        ' btnHome_Click brings back the main dashboard from whichever panel is showing.
        Click(form, "btnHome_Click")
        Assert.Equal(ctlDPPanel.PanelTypeEnum.MainDashboard, CurrentPanel(form))
        Assert.Equal("Main Dashboard", form.lblBreadcrumb1.Text)
    End Sub

    <Fact>
    Public Sub MainMenuRowsOpenTheirOwnItems()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' Going home first means the menu holds the main dashboard's rows. The rows are read as
        ' strings so that later clicks can find a row by its text.
        Click(form, "btnHome_Click")
        Dim rows As List(Of String) = form.lstMainMenu.Items.Cast(Of Object)().Select(Function(item) CStr(item)).ToList()
        ' Unlicensed and not evaluating: no licence management and no purchase row.
        Assert.DoesNotContain("Manage Product Licenses", rows)
        Assert.DoesNotContain("Purchase Software", rows)

        ' IndexOf gives -1 for a row that is not listed, and ClickMenuRow asserts row >= 0, so a
        ' missing row fails the test instead of clicking nothing.
        ClickMenuRow(form, rows.IndexOf("View Error Log"))
        Assert.Equal(ctlDPPanel.PanelTypeEnum.ErrorLog, CurrentPanel(form))

        ClickMenuRow(form, rows.IndexOf("View Computer Settings"))
        Assert.Equal(ctlDPPanel.PanelTypeEnum.ManageSettings, CurrentPanel(form))
        Assert.Equal("View Computer Settings", form.lblBreadcrumb1.Text)

        ' Every listed row maps back to its own item (MainMenuEnumFromPoint).
        For row As Integer = 0 To rows.Count - 1
            ' MenuItemAt hits the middle of the row and MainMenuEnumFromPoint turns that point
            ' into an item value. MainMenuEnumString then turns the value back into text, so
            ' matching text shows that every row's point leads to its own item.
            Assert.Equal(rows(row), frmDPMain.MainMenuEnumString(MenuItemAt(form, row)))
        Next

        ' View Help goes to the browser (none here: its failure is shown and closed) and leaves
        ' the panel as it was.
        Dim script As New ModalScript()
        script.Dismiss("MessageBoxForm")
        script.Run(Sub() ClickMenuRow(form, rows.IndexOf("View Help")), 20)
        script.AssertDone()
        Assert.Equal(ctlDPPanel.PanelTypeEnum.ManageSettings, CurrentPanel(form))
        ' Home leaves the form on the main dashboard for whatever runs next.
        Click(form, "btnHome_Click")
    End Sub

    <Fact>
    Public Sub InfoBoxIsDismissedAndRestored()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' Restoring first clears any dismissal left by an earlier test, so the SetInfoBox below
        ' can show the box.
        Assert.True(form.RestoreInfoBoxes())
        Assert.True(form.SetInfoBox(frmDPMain.InfoBoxIndexEnum.Main_NoProjects, frmDPMain.InfoBoxLocationEnum.TopCenter))
        ' The label shows the item's enum string with every <BR> marker turned into a line break.
        Assert.Equal(frmDPMain.InfoBoxIndexEnumString(frmDPMain.InfoBoxIndexEnum.Main_NoProjects).Replace("<BR>", vbNewLine), form.lblInfo.Text)
        Assert.Equal(frmDPMain.InfoBoxLocationEnum.TopCenter, InfoBoxLocation(form))

        ' Closing the box dismisses that item. A later SetInfoBox for the same index still returns
        ' True but leaves the location NotDisplayed, until RestoreInfoBoxes shows it again at
        ' TopCenter.
        Click(form, "btnCloseInfo_Click")
        Assert.Equal(frmDPMain.InfoBoxLocationEnum.NotDisplayed, InfoBoxLocation(form))
        Assert.True(form.SetInfoBox(frmDPMain.InfoBoxIndexEnum.Main_NoProjects, frmDPMain.InfoBoxLocationEnum.TopCenter))
        Assert.Equal(frmDPMain.InfoBoxLocationEnum.NotDisplayed, InfoBoxLocation(form))

        Assert.True(form.RestoreInfoBoxes())
        Assert.Equal(frmDPMain.InfoBoxLocationEnum.TopCenter, InfoBoxLocation(form))
    End Sub

    <Fact>
    Public Sub NewsListSaysOnlineContentIsNotAvailableOffline()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        ' The dashboard is taken from the form's panel array rather than from the visible
        ' controls.
        Dim dashboard As ctlDPPanel_MainDashboard = MainDashboardOf(form)
        Dim items As String() = dashboard.lvNews.Items.Cast(Of ListViewItem)().Select(Function(item) item.Text).ToArray()
        ' With no OnlineContentAddress in this test domain's configuration, the list holds a title
        ' row and an explanation row instead of items.
        Assert.Equal({"Online Content Not Available", "No address for online content is configured."}, items)
    End Sub

    <Fact>
    Public Sub NewsListReadsTheItemsAtTheConfiguredAddress()
        ' The process ID in the folder name keeps separate test processes from sharing the folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "seltedor-tests-news-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(folder)
        Dim newsFile As String = Path.Combine(folder, "news.xml")
        ' There are three elements, but Fetch is expected to return only two descriptions, so the
        ' element with just a URL does not show up in the list.
        File.WriteAllText(newsFile, "<OnlineContent><Element URL=""http://127.0.0.1/news/1"" LongDescription=""First item""/>" &
                                    "<Element URL=""http://127.0.0.1/news/2"" LongDescription=""Second item""/><Element URL=""http://127.0.0.1/none""/></OnlineContent>")
        ' The program's configuration file with the news address, for a second application domain.
        Dim configFile As String = Path.Combine(folder, "news.config")
        ' The address is the news file's file: URI, so the content is read from disk.
        File.WriteAllText(configFile, "<?xml version=""1.0""?><configuration><appSettings><add key=""OnlineContentAddress"" value=""" &
                                      New Uri(newsFile).AbsoluteUri & """/></appSettings></configuration>")
        ' A second application domain reads its own configuration file, so the setting is seen
        ' there while this domain's configuration stays as it is. The shared ApplicationBase lets
        ' it load the same assemblies.
        Dim domain As AppDomain = AppDomain.CreateDomain("news", Nothing, New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = configFile})
        Try
            ' NewsProbe is a MarshalByRefObject, so the unwrapped object is a proxy and Fetch runs
            ' inside the new domain. The string array comes back to this domain by value.
            Dim probe As NewsProbe = CType(domain.CreateInstanceAndUnwrap(GetType(NewsProbe).Assembly.FullName, GetType(NewsProbe).FullName), NewsProbe)
            Assert.Equal({"ContentReceived", "First item", "Second item", "False"}, probe.Fetch())
        Finally
            ' The domain is unloaded before the folder is deleted, and this runs even when the
            ' assertion fails.
            AppDomain.Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectTreeShowsStatisticsKeepsNotesAndOpensTheProject()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        Click(form, "btnHome_Click")
        Dim dashboard As ctlDPPanel_MainDashboard = MainDashboardOf(form)
        ' The random suffix keeps the name unique among projects left in the database by earlier
        ' runs.
        Dim name As String = "H12 tree " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim project As New clsDPProject(name, 0)
        ' A positive ID shows that the constructor stored the project.
        Assert.True(project.ID > 0)
        Assert.True(project.SetState(clsDPProject.ProjectStateEnum.Submitted))
        ' Its raw data names the imported data; the raw data's row is written again after the routing table's.
        Dim data As New clsDPExternalDataSource()
        Assert.True(data.Storage_Add(Nothing, "") AndAlso data.SetDisplayName("Data of " & name))
        Dim raw As New clsDPProjectDataTable(project.ID, 0, 0, CInt(data.ID), "", clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw)
        Assert.True(New clsDPProjectDataTable(project.ID, 0, 0, 0, "", clsDPProjectDataTable.UsageTypeEnum.RoutingTable).ID > raw.ID)
        Assert.True(raw.SetState(clsDPProjectDataTable.DataTableStateEnum.CleanData))
        ' The maintenance's shrink, as on a database in use for a while: the server knows the table's size.
        Assert.True(g_DBAccess.ShrinkDatabase())
        Try
            ' The tree raises its selection events once it has a window, as on the shown form.
            Dim handle As IntPtr = dashboard.tvProjectTree.Handle
            ' Calling the timer handler directly fills the tree. Nodes are keyed by the project ID
            ' as a string, and Find with False searches only the top level.
            dashboard.HandleTimer(Nothing)
            Dim node As TreeNode = dashboard.tvProjectTree.Nodes.Find(CStr(project.ID), False).FirstOrDefault()
            Assert.NotNull(node)
            Assert.Equal(name, node.Text)

            ' Setting SelectedNode raises the selection handler, which fills the group titles and
            ' labels. The counts read "None" because no models or inputs were created.
            dashboard.tvProjectTree.SelectedNode = node
            Assert.Equal("Selected Project: " & name, dashboard.grpSelectedProject.Text)
            Assert.Equal("Notes on " & name, dashboard.grpNotes.Text)
            Assert.Equal("Data of " & name, dashboard.lblExternalData.Text)
            Assert.Equal("None", dashboard.lblModelCount.Text)
            Assert.Equal("None", dashboard.lblInputCount.Text)

            ' Setting Text raises the notes box's change handler, which stores the text; reading
            ' the project back from the database shows it was saved.
            dashboard.rtbNotes.Text = "Notes from the H12 test"
            Assert.Contains("Notes from the H12 test", Database_ProjectForID(project.ID).Notes)

            ' A double click opens the selected project on the project dashboard, which sets
            ' CurrentProjectID and puts the name in the breadcrumb.
            Click(dashboard, "tvProjectTree_DoubleClick")
            Assert.Equal(ctlDPPanel.PanelTypeEnum.ProjectDashboard, CurrentPanel(form))
            Assert.Equal(project.ID, form.CurrentProjectID)
            Assert.Equal(name, form.lblBreadcrumb1.Text)
        Finally
            ' Marking the project Deleted and going home run whether or not the assertions passed.
            project.SetState(clsDPProject.ProjectStateEnum.Deleted)
            Click(form, "btnHome_Click")
        End Try
    End Sub

    <Fact>
    Public Sub ProjectDashboardFollowsAChangeOfProject()
        Dim form As frmDPMain = BehindTheGate.OpenMainForm()
        Click(form, "btnHome_Click")
        Dim names() As String = {"H12 first " & Guid.NewGuid().ToString("N").Substring(0, 8), "H12 second " & Guid.NewGuid().ToString("N").Substring(0, 8)}
        Dim projects() As clsDPProject = names.Select(Function(name) New clsDPProject(name, 0)).ToArray()
        Dim shown As New List(Of String)
        Try
            ' In the shown window the dashboard stays visible, so the second change finds it showing.
            BehindTheGate.WithMainFormShown(form, Sub()
                                                      For Each project As clsDPProject In projects
                                                          ' The second call comes while the project dashboard
                                                          ' is already showing, and the breadcrumb read after
                                                          ' each call must still name the new project.
                                                          form.ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, project.ID)
                                                          shown.Add(form.lblBreadcrumb1.Text)
                                                      Next
                                                  End Sub)
            Assert.Equal(projects(1).ID, form.CurrentProjectID)
            ' The breadcrumbs are compared in order, so they must follow the order of the
            ' projects.
            Assert.Equal(names, shown.ToArray())
        Finally
            For Each project As clsDPProject In projects
                project.SetState(clsDPProject.ProjectStateEnum.Deleted)
            Next
            Click(form, "btnHome_Click")
        End Try
    End Sub

    Private Shared Function CurrentPanel(ByVal form As frmDPMain) As ctlDPPanel.PanelTypeEnum
        ' GetField returns Nothing if the field is renamed, so the GetValue call would then throw.
        Return CType(GetType(frmDPMain).GetField("m_CurrentPanelSelection", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), ctlDPPanel.PanelTypeEnum)
    End Function

    Private Shared Function InfoBoxLocation(ByVal form As frmDPMain) As frmDPMain.InfoBoxLocationEnum
        Return CType(GetType(frmDPMain).GetField("m_CurrentInfoBoxLocation", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), frmDPMain.InfoBoxLocationEnum)
    End Function

    Private Shared Function MainDashboardOf(ByVal form As frmDPMain) As ctlDPPanel_MainDashboard
        Dim panels As Array = CType(GetType(frmDPMain).GetField("m_Panel", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), Array)
        ' m_Panel is indexed by the panel type's numeric value.
        Return CType(panels.GetValue(CInt(ctlDPPanel.PanelTypeEnum.MainDashboard)), ctlDPPanel_MainDashboard)
    End Function

    ''' <summary>A click on the main menu's row, as the list reports it (lstMainMenu_MouseClick).</summary>
    Private Shared Sub ClickMenuRow(ByVal form As frmDPMain, ByVal row As Integer)
        Assert.True(row >= 0)
        ' Creating the handle gives the list real item geometry for GetItemRectangle and
        ' IndexFromPoint.
        Dim handle As IntPtr = form.lstMainMenu.Handle
        Dim bounds As System.Drawing.Rectangle = form.lstMainMenu.GetItemRectangle(row)
        ' The click point is 5 pixels in from the row's left edge at half its height. For example,
        ' a row with Top 40 and Height 20 is clicked at y = 50.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, bounds.Left + 5, bounds.Top + bounds.Height \ 2, 0)
        ' This confirms that the point falls on the intended row before the handler is called with
        ' the list as sender.
        Assert.Equal(row, form.lstMainMenu.IndexFromPoint(e.Location))
        GetType(frmDPMain).GetMethod("lstMainMenu_MouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {form.lstMainMenu, e})
    End Sub

    Private Shared Function MenuItemAt(ByVal form As frmDPMain, ByVal row As Integer) As Integer
        Dim bounds As System.Drawing.Rectangle = form.lstMainMenu.GetItemRectangle(row)
        ' The point is the same one ClickMenuRow uses, passed as two integers.
        Return CInt(GetType(frmDPMain).GetMethod("MainMenuEnumFromPoint", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {bounds.Left + 5, bounds.Top + bounds.Height \ 2}))
    End Function

End Class

''' <summary>Runs clsNDOnlineContent in the application domain whose configuration names the address.</summary>
Public Class NewsProbe
    Inherits MarshalByRefObject

    ''' <summary>The status reached, the items' descriptions, and whether an unlisted name opens.</summary>
    Public Function Fetch() As String()
        ' The object is built inside this domain, so it reads the address from that domain's
        ' configuration.
        Dim news As New clsNDOnlineContent(clsNDLicensing_Enums.RalmeLio.Infinity, 1, 0, 0, #1/1/1900#)
        Dim result As New List(Of String)
        ' Items present before the request finishes add a marker, and that breaks the expected
        ' array.
        If news.GetOnlineContentList(False).Count > 0 Then result.Add("items before the answer")
        ' Polling every 50 ms stops once the status leaves Requesting or 10 seconds have passed,
        ' and the status is recorded either way.
        Dim until As Date = Now.AddSeconds(10)
        Do While news.GetOnlineContentStatus() = clsNDOnlineContent.OnlineContentStatusEnum.Requesting AndAlso Now < until
            Threading.Thread.Sleep(50)
        Loop
        result.Add(news.GetOnlineContentStatus().ToString())
        ' An error message is added only when it is non-empty, so a failure shows up in the array
        ' the test compares.
        If news.LastErrorMessage <> "" Then result.Add(news.LastErrorMessage)
        result.AddRange(news.GetOnlineContentList(False).Select(Function(item) item.m_LongDescription))
        ' A name that is not listed is expected to give False.
        result.Add(news.VisitOnlineContentByName("Not listed").ToString())
        Return result.ToArray()
    End Function
End Class
