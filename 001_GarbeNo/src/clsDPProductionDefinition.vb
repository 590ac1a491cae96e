#Region " Imports "

Imports System.Globalization
Imports System.Xml

#End Region

''' <summary>
''' Holds one production definition: an ordered list of columns, an optional buffer of earlier rows,
''' and the deployment level and date taken from the file's version key. It runs rows of input
''' through the columns and reads and writes the definition as XML, checking it against a version
''' key that depends on a checksum.
''' </summary>
Friend Class clsDPProductionDefinition
    Inherits clsDPObject

#Region " Enumerations "

    ''' <summary>
    ''' The definition node is always written with DefinitionVersion 1, which equals InitialRelease.
    ''' </summary>
    Public Enum XMLDefinitionFileVersionEnum
        Unset = 0
        InitialRelease = 1
        OnePastEnd   ' Set to one past last valid value
    End Enum

    ''' <summary>
    ''' Passed through to each column's IsOutputColumn, which decides membership. When the optional
    ''' argument is omitted as Nothing, it takes value 0, which is FinalOutputsOnly.
    ''' </summary>
    Public Enum OutputColumnGroupEnum
        FinalOutputsOnly
        FinalOutputsAndModelOutputs
        AllCalculatedValues
        AdjustedInputsAndCalculatedValues
        AllInputAndOutputValues
    End Enum

    ''' <summary>
    ''' Read from the definition XML as a plain integer and cast, so values outside 0 to 2 are kept
    ''' as they are. Only ProjectWeights (2) makes UsesProjectWeights return True.
    ''' </summary>
    Public Enum WeightTypeEnum
        Unset = 0
        ExperimentWeights = 1
        ProjectWeights = 2
    End Enum

    ''' <summary>
    ''' Passed to each column's IsInputColumn. An omitted optional argument (Nothing) becomes 0,
    ''' which is RequiredInputsOnly.
    ''' </summary>
    Public Enum InputColumnGroupEnum
        RequiredInputsOnly
        ProjectInputsOnly
        OriginalFileColumns
    End Enum

    ''' <summary>
    ''' Comes from the decrypted version key, not from the definition node. In HasExpired,
    ''' DeploymentLicensed never expires, InfinityLicensed gets TIMEBOMB_NODEPLOY_IN_HOURS, and
    ''' every other value, Unset included, gets TIMEBOMB_INFINITYEVAL_IN_HOURS.
    ''' </summary>
    Public Enum DeploymentLevelEnum
        Unset = 0
        InfinityExport = 1
        InfinityEvaluation = 2
        InfinityLicensed = 3
        DeploymentLicensed = 4
    End Enum

#End Region

#Region " Constants "

    Public Const XMLDefinitionFileVersion_Current As XMLDefinitionFileVersionEnum = XMLDefinitionFileVersionEnum.InitialRelease

    Public Const Object_ClassNameConst As String = "clsDPProductionDefinition"
    Public Const Object_ClassFriendlyNameConst As String = "Production Definition"
    Public Const Storage_TableNameConst As String = "ProductionDefinitions"

    ''' <summary>
    ''' Written as the root element name on export and looked up by LoadDefinitionFromFile. If the
    ''' two disagree, the load fails with "Root node not found."
    ''' </summary>
    Public Const XML_ROOTNODENAME As String = "NeuroSolutioselraDor"
    Public Const XML_MODELNODENAME As String = "ProductionDefinition"
    ''' <summary>
    ''' Used as the name of the key node and also as the name of the value stored inside it, on both
    ''' store and load.
    ''' </summary>
    Public Const XML_VERSIONKEYNODENAME As String = "VersionKey"
    ''' <summary>
    ''' Formats the export time inside the version key with the invariant culture, on a 12-hour
    ''' clock with an AM/PM designator. LoadVersionKeyFromXML parses it back with
    ''' Convert.ToDateTime, also using the invariant culture.
    ''' </summary>
    Public Const XML_DATEFORMAT As String = "yyyy-MM-dd hh:mm:ss tt"

    ''' <summary>
    ''' Both limits are in hours and are compared in HasExpired against the time elapsed since the
    ''' later of the deployment date and the creation date.
    ''' </summary>
    Public Const TIMEBOMB_INFINITYEVAL_IN_HOURS As Integer = 24
    Public Const TIMEBOMB_NODEPLOY_IN_HOURS As Integer = 72

#End Region

#Region " Member Variables "

    Protected m_Name As String
    Protected m_SourceProjectID As Integer
    Protected m_SourceModelID As Integer
    ''' <summary>
    ''' The number of earlier rows kept in m_TemporalBuffer. Zero turns buffering off, so
    ''' Buffer_Advance and Buffer_AllocateIfNew do nothing and succeed.
    ''' </summary>
    Protected m_TemporalBufferSize As Integer
    Protected m_CreationDate As Date

    Protected m_WeightType As WeightTypeEnum
    Protected m_LastExternalDataSourceID As Integer

    ''' <summary>
    ''' Nothing means the columns are not loaded. Every column accessor checks this and returns
    ''' Nothing, 0, "" or False instead of throwing.
    ''' </summary>
    Protected m_Columns As List(Of clsDPProductionColumn)
    ''' <summary>
    ''' Rows 0 to m_TemporalBufferSize, with row 0 holding the most recently completed row. It is
    ''' allocated once by Buffer_AllocateIfNew and dropped by Clear and ReleaseResources.
    ''' </summary>
    Protected m_TemporalBuffer(,) As Object = Nothing

    ''' <summary>
    ''' Both values are filled only from the version key in LoadVersionKeyFromXML.
    ''' StoreVersionKeyToXML writes the level back out unchanged, with the export time as the new
    ''' date.
    ''' </summary>
    Protected m_DeploymentLevelOfSourceFile As DeploymentLevelEnum
    Protected m_DeploymentDate As Date

#End Region

#Region " SQL Variables "

    ''' <summary>
    ''' These names are the child value keys in the ProductionDefinition XML node.
    ''' StoreDefinitionToXML and LoadDefinitionFromXML must use the same key for each field, or a
    ''' value written on export will not be found on load.
    ''' </summary>
    Public Const s_Name As String = "Name"
    Public Const s_SourceProjectID As String = "SourceProjectID"
    Public Const s_SourceModelID As String = "SourceModelID"
    Public Const s_TemporalBufferSize As String = "TemporalBufferSize"
    Public Const s_CreationDate As String = "CreationDate"

    Public Const s_WeightType As String = "WeightType"
    Public Const s_LastExternalDataSourceID As String = "LastExternalDataSourceID"

    Public Const s_XML_VersionKey As String = "VersionKey"
    Public Const s_XML_DefinitionVersion As String = "DefinitionVersion"

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Builds an empty definition with no columns. It must be loaded through LoadDefinitionFromFile
    ''' or LoadDefinitionFromXML before any row can run.
    ''' </summary>
    Public Sub New()

        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Loads the definition immediately. The reason for any failure comes back through
    ''' errorMessage, and the object is marked invalid.
    ''' </summary>
    Public Sub New(ByVal fileName As String, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                   Optional ByRef errorMessage As String = "")

        MyBase.New(False)

        ' Load definition
        If (Me.LoadDefinitionFromFile(fileName, errorMessage, connection) = False) Then
            ' An invalid object makes HasExpired return True and makes
            ' RunProductionRowFromInputArray refuse every row.
            m_IsValid = False
        End If

        ' Report failure if 
        GenerateFailMessage(m_IsValid, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

    End Sub

    ''' <summary>
    ''' Resets every field this class adds, after the base class has cleared its own. The return
    ''' value is the base result only.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Clear = Me.Clear_Object()

        m_Name = ""
        m_SourceProjectID = 0
        m_SourceModelID = 0
        m_TemporalBufferSize = 0
        m_LastExternalDataSourceID = 0

        m_Columns = Nothing

        m_TemporalBuffer = Nothing

        ' #12/30/1899# is the OLE automation zero date. With both dates at this value, HasExpired
        ' counts the lifetime from that date, so any level other than DeploymentLicensed reports
        ' expired.
        m_CreationDate = #12/30/1899#

        m_DeploymentLevelOfSourceFile = DeploymentLevelEnum.Unset
        m_DeploymentDate = #12/30/1899#

    End Function

    ''' <summary>
    ''' Releases the columns first, then the base object. It keeps going after a failure so that
    ''' every column still gets released, and returns False if any step failed or threw.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean

        Dim success As Boolean = True

        Try

            If (m_Columns Is Nothing = False) Then
                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.ReleaseResources = False) Then
                        success = False
                    End If
                Next

                ' The column list is dropped even when some columns failed to release.
                m_Columns = Nothing
            End If

            m_TemporalBuffer = Nothing

            If (MyBase.ReleaseResources() = False) Then
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

#End Region

#Region " Public properties "

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionDefinition
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' The short-name and include-parents flags are not used here. Only includeTypeForEmail changes
    ''' the text, by adding a type prefix.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get

            Object_MessageSourceText = Me.ReportString

            If (includeTypeForEmail = True) Then
                Object_MessageSourceText = "Production Definition: " & Object_MessageSourceText
            End If

        End Get
    End Property

    ''' <summary>
    ''' Falls back to the numeric ID when the name is empty. For example, an unnamed definition with
    ''' ID 7 reports "Production Definition #7".
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get

            If (m_Name <> "") Then
                ReportString = m_Name
            Else
                ReportString = "Production Definition #" & m_ID
            End If

        End Get
    End Property

#End Region

#Region " Property Methods "

    ''' <summary>
    ''' Returns the internal list itself, so callers that add or remove items change this
    ''' definition's columns.
    ''' </summary>
    Public ReadOnly Property Columns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get

            If (Me.Deploy_ColumnsLoaded = True) Then
                Return m_Columns
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' The column index is 1-based: columnIndex 1 reads m_Columns(0). An index of 0, an index above
    ''' Count, or unloaded columns all give "".
    ''' </summary>
    Public ReadOnly Property ColumnEncodedValue(ByVal columnIndex As Integer, Optional ByVal returnTrueValue As Boolean = True) As String
        Get

            If (m_Columns Is Nothing = False) AndAlso (columnIndex > 0) AndAlso (columnIndex <= m_Columns.Count) Then

                Return m_Columns(columnIndex - 1).EncodedValue(returnTrueValue)

            Else
                Return ""
            End If

        End Get
    End Property

    Public ReadOnly Property ColumnValue(ByVal columnIndex As Integer) As Object
        Get

            If (m_Columns Is Nothing = False) AndAlso (columnIndex > 0) AndAlso (columnIndex <= m_Columns.Count) Then

                Return m_Columns(columnIndex - 1).Value

            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Uses the same 1-based index as ColumnValue. The initial True is always replaced by the
    ''' column's SetValue result or by False when the index is out of range.
    ''' </summary>
    Public Function SetColumnValue(ByVal columnIndex As Integer, _
                                      ByVal value As Object) As Boolean

        SetColumnValue = True

        If (m_Columns Is Nothing = False) AndAlso (columnIndex > 0) AndAlso (columnIndex <= m_Columns.Count) Then

            Return m_Columns(columnIndex - 1).SetValue(value)

        Else
            Return False
        End If

    End Function

    Public Function SetColumnValueToNull(ByVal columnIndex As Integer) As Boolean

        SetColumnValueToNull = True

        If (m_Columns Is Nothing = False) AndAlso (columnIndex > 0) AndAlso (columnIndex <= m_Columns.Count) Then

            Return m_Columns(columnIndex - 1).SetValueToNull()

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' "Loaded" only means that the list exists. LoadDefinitionFromXML can leave a list in place
    ''' even when it returns False.
    ''' </summary>
    Public ReadOnly Property Deploy_ColumnsLoaded() As Boolean
        Get
            Return (m_Columns Is Nothing = False)
        End Get
    End Property

    ''' <summary>
    ''' Scans the columns in order and returns True on the first column whose Name equals the given
    ''' name. It returns False when the columns are not loaded.
    ''' </summary>
    Public ReadOnly Property HasColumnName(ByVal name As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get

            HasColumnName = False

            If (Me.Deploy_ColumnsLoaded = True) Then
                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.Name = name) Then
                        Return True
                    End If
                Next
            End If

        End Get
    End Property

    ''' <summary>
    ''' Keeps the column order of m_Columns. CopyInputArrayToColumns uses the same order, so this
    ''' list tells callers the order in which to supply input values.
    ''' </summary>
    Public ReadOnly Property InputColumns(Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                          Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get
            Dim inputs As List(Of clsDPProductionColumn)

            If (Me.Deploy_ColumnsLoaded = True) Then

                inputs = New List(Of clsDPProductionColumn)

                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.IsInputColumn(inputGroup) = True) Then
                        inputs.Add(productionColumn)
                    End If
                Next

                Return inputs

            Else
                Return Nothing
            End If

        End Get
    End Property

    Public ReadOnly Property LastExternalDataSourceID() As Integer
        Get
            Return m_LastExternalDataSourceID
        End Get
    End Property

    ''' <summary>
    ''' Only updates the field and always returns True. The connection argument is not used here.
    ''' </summary>
    Public Function SetLastExternalDataSourceID(ByVal value As Integer, _
                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        SetLastExternalDataSourceID = True

        If (m_LastExternalDataSourceID <> value) Then

            m_LastExternalDataSourceID = value

        End If

    End Function

    ''' <summary>
    ''' modelNumber counts model columns only, starting at 1. If the requested model does not exist,
    ''' the result is "".
    ''' </summary>
    Public ReadOnly Property ModelBreadboardFileName(Optional ByVal modelNumber As Integer = 0, _
                                                     Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get

            ModelBreadboardFileName = ""

            If (Me.Deploy_ColumnsLoaded = True) Then

                ' Zero or a negative number selects the last model. For example, with three model
                ' columns, 0 becomes 3, and the loop returns the third model column it meets.
                If (modelNumber <= 0) Then modelNumber = Me.NumberOfModels(connection)

                For Each productionColumn As clsDPProductionColumn In m_Columns

                    If (productionColumn.IsModel = True) Then
                        ' Counts down once for each model column, so the column that brings the
                        ' count to 0 is the requested one.
                        modelNumber -= 1

                        If (modelNumber = 0) Then
                            Return productionColumn.CSWBreadboardFileName
                        End If

                    End If

                Next

            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Public Function SetName(ByVal value As String, _
                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        SetName = True

        If (m_Name <> value) Then

            m_Name = value

        End If

    End Function

    ''' <summary>
    ''' Uses the same IsInputColumn filter as InputColumns and CopyInputArrayToColumns, so this
    ''' count is the exact input array length those methods require.
    ''' </summary>
    Public ReadOnly Property NumberOfInputs(Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get

            NumberOfInputs = 0

            If (Me.Deploy_ColumnsLoaded = True) Then

                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.IsInputColumn(inputGroup) = True) Then
                        NumberOfInputs += 1
                    End If
                Next

            End If

        End Get
    End Property

    Public ReadOnly Property NumberOfModels(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get

            NumberOfModels = 0

            If (Me.Deploy_ColumnsLoaded = True) Then

                For Each productionColumn As clsDPProductionColumn In m_Columns

                    If (productionColumn.IsModel = True) Then
                        NumberOfModels += 1
                    End If

                Next

            End If

        End Get
    End Property

    ''' <summary>
    ''' Uses the same IsOutputColumn filter as OutputColumns, so the two always agree on the number
    ''' of outputs.
    ''' </summary>
    Public ReadOnly Property NumberOfOutputs(Optional ByVal outputGroup As OutputColumnGroupEnum = Nothing, Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                             Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get

            NumberOfOutputs = 0

            If (Me.Deploy_ColumnsLoaded = True) Then

                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.IsOutputColumn(outputGroup, inputGroup, connection) = True) Then
                        NumberOfOutputs += 1
                    End If
                Next

            End If

        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh list in m_Columns order on every call. CopyColumnsToOutputArray relies on
    ''' this order when it fills positions in the output array.
    ''' </summary>
    Public ReadOnly Property OutputColumns(Optional ByVal outputGroup As OutputColumnGroupEnum = Nothing, Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get
            Dim outputs As List(Of clsDPProductionColumn)

            If (Me.Deploy_ColumnsLoaded = True) Then

                outputs = New List(Of clsDPProductionColumn)

                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.IsOutputColumn(outputGroup, inputGroup, connection) = True) Then
                        outputs.Add(productionColumn)
                    End If
                Next

                Return outputs

            Else
                Return Nothing
            End If

        End Get
    End Property

    Public ReadOnly Property SourceModelID() As Integer
        Get
            Return m_SourceModelID
        End Get
    End Property

    Public ReadOnly Property TemporalBuffer() As Object(,)
        Get
            Return m_TemporalBuffer
        End Get
    End Property

    Public ReadOnly Property TemporalBufferSize() As Integer
        Get
            Return m_TemporalBufferSize
        End Get
    End Property

    ''' <summary>
    ''' True only for WeightTypeEnum.ProjectWeights. Unset and ExperimentWeights both give False.
    ''' </summary>
    Public ReadOnly Property UsesProjectWeights() As Boolean
        Get
            Return (m_WeightType = WeightTypeEnum.ProjectWeights)
        End Get
    End Property

#End Region

#Region " Calculation Methods "

    ''' <summary>
    ''' Pushes the current column values into the history of earlier rows, dropping the oldest row.
    ''' It fails when the columns are not loaded, or when buffering is on but
    ''' InitializeProductionRun has not allocated the buffer.
    ''' </summary>
    Protected Function Buffer_Advance() As Boolean

        Buffer_Advance = True

        Try
            If (Me.m_Columns Is Nothing) Then
                Return False
            End If

            If (Me.m_TemporalBufferSize > 0) Then
                If (m_TemporalBuffer Is Nothing = True) Then
                    Return False
                End If

                ' Copies from the top row downward so that each row is read before it is
                ' overwritten. With a size of 2: row 2 takes row 1, row 1 takes row 0, and the old
                ' row 2 is lost.
                For n As Integer = m_TemporalBufferSize To 1 Step -1

                    For varNum As Integer = 0 To m_Columns.Count - 1
                        m_TemporalBuffer(n, varNum) = m_TemporalBuffer(n - 1, varNum)
                    Next

                Next

                ' After the shift, row 0 receives the values of the row that was just calculated.
                For varNum As Integer = 0 To m_Columns.Count - 1
                    m_TemporalBuffer(0, varNum) = m_Columns(varNum).Value
                Next

            End If
        Catch ex As Exception
            Buffer_Advance = False
        End Try

    End Function

    ''' <summary>
    ''' Allocates only when no buffer exists yet, so calling InitializeProductionRun again keeps the
    ''' history already collected. Returns False only when the columns are not loaded.
    ''' </summary>
    Protected Function Buffer_AllocateIfNew() As Boolean

        Buffer_AllocateIfNew = True

        If (Me.m_Columns Is Nothing) Then
            Return False
        End If

        If (Me.m_TemporalBufferSize > 0) Then
            If (m_TemporalBuffer Is Nothing = True) Then
                ' ReDim takes upper bounds, so a size of 3 gives rows 0 to 3, which is the current
                ' row plus three earlier ones.
                ReDim m_TemporalBuffer(m_TemporalBufferSize, m_Columns.Count)
            End If
        End If

    End Function

    ''' <summary>
    ''' Fills the input columns from inputArray in order. It fails without changes if the array
    ''' length differs from NumberOfInputs for the same group.
    ''' </summary>
    Protected Function CopyInputArrayToColumns(ByVal inputArray() As Object, _
                                               Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                               Optional ByRef errorMessage As String = "") As Boolean

        CopyInputArrayToColumns = True

        errorMessage = ""

        Try
            If (m_Columns Is Nothing = True) Then
                CopyInputArrayToColumns = False
                errorMessage = "Definition columns not loaded."
                Exit Try
            End If

            If (inputArray Is Nothing = True) Then
                CopyInputArrayToColumns = False
                errorMessage = "Input array missing."
                Exit Try
            End If

            ' An exact length match is required. For example, with 4 required inputs, an array of
            ' 5 values is rejected before any column is set.
            If (inputArray.Count <> Me.NumberOfInputs(inputGroup)) Then
                CopyInputArrayToColumns = False
                errorMessage = "Expecting " & Me.NumberOfInputs(inputGroup) & " inputs, received " & inputArray.Count & "."
                Exit Try
            End If

            ' Walks the array from its lower bound, moving forward one position only when a column
            ' is an input. Non-input columns take no array slot.
            Dim inputArrayPos As Integer = LBound(inputArray)

            For Each productionColumn As clsDPProductionColumn In m_Columns
                If (productionColumn.IsInputColumn(inputGroup) = True) Then

                    ' Stops at the first Nothing or at a value the column rejects. Columns earlier
                    ' in the list keep the values they have already been given.
                    If (inputArray(inputArrayPos) Is Nothing) Then
                        CopyInputArrayToColumns = False
                        errorMessage = "Could set value of " & productionColumn.Name & " to Nothing."
                        Exit For
                    End If

                    If (productionColumn.SetValue(inputArray(inputArrayPos)) = False) Then
                        CopyInputArrayToColumns = False
                        errorMessage = "Could set value of " & productionColumn.Name & " to " & inputArray(inputArrayPos) & "."
                        Exit For
                    End If

                    inputArrayPos += 1

                End If
            Next

        Catch ex As Exception
            CopyInputArrayToColumns = False
            errorMessage = "Exception while copying inputs: " & ex.Message
        End Try

        GenerateFailMessage(CopyInputArrayToColumns, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

    End Function

    ''' <summary>
    ''' Copies output column values into outputArray in OutputColumns order. The caller's array is
    ''' reused when its length already matches, and replaced with a zero-based array when it does
    ''' not.
    ''' </summary>
    Protected Function CopyColumnsToOutputArray(ByRef outputArray() As Object, _
                                                Optional ByVal outputGroup As OutputColumnGroupEnum = Nothing, _
                                                Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                                Optional ByRef errorMessage As String = "") As Boolean

        CopyColumnsToOutputArray = True

        errorMessage = ""

        Try
            Dim outputs As List(Of clsDPProductionColumn) = Me.OutputColumns(outputGroup, inputGroup)
            If (outputs Is Nothing) Then
                CopyColumnsToOutputArray = False
                errorMessage = "Output list not available."
                Exit Try
            End If

            If (outputs.Count = 0) Then
                CopyColumnsToOutputArray = False
                errorMessage = "No outputs in requested output group."
                Exit Try
            End If

            ' A Nothing array, or one of the wrong length, is reallocated with upper bound
            ' outputs.Count - 1. For example, 3 outputs give indexes 0 to 2.
            If (outputArray Is Nothing = True) OrElse (outputArray.Count <> outputs.Count) Then
                ReDim outputArray(outputs.Count - 1)
            End If

            Dim outputPos As Integer = 0

            ' The output list is rebuilt here, so the loop follows the same filter and order as
            ' the count checked above.
            For Each productionColumn As clsDPProductionColumn In Me.OutputColumns(outputGroup, inputGroup)
                outputArray(outputPos) = productionColumn.Value
                outputPos += 1
            Next

        Catch ex As Exception
            CopyColumnsToOutputArray = False
            errorMessage = "Exception while copying outputs: " & ex.Message
        End Try

        GenerateFailMessage(CopyColumnsToOutputArray, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    End Function

    ''' <summary>
    ''' Decides whether this definition may still be used, based on the deployment level and date
    ''' from the version key and on the creation date. Invalid objects always count as expired.
    ''' </summary>
    Public Function HasExpired() As Boolean

        If (Not m_IsValid) Then
            Return True
        End If

        If (m_DeploymentLevelOfSourceFile = DeploymentLevelEnum.DeploymentLicensed) Then
            Return False
        End If

        ' Calculate base time
        Dim expiryTime As Date = m_DeploymentDate
        ' The lifetime starts at the later of the deployment date and the creation date.
        If (m_CreationDate > expiryTime) Then expiryTime = m_CreationDate

        ' Deny negative deploy times
        If (expiryTime > Now) Then
            Return False
        End If

        ' The default lifetime covers InfinityExport, InfinityEvaluation and Unset alike. Only
        ' InfinityLicensed gets the longer limit.
        Dim lifetimeInHours As Integer = clsDPProductionDefinition.TIMEBOMB_INFINITYEVAL_IN_HOURS
        If (m_DeploymentLevelOfSourceFile = DeploymentLevelEnum.InfinityLicensed) Then
            lifetimeInHours = clsDPProductionDefinition.TIMEBOMB_NODEPLOY_IN_HOURS
        End If

        ' The comparison is strictly greater than. For example, an InfinityEvaluation file whose
        ' base time is 30 hours ago is expired (30 > 24), while an InfinityLicensed file with the
        ' same base time is not (30 <= 72).
        Return (Now.Subtract(expiryTime).TotalHours > lifetimeInHours)

    End Function

    ''' <summary>
    ''' Must run before the first RunProductionRowFromInputArray whenever the buffer size is above
    ''' zero, because Buffer_Advance fails while the buffer is still Nothing.
    ''' </summary>
    Public Function InitializeProductionRun(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                            Optional ByRef errorMessage As String = "") As Boolean

        InitializeProductionRun = True

        errorMessage = ""

        If (m_Columns Is Nothing = False) Then

            ' Only allocate buffer if needed for temporal bundles
            If (Me.Buffer_AllocateIfNew() = False) Then
                InitializeProductionRun = False
                errorMessage = "Buffer_AllocateIfNew failed."
            End If

            ' Initialize column calculation
            If (InitializeProductionRun = True) Then
                ' Columns are initialized in list order, and the loop stops at the first failure.
                ' That column's message is returned with its name in front.
                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.RunProduction_Initialize(connection, errorMessage) = False) Then
                        InitializeProductionRun = False
                        errorMessage = productionColumn.Name & " initialize failed: " & errorMessage
                        Exit For
                    End If
                Next
            End If

        Else
            InitializeProductionRun = False
            errorMessage = "Could not load columns."
        End If

        GenerateFailMessage(InitializeProductionRun, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

    End Function

    ''' <summary>
    ''' Calculates every column from the values they currently hold, in list order, and stops at the
    ''' first column that fails. It does not report through GenerateFailMessage itself, because its
    ''' caller does that.
    ''' </summary>
    Protected Function RunProductionRowForCurrentValues(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                        Optional ByRef errorMessage As String = "") As Boolean

        RunProductionRowForCurrentValues = True

        errorMessage = ""

        Try

            If (m_Columns Is Nothing = False) Then

                For Each productionColumn As clsDPProductionColumn In m_Columns
                    If (productionColumn.RunProductionRow(connection) = False) Then
                        RunProductionRowForCurrentValues = False
                        errorMessage = "Production row failed."
                        Exit For
                    End If
                Next

            Else
                RunProductionRowForCurrentValues = False
                errorMessage = "Columns not defined."
            End If

        Catch ex As Exception
            RunProductionRowForCurrentValues = False
            errorMessage = "Exception during calculation: " & ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Runs one row through four steps, each of which runs only if the previous step succeeded:
    ''' copy inputs in, calculate, copy outputs out, then advance the buffer. The error text comes
    ''' from whichever step failed first.
    ''' </summary>
    Public Function RunProductionRowFromInputArray(ByVal inputArray() As Object, _
                                                   ByRef outputArray() As Object, _
                                                   Optional ByVal inputGroup As InputColumnGroupEnum = Nothing, _
                                                   Optional ByVal outputGroup As OutputColumnGroupEnum = Nothing, _
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                   Optional ByRef errorMessage As String = "") As Boolean

        RunProductionRowFromInputArray = True

        errorMessage = ""

        If (m_IsValid = True) AndAlso (m_Columns Is Nothing = False) Then

            ' inputGroup is passed to both the input copy and the output copy, because
            ' IsOutputColumn also takes the input grouping into account.
            If (Me.CopyInputArrayToColumns(inputArray, inputGroup, errorMessage) = False) Then
                RunProductionRowFromInputArray = False
            ElseIf (Me.RunProductionRowForCurrentValues(connection, errorMessage) = False) Then
                RunProductionRowFromInputArray = False
            ElseIf (Me.CopyColumnsToOutputArray(outputArray, outputGroup, inputGroup, errorMessage) = False) Then
                RunProductionRowFromInputArray = False
            ElseIf (Me.Buffer_Advance() = False) Then
                RunProductionRowFromInputArray = False
                errorMessage = "Could not advance production buffer."
            End If

        Else
            RunProductionRowFromInputArray = False
            errorMessage = "Definition not in valid state."
        End If

        ' The method name is passed as a literal string here, where the other methods pass the
        ' current method from reflection.
        GenerateFailMessage(RunProductionRowFromInputArray, "RunProductionRowFromInputArray", errorMessage, "")

    End Function

#End Region

#Region " XML methods "

    ''' <summary>
    ''' Returns the level read from the loaded file's version key, so a definition exported again
    ''' carries its level forward unchanged.
    ''' </summary>
    Public Function DeploymentLevel(ByVal forExportOnly As Boolean) As DeploymentLevelEnum
        Return m_DeploymentLevelOfSourceFile
    End Function

    ''' <summary>
    ''' Writes the definition node, then a version key built from that node's checksum, under a new
    ''' root element, and saves the document. A blank file name fails before anything is built.
    ''' </summary>
    Public Function ExportDefinitionToFile(ByVal fileName As String, ByVal forExportOnly As Boolean, _
                                           Optional ByRef errorMessage As String = "", _
                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ExportDefinitionToFile = True

        If (fileName = "") Then
            ExportDefinitionToFile = False
            errorMessage = "Filename missing."
        Else

            Dim defData As New XmlDocument
            ' The root element is attached to the document only after both child nodes have been
            ' added to it successfully.
            Dim rootNode As XmlElement = defData.CreateElement(XML_ROOTNODENAME)

            Dim checkSum As Integer = 0
            ' checkSum is filled by StoreDefinitionToXML and then bound into the version key. The
            ' definition node must therefore be complete before the key is built.
            If (Me.StoreDefinitionToXML(defData, rootNode, checkSum, connection) = False) Then
                ExportDefinitionToFile = False
                errorMessage = "Definition creation failed."
            ElseIf (Me.StoreVersionKeyToXML(defData, rootNode, checkSum, forExportOnly) = False) Then
                ExportDefinitionToFile = False
                errorMessage = "Version key creation failed."
            Else
                Try
                    ' XmlDocument.Save overwrites any existing file of the same name. Exceptions
                    ' thrown while saving are returned in errorMessage.
                    defData.AppendChild(rootNode)
                    defData.Save(fileName)
                Catch ex As Exception
                    ExportDefinitionToFile = False
                    errorMessage = "Error saving file: " & ex.Message
                End Try
            End If

        End If

        GenerateFailMessage(ExportDefinitionToFile, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

    End Function

    ''' <summary>
    ''' Loads the XML file, finds the root element, records the file's folder, and then loads the
    ''' definition and checks its version key. A version key that does not match is reported as
    ''' "Definition file altered."
    ''' </summary>
    Public Function LoadDefinitionFromFile(ByVal fileName As String, _
                                           Optional ByRef errorMessage As String = "", _
                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        LoadDefinitionFromFile = True

        If (fileName = "") Then
            LoadDefinitionFromFile = False
            errorMessage = "Filename missing."
        Else

            Dim defData As New XmlDocument
            ' With no resolver, the XML loader does not fetch external resources such as DTDs that
            ' the file refers to.
            defData.XmlResolver = Nothing

            Try
                defData.Load(fileName)
            Catch ex As Exception
                LoadDefinitionFromFile = False
                errorMessage = "Error loading file: " & ex.Message
            End Try

            If (LoadDefinitionFromFile = True) Then

                Dim rootNode As XmlElement = XML_GetChildNodeFromDocument(defData, XML_ROOTNODENAME)
                If (rootNode Is Nothing) Then
                    LoadDefinitionFromFile = False
                    errorMessage = "Root node not found."
                Else

                    ' The global definition path is set before the columns are built. When the
                    ' file name has no folder part, the current working directory is used instead.
                    g_DefinitionPath = FileSystem_ExtractFilePathFromFileName(fileName)
                    If (g_DefinitionPath = "") Then
                        g_DefinitionPath = System.IO.Directory.GetCurrentDirectory
                    End If

                    ' LoadDefinitionFromXML computes the checksum of the definition node as it was
                    ' read, and LoadVersionKeyFromXML then compares it with the value embedded in
                    ' the key.
                    Dim checkSum As Integer = 0
                    If (Me.LoadDefinitionFromXML(defData, rootNode, checkSum, connection) = False) Then
                        LoadDefinitionFromFile = False
                        errorMessage = "Could not load definition."
                    ElseIf (Me.LoadVersionKeyFromXML(defData, rootNode, checkSum, Nothing) = False) Then
                        LoadDefinitionFromFile = False
                        errorMessage = "Definition file altered."
                    End If

                End If

            End If

        End If

        GenerateFailMessage(LoadDefinitionFromFile, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

    End Function

    ''' <summary>
    ''' Rebuilds the name, buffer size, creation date, weight type and column list from the
    ''' definition node. On success, checkSum holds the checksum of the node's text. On failure,
    ''' checkSum stays 0.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As XmlDocument, ByRef rootNode As XmlNode, _
                                          Optional ByRef checkSum As Integer = 0, _
                                          Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        LoadDefinitionFromXML = True
        checkSum = 0

        Dim modelNode As XmlElement = Nothing

        Try
            If (xmlDocument Is Nothing = False) AndAlso (rootNode Is Nothing = False) Then

                ' initialize columns
                m_Columns = Nothing

                ' Only the first ProductionDefinition child is read. If none exists, the method
                ' fails with the columns reset to Nothing.
                modelNode = XML_GetChildNode(rootNode, XML_MODELNODENAME, 0)
                If (modelNode Is Nothing) Then
                    LoadDefinitionFromXML = False
                    Exit Try
                End If

                m_Name = XML_GetValueAsString(modelNode, s_Name, "")
                m_TemporalBufferSize = XML_GetValueAsInteger(modelNode, s_TemporalBufferSize, 0)
                m_CreationDate = XML_GetValueAsDate(modelNode, s_CreationDate, True)

                ' No range check is made here, so an out-of-range integer becomes an enum value
                ' that UsesProjectWeights treats as experiment weights.
                m_WeightType = CType(XML_GetValueAsInteger(modelNode, s_WeightType, 0), WeightTypeEnum)

                If (LoadDefinitionFromXML = True) Then
                    ' A definition with no Column children is treated as a failure.
                    Dim numColumns As Integer = XML_GetChildNodeNameCount(modelNode, "Column")

                    If (numColumns > 0) Then
                        m_Columns = New List(Of clsDPProductionColumn)

                        ' Every column node is visited even after one fails. Valid columns are
                        ' still added, so the list can be non-empty when the method returns False.
                        For n As Integer = 1 To numColumns

                            Dim childNode As XmlNode = XML_GetChildNode(modelNode, "Column", n)

                            If (childNode Is Nothing = False) Then

                                ' Each column is built from its own XML node and is handed this
                                ' definition as its owner.
                                Dim productionColumn As New clsDPProductionColumn(Me, xmlDocument, childNode, connection)
                                If (productionColumn.IsValid) Then
                                    m_Columns.Add(productionColumn)
                                Else
                                    LoadDefinitionFromXML = False
                                End If

                            Else
                                LoadDefinitionFromXML = False
                            End If
                        Next n
                    Else
                        ' Zero columns leaves m_Columns as an empty list rather than Nothing.
                        LoadDefinitionFromXML = False
                    End If
                End If

                If (LoadDefinitionFromXML = True) Then
                    ' InnerText joins the text of the node and all its descendants.
                    ' StoreDefinitionToXML computes the same value on export, and the version key
                    ' check depends on the two matching.
                    checkSum = ChecksumForString(modelNode.InnerText)
                End If
            Else
                LoadDefinitionFromXML = False
            End If
        Catch ex As Exception
            LoadDefinitionFromXML = False
        End Try

        GenerateFailMessage(LoadDefinitionFromXML, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    End Function

    ''' <summary>
    ''' Decrypts the VersionKey value with a key derived from the given checksum, and expects text
    ''' of the form checksum|level|date. It sets the deployment level and date only after the
    ''' embedded checksum matches.
    ''' </summary>
    Public Function LoadVersionKeyFromXML(ByRef xmlDocument As XmlDocument, ByRef rootNode As XmlNode, _
                                          ByVal checkSum As Integer, _
                                          Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        LoadVersionKeyFromXML = True

        Dim versionKeyNode As XmlElement = Nothing

        Try
            If (xmlDocument Is Nothing = False) AndAlso (rootNode Is Nothing = False) Then

                versionKeyNode = XML_GetChildNode(rootNode, XML_VERSIONKEYNODENAME, 0)
                If (versionKeyNode Is Nothing) Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                ' The key text is read as a value named VersionKey inside the VersionKey node,
                ' which is the same layout StoreVersionKeyToXML writes.
                Dim versionKeyText As String = XML_GetValueAsString(versionKeyNode, XML_VERSIONKEYNODENAME, "")

                If (versionKeyText = "") Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                ' The decryption key is the checksum's decimal text followed by a fixed suffix,
                ' which is the same construction StoreVersionKeyToXML uses to encrypt.
                Dim decodedVersionKeyText As String = Decrypt(versionKeyText, checkSum.ToString() & "VERSION-KEY-MASK-PLACEHOLDER")

                ' Splitting on '|' must give at least three parts. Any parts beyond the third are
                ' ignored.
                Dim versionKeySequence() As String = decodedVersionKeyText.Split("|"c)

                If (versionKeySequence.Count < 3) Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                Dim decodedChecksum As Integer = 0

                If (Integer.TryParse(versionKeySequence(0), NumberStyles.Any, CultureInfo.InvariantCulture, decodedChecksum) = False) Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                ' The embedded checksum must equal the checksum computed from the definition node.
                ' For example, a key that decodes to "12345|2|..." passes only when checkSum is
                ' 12345, and then sets the level to InfinityEvaluation.
                If (decodedChecksum <> checkSum) Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                ' The level is parsed with the invariant culture and written straight into the
                ' enum field. Text that cannot be parsed fails the whole check.
                If (Integer.TryParse(versionKeySequence(1), NumberStyles.Any, CultureInfo.InvariantCulture, m_DeploymentLevelOfSourceFile) = False) Then
                    LoadVersionKeyFromXML = False
                    Exit Try
                End If

                ' A date that cannot be parsed throws, and the Catch block turns that into a
                ' failed check.
                m_DeploymentDate = Convert.ToDateTime(versionKeySequence(2), CultureInfo.InvariantCulture)

            Else
                LoadVersionKeyFromXML = False
            End If
        Catch ex As Exception
            LoadVersionKeyFromXML = False
        End Try

        GenerateFailMessage(LoadVersionKeyFromXML, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    End Function

    ''' <summary>
    ''' Builds the ProductionDefinition node from the fields and each column's own XML. It computes
    ''' the node's checksum and then attaches the node to parentNode. It fails when the columns are
    ''' not loaded.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As XmlDocument, ByRef parentNode As XmlNode, _
                                         Optional ByRef checkSum As Integer = 0, _
                                         Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        StoreDefinitionToXML = True

        Try
            If (xmlDocument Is Nothing = False) AndAlso (parentNode Is Nothing = False) Then
                If (m_Columns Is Nothing = False) Then

                    'Create ProductionDefinition node
                    Dim modelNode As XmlNode = XML_CreateNewNode(xmlDocument, XML_MODELNODENAME)
                    ' The definition format version is written as a literal 1, which matches
                    ' XMLDefinitionFileVersion_Current.
                    XML_SetValue(xmlDocument, modelNode, s_XML_DefinitionVersion, 1L)
                    XML_SetValue(xmlDocument, modelNode, s_Name, m_Name)
                    ' Integer and enum fields are converted to Long before they are written.
                    ' LoadDefinitionFromXML reads them back as integers.
                    XML_SetValue(xmlDocument, modelNode, s_TemporalBufferSize, CLng(m_TemporalBufferSize))
                    XML_SetValue(xmlDocument, modelNode, s_CreationDate, m_CreationDate)

                    XML_SetValue(xmlDocument, modelNode, s_WeightType, CLng(m_WeightType))

                    ' Columns append their nodes in list order, which preserves the input and
                    ' output order on reload.
                    For Each productionColumn In m_Columns
                        If (productionColumn.StoreDefinitionToXML(xmlDocument, modelNode, connection) = False) Then
                            StoreDefinitionToXML = False
                            Exit For
                        End If
                    Next

                    ' The checksum is taken after every column has been added but before the node
                    ' is attached. It therefore covers exactly the text that LoadDefinitionFromXML
                    ' will checksum from the same node.
                    checkSum = ChecksumForString(modelNode.InnerText)

                    ' The node is attached even when a column failed, but the method still returns
                    ' False, so ExportDefinitionToFile does not save the file.
                    XML_AppendNode(parentNode, modelNode)

                Else
                    StoreDefinitionToXML = False
                End If
            Else
                StoreDefinitionToXML = False
            End If
        Catch ex As Exception
            StoreDefinitionToXML = False
        End Try

        GenerateFailMessage(StoreDefinitionToXML, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    End Function

    ''' <summary>
    ''' Builds the checksum|level|date text, encrypts it with a key derived from the checksum, and
    ''' appends it to parentNode as a VersionKey node.
    ''' </summary>
    Public Function StoreVersionKeyToXML(ByRef xmlDocument As XmlDocument, ByRef parentNode As XmlNode, _
                                         ByVal checkSum As Integer, _
                                         ByVal forExportOnly As Boolean) As Boolean

        StoreVersionKeyToXML = True

        Dim versionKeyValue As String
        Dim versionKeyDecoded As String

        Try

            ' The order of the parts here must match the indexes LoadVersionKeyFromXML reads: 0 is
            ' the checksum, 1 is the level, and 2 is the date.
            versionKeyDecoded = ""
            versionKeyDecoded &= checkSum.ToString()
            versionKeyDecoded &= "|" & CInt(Me.DeploymentLevel(forExportOnly)).ToString()
            ' The date stored is the moment of export. After a reload it becomes m_DeploymentDate,
            ' so an InfinityEvaluation file exported at time T is reported expired once more than
            ' 24 hours have passed since T, unless its creation date is later than T.
            versionKeyDecoded &= "|" & Now.ToString(XML_DATEFORMAT, CultureInfo.InvariantCulture)

            ' This uses the same key construction that LoadVersionKeyFromXML uses to decrypt, so
            ' both sides must be given the same checksum.
            versionKeyValue = Encrypt(versionKeyDecoded, checkSum.ToString() & "VERSION-KEY-MASK-PLACEHOLDER")

            'Create version key node
            Dim keyNode As XmlNode = XML_CreateNewNode(xmlDocument, XML_VERSIONKEYNODENAME)
            ' The encrypted text is stored as a value named VersionKey inside the VersionKey node,
            ' matching what LoadVersionKeyFromXML reads.
            XML_SetValue(xmlDocument, keyNode, XML_VERSIONKEYNODENAME, versionKeyValue)

            'Add to tree
            XML_AppendNode(parentNode, keyNode)
        Catch ex As Exception
            StoreVersionKeyToXML = False
        End Try

        GenerateFailMessage(StoreVersionKeyToXML, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    End Function

#End Region

End Class
