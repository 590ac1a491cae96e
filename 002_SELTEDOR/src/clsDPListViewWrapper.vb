Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Fills a ListView from the results of a query. A checksum of the query skips the reload when the
''' data has not changed. The scroll position and selected ID are kept across reloads.
''' </summary>
Friend Class clsDPListViewWrapper

	'--- Object variables ------------------------------------------
	Private m_ListView As System.Windows.Forms.ListView
	Private m_Query As String
	Private m_DataTable(1) As DataTable
	''' <summary>
	''' Checksum stored with each data table slot. -1 means none yet.
	''' </summary>
	Private m_Checksum(1) As Long
	Private m_ActiveDataTableIndex As Integer
	Private m_QueryChanged As Boolean
	''' <summary>
	''' True while items are being rebuilt, so selection-change handlers can read
	''' IgnoreSelectionChanges and skip the events the rebuild raises.
	''' </summary>
	Private m_IgnoreSelectionChanges As Boolean
	Private m_LastSelectedID As Integer


	Sub New(ByVal forListView As System.Windows.Forms.ListView)
		m_ListView = forListView
		m_Query = ""
		m_DataTable(0) = Nothing
		m_DataTable(1) = Nothing
		m_Checksum(0) = -1
		m_Checksum(1) = -1
		m_ActiveDataTableIndex = -1
		m_QueryChanged = False
		m_IgnoreSelectionChanges = False
		m_LastSelectedID = 0
		Me.InitializeListViewStyle()
	End Sub

	Protected Function ControlIsVisible(ByVal testControl As Control) As Boolean
		'--- Check each control in the tree up to the top control
		'    if the control is not visible, regardless of it's parent then
		'    return not visible

		If testControl Is Nothing Then Return False

		If testControl.GetType.IsSubclassOf(GetType(ctlDPPanel)) Then
			'--- Special case for a DP panel control which is NEVER visible
			Dim DPPanel As ctlDPPanel = TryCast(testControl, ctlDPPanel)

			If DPPanel Is Nothing Then
				Return True
			Else
				Return DPPanel.PanelIsVisible
			End If

		ElseIf testControl.Parent Is Nothing OrElse Not ControlIsVisible(testControl.Parent) Then
			'--- If we have no parent (ie: top level control) or the control is
			'    not visible then do not show this control
			Return False

		ElseIf testControl.GetType Is GetType(System.Windows.Forms.TabPage) Then
			'--- If we are admiring a TAB page then make sure it is the
			'    slected tab on the tab control.
			If (testControl.Parent.GetType Is GetType(System.Windows.Forms.TabControl)) AndAlso _
			 (CType(testControl.Parent, System.Windows.Forms.TabControl).SelectedTab Is testControl) Then
				'--- This tab is visible
				Return True
			Else
				Return False
			End If

		Else
			'--- Our parents and ourselves are visible, this must be visible
			Return True
		End If

	End Function


	Public Function ListViewIsVisible() As Boolean
		Dim listViewVisible As Boolean = False

		If m_ListView IsNot Nothing Then
			listViewVisible = ControlIsVisible(m_ListView)
		End If

		Return listViewVisible
	End Function


	''' <summary>
	''' The first column is read as the ID. Text that does not convert gives 0, as does an index out
	''' of range.
	''' </summary>
	Public Function IDForIndex(ByVal index As Integer) As Integer
		Dim iResult As Integer = 0

		Try
			If index >= 0 AndAlso index < m_ListView.Items.Count Then
				iResult = CInt(m_ListView.Items(index).SubItems(0).Text)
			End If

		Catch ex As Exception

		End Try

		Return iResult
	End Function

	Public Function InitializeListViewStyle() As Boolean
		Dim bResult As Boolean = True

		With m_ListView
		End With

		Return bResult
	End Function

	''' <summary>
	''' Reloads when any of these hold: the checksum differs from the bound table's, the checksum is
	''' -1, no columns exist yet, or a non-zero updateSelectionID differs from m_LastSelectedID. A
	''' -1 checksum still reloads but makes the call return False.
	''' </summary>
	Public Function Refresh(Optional ByVal updateSelectionID As Integer = 0, Optional ByRef selectionIDFound As Boolean = False, Optional ByVal onlyUpdateSelectionIDIfNoneSelected As Boolean = False, Optional ByVal ignoreVisibility As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim bResult As Boolean = True
		Dim strReason As String = ""
		Dim currentChecksum As Long
		Dim checksumNotChanged As Boolean
		Dim selectionIDChanged As Boolean
		Dim newDataTableIndex As Integer

		If m_Query <> "" AndAlso (ignoreVisibility OrElse ListViewIsVisible) Then
			currentChecksum = g_DBAccess.ChecksumForSelectQuery(m_Query, connection)
			' An active index of -1 means nothing is loaded yet, so the data is treated as
			' changed.
			checksumNotChanged = (m_ActiveDataTableIndex <> -1 AndAlso currentChecksum = m_Checksum(m_ActiveDataTableIndex))
			selectionIDChanged = (updateSelectionID <> 0 AndAlso updateSelectionID <> m_LastSelectedID)

			'--- Does the query need to be refreshed?
			If Not checksumNotChanged OrElse currentChecksum = -1 OrElse m_ListView.Columns.Count = 0 OrElse selectionIDChanged Then
				' Without columns the rows would have nothing to show them in, so the column
				' rebuild is forced.
				If m_ListView.Columns.Count = 0 Then
					'--- If this is the first time it runs and we have no columns setup,
					'    then set the queryChanged flag to ensure we generate the columns correctly
					m_QueryChanged = True
				End If

				'--- Get the next data table
				Dim dataSetWrapper As clsDPDataSetWrapper
				newDataTableIndex = 0
				dataSetWrapper = g_DBAccess.GetDataSetWrapper(m_Query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 5, True, False)
				If dataSetWrapper IsNot Nothing Then
					Try
						' Slots are used in turn as in the list box wrapper. If this load fails,
						' the bound slot keeps its table and checksum.
						If m_ActiveDataTableIndex = 0 Then newDataTableIndex = 1
						m_DataTable(newDataTableIndex) = dataSetWrapper.GetDataTable
						m_Checksum(newDataTableIndex) = currentChecksum
					Catch ex As Exception
						bResult = False
						strReason = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "GetDataTable", "")
					Finally
						dataSetWrapper.Close()
						dataSetWrapper = Nothing
					End Try
				Else
					bResult = False
					strReason = "Could not acces query: " & g_DBAccess.GetLastError("")
				End If

				If bResult AndAlso m_DataTable(newDataTableIndex) IsNot Nothing Then
					m_ListView.SuspendLayout()

					'--- Get the existing topIndex and selectedIndex
					Dim existingTopIndex As Integer = 0
					If m_ListView.TopItem IsNot Nothing Then existingTopIndex = m_ListView.TopItem.Index
					Dim selectedIndex As Integer = -1
					If m_ListView.SelectedIndices.Count > 0 Then selectedIndex = m_ListView.SelectedIndices(0)
					'--- Get the selected ID too
					Dim selectedID As Integer = -1
					If selectedIndex >= 0 Then selectedID = IDForIndex(selectedIndex)
					Dim selectionMade As Boolean = False
					Dim targetID As Integer = selectedID
					If updateSelectionID <> 0 AndAlso Not (onlyUpdateSelectionIDIfNoneSelected AndAlso selectedID > 0) Then targetID = updateSelectionID


					m_IgnoreSelectionChanges = True
					Try
						Dim ignoreColumns() As String
						Dim columnNames() As String
						Dim iColumn As Integer

						'--- Add the columns
						Try
							m_ListView.Items.Clear()
							ReDim columnNames(m_DataTable(newDataTableIndex).Columns.Count - 1)
							ReDim ignoreColumns(m_DataTable(newDataTableIndex).Columns.Count - 1)

							'--- Delete all columns
							If m_QueryChanged Then m_ListView.Columns.Clear()

							For iColumn = 0 To m_DataTable(newDataTableIndex).Columns.Count - 1
								'--- Strip the formatting instruction
								columnNames(iColumn) = m_DataTable(newDataTableIndex).Columns(iColumn).ColumnName
								Dim columnTextToDisplay As String = columnNames(iColumn)
								Dim columnNameEndPosition As Integer = columnNames(iColumn).IndexOf("@")
								Dim columnNameEnd As String = ""
								If columnNameEndPosition > -1 Then
									ignoreColumns(iColumn) = columnNames(iColumn).Substring(columnNameEndPosition + 1)
									columnTextToDisplay = columnNames(iColumn).Substring(0, columnNameEndPosition).Trim
								Else
									ignoreColumns(iColumn) = ""
								End If

								If m_QueryChanged Then
									'--- New query on this listview, rebuild the columns
									Dim iColumnWidth As Integer = 100
									' The "ID" column gets zero width so it stays hidden.
									' IDForIndex reads the first column, so the ID is expected
									' there.
									If columnNames(iColumn) = "ID" Then
										iColumnWidth = 0
									End If
									m_ListView.Columns.Add(columnTextToDisplay, iColumnWidth, HorizontalAlignment.Left)
								End If
							Next
							m_QueryChanged = False
							m_ActiveDataTableIndex = newDataTableIndex
							If updateSelectionID <> 0 Then m_LastSelectedID = updateSelectionID

							'--- Add the rows
							Dim row() As String
							ReDim row(m_DataTable(newDataTableIndex).Columns.Count - 1)
							For Each dataRow As DataRow In m_DataTable(m_ActiveDataTableIndex).Rows
								For iColumn = 0 To m_DataTable(newDataTableIndex).Columns.Count - 1
									If ignoreColumns(iColumn) <> "" Then
										' A null value, or a non-numeric one in a formatted
										' column, throws and stops the loop. Rows already added
										' stay in the list.
										row(iColumn) = Double.Parse(CStr(dataRow(columnNames(iColumn)))).ToString(ignoreColumns(iColumn), System.Globalization.CultureInfo.InvariantCulture)
									Else
										row(iColumn) = If(IsDBNull(dataRow(columnNames(iColumn))), "", CStr(dataRow(columnNames(iColumn))))
									End If
								Next

								Dim newItem As New ListViewItem(row)
								' The requested ID, or else the previous selection, is restored by ID
								' first. The old index is used only when that ID is not found.
								If targetID > 0 AndAlso dataRow("ID") = targetID Then
									'--- Re-select the same ID
									newItem.Selected = True
									selectionMade = True
									If targetID = updateSelectionID Then selectionIDFound = True
								End If
								m_ListView.Items.Add(newItem)
							Next
						Catch ex As Exception
							bResult = False
							strReason = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "Reset", "")
						End Try 'add the columns

					Finally
						m_IgnoreSelectionChanges = False
					End Try 'IgnoreSelectionChanges

					' Only a scrolled position is restored, and only while that many rows still
					' exist.
					If existingTopIndex > 0 AndAlso existingTopIndex < m_ListView.Items.Count Then
						m_ListView.TopItem = m_ListView.Items(existingTopIndex)
					End If
					If Not selectionMade AndAlso selectedIndex > -1 AndAlso selectedIndex < m_ListView.Items.Count Then
						m_ListView.Items(selectedIndex).Selected = True
					End If

					m_ListView.ResumeLayout()
				End If

				' The reload above still runs, but a failed checksum makes the call report
				' failure.
				If currentChecksum = -1 Then
					bResult = False
					strReason = "Checksum failed."
				End If
			End If
		End If

		General_GenerateFailMessage(bResult, MethodBase.GetCurrentMethod, strReason, "")

		Return bResult
	End Function

	Public ReadOnly Property IgnoreSelectionChanges() As Boolean
		Get
			Return m_IgnoreSelectionChanges
		End Get
	End Property

	Public Function SelectedID() As Integer
		Dim iResult As Integer = 0
		Dim selectedIndex As Integer = -1

		If m_ListView.SelectedIndices.Count > 0 Then
			selectedIndex = m_ListView.SelectedIndices(0)
			If selectedIndex >= 0 Then
				iResult = IDForIndex(selectedIndex)
			End If
		End If

		Return iResult
	End Function

	Public Function SelectRowIndex(ByVal rowIndex As Integer) As Boolean
		Dim bResult As Boolean = True

		Try
			If rowIndex >= 0 AndAlso rowIndex < m_ListView.Items.Count Then
				m_ListView.Items(rowIndex).Selected = True
			Else
				bResult = False
			End If

		Catch ex As Exception
			bResult = False
		End Try

		Return bResult
	End Function

	''' <summary>
	''' Sets m_QueryChanged so the next load rebuilds the columns. An unchanged query returns True
	''' without refreshing.
	''' </summary>
	Public Function SetQuery(ByVal newQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim bResult As Boolean = True

		If newQuery <> m_Query Then
			m_Query = newQuery
			m_QueryChanged = True
			bResult = Refresh(, , , , connection)
		End If

		Return bResult
	End Function

	''' <summary>
	''' The ID in the first row, or 0 when the list is empty.
	''' </summary>
	Public ReadOnly Property TopID() As Integer
		Get
			Return IDForIndex(0)
		End Get
	End Property

End Class
