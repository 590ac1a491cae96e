Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Binds a ListBox to the results of a query. It keeps two data tables so a refresh can compare the
''' new result with the previous one before rebinding.
''' </summary>
Friend Class clsDPListBoxWrapper

	'--- Object variables ------------------------------------------
	Private m_ListBox As System.Windows.Forms.ListBox
	Private m_Query As String
	''' <summary>
	''' The two slots are used in turn. m_ActiveDataTable holds the index of the bound slot, or -1
	''' before the first successful load.
	''' </summary>
	Private m_DataTable(1) As DataTable
	Private m_ActiveDataTable As Integer
	Private m_QueryChanged As Boolean


	Sub New(ByVal forListBox As System.Windows.Forms.ListBox)
		m_ListBox = forListBox
		m_Query = ""
		m_DataTable(0) = Nothing
		m_DataTable(1) = Nothing
		m_ActiveDataTable = -1
		m_QueryChanged = False
		Me.InitializeListBoxStyle()
	End Sub

	''' <summary>
	''' Walks up the parent chain. A type derived from ctlDPPanel answers for itself, and its
	''' ancestors are not checked. A TabPage counts as visible only when it is the selected tab of a
	''' TabControl parent.
	''' </summary>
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


	Public Function ListBoxIsVisible() As Boolean
		Dim listBoxVisible As Boolean = False

		If m_ListBox IsNot Nothing Then
			listBoxVisible = ControlIsVisible(m_ListBox)
		End If

		Return listBoxVisible
	End Function


	''' <summary>
	''' Items are either plain Integers or rows indexed by "ID". An index out of range, or a
	''' conversion failure, returns 0.
	''' </summary>
	Public Function IDForIndex(ByVal index As Integer) As Integer
		Dim iResult As Integer = 0


		Try
			If index >= 0 AndAlso index < m_ListBox.Items.Count Then
				If m_ListBox.Items(index).GetType = GetType(Integer) Then
					iResult = CInt(m_ListBox.Items(index))
				Else
					iResult = CInt(m_ListBox.Items(index)("ID"))
				End If
			End If

		Catch ex As Exception

		End Try

		Return iResult
	End Function


	Public Function InitializeListBoxStyle() As Boolean
		Dim bResult As Boolean = True

		With m_ListBox
		End With

		Return bResult
	End Function

	''' <summary>
	''' Does nothing unless a query is set and either ignoreVisibility is True or the list box is on
	''' screen. Returns False when the data set cannot be read.
	''' </summary>
	Public Function Refresh(Optional ByVal ignoreVisibility As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim bResult As Boolean = True
		Dim strReason As String = ""
		Dim idColumnName As String = ""
		Dim displayMember As String = ""
		Dim dataSetWrapper As clsDPDataSetWrapper
		Dim newDataTableIndex As Integer

		If m_Query <> "" AndAlso (ignoreVisibility OrElse ListBoxIsVisible) Then
			'--- Get the next data table
			newDataTableIndex = 0
			dataSetWrapper = g_DBAccess.GetDataSetWrapper(m_Query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 5, True, False)
			If dataSetWrapper IsNot Nothing Then
				Try
					' Loads into the slot that is not bound, so the old table stays bound and can
					' be compared. Before the first load (-1), slot 0 is used.
					If m_ActiveDataTable = 0 Then newDataTableIndex = 1
					m_DataTable(newDataTableIndex) = dataSetWrapper.GetDataTable
					' The first result column is taken as the ID (value member), and the second as
					' the text shown.
					idColumnName = dataSetWrapper.ColumnName(0)
					displayMember = dataSetWrapper.ColumnName(1)
				Catch ex As Exception
					bResult = False
					strReason = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				bResult = False
				strReason = "Could not get dataWrapper for: " & m_Query
			End If

			' Rebinds only after a successful load, and when the query changed, a slot is empty or
			' the two tables differ in row count, first ID or last ID. A change to middle rows
			' alone, with the same ends, is not shown. Both tables need an "ID" column.
			If bResult AndAlso (m_QueryChanged OrElse _
			 m_DataTable(0) Is Nothing OrElse _
			 m_DataTable(1) Is Nothing OrElse _
			 m_DataTable(0).Rows.Count <> m_DataTable(1).Rows.Count OrElse _
			 (m_DataTable(0).Rows.Count > 0 AndAlso _
			  (m_DataTable(0).Rows(0).Item("ID") <> m_DataTable(1).Rows(0).Item("ID") OrElse _
			   m_DataTable(0).Rows(m_DataTable(0).Rows.Count - 1).Item("ID") <> m_DataTable(1).Rows(m_DataTable(0).Rows.Count - 1).Item("ID") _
			  ) _
			 ) _
			) _
			Then
				m_ListBox.SuspendLayout()
				m_QueryChanged = False

				'--- Get the existing topIndex and selectedValue
				Dim existingTopIndex As Integer = m_ListBox.TopIndex
				Dim selectedIndex As Integer = m_ListBox.SelectedIndex
				Dim selectedID As Integer = -1
				' The selection is restored by ID so it follows the same record if rows move. The
				' old index below is used only when assigning SelectedValue throws.
				If selectedIndex >= 0 Then selectedID = CInt(m_ListBox.SelectedValue)

				'--- Setup the new data source
				m_ListBox.DataSource = m_DataTable(newDataTableIndex)
				m_ListBox.DisplayMember = displayMember
				m_ListBox.ValueMember = idColumnName
				m_ActiveDataTable = newDataTableIndex

				'--- Make the topIndex visible
				If existingTopIndex > 0 AndAlso existingTopIndex < m_ListBox.Items.Count Then
					m_ListBox.TopIndex = existingTopIndex
				End If

				'--- Select the existing selected value
				Dim setSelection As Boolean = False
				If selectedID > -1 Then
					Try
						m_ListBox.SelectedValue = selectedID
						setSelection = True
					Catch ex As Exception

					End Try
				End If

				'--- If the selected ID is not visible, select an index instead
				If Not setSelection AndAlso selectedIndex > -1 AndAlso selectedIndex < m_ListBox.Items.Count Then
					m_ListBox.SelectedIndex = selectedIndex
				End If

				m_ListBox.ResumeLayout()
			End If

		End If

		General_GenerateFailMessage(bResult, MethodBase.GetCurrentMethod, strReason, "")

		Return bResult
	End Function

	Public Function SelectedID() As Integer
		Dim iResult As Integer = 0

		Try
			If m_ListBox.SelectedValue IsNot Nothing Then
				If m_ListBox.SelectedValue.GetType = GetType(Integer) Then
					iResult = CInt(m_ListBox.SelectedValue)
				Else
					iResult = CInt(m_ListBox.SelectedValue("ID"))
				End If
			End If

		Catch ex As Exception

		End Try

		Return iResult
	End Function

	Public Function SetQuery(ByVal newQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim bResult As Boolean = True

		' Refreshes only when the query text changes. The same query again does nothing and
		' returns True.
		If newQuery <> m_Query Then
			m_Query = newQuery
			m_QueryChanged = True
			bResult = Refresh(, connection)
		End If

		Return bResult
	End Function

End Class
