Option Explicit On
Option Strict On
Option Compare Binary

' Class: clsDPProcessingList

Friend Class clsDPProcessingList
    Inherits clsDPObject

    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Fills the object from the current row of dataWrapper. Items are not loaded here.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Stored at once. Storage_Add receives the caller's connection.
    ''' </summary>
    Public Sub New(ByVal listName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_Name = listName
        Storage_Add(connection)
    End Sub

    ''' <summary>
    ''' System lists are named from their default type before they are first stored.
    ''' </summary>
    Public Sub New(ByVal defaultType As DefaultTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_DefaultType = defaultType
        m_IsSystemProcessingList = True

        ' Generate the name.
        SetNameToDefaultName()

        ' Store it to the databse.
        Storage_Add(connection)
    End Sub

    ''' <summary>
    ''' Turns this object into a new, user-owned stored list. On failure after Storage_Add the new
    ''' row already exists and this object no longer refers to the original list.
    ''' </summary>
    Public Function ChangeToNewCopy(ByVal clearItems As Boolean) As Boolean        ' Needed

        Dim objResult As Boolean = True

        ' Items are not loaded on this path; an empty list is used when none were loaded before.
        If clearItems Then
            ' Just clear the list of items, do not reload (and change name to default later in function)
            '  (this will occur if we reload list of items and there's a problem... we just don't want to use that list)
            If m_Items Is Nothing Then
                m_Items = New List(Of clsDPProcessingListItem)
            Else
                m_Items.Clear()
            End If
        Else
            ' Load the list of items for correctly copying below (all items replicated below must be loaded).
            objResult = Storage_LoadItems()
        End If

        ' If loading items failed, nothing below runs and the object keeps its ID, name and system
        ' flags.
        If objResult Then

            ' Mark as new by removing the ID.
            m_ID = 0
            m_DeferAddToDatabase = True

            ' No longer represents a stored system list.
            m_IsSystemProcessingList = False
            m_DefaultType = DefaultTypeEnum.None

            ' Generate a new name for this list
            If clearItems Then
                ' Use a default name for a cleared list
                m_Name = "My Processing List"
            Else
                ' This list has items, make a silent copy
                If m_Name.Contains(PREFIX_DEFAULT) Then
                    ' This assumes the prefix starts the name. For example, "(Default) Temporal
                    ' Processing" drops the 10 characters of PREFIX_DEFAULT and becomes "My
                    ' Temporal Processing".
                    m_Name = "My " & m_Name.Substring(PREFIX_DEFAULT.Length)
                ElseIf m_Name.Contains(PREFIX_TARGETED) Then
                    ' It's possible to have a targeted prefix here?  Not sure, so just in case.
                    m_Name = "My " & m_Name.Substring(PREFIX_TARGETED.Length)
                End If
            End If
            ' The name is made unique against the Name column of the whole table. This may change
            ' the "My ..." name built above.
            m_Name = modDPDatabase.Database_GenerateUniqueName(m_Name, Storage_TableNameConst, s_Name, "", "", "", "", Nothing)

            ' Store list to generate new ID.
            If Storage_Add() Then
                ' Add the processing items to the new list.
                '   Each processing item MUST replicate, therefore set objResult = False otherwise.
                For Each objItem As clsDPProcessingListItem In m_Items
                    ' Each item is copied under the new list ID. After a failure the loop still
                    ' copies the remaining items, so the new list can be stored with only some of
                    ' its items.
                    If Not objItem.ChangeToNewCopy(m_ID) Then
                        objResult = False
                    End If
                Next objItem

            Else
                ' Unable to store new processing list.
                objResult = False
            End If

        End If


        ' Done.
        Return objResult
    End Function ' ChangeToNewCopy
#Region "Base Deletion and Clearing functions"
    Public Overrides Function Clear() As Boolean                                ' Needed

        ' m_Items is set to Nothing rather than emptied, so the next Storage_LoadItems reads the
        ' items from the database again.
        Dim blnResult As Boolean = Clear_Object()

        ' Clear values to invalid settings
        m_Name = ""
        m_DefaultType = DefaultTypeEnum.None
        m_IsSystemProcessingList = False
        m_PreprocessingCount = 0
        m_NeuralCount = 0

        ' Signal db verion is unknown.
        m_DatabaseVersion = CType(DATABASE_VERSION_STUB, DatabaseVersionEnum)

        ' Release the items
        m_Items = Nothing

        ' Done.
        Return blnResult
    End Function ' Clear

    Public Overrides Function ReleaseResources() As Boolean

        Dim blnResult As Boolean = MyBase.ReleaseResources

        Try

            ' ReleaseResources is asked of every item even after one fails; the result is False if
            ' any fails or an exception occurs.
            If m_Items IsNot Nothing Then

                For Each objProcessingListItem As clsDPProcessingListItem In m_Items
                    If Not objProcessingListItem.ReleaseResources Then
                        blnResult = False
                    End If
                Next objProcessingListItem
                ' Setting m_Items to Nothing forces a fresh load on next use.
                m_Items = Nothing

            End If

        Catch ex As Exception
            ' Error - stumble on
            blnResult = False
        End Try

        Return blnResult
    End Function
#End Region

#Region "clsDPObject Properties and Methods"
    Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum   ' Needed
        Get
            Return clsDPObject.ObjectClassIDEnum.ProcessingList
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String            ' Needed
        Get
            Return Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String     ' Needed

        Get
            Return Object_ClassFriendlyNameConst
        End Get

    End Property

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String               ' Needed
        Get
            Dim strResult As String

            strResult = m_Name
            ' The type text is added only for the email form, giving "Processing List: " followed
            ' by the name.
            If includeTypeForEmail Then
                strResult = "Processing List: " & strResult
            End If

            Return strResult
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String                 ' Needed

        Get
            Dim strResult As String

            ' For example, "Processing List ID#5 - My List". The name part is left off when the
            ' name is empty.
            strResult = "Processing List ID#" & m_ID
            If m_Name <> "" Then
                strResult &= " - " & m_Name
            End If

            Return strResult
        End Get
    End Property

#End Region

#Region "Private member variables"
    Protected m_Name As String
    Protected m_DefaultType As DefaultTypeEnum
    Protected m_DatabaseVersion As DatabaseVersionEnum
    Protected m_IsSystemProcessingList As Boolean
    Protected m_PreprocessingCount As Long          ' Count according to determined count; -1 is invalid (error in query), 0 no preprocessing functions in set
    Protected m_NeuralCount As Long                 ' Count according to determined count; -1 is invalid (error in query), 0 no networks in set
    Protected m_Items As List(Of clsDPProcessingListItem)

#End Region

#Region "Public constants"
    Public Enum DefaultTypeEnum                 ' Needed
        None = 0
        NonTemporal
        Temporal

        ''' <summary>
        ''' This is a count, not a type. With None = 0, NonTemporal = 1 and Temporal = 2,
        ''' NumberOfDefaults is 3.
        ''' </summary>
        NumberOfDefaults
    End Enum
#End Region

#Region "Public Properties"

    Public Const PREFIX_DEFAULT As String = "(Default) "
    Public Const PREFIX_TARGETED As String = "(Targeted) "
    Public Const DATABASE_VERSION_STUB As Integer = -1

    Public ReadOnly Property DatabaseVersion() As DatabaseVersionEnum
        Get
            Return m_DatabaseVersion
        End Get
    End Property

    Public ReadOnly Property DefaultType() As DefaultTypeEnum
        Get
            Return m_DefaultType
        End Get
    End Property

    Public ReadOnly Property Description(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' Build summary
            If RequiresUpdate Then
                Return "Processing List Updating"
            Else
                ' Each part may query the database for counts. A typical result is "2 Functions /
                ' 1 Network", and either part can be "n/a".
                Return PreprocessingCountString(connection) & " / " & NeuralCountString(connection)
            End If
        End Get
    End Property

    Public Function FilteredNeuralProcessingCount(ByVal neuralProcessingLevel As clsDPExperiment.NeuralProcessingLevelEnum, _
                                                  ByVal temporalProcessingLevel As clsDPExperiment.TemporalProcessingLevelEnum, _
                                                  ByVal conditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass, _
                                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long

        ' Return the number of processing items in this processing list for items that have neural networks.
        '   This includes preprocessing functions and/or a neural network.
        ' Returns -1 if unable to determine network count.

        Dim lngNetworkCount As Long = 0

        ' Returns -1 when items cannot be loaded, so 0 always means a successful count with no
        ' matching items.
        If Storage_LoadItems(connection) Then
            ' Return the count of only those items that contain networks (and/or possibly preprocessing functions)
            For Each objProcessingItem As clsDPProcessingListItem In m_Items
                ' The preprocessing level is passed as Unset, so only the neural, temporal and
                ' condition filters are set by this count.
                If objProcessingItem.IncludedInFilters(clsDPExperiment.PreprocessingLevelEnum.Unset, neuralProcessingLevel, temporalProcessingLevel, conditionInformation, connection) Then
                    ' Increment to the number of networks
                    lngNetworkCount += 1

                End If
            Next objProcessingItem

        Else
            ' Unable to load items - unable to determine count
            lngNetworkCount = -1

        End If

        Return lngNetworkCount

    End Function

    Public Function FilteredPreprocessingCount(ByVal preprocessingLevel As clsDPExperiment.PreprocessingLevelEnum, _
                                               ByVal temporalProcessingLevel As clsDPExperiment.TemporalProcessingLevelEnum, _
                                               ByVal conditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass, _
                                               Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long

        ' Return the number of processing items in this processing list for items to subsequently be run under experiments or projects.
        ' Returns -1 if unable to determine count.

        Dim lngProcessingFunctionCount As Long = 0

        If Storage_LoadItems(connection) Then
            ' Return the count of only those items that contain preprocessing functions
            For Each objProcessingItem As clsDPProcessingListItem In m_Items
                ' The neural level is passed as Unset, so only the preprocessing, temporal and
                ' condition filters are set by this count.
                If objProcessingItem.IncludedInFilters(preprocessingLevel, clsDPExperiment.NeuralProcessingLevelEnum.Unset, temporalProcessingLevel, conditionInformation, connection) Then
                    ' Increment to the number of functions
                    lngProcessingFunctionCount += 1

                End If
            Next objProcessingItem

        Else
            ' Unable to load items - unable to determine count
            lngProcessingFunctionCount = -1

        End If

        Return lngProcessingFunctionCount

    End Function

    Public ReadOnly Property IsInUse(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' The database is queried on every read; nothing is cached.
            Return Database_ProcessingListInUse(m_ID, connection)
        End Get
    End Property

    Public ReadOnly Property IsSystemProcessingList() As Boolean
        Get
            Return m_IsSystemProcessingList
        End Get
    End Property

    Public ReadOnly Property Items(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingListItem)
        Get
            ' Returns the cached list itself, not a copy, so changes a caller makes show up in
            ' m_Items. Returns Nothing if loading fails.
            If Storage_LoadItems(connection) Then
                Return m_Items
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' Brings this processing list up to the latest database version...
    '   The list is left unchanged on error...
    Public Function MarkUpToDate(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean ' Needed

        Dim blnSuccess As Boolean = True

        ' Counts are refreshed before the version is raised. If counting fails, m_DatabaseVersion
        ' is left as it was and RequiresUpdate stays True.
        If RequiresUpdate Then

            ' Update counts
            If UpdateCounts(connection) Then

                ' The db version...
                m_DatabaseVersion = DatabaseVersionEnum.dbVersion_MakeLRSigmoidDefaultForClassification
                ' Extra handling if anything changed
                blnSuccess = HandleChange(connection)

            Else
                ' Unable to update the counts.
                blnSuccess = False
            End If

        End If

        Return blnSuccess

    End Function


    Public ReadOnly Property Name() As String                                   ' Needed
        Get
            Return m_Name
        End Get
    End Property

    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        Try
            ' Other updates as necessary.
            If m_Name <> value Then
                ' Make the change locally.
                m_Name = value

                ' Handle the change.
                blnSuccess = HandleChange(connection)
            End If

        Catch ex As Exception
            blnSuccess = False
        End Try

        Return blnSuccess
    End Function

    Public Function SetNameToDefaultName() As Boolean

        Dim blnSuccess As Boolean = True

        Try

            ' Only the name changes here; nothing is stored. For a DefaultType of None the name is
            ' just "(Default) ".
            m_Name = PREFIX_DEFAULT

            Select Case m_DefaultType
                Case DefaultTypeEnum.NonTemporal
                    m_Name &= "Non-Temporal Processing"
                Case DefaultTypeEnum.Temporal
                    m_Name &= "Temporal Processing"
            End Select

        Catch ex As Exception
            blnSuccess = False
        End Try

        Return blnSuccess
    End Function

    Public ReadOnly Property NextSuggestedProcessingDef(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition
        Get
            ' Starting with the first processing definition in the database,
            ' find the first functional processing definition that is not yet in this processing list.

            Dim objNextSuggestedDefinition As clsDPProcessingDefinition = Nothing

            ' Returns Nothing when items cannot be loaded, the query is empty, or every
            ' non-support definition is already in the list.
            If Storage_LoadItems(connection) Then
                Dim strQuery As String = clsDPProcessingDefinition.QueryStringForAllDefinitions()

                If strQuery <> "" Then
                    ' Show all processing definitions.
                    Dim objDataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                    If objDataWrapper IsNot Nothing Then
                        Try
                            ' Run through all processing definitions while the next definition has not yet been found.
                            While Not objDataWrapper.EOF AndAlso objNextSuggestedDefinition Is Nothing

                                Dim objDefinition As New clsDPProcessingDefinition(objDataWrapper)
                                ' Internal support functions are never suggested.
                                If objDefinition.ProcessingType <> clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                                    ' Found a functional processing definition in the list.
                                    ' Determine if the processing list item can be added to this processing list.
                                    Dim blnFoundInList As Boolean = False
                                    For Each objListItem As clsDPProcessingListItem In m_Items
                                        If objDefinition.ID = objListItem.ProcessingDefinitionID Then
                                            ' Item is already in list.  Still looking.
                                            blnFoundInList = True
                                            Exit For
                                        End If
                                    Next objListItem

                                    If Not blnFoundInList Then
                                        ' Found the definition to return.
                                        objNextSuggestedDefinition = objDefinition
                                    End If
                                End If

                                objDataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                        Finally
                            ' The wrapper is closed even when the scan throws.
                            objDataWrapper.Close()
                            objDataWrapper = Nothing
                        End Try
                    End If
                End If
            End If

            Return objNextSuggestedDefinition
        End Get
    End Property

    Public ReadOnly Property NeuralProcessingCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            ' Return the stubbed length to allow for faster loading; the return value is stored
            '   in a member variable when the processing list is updated (when changes to DB are made)
            ' Returns -1 upon error.

            If UpdateCountsIfUnset(connection) Then
                Return m_NeuralCount
            Else
                Return -1
            End If

        End Get
    End Property

    Public ReadOnly Property NeuralCountString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get

            If UpdateCountsIfUnset(connection) Then
                ' There is no special text for zero: 0 gives "0 Networks" and 1 gives "1 Network".
                ' It returns "n/a" when the counts cannot be found.
                NeuralCountString = CStr(m_NeuralCount) & " Network"
                If m_NeuralCount <> 1 Then
                    NeuralCountString &= "s"
                End If
            Else
                NeuralCountString = "n/a"
            End If

        End Get
    End Property


    Public ReadOnly Property PreprocessingCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            ' Return the stubbed length to allow for faster loading; the return value is stored
            '   in a member variable when the processing list is updated (when changes to DB are made)
            ' Returns -1 upon error.

            If UpdateCountsIfUnset(connection) Then
                Return m_PreprocessingCount
            Else
                Return -1
            End If

        End Get
    End Property


    Public ReadOnly Property PreprocessingCountString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get

            If UpdateCountsIfUnset(connection) Then
                ' Zero reads "No Preprocessing". For example, 1 gives "1 Function" and 3 gives "3
                ' Functions".
                If m_PreprocessingCount = 0 Then
                    Return "No Preprocessing"
                End If
                PreprocessingCountString = CStr(m_PreprocessingCount) & " Function"
                If m_PreprocessingCount <> 1 Then
                    PreprocessingCountString &= "s"
                End If
            Else
                PreprocessingCountString = "n/a"
            End If

        End Get
    End Property

    Public ReadOnly Property ProcessingListItemForID(ByVal listItemID As Integer) As clsDPProcessingListItem
        Get
            Dim objListItem As clsDPProcessingListItem = Nothing

            ' Loads items without the caller's connection. Returns Nothing if loading fails or no
            ' item has this ID.
            If Me.Storage_LoadItems() Then
                For Each objItem As clsDPProcessingListItem In m_Items
                    If objItem.ID = listItemID Then
                        objListItem = objItem
                        Exit For
                    End If
                Next objItem
            End If

            Return objListItem
        End Get
    End Property

    Public ReadOnly Property RequiresUpdate() As Boolean                        ' Needed
        Get
            ' Any stored version below 13 needs an update. This includes DATABASE_VERSION_STUB
            ' (-1), which Clear sets, so a cleared object always reports RequiresUpdate.
            Return (m_DatabaseVersion < DatabaseVersionEnum.dbVersion_MakeLRSigmoidDefaultForClassification)
        End Get
    End Property

    Public ReadOnly Property UserCanEdit(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' Short-circuits: system lists are refused without the in-use database query.
            Return (Not m_IsSystemProcessingList) AndAlso (Not IsInUse(connection))
        End Get
    End Property
#End Region

#Region "Public numbers returners"

    Public Function DeleteProcessingListItemID(ByVal listItemID As Integer) As Boolean
        Dim blnResult As Boolean = True

        If Me.Storage_LoadItems() Then
            Dim blnDeleted As Boolean = False

            ' Exit For must follow Remove. Continuing the For Each after m_Items is modified would
            ' throw InvalidOperationException.
            For Each objItem As clsDPProcessingListItem In m_Items
                If objItem.ID = listItemID Then
                    blnDeleted = True
                    m_Items.Remove(objItem)
                    objItem.Storage_Delete("", Nothing, Nothing)
                    Exit For
                End If
            Next objItem

            ' Returns False when no item has the given ID, as well as when loading fails.
            blnResult = blnDeleted
        Else
            blnResult = False ' error loading items
        End If

        Return blnResult
    End Function
#End Region

#Region "Public Procedures - Database Calls only"

    ''' <summary>
    ''' The result comes only from HandleChange. A count that came back as -1 is caught by
    ''' UpdateCountsIfUnset, not here.
    ''' </summary>
    Public Function UpdateCounts(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnResult As Boolean = True

        ' Query the database for the counts of preprocessing and neural items to update the stored counts
        m_PreprocessingCount = g_DBAccess.GetSingleValueAsLong(clsDPProcessingListItem.QueryStringForProcessingCount(CInt(Me.ID), True), _
                                                                  connection, _
                                                                  -1, _
                                                                  60, _
                                                                  True, _
                                                                  "Preprocessing", _
                                                                  False, _
                                                                  False, _
                                                                  False, _
                                                                  "")

        ' The True argument above asks for the preprocessing count and False here asks for the
        ' neural count. Both counts are replaced even if only one was unset.
        m_NeuralCount = g_DBAccess.GetSingleValueAsLong(clsDPProcessingListItem.QueryStringForProcessingCount(CInt(Me.ID), False), _
                                                                  connection, _
                                                                  -1, _
                                                                  60, _
                                                                  True, _
                                                                  "Neural", _
                                                                  False, _
                                                                  False, _
                                                                  False, _
                                                                  "")

        Return HandleChange(connection)

    End Function

    Public Function UpdateCountsIfUnset(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        ' A neural count of 0 counts as unset here, but a preprocessing count of 0 does not. So a
        ' list with no networks re-runs both count queries on every call, while a list with no
        ' preprocessing keeps its cached counts.
        If m_NeuralCount <= 0 OrElse _
           m_PreprocessingCount < 0 Then

            ' At least one is unset
            ' Update both network and preprocessing counts
            blnSuccess = UpdateCounts(connection)

            If blnSuccess Then
                ' Check that count is valid
                If m_NeuralCount = -1 OrElse _
                   m_PreprocessingCount = -1 Then

                    blnSuccess = False
                End If
            End If

        End If

        Return blnSuccess
    End Function

#End Region

#Region "Private Storage Functions"

    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        Dim blnResult As Boolean = True

        If Me.Storage_LoadItems() Then
            For Each objListItem As clsDPProcessingListItem In m_Items
                ' Once the controller reports abort or quit, later items are skipped while that
                ' holds. Items already deleted stay deleted, and the result is False.
                If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                    blnResult = False
                ElseIf Not objListItem.Storage_Delete(errorMessage, connection, threadController) Then
                    blnResult = False
                End If
            Next objListItem
        Else ' unable to load items
            blnResult = False
            ' This message replaces any message passed in by the caller.
            errorMessage = "Could not load items."
        End If

        GenerateFailMessage(blnResult, Reflection.MethodBase.GetCurrentMethod, "", "")
        Return blnResult
    End Function ' Storage_Delete_Children

    Public Function Storage_LoadItems(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnResult As Boolean = True

        ' Items are loaded once and then cached. Later calls return True without querying again
        ' until m_Items is set back to Nothing (by Clear, ReleaseResources or a failed load).
        If m_Items Is Nothing Then

            m_Items = New List(Of clsDPProcessingListItem)

            Dim strQuery As String = clsDPProcessingListItem.QueryStringForListID(CInt(Me.ID), False)
            If strQuery <> "" Then
                Dim objDataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                If objDataWrapper IsNot Nothing Then
                    Try

                        ' Loop through each record.
                        Do Until objDataWrapper.EOF
                            ' Create the clsDPProcessingListItem object.
                            Dim objPLI As New clsDPProcessingListItem(objDataWrapper)
                            m_Items.Add(objPLI)

                            ' Move to the next record.
                            objDataWrapper.MoveNext()
                        Loop

                    Catch ex As Exception
                        blnResult = False
                    Finally
                        objDataWrapper.Close()
                        objDataWrapper = Nothing
                    End Try

                Else
                    ' Processing List with this ID does not exist or is not unique; we can't fill this object.
                    blnResult = False
                End If
            Else
                blnResult = False
            End If

            ' On any failure the partly filled list is dropped, so the next call retries the load
            ' instead of using incomplete items.
            If Not blnResult Then
                ' Clear bad value to be picked up later.
                m_Items = Nothing
            End If
        End If

        Return blnResult
    End Function ' Storage_LoadItems


    ''' <summary>
    ''' Items are not loaded on reload. They load on demand through Storage_LoadItems.
    ''' </summary>
    Protected Overrides Function Storage_Reload_Children(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim blnResult As Boolean = True

        ' Loading of items is performed on-demand, see Storage_LoadItems()

        GenerateFailMessage(blnResult, Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return blnResult
    End Function

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim blnResult As Boolean = True

        m_Name = CType(dataWrapper.Value(s_Name), String)
        m_DefaultType = CType(dataWrapper.Value(s_DefaultType), DefaultTypeEnum)
        m_DatabaseVersion = CType(dataWrapper.Value(s_DatabaseVersion), DatabaseVersionEnum)
        ' Columns are read with the names from the s_ constants below. Renaming a constant changes
        ' the column read and written.
        m_IsSystemProcessingList = CBool(dataWrapper.Value(s_IsSystemProcessingList))
        m_PreprocessingCount = CLng(dataWrapper.Value(s_PreprocessingCount))
        m_NeuralCount = CLng(dataWrapper.Value(s_NeuralCount))

        Return blnResult

    End Function ' Storage_Reload_ClassSpecific

    ' Table name utilized by Storage_Add, Storage_Reload, Storage_Write, Storage_Delete functions
    Public Overrides ReadOnly Property Storage_TableName() As String            ' Needed
        Get
            Return Storage_TableNameConst
        End Get
    End Property


    ''' <summary>
    ''' Index 1 is on Name and index 2 on DefaultType. The numbers tell the two indices apart on
    ''' this table.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim blnSuccess As Boolean = True

        ' Search on the name may be useful for adding a processing list (check that name is unique locally)
        Database_VerifyIndexWithCheck(blnSuccess, 1, Storage_TableName, connection, errorMessage, s_Name, "", "", "", "", "", "", "", "", "")

        ' Default type index may be useful for finding the processing from which to copy
        Database_VerifyIndexWithCheck(blnSuccess, 2, Storage_TableName, connection, errorMessage, s_DefaultType, "", "", "", "", "", "", "", "", "")

        Return blnSuccess

    End Function ' Storage_VerifyIndices_ClassSpecific

    Public Const Object_ClassNameConst As String = "clsDPProcessingList"
    Public Const Object_ClassFriendlyNameConst As String = "Processing Lists"

    Public Const Storage_TableNameConst As String = "ProcessingLists"
    Public Const s_Name As String = "Name"
    Public Const s_DefaultType As String = "DefaultType"
    Public Const s_DatabaseVersion As String = "DatabaseVersion"
    Public Const s_IsSystemProcessingList As String = "IsSystemProcessingList"
    Public Const s_PreprocessingCount As String = "PreprocessingCount"
    Public Const s_NeuralCount As String = "NeuralCount"

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' Name is limited to 255 characters. Longer names are cut to this width when written.
        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_DefaultType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DatabaseVersion, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Boolean(success, connection, s_IsSystemProcessingList, errorMessage, tableChanged, False)
        Storage_VerifyColumn_Integer(success, connection, s_PreprocessingCount, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_NeuralCount, errorMessage, tableChanged, 0, False)
    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim blnResult As Boolean = True

        ' The 255 limit must match the width verified for the Name column in
        ' Storage_VerifyTable_ClassSpecific.
        dataWrapper.SetStringValue(s_Name, m_Name, 255)
        dataWrapper.Value(s_DefaultType) = m_DefaultType
        dataWrapper.Value(s_DatabaseVersion) = m_DatabaseVersion
        dataWrapper.Value(s_IsSystemProcessingList) = m_IsSystemProcessingList
        dataWrapper.Value(s_PreprocessingCount) = m_PreprocessingCount
        dataWrapper.Value(s_NeuralCount) = m_NeuralCount

        Return blnResult
    End Function ' Storage_Write_ClassSpecific

    Public Shared Function QueryStringForAllLists() As String
        Dim strQuery As String = "SELECT * FROM " & Storage_TableNameConst
        Return strQuery
    End Function ' QueryStringForAllLists

    ''' <summary>
    ''' The enum is written as its integer value. The number of the passed project type is compared
    ''' directly with the stored DefaultTypeEnum value.
    ''' </summary>
    Public Shared Function QueryStringForDefault(ByVal defaultType As clsDPProject.ProjectTypeEnum) As String
        Dim strQuery As String = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DefaultType, False) & " = " & _
            CStr(defaultType) & _
            ")"
        Return strQuery
    End Function

    ''' <summary>
    ''' Returns the ID, name and both counts for display, sorted by name.
    ''' </summary>
    Public Shared Function QueryStringForDisplay() As String
        Return "SELECT " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Name, Storage_TableNameConst, s_Name, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Preprocessing Functions", Storage_TableNameConst, s_PreprocessingCount, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Neural Network Topologies", Storage_TableNameConst, s_NeuralCount, False) & _
            " FROM " & Storage_TableNameConst & " ORDER BY " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)
    End Function


    ''' <summary>
    ''' The ID is added as a number, so no quoting is needed.
    ''' </summary>
    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        Dim strQuery As String = "SELECT * FROM " & Storage_TableNameConst & _
                                 " WHERE " & _
                                 clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & _
                                 " = " & id
        Return strQuery
    End Function

    ''' <summary>
    ''' Single quotes are doubled so a name like "Bob's List" stays inside the string literal. A
    ''' listName of Nothing matches an empty name.
    ''' </summary>
    Public Shared Function QueryStringForListName(ByVal listName As String) As String
        Dim strQuery As String = "SELECT * FROM " & Storage_TableNameConst & _
                                 " WHERE (" & _
                                 clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False) & _
                                 " = '" & If(listName, "").Replace("'", "''") & "')"
        Return strQuery
    End Function ' QueryStringForListName

    Public Shared Function QueryStringForSelection() As String
        Dim strQuery As String = "SELECT * FROM " & Storage_TableNameConst & _
            " ORDER BY " & _
                                 clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)
        Return strQuery
    End Function
#End Region

End Class ' clsDPProcessingList
