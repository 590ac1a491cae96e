Option Explicit On
Imports System.Xml
Imports System.Globalization

''' <summary>
''' Production definition: an ordered list of production columns built either from a trained model
''' or from an exported XML file. The definition stores itself in the ProductionDefinitions table.
''' It runs one production row at a time by copying inputs into the columns, computing them, copying
''' results out and advancing a history buffer.
''' </summary>
Friend Class clsDPProductionDefinition
    Inherits clsDPObject

    ' This class stores the structural data for a production definition.

    Public Enum InputColumnGroupEnum
        RequiredInputsOnly
        ProjectInputsOnly
        OriginalFileColumns
    End Enum

    ''' <summary>
    ''' Output selection handed to each column's IsOutputColumn; FinalOutputsOnly is the default for
    ''' counting, listing and copying outputs, and OutputQuery uses it whenever it filters to
    ''' outputs.
    ''' </summary>
    Public Enum OutputColumnGroupEnum
        FinalOutputsOnly
        FinalOutputsAndModelOutputs
        AllCalculatedValues
        AdjustedInputsAndCalculatedValues
        AllInputAndOutputValues
    End Enum

    ''' <summary>
    ''' Written as an integer into the exported version key and read back into
    ''' m_DeploymentLevelOfSourceFile; HasExpired treats DeploymentLicensed as never expiring,
    ''' InfinityLicensed as a 72-hour limit and every other value, Unset included, as a 24-hour
    ''' limit.
    ''' </summary>
    Public Enum DeploymentLevelEnum
        Unset = 0
        InfinityExport
        InfinityEvaluation
        InfinityLicensed
        DeploymentLicensed
    End Enum

    ''' <summary>
    ''' Chosen by the useProjectWeights flag of the model constructor; stored as its integer value
    ''' both in the table and in the XML file, and UsesProjectWeights is True only for
    ''' ProjectWeights.
    ''' </summary>
    Public Enum WeightTypeEnum
        Unset = 0
        ExperimentWeights
        ProjectWeights
    End Enum

    Public Enum XMLDefinitionFileVersionEnum
        Unset = 0
        InitialRelease
        OnePastEnd
    End Enum

    ''' <summary>
    ''' Written as a number under the DefinitionVersion element of each exported model node.
    ''' </summary>
    Public Const XMLDefinitionFileVersion_Current As XMLDefinitionFileVersionEnum = _
        XMLDefinitionFileVersionEnum.InitialRelease

    Public Const Object_ClassNameConst As String = "clsDPProductionDefinition"
    Public Const Object_ClassFriendlyNameConst As String = "Production Definition"
    ''' <summary>
    ''' Table name shared by storage, unique-name generation and every shared query builder at the
    ''' end of the class.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "ProductionDefinitions"

    ''' <summary>
    ''' Root element name: ExportDefinitionToFile creates it, and LoadDefinitionFromFile refuses a
    ''' document in which it cannot be found.
    ''' </summary>
    Public Const XML_ROOTNODENAME As String = "NeuroSolutioselraDor"
    ''' <summary>
    ''' Element holding the definition properties and its Column children; its InnerText is what the
    ''' checksum is computed over, both on export and on load.
    ''' </summary>
    Public Const XML_MODELNODENAME As String = "ProductionDefinition"
    ''' <summary>
    ''' Used twice: as the name of the node holding the key and as the name of the value written
    ''' inside that node.
    ''' </summary>
    Public Const XML_VERSIONKEYNODENAME As String = "VersionKey"
    ''' <summary>
    ''' Format of the export time inside the version key: four-digit year and a 12-hour clock with
    ''' an AM/PM designator, written with the invariant culture so the same culture can parse it
    ''' back on load.
    ''' </summary>
    Public Const XML_DATEFORMAT As String = "yyyy-MM-dd hh:mm:ss tt"

    ''' <summary>
    ''' Hours HasExpired allows past the base date for any source level other than
    ''' DeploymentLicensed and InfinityLicensed.
    ''' </summary>
    Public Const TIMEBOMB_INFINITYEVAL_IN_HOURS As Integer = 24
    ''' <summary>
    ''' Hours HasExpired allows past the base date when the source file's level is InfinityLicensed.
    ''' </summary>
    Public Const TIMEBOMB_NODEPLOY_IN_HOURS As Integer = 72

    ' Basic properties
    Protected m_Name As String
    ''' <summary>
    ''' Set from the model when columns are generated; LoadDefinitionFromXML does not read it from
    ''' the file.
    ''' </summary>
    Protected m_SourceProjectID As Integer
    Protected m_SourceModelID As Integer
    ''' <summary>
    ''' Largest temporal buffer size among the tasks whose columns were generated; when above 0 it
    ''' sets the history depth of m_TemporalBuffer, which gets size + 1 rows.
    ''' </summary>
    Protected m_TemporalBufferSize As Integer
    ''' <summary>
    ''' HasExpired compares it with m_DeploymentDate and counts from whichever is later.
    ''' </summary>
    Protected m_CreationDate As Date ' When was definition created (for timebomb)
    Protected m_WeightType As WeightTypeEnum
    ''' <summary>
    ''' Initialised from the source project's external data source and changed only through
    ''' SetLastExternalDataSourceID.
    ''' </summary>
    Protected m_LastExternalDataSourceID As Integer

    ' Columns
    Protected m_Columns As List(Of clsDPProductionColumn)

    '        A(0 to size, 0+inputs+outputs)
    '            temporal buffer advances from bottom to top
    '            time +0 is A(0,0), time -0 is A(1,0) [relative to current row]
    '            time +1 is A(-1,0), time -1 is A(2,0) [ + --> up, - --> down ]
    '            column 0 is ref column, 1 is year [inputs and outputs are assembled]
    '            holds the binary form of the values
    Protected m_TemporalBuffer(,) As Object = Nothing

    ' Storage for the deployment level of the source XML -- used in timebomb code
    Protected m_DeploymentLevelOfSourceFile As DeploymentLevelEnum
    ''' <summary>
    ''' Filled from the third field of the version key when a file is loaded, and reset to 1/1/1900
    ''' by Clear.
    ''' </summary>
    Protected m_DeploymentDate As DateTime ' Date of first deployment; used in timebomb code

    ' Used for external reads of the definition name
    Public Const s_Name As String = "Name"
    ''' <summary>
    ''' These names are also the database column names; Name, TemporalBufferSize, CreationDate and
    ''' WeightType double as the XML element names under the model node, while the project, model
    ''' and data source IDs exist only in the table.
    ''' </summary>
    Public Const s_SourceProjectID As String = "SourceProjectID"
    Public Const s_SourceModelID As String = "SourceModelID"
    Public Const s_TemporalBufferSize As String = "TemporalBufferSize"
    Public Const s_CreationDate As String = "CreationDate"
    Public Const s_WeightType As String = "WeightType"
    Public Const s_LastExternalDataSourceID As String = "LastExternalDataSourceID"

    ' XML version key
    Public Const s_XML_VersionKey As String = XML_VERSIONKEYNODENAME
    ''' <summary>
    ''' Element that receives the current file version number when the model node is written.
    ''' </summary>
    Public Const s_XML_DefinitionVersion As String = "DefinitionVersion"

    ''' <summary>
    ''' Builds an empty definition; nothing is read or stored until a later call does it.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)

        ' De novo production definition
        ' Nothing to do ...
    End Sub

    ''' <summary>
    ''' Rebuilds a stored definition from the current record through the base Storage_Reload;
    ''' columns are not read here but on first use through Storage_LoadColumns, since m_Columns
    ''' starts as Nothing.
    ''' </summary>
    Public Sub New(dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        ' For use in Class_Save etc
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Creates and stores a new definition from a model. It names the definition, records its
    ''' source and creation time, and stores the record. Only if Storage_Add succeeds does it
    ''' generate the columns; m_IsValid then reflects whether generation worked.
    ''' </summary>
    Public Sub New(model As clsDPModel, _
                   Optional useProjectWeights As Boolean = True, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        ' De novo production definition from model
        Dim baseName As String
        Dim newDefinitionName As String
        Dim message As String

        ' Example: project "Sales" and LocalModelNumber 3 give "Sales Model" with project weights
        ' and "Sales Model #3 (Experiment Weights)" with experiment weights;
        ' Database_GenerateUniqueName then makes the name unique within the table's Name column.
        baseName = model.ProjectName(connection) & " Model"
        If Not useProjectWeights Then
            baseName = baseName & " #" & CStr(model.LocalModelNumber) & " (Experiment Weights)"
        End If
        newDefinitionName = Database_GenerateUniqueName(baseName, Storage_TableNameConst, clsDPProductionDefinition.s_Name, "", "", "", "", connection)

        message = ""     ' To clear errors

        m_Name = newDefinitionName
        m_SourceProjectID = model.ProjectID
        m_SourceModelID = CInt(model.ID)
        m_LastExternalDataSourceID = model.ProjectExternalDataSourceID(connection)
        m_TemporalBufferSize = 0

        ' The creation time comes from the database clock, and HasExpired later measures it
        ' against the local Now.
        m_CreationDate = g_DBAccess.GetDatabaseTime(connection, False)
        If useProjectWeights Then
            m_WeightType = WeightTypeEnum.ProjectWeights
        Else
            m_WeightType = WeightTypeEnum.ExperimentWeights
        End If

        ' Add to storage so we can make columns from tasks etc
        If Storage_Add(connection) Then
            ' The fresh empty list also counts as loaded, so Storage_LoadColumns will not query
            ' the database for this new definition while columns are being generated into it.
            m_Columns = New List(Of clsDPProductionColumn)
            m_IsValid = GenerateColumnsForModel(model, useProjectWeights, connection, message)
        End If

        GenerateFailMessage(m_IsValid, System.Reflection.MethodInfo.GetCurrentMethod(), message)

    End Sub

    ''' <summary>
    ''' Creates a definition from an exported XML file. LoadDefinitionFromFile stores a new record
    ''' before it reads the columns and before it checks the version key. A failure at any step can
    ''' therefore leave a stored record behind, which is removed here.
    ''' </summary>
    Public Sub New(fileName As String, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                   Optional ByRef errorMessage As String = "")
        MyBase.New(False)

        ' Production definition from a definition file; a refused file leaves nothing stored
        If (Not LoadDefinitionFromFile(fileName, errorMessage, connection)) Then
            m_IsValid = False
            ' A non-zero m_ID means loading already stored a record, so it is deleted again; with
            ' m_ID 0 nothing was written.
            If m_ID <> 0 Then Storage_Delete("", connection, Nothing)
        End If

        GenerateFailMessage(m_IsValid, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)

    End Sub

    ''' <summary>
    ''' Resets the stored properties to their empty values; 1/1/1900 is the empty date, the same
    ''' default the table verification gives CreationDate, and a Nothing column list makes the next
    ''' access reload from the database.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        ' Clear the object contents

        Clear = Clear_Object()

        m_Name = ""
        m_SourceProjectID = 0
        m_SourceModelID = 0
        m_TemporalBufferSize = 0
        m_LastExternalDataSourceID = 0
        m_Columns = Nothing
        m_TemporalBuffer = Nothing
        m_CreationDate = #1/1/1900#
        m_DeploymentLevelOfSourceFile = DeploymentLevelEnum.Unset
        m_DeploymentDate = #1/1/1900#
    End Function

    ''' <summary>
    ''' Releases every column even after one fails, then the base object; the result is False if any
    ''' release failed or an exception was thrown.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim returnCode As Boolean = True

        Try
            If m_Columns IsNot Nothing Then
                For Each Column As clsDPProductionColumn In m_Columns
                    If (Not Column.ReleaseResources()) Then returnCode = False
                Next
                m_Columns = Nothing
            End If
            m_TemporalBuffer = Nothing

            If (Not MyBase.ReleaseResources()) Then returnCode = False
        Catch ex As Exception
            returnCode = False
        End Try

        Return returnCode
    End Function

    Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionDefinition
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' Uses ReportString, prefixed with the class label only when includeTypeForEmail is set;
    ''' useShortName and includeParents do not change the text.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, _
                                                                        Optional includeTypeForEmail As Boolean = False, _
                                                                        Optional includeParents As Boolean = False) As String
        Get
            ' Return an appropriate name

            Object_MessageSourceText = ReportString
            If includeTypeForEmail Then
                Object_MessageSourceText = "Production Definition: " & Object_MessageSourceText
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the record number when the name is empty; for example m_ID 12 gives
    ''' "Production Definition #12".
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' Give a useful text descriptor
            If m_Name <> "" Then
                ReportString = m_Name
            Else
                ReportString = "Production Definition #" & CStr(m_ID)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Scans the whole list without stopping, so with several matches the last one wins; returns -1
    ''' when nothing matches or the columns are not loaded, and does not load them itself.
    ''' </summary>
    Public ReadOnly Property ColumnIndexForExperimentColumnID(experimentColumnID As Integer) As Integer
        Get
            ColumnIndexForExperimentColumnID = -1
            If m_Columns IsNot Nothing Then
                For Each testColumn As clsDPProductionColumn In m_Columns
                    If testColumn.ExperimentColumnID = experimentColumnID Then ColumnIndexForExperimentColumnID = testColumn.ColumnIndex
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same full scan keyed on the project column ID; -1 when no column matches or the columns are
    ''' not loaded.
    ''' </summary>
    Public ReadOnly Property ColumnIndexForProjectColumnID(projectColumnID As Integer) As Integer
        Get
            ColumnIndexForProjectColumnID = -1
            If m_Columns IsNot Nothing Then
                For Each testColumn As clsDPProductionColumn In m_Columns
                    If testColumn.ProjectColumnID = projectColumnID Then ColumnIndexForProjectColumnID = testColumn.ColumnIndex
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Loads the columns on demand and returns the cached list itself rather than a copy, so a
    ''' caller that changes the list changes this definition; Nothing when loading fails.
    ''' </summary>
    Public ReadOnly Property Columns(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get
            ' Accessor -- attaches to db if necessary

            If Storage_LoadColumns(connection) Then
                Columns = m_Columns
            Else
                Columns = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Column indexes are 1-based, matching the ColumnIndex each column gets at creation
    ''' (m_Columns.Count + 1): index 1 reads m_Columns(0). Zero, negative or too-large indexes, or
    ''' unloaded columns, give an empty string.
    ''' </summary>
    Public ReadOnly Property ColumnEncodedValue(columnIndex As Integer, _
                                                Optional returnTrueValue As Boolean = True) As String
        Get
            If m_Columns IsNot Nothing AndAlso _
                columnIndex > 0 AndAlso _
                columnIndex <= m_Columns.Count Then

                ColumnEncodedValue = m_Columns(columnIndex - 1).EncodedValue(returnTrueValue)
            Else
                ColumnEncodedValue = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same 1-based bounds as ColumnEncodedValue; an out-of-range index or unloaded columns give
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ColumnValue(columnIndex As Integer) As Object
        Get
            If m_Columns IsNot Nothing AndAlso _
                columnIndex > 0 AndAlso _
                columnIndex <= m_Columns.Count Then

                ColumnValue = m_Columns(columnIndex - 1).Value
            Else
                ColumnValue = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False for a bad index or when the column refuses the value; does not load the
    ''' columns first.
    ''' </summary>
    Public Function SetColumnValue(columnIndex As Integer, _
                                   value As Object) As Boolean
        Dim returnCode As Boolean

        returnCode = True

        If m_Columns IsNot Nothing AndAlso _
            columnIndex > 0 AndAlso _
            columnIndex <= m_Columns.Count Then

            returnCode = m_Columns(columnIndex - 1).SetValue(value)
        Else
            returnCode = False
        End If

        SetColumnValue = returnCode
    End Function

    ''' <summary>
    ''' Same 1-based bounds; returns False for a bad index, otherwise whatever the column's
    ''' SetValueToNull returns.
    ''' </summary>
    Public Function SetColumnValueToNull(columnIndex As Integer) As Boolean
        Dim returnCode As Boolean

        returnCode = True

        If m_Columns IsNot Nothing AndAlso _
            columnIndex > 0 AndAlso _
            columnIndex <= m_Columns.Count Then

            returnCode = m_Columns(columnIndex - 1).SetValueToNull()
        Else
            returnCode = False
        End If

        SetColumnValueToNull = returnCode
    End Function

    ''' <summary>
    ''' Loads the columns if needed and stops at the first column whose Name equals the given text;
    ''' False when loading fails or nothing matches.
    ''' </summary>
    Public ReadOnly Property HasColumnName(name As String, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' Determine if definition includes a given column name
            HasColumnName = False
            If Storage_LoadColumns(connection) Then
                For Each testColumn As clsDPProductionColumn In m_Columns
                    If testColumn.Name = name Then
                        HasColumnName = True
                        Exit For
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a new filtered list on every call, in definition order; that order is the order
    ''' CopyInputArrayToColumns expects input array elements in.
    ''' </summary>
    Public ReadOnly Property InputColumns(Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                          Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get
            If Storage_LoadColumns(connection) Then
                InputColumns = New List(Of clsDPProductionColumn)
                For Each declaredColumn As clsDPProductionColumn In m_Columns
                    If declaredColumn.IsInputColumn(inputGroup) Then InputColumns.Add(declaredColumn)
                Next declaredColumn
            Else
                InputColumns = Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property LastExternalDataSourceID As Integer
        Get
            LastExternalDataSourceID = m_LastExternalDataSourceID
        End Get
    End Property

    ''' <summary>
    ''' HandleChange runs only when the value actually differs, so setting the current value returns
    ''' True without touching storage.
    ''' </summary>
    Public Function SetLastExternalDataSourceID(value As Integer, _
                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnCode As Boolean

        ' Return value
        returnCode = True

        ' Set the value
        If m_LastExternalDataSourceID <> value Then
            m_LastExternalDataSourceID = value
            returnCode = HandleChange(connection)
        End If

        SetLastExternalDataSourceID = returnCode
    End Function

    ''' <summary>
    ''' Counts model columns in list order. A modelNumber of 0 or less selects the last model: with
    ''' three models it becomes 3 and the third IsModel column answers. Asking for 2 stops at the
    ''' second. A number above the model count never reaches 0 and returns an empty string.
    ''' </summary>
    Public ReadOnly Property ModelBreadboardFileName(Optional modelNumber As Integer = 0, _
                                                     Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' Count down on models until we get to the requested one
            ModelBreadboardFileName = ""
            If Storage_LoadColumns(connection) Then
                If modelNumber <= 0 Then modelNumber = NumberOfModels(connection)
                For Each entry As clsDPProductionColumn In m_Columns
                    If entry.IsModel Then
                        modelNumber -= 1
                        If modelNumber = 0 Then
                            ' Found it
                            ModelBreadboardFileName = entry.CSWBreadboardFileName
                            Exit For
                        End If
                    End If
                Next
            End If
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Name = m_Name
        End Get
    End Property

    ''' <summary>
    ''' Like SetLastExternalDataSourceID, only a changed name reaches HandleChange; no uniqueness
    ''' check is made here, unlike the generated names.
    ''' </summary>
    Public Function SetName(value As String, _
                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnCode As Boolean

        ' Return value
        returnCode = True

        ' Set the value
        If m_Name <> value Then
            m_Name = value
            returnCode = HandleChange(connection)
        End If

        SetName = returnCode
    End Function

    ''' <summary>
    ''' Counts the columns InputColumns returns for the same group; CopyInputArrayToColumns requires
    ''' the input array length to equal this number.
    ''' </summary>
    Public ReadOnly Property NumberOfInputs(Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                            Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            NumberOfInputs = 0
            If Storage_LoadColumns(connection) Then
                For Each editColumn As clsDPProductionColumn In m_Columns
                    If editColumn.IsInputColumn(inputGroup) Then NumberOfInputs += 1
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts IsModel columns; ModelBreadboardFileName uses it to resolve a model number of 0 or
    ''' less.
    ''' </summary>
    Public ReadOnly Property NumberOfModels(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            NumberOfModels = 0
            If Storage_LoadColumns(connection) Then
                For Each editColumn As clsDPProductionColumn In m_Columns
                    If editColumn.IsModel Then NumberOfModels += 1
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts the columns OutputColumns returns for the same groups; the input group is passed
    ''' along because IsOutputColumn takes it as well.
    ''' </summary>
    Public ReadOnly Property NumberOfOutputs(Optional outputGroup As OutputColumnGroupEnum = OutputColumnGroupEnum.FinalOutputsOnly, _
                                             Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                             Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            NumberOfOutputs = 0
            If Storage_LoadColumns(connection) Then
                For Each editColumn As clsDPProductionColumn In m_Columns
                    If editColumn.IsOutputColumn(outputGroup, inputGroup, connection) Then NumberOfOutputs += 1
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' New list in definition order on each call; CopyColumnsToOutputArray fills its array in
    ''' exactly this order.
    ''' </summary>
    Public ReadOnly Property OutputColumns(Optional outputGroup As OutputColumnGroupEnum = OutputColumnGroupEnum.FinalOutputsOnly, _
                                           Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                           Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProductionColumn)
        Get
            If Storage_LoadColumns(connection) Then
                OutputColumns = New List(Of clsDPProductionColumn)
                For Each declaredColumn As clsDPProductionColumn In m_Columns
                    If declaredColumn.IsOutputColumn(outputGroup, inputGroup, connection) Then OutputColumns.Add(declaredColumn)
                Next declaredColumn
            Else
                OutputColumns = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a bracketed column list followed by the output table name. Example: columns A and B
    ''' give "SELECT [A],[B] FROM " plus the table name. Ignored and Unused columns are left out in
    ''' every case. The result is empty when columns cannot load, or when no output table is found
    ''' or created, or when its State is below 1.
    ''' </summary>
    Public ReadOnly Property OutputQuery(externalDataSourceID As Integer, _
                                         Optional includeNonOutputColumns As Boolean = True, _
                                         Optional createOutputTableIfNotFound As Boolean = True, _
                                         Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim queryString As String
            Dim outputTable As clsDPProductionOutput

            ' Gets ODBC query for this definition's outputs
            OutputQuery = ""
            If Storage_LoadColumns(connection) Then

                ' Construct the query
                queryString = ""
                For Each column As clsDPProductionColumn In m_Columns
                    ' With includeNonOutputColumns False only final outputs are listed, judged
                    ' with the required-input group and no connection.
                    If includeNonOutputColumns OrElse _
                        column.IsOutputColumn(OutputColumnGroupEnum.FinalOutputsOnly, InputColumnGroupEnum.RequiredInputsOnly, Nothing) Then
                        If column.Usage <> clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored AndAlso _
                            column.Usage <> clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Unused Then
                            If queryString <> "" Then queryString &= ","
                            queryString &= "[" & column.Name & "]"
                        End If
                    End If
                Next column
                queryString = "SELECT " & queryString & " FROM "

                ' Find the table
                outputTable = Me.OutputTableForExternalDataSource(externalDataSourceID, createOutputTableIfNotFound, connection)
                ' With createOutputTableIfNotFound True, which is the default, reading this
                ' property can create a new output record as a side effect.
                If (Not outputTable Is Nothing) AndAlso (outputTable.State >= 1) Then
                    queryString &= outputTable.OutputTableName
                Else
                    queryString = ""
                End If

                ' All done
                OutputQuery = queryString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Looks up the output record for this definition and data source. A new one is created only
    ''' when createIfNotFound is set, and a newly created record that reports itself invalid is
    ''' discarded so Nothing comes back.
    ''' </summary>
    Public ReadOnly Property OutputTableForExternalDataSource(externalDataSourceID As Integer, _
                                                              Optional createIfNotFound As Boolean = False, _
                                                              Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionOutput
        Get
            Dim retObj As clsDPProductionOutput
            retObj = Database_ProductionOutputForProductionDefinitionAndExternalDataSource(ID, externalDataSourceID, connection)

            If retObj Is Nothing Then
                If (createIfNotFound) Then
                    retObj = New clsDPProductionOutput(Me, externalDataSourceID, connection)
                    If Not retObj.IsValid Then retObj = Nothing
                End If
            End If

            OutputTableForExternalDataSource = retObj
        End Get
    End Property

    Public ReadOnly Property SourceModelID As Integer
        Get
            SourceModelID = m_SourceModelID
        End Get
    End Property

    ''' <summary>
    ''' Returns the array reference, so the caller sees later Buffer_Advance changes; Nothing before
    ''' InitializeProductionRun allocates it and whenever the buffer size is 0.
    ''' </summary>
    Public ReadOnly Property TemporalBuffer() As Object(,)
        Get
            TemporalBuffer = m_TemporalBuffer
        End Get
    End Property

    Public ReadOnly Property TemporalBufferSize() As Integer
        Get
            TemporalBufferSize = m_TemporalBufferSize
        End Get
    End Property

    Public ReadOnly Property UsesProjectWeights() As Boolean
        Get
            Return (m_WeightType = WeightTypeEnum.ProjectWeights)
        End Get
    End Property

    ''' <summary>
    ''' Maps one experiment column to definition columns. If it comes from a task (SourceTaskID
    ''' above 0), every column of that task is generated. Otherwise the single project column with
    ''' the same data table ID and column name is added as required and tied to this experiment
    ''' column.
    ''' </summary>
    Private Function GenerateColumnsForExperimentColumn(experimentColumn As clsDPExperimentColumn, _
                                                        Optional useProjectWeights As Boolean = True, _
                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Generates necessary columns for modeling from an experiment column

        Dim message As String
        Dim returnCode As Boolean

        ' Return code
        returnCode = True
        message = ""

        If experimentColumn IsNot Nothing Then
            ' If it's a task column, we need to grab all input and output columns
            If experimentColumn.SourceTaskID > 0 Then
                Dim activeTask As clsDPTask
                ' Yes.  Try to access the task.
                activeTask = Database_TaskForID(experimentColumn.SourceTaskID, connection)
                ' The task object is released after use whether or not its columns could be
                ' generated.
                If activeTask IsNot Nothing Then
                    ' Got it.  Generate the column set for the task.  If successful, we're done.
                    If Not GenerateColumnsForTask(activeTask, useProjectWeights, connection) Then
                        returnCode = False
                        message = "GenerateColumnsForTask failed."
                    End If
                    ' Release the task object
                    activeTask.ReleaseResources()
                Else
                    ' Couldn't access the task, which is disastrous.
                    returnCode = False
                    message = "Database_TaskForID failed."
                End If
            Else
                ' Not a task.  Simply get the single corresponding project column.
                Dim projectColumn As clsDPProjectColumn
                ' A Nothing result from this lookup by table and name fails the whole call.
                projectColumn = Database_ProjectColumnForProjectDataTableIDAndColumnName(CInt(experimentColumn.ProjectDataTableID), experimentColumn.ColumnName, connection)
                If projectColumn IsNot Nothing Then
                    ' Got the column.  Add it, marking it as required since it is tied to an experiment column.
                    If Not GenerateColumnsForProjectColumn(projectColumn, CInt(experimentColumn.ID), True, connection, message) Then
                        returnCode = False
                        message = "GenerateColumnsForProjectColumn failed: " & message
                    End If
                Else
                    ' Couldn't get the column, which is disastrous.
                    returnCode = False
                    message = "Database_ProjectColumnForProjectDataTableIDAndColumnName failed."
                End If
            End If
        Else
            ' Experiment column missing
            returnCode = False
            message = "experimentColumn unset"
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), message)

        ' All done
        Return returnCode

    End Function

    ''' <summary>
    ''' Generates the full column set in a fixed order. First come all raw project columns (not
    ''' required, no experiment ID), then the model's task with its inputs and outputs. Last comes
    ''' at most one postprocessing column chosen from the project type and prediction settings. The
    ''' definition is saved through HandleChange only when every step succeeded.
    ''' </summary>
    Private Function GenerateColumnsForModel(model As clsDPModel, _
                                             Optional useProjectWeights As Boolean = True, _
                                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                             Optional ByRef errorMessage As String = "") As Boolean
        ' Generates necessary columns for modeling from a complete project

        Dim returnCode As Boolean

        ' Return value
        returnCode = True
        errorMessage = ""

        If model.TaskID > 0 AndAlso model.ProjectID > 0 Then

            ' Add project raw inputs
            Dim projectRawDataTable As clsDPProjectDataTable
            ' Only the project's raw external data table is used; if it is missing the call fails
            ' but still goes on to generate the task columns.
            projectRawDataTable = Database_ProjectDataTableForProjectID(model.ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)
            If projectRawDataTable IsNot Nothing Then
                ' A failing raw column does not stop the loop; errorMessage ends up holding the
                ' most recent failure text.
                For Each projectColumn As clsDPProjectColumn In projectRawDataTable.Columns(connection)
                    If Not GenerateColumnsForProjectColumn(projectColumn, 0, False, connection, errorMessage) Then
                        returnCode = False
                        errorMessage = "Generate raw project column for '" & projectColumn.Name & "' failed: " & errorMessage
                    End If
                Next
            Else
                ' Couldn't get the data table.  Very bad news.
                returnCode = False
                errorMessage = "Raw data table not found."
            End If

            ' Add raw postprocessing 
            Dim activeTask As clsDPTask
            ' Try to access the task.
            activeTask = Database_TaskForID(model.TaskID, connection)
            If activeTask IsNot Nothing Then
                ' Got it.  Generate the column set for the task.  If successful, we're done.
                If Not GenerateColumnsForTask(activeTask, useProjectWeights, connection) Then
                    returnCode = False
                    errorMessage = "Could not generate columns for '" & activeTask.DisplayName(Nothing) & "'."
                End If

                ' Postprocessing is picked in order: a classification project gets a
                ' Classification column. Otherwise a positive prediction offset with ChangeInValue
                ' gets ResultOfChange, and one with PercentChangeInValue gets
                ' ResultOfPercentChange. Any other case, for example a non-classification task
                ' with offset 0, gets no postprocessing column.
                If returnCode Then
                    ' Also add the postprocessing
                    If activeTask.ProjectType(Nothing) = clsDPProject.ProjectTypeEnum.Classification Then
                        If Not GenerateColumnForTaskPostprocessing(activeTask, clsDPProcessingDefinition.InternalProductionProcessingEnum.Classification, connection) Then
                            returnCode = False
                            errorMessage = "Could not generate classification column for '" & activeTask.DisplayName(Nothing) & "'."
                        End If
                    ElseIf activeTask.PredictionOffset(Nothing) > 0 AndAlso _
                            activeTask.PredictionType(Nothing) = clsDPProject.PredictionTypeEnum.ChangeInValue Then
                        If Not GenerateColumnForTaskPostprocessing(activeTask, clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange, connection) Then
                            returnCode = False
                            errorMessage = "Could not generate result column for '" & activeTask.DisplayName(Nothing) & "'."
                        End If
                    ElseIf activeTask.PredictionOffset(Nothing) > 0 AndAlso _
                            activeTask.PredictionType(Nothing) = clsDPProject.PredictionTypeEnum.PercentChangeInValue Then
                        If Not GenerateColumnForTaskPostprocessing(activeTask, clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfPercentChange, connection) Then
                            returnCode = False
                            errorMessage = "Could not generate result column for '" & activeTask.DisplayName(Nothing) & "'."
                        End If
                    End If
                End If

                ' Release the task object
                activeTask.ReleaseResources()
            Else
                ' Couldn't find the task.  Weird.
                returnCode = False
                errorMessage = "Could not find task."
            End If
        Else
            ' No model ID
            returnCode = False
            errorMessage = "TaskID or ProjectID unset."
        End If

        ' Saving only after full success means a failed generation leaves the stored record as
        ' Storage_Add wrote it.
        If returnCode Then
            returnCode = HandleChange(connection)
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        Return returnCode
    End Function

    ''' <summary>
    ''' Adds the definition columns for one project column. An existing entry is reused when it
    ''' matches by project column ID, or by a positive experiment column ID. A derived column
    ''' (RawProjectColumnID above 0) first recurses to add its raw source, and the derived column
    ''' itself is then added only when it is unary-encoded. A raw column not yet present is added
    ''' directly.
    ''' </summary>
    Private Function GenerateColumnsForProjectColumn(projectColumn As clsDPProjectColumn, _
                                                     experimentColumnID As Integer, _
                                                     Optional isRequired As Boolean = True, _
                                                     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                     Optional ByRef errorMessage As String = "") As Boolean
        ' Generates necessary columns for modeling from a particular project column

        Dim returnCode As Boolean

        ' Return value
        returnCode = True
        errorMessage = ""

        If projectColumn IsNot Nothing AndAlso _
            m_Columns IsNot Nothing Then

            ' See if it's already defined here
            Dim foundIt As Boolean
            foundIt = False
            For Each definitionColumn As clsDPProductionColumn In m_Columns
                ' Example: asking for project column 9 with experiment column 4 matches an entry
                ' with project column 9, or any entry already tied to experiment column 4.
                If definitionColumn.ProjectColumnID = projectColumn.ID OrElse _
                    (experimentColumnID > 0 AndAlso _
                     experimentColumnID = definitionColumn.ExperimentColumnID) Then
                    foundIt = True
                    ' If given an experiment column ID, make sure the project
                    ' column is associated with it.
                    If experimentColumnID > 0 Then
                        ' An entry without an experiment column adopts the given ID; an entry
                        ' already tied to a different experiment column makes the call fail rather
                        ' than being relinked.
                        If definitionColumn.ExperimentColumnID = 0 Then
                            ' Add the experiment column
                            definitionColumn.ExperimentColumnID = experimentColumnID
                        ElseIf definitionColumn.ExperimentColumnID <> experimentColumnID Then
                            returnCode = False
                            errorMessage = "Project column already exists with different experiment column ID."
                        End If
                    End If
                    ' Only Unused or Ignored entries are raised to Required; entries already in
                    ' any other usage keep it.
                    If isRequired Then
                        ' Mark entry as required, if we want it to be required
                        If definitionColumn.Usage = clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Unused OrElse _
                            definitionColumn.Usage = clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored Then
                            If Not definitionColumn.SetUsage(clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Required, connection) Then
                                returnCode = False
                                errorMessage = "Could not update usage to required."
                            End If
                        End If
                    End If
                    ' The first match ends the search, so at most one existing entry is updated
                    ' per call.
                    Exit For
                End If
            Next
            If returnCode AndAlso Not foundIt Then

                ' Check to see if it is a unary column, which decides what we add here
                ' If unary, we have two columns (actually, also eventually three if we find it...)
                Dim isUnary As Boolean
                ' For unary-encoded columns both the raw source and this encoded column end up in
                ' the definition.
                isUnary = projectColumn.UnaryEncoded

                ' Need a flag ...
                Dim isUnaryReference As Boolean
                isUnaryReference = False

                ' First look for actual definition column
                If projectColumn.RawProjectColumnID > 0 Then
                    Dim rawColumn As clsDPProjectColumn
                    Dim thisExperimentColumnID As Integer

                    ' Start by adding the raw project column
                    rawColumn = Database_ProjectColumnForProjectColumnID(CInt(projectColumn.RawProjectColumnID), connection)

                    ' For unary columns the raw source is added without the experiment column ID,
                    ' which stays with the encoded column; an encoded column that shares its raw
                    ' column's name is flagged as the unary reference.
                    thisExperimentColumnID = experimentColumnID
                    If isUnary Then
                        thisExperimentColumnID = 0

                        ' When using unary treatment, if the current column is the reference, we don't need the raw
                        If rawColumn.Name = projectColumn.Name Then
                            isUnaryReference = True
                        End If
                    End If
                    ' Add (recursive)
                    If returnCode Then
                        ' The recursive call leaves isRequired at its default of True, so the raw
                        ' source is marked Required even when the caller asked for a non-required
                        ' column; a default text is used only if the inner call left errorMessage
                        ' empty.
                        If Not GenerateColumnsForProjectColumn(rawColumn, thisExperimentColumnID, , connection, errorMessage) Then
                            returnCode = False
                            If errorMessage = "" Then errorMessage = "GenerateColumnsForProjectColumn failed."
                        End If
                    End If
                End If

                ' They look OK, let's add the column to the list
                If returnCode Then
                    ' Example: a derived, non-unary column with raw source 7 adds only column 7. A
                    ' unary column with raw source 7 adds column 7 and then itself. A raw column
                    ' adds just itself.
                    If projectColumn.RawProjectColumnID = 0 OrElse isUnary Then
                        ' Add the projec column
                        Dim newColumn As clsDPProductionColumn
                        ' The new column's 1-based index is the count before adding, plus one,
                        ' which keeps indexes equal to list position + 1.
                        newColumn = New clsDPProductionColumn(Me, m_Columns.Count + 1, projectColumn, experimentColumnID, isUnaryReference, connection)
                        If newColumn.IsValid Then
                            m_Columns.Add(newColumn)
                        Else
                            returnCode = False
                            errorMessage = "Production column for '" & projectColumn.Name & "' not valid."
                        End If
                    End If
                End If

            End If

        Else
            ' No column -- should never be the case!
            returnCode = False
            errorMessage = "Invalid parameters."
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        Return returnCode

    End Function

    ''' <summary>
    ''' Adds the columns for a task at most once: if any column already carries this TaskID the call
    ''' succeeds without adding anything. Otherwise each task input is expanded through its
    ''' experiment column, then one column per task output is added. Finally the definition's buffer
    ''' size is raised to the task's if that is larger.
    ''' </summary>
    Private Function GenerateColumnsForTask(task As clsDPTask, _
                                            Optional useProjectWeights As Boolean = True, _
                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Generates necessary columns for modeling from a task

        Dim returnCode As Boolean
        Dim errorMessage As String

        ' Return value
        returnCode = True
        errorMessage = ""

        If task IsNot Nothing AndAlso _
            m_Columns IsNot Nothing Then

            ' Make sure this model isn't already defined here
            Dim foundIt As Boolean
            foundIt = False
            ' This check keeps a task reached through several experiment columns from contributing
            ' its outputs twice.
            For Each testColumn As clsDPProductionColumn In m_Columns
                If testColumn.TaskID = task.ID Then
                    foundIt = True
                    Exit For
                End If
            Next
            If Not foundIt Then
                ' If here, we don't have a column for it

                ' 1. Get the input columns
                If task IsNot Nothing AndAlso _
                    task.Storage_LoadColumns(connection, False) Then
                    ' The inputs were loaded by Storage_LoadColumns just before, so they are read
                    ' here with no connection; the first failing input stops the loop.
                    For Each inputColumn As clsDPTaskColumn In task.InputColumns(Nothing)
                        If Not GenerateColumnsForTaskColumn(inputColumn, useProjectWeights, connection) Then
                            returnCode = False
                            errorMessage = "GenerateColumnsForTaskColumn failed."
                            Exit For
                        End If
                    Next
                Else
                    ' Couldn't get the task/experimentColumn object
                    returnCode = False
                End If

                ' 2. Add the model output columns (all of them)
                If returnCode Then
                    Dim productionColumn As clsDPProductionColumn
                    ' Output IDs are 1-based: a task with two outputs adds columns for outputs 1
                    ' and 2 in that order, with no postprocessing.
                    For outputID As Integer = 1 To task.NumberOfOutputs(Nothing)
                        ' Add the next column
                        productionColumn = New clsDPProductionColumn(Me, m_Columns.Count + 1, task, outputID, useProjectWeights, clsDPProcessingDefinition.InternalProductionProcessingEnum.None, connection)
                        If productionColumn.IsValid Then
                            m_Columns.Add(productionColumn)
                        Else
                            returnCode = False
                            errorMessage = "New column failed."
                            Exit For
                        End If
                    Next
                End If

                ' See if we need to increase our temporal buffer size
                If returnCode Then
                    ' The buffer size only grows: a current size of 3 and a task size of 5 give 5,
                    ' while 5 and 3 keep 5, so the buffer covers the deepest history any generated
                    ' task needs.
                    Dim NewBufferSize As Integer
                    NewBufferSize = CInt(task.TemporalBufferSize(connection))
                    If NewBufferSize > m_TemporalBufferSize Then m_TemporalBufferSize = NewBufferSize
                End If

            End If

        Else
            ' No column -- should never be the case!
            returnCode = False
            errorMessage = "Task or column missing."
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        Return returnCode
    End Function

    ''' <summary>
    ''' Loads the experiment column behind a task column and passes it to
    ''' GenerateColumnsForExperimentColumn; returns False when the task column is Nothing or its
    ''' experiment column cannot load.
    ''' </summary>
    Private Function GenerateColumnsForTaskColumn(taskColumn As clsDPTaskColumn, _
                                                  Optional useProjectWeights As Boolean = True, _
                                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Generates necessary columns for modeling from a task column

        Dim returnCode As Boolean
        Dim message As String

        ' Return value
        returnCode = True
        message = ""

        If taskColumn IsNot Nothing AndAlso _
            taskColumn.Storage_LoadExperimentColumn(connection) Then

            ' 1. Generate the corresponding experiment column
            returnCode = GenerateColumnsForExperimentColumn(taskColumn.ExperimentColumn(Nothing), useProjectWeights, connection)
        Else
            ' Couldn't get the task/experimentColumn object
            returnCode = False
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), message)
        Return returnCode
    End Function

    ''' <summary>
    ''' Appends one postprocessing column built from the task's first output; the processing type
    ''' passed in selects the calculation.
    ''' </summary>
    Private Function GenerateColumnForTaskPostprocessing(task As clsDPTask, _
                                                         internalProcessingType As clsDPProcessingDefinition.InternalProductionProcessingEnum, _
                                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Generates necessary columns for postprocessing a task

        Dim returnCode As Boolean
        Dim message As String

        ' Return value
        returnCode = True
        message = ""

        If task IsNot Nothing AndAlso _
            m_Columns IsNot Nothing Then

            ' Simple generation of the corresponding column
            Dim productionColumn As clsDPProductionColumn
            ' Output ID 1 and True for the weight flag are passed regardless of the weight type
            ' the definition itself uses.
            productionColumn = New clsDPProductionColumn(Me, m_Columns.Count + 1, task, 1, True, internalProcessingType, connection)
            If productionColumn.IsValid Then
                m_Columns.Add(productionColumn)
            Else
                returnCode = False
                message = "Postprocessing column failed."
            End If

        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), message)
        Return returnCode
    End Function

    ''' <summary>
    ''' Raises an Unused or Ignored column to Required through SetUsage; a column in any other usage
    ''' is left alone and reported as success, while a bad index or unloaded columns return False.
    ''' </summary>
    Public Function SetColumnIndexToRequired(columnIndex As Integer, _
                                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Marks a column as required
        Dim returnCode As Boolean

        ' Assume success
        returnCode = True

        If m_Columns IsNot Nothing AndAlso _
            columnIndex > 0 AndAlso _
            columnIndex <= m_Columns.Count Then
            If m_Columns(columnIndex - 1).Usage = clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored OrElse _
                m_Columns(columnIndex - 1).Usage = clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Unused Then

                returnCode = m_Columns(columnIndex - 1).SetUsage(clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Required, connection)
            End If
        Else
            returnCode = False
        End If

        SetColumnIndexToRequired = returnCode
    End Function

    ''' <summary>
    ''' Shifts the history one row down and stores the current column values in row 0. Example with
    ''' size 2 after rows r1, r2 and r3: row 0 holds r3, row 1 holds r2 and row 2 holds r1, and the
    ''' next advance drops r1. Size 0 does nothing and succeeds. A positive size without an
    ''' allocated buffer fails.
    ''' </summary>
    Protected Function Buffer_Advance() As Boolean
        ' Advances the temporal buffer

        Dim returnCode As Boolean
        Dim BufferRow As Integer, ColumnIndex As Integer

        ' Assume success
        returnCode = True

        Try
            ' Return if no columns declared
            If m_Columns Is Nothing Then
                returnCode = False
                Exit Try
            End If

            ' Bubble entries down
            If m_TemporalBufferSize > 0 Then
                If m_TemporalBuffer Is Nothing Then
                    ' Oooops!
                    returnCode = False
                Else
                    ' Rows move from the bottom up so that each row is copied before the row above
                    ' overwrites it; going top down would copy row 0 into every row.
                    For BufferRow = m_TemporalBufferSize To 1 Step -1
                        For ColumnIndex = 0 To m_Columns.Count - 1
                            m_TemporalBuffer(BufferRow, ColumnIndex) = m_TemporalBuffer(BufferRow - 1, ColumnIndex)
                        Next
                    Next

                    ' Copy current values to first row
                    For ColumnIndex = 0 To m_Columns.Count - 1
                        ' Buffer column j holds m_Columns(j), the column whose 1-based index is j
                        ' + 1; only columns 0 to Count - 1 are shifted or filled.
                        m_TemporalBuffer(0, ColumnIndex) = m_Columns(ColumnIndex).Value
                    Next
                End If
            End If

        Catch ex As Exception
            ' Something went wrong
            returnCode = False
        End Try

        Buffer_Advance = returnCode
    End Function

    ''' <summary>
    ''' Allocates the buffer once with size + 1 rows and column count + 1 columns. Example: size 3
    ''' with 10 columns gives rows 0 to 3 and columns 0 to 10. An existing buffer is kept as it is.
    ''' Size 0 allocates nothing and succeeds, and unloaded columns fail.
    ''' </summary>
    Protected Function Buffer_AllocateIfNew() As Boolean
        ' Allocates the temporal buffer if it does not have current dimensions

        Dim returnCode As Boolean

        ' Assume success
        returnCode = True

        If m_Columns Is Nothing Then
            returnCode = False
        ElseIf m_TemporalBufferSize > 0 Then
            If m_TemporalBuffer Is Nothing Then
                ' ReDim bounds are inclusive, so row 0 holds the current values and rows 1 to size
                ' the earlier ones.
                ReDim m_TemporalBuffer(0 To m_TemporalBufferSize, 0 To m_Columns.Count)
            End If
        End If

        Buffer_AllocateIfNew = returnCode
    End Function

    ''' <summary>
    ''' Maps a positional array onto the input columns of the chosen group, in definition order. The
    ''' element at LBound goes to the first input column, the next element to the second, and so on.
    ''' The array length must equal NumberOfInputs for the group. A Nothing element or a refused
    ''' value stops the copy, and columns set before that keep their new values.
    ''' </summary>
    Protected Function CopyInputArrayToColumns(inputArray() As Object, _
                                               Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                               Optional ByRef errorMessage As String = "") As Boolean
        ' Copies an input array to the definition columns 

        Dim returnCode As Boolean
        Dim currentIndex As Integer

        ' Return value
        returnCode = True
        errorMessage = ""

        Try

            If m_Columns Is Nothing Then
                returnCode = False
                errorMessage = "Definition columns not loaded."
                Exit Try
            End If

            ' Check # of declared columns against number of inputs
            If inputArray Is Nothing Then
                ' Oooops
                returnCode = False
                errorMessage = "Input array missing."
                Exit Try
            End If
            ' NumberOfInputs does not hit the database here because m_Columns was checked to be
            ' loaded just above.
            If inputArray.Count <> NumberOfInputs(inputGroup) Then
                returnCode = False
                errorMessage = "Expecting " & NumberOfInputs(inputGroup) & " inputs, received " & inputArray.Count & "."
                Exit Try
            End If

            ' Transfer all input fields to declared columns
            currentIndex = LBound(inputArray)
            For Each declaredColumn As clsDPProductionColumn In m_Columns
                If declaredColumn.IsInputColumn(inputGroup) Then

                    ' A Nothing element is rejected before SetValue is tried, so it never reaches
                    ' the column.
                    If inputArray(currentIndex) Is Nothing Then
                        ' Cannot set to Nothing!
                        returnCode = False
                        errorMessage = "Could set value of " & declaredColumn.Name & " to Nothing."
                        Exit For
                    End If

                    ' Copy value
                    If Not declaredColumn.SetValue(inputArray(currentIndex)) Then
                        returnCode = False
                        errorMessage = "Could set value of " & declaredColumn.Name & " to " & inputArray(currentIndex) & "."
                        Exit For
                    End If

                    ' Advance in columns we're copying
                    currentIndex += 1

                End If
            Next declaredColumn

        Catch ex As Exception
            ' Just catch
            returnCode = False
            errorMessage = "Exception while copying inputs: " & ex.Message
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        CopyInputArrayToColumns = returnCode
    End Function

    ''' <summary>
    ''' Copies by column name from the wrapper's current record, using required-input columns only.
    ''' A missing column stops the loop and sets haveMessage, which skips the generic fail message.
    ''' A refused value marks failure but the loop goes on.
    ''' </summary>
    Protected Function CopyInputWrapperToColumns(inputWrapper As clsDPDataSetWrapper) As Boolean
        ' Copies a data wrapper to the definition columns

        Dim returnCode As Boolean
        Dim errorMessage As String
        Dim haveMessage As Boolean

        ' Return value
        returnCode = True
        errorMessage = ""

        ' To handle cases where we detected an error and report it
        haveMessage = False

        Try

            If m_Columns IsNot Nothing AndAlso _
                inputWrapper IsNot Nothing Then

                ' Transfer all input fields to declared columns
                For Each declaredColumn As clsDPProductionColumn In m_Columns
                    If declaredColumn.IsInputColumn(InputColumnGroupEnum.RequiredInputsOnly) Then
                        ' Each required input must exist by name in the input record; other
                        ' wrapper fields are ignored.
                        If inputWrapper.ColumnExists(declaredColumn.Name) Then
                            If Not declaredColumn.SetValue(inputWrapper(declaredColumn.Name, False)) Then
                                returnCode = False
                                errorMessage = "Set value failed."
                            End If
                        Else
                            returnCode = False
                            errorMessage = "Column '" & declaredColumn.Name & "' not found."
                            haveMessage = True
                            Exit For
                        End If
                    End If
                Next declaredColumn

            Else
                returnCode = False
                errorMessage = "Parameter not set."
            End If

        Catch ex As Exception
            ' Just catch
            returnCode = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
        End Try

        If Not haveMessage Then
            GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        End If
        CopyInputWrapperToColumns = returnCode
    End Function

    ''' <summary>
    ''' Fills the array from OutputColumns in definition order. The array is re-dimensioned to
    ''' 0..n-1 when it is Nothing or of another length, and being ByRef the caller receives the new
    ''' array. An empty output group fails instead of producing an empty array.
    ''' </summary>
    Protected Function CopyColumnsToOutputArray(ByRef outputArray() As Object, _
                                                Optional outputGroup As OutputColumnGroupEnum = OutputColumnGroupEnum.FinalOutputsOnly, _
                                                Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                                Optional ByRef errorMessage As String = "") As Boolean
        ' Copies the definition output columns to an output array

        Dim returnCode As Boolean
        Dim currentIndex As Integer

        ' Return value
        returnCode = True
        errorMessage = ""

        Try

            ' Check # of output columns against the array size
            Dim columnList As List(Of clsDPProductionColumn)
            columnList = OutputColumns(outputGroup, inputGroup)
            If columnList Is Nothing Then
                returnCode = False
                errorMessage = "Output list not available."
                Exit Try
            End If
            If columnList.Count = 0 Then
                returnCode = False
                errorMessage = "No outputs in requested output group."
                Exit Try
            End If
            ' Example: three outputs and a caller array of length 5 give a fresh array with
            ' indexes 0 to 2; a matching length-3 array is reused and overwritten.
            If outputArray Is Nothing OrElse _
                outputArray.Count <> columnList.Count Then
                ReDim outputArray(0 To columnList.Count - 1)
            End If

            ' Transfer all output columns to the array
            currentIndex = 0
            For Each declaredColumn As clsDPProductionColumn In OutputColumns(outputGroup, inputGroup)
                ' Copy value
                outputArray(currentIndex) = declaredColumn.Value
                currentIndex += 1
            Next declaredColumn

        Catch ex As Exception
            ' Just catch
            returnCode = False
            errorMessage = "Exception while copying outputs: " & ex.Message
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        CopyColumnsToOutputArray = returnCode
    End Function

    ''' <summary>
    ''' Writes every column that is not Ignored or Unused into the wrapper's current record, inputs
    ''' as well as outputs. Each such column must exist by name in the wrapper, otherwise the copy
    ''' stops with failure.
    ''' </summary>
    Protected Function CopyColumnsToOutputWrapper(ByRef outputWrapper As clsDPDataSetWrapper) As Boolean
        ' Copies definition columns to the current record in the output wrapper

        Dim returnCode As Boolean
        Dim errorMessage As String

        ' Return value
        returnCode = True
        errorMessage = ""

        Try

            If m_Columns IsNot Nothing Then

                ' Transfer all declared columns to output fields
                For Each declaredColumn As clsDPProductionColumn In m_Columns
                    If declaredColumn.Usage <> clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored AndAlso _
                        declaredColumn.Usage <> clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Unused Then
                        If outputWrapper.ColumnExists(declaredColumn.Name) Then
                            ' Nulls are tested first so the type branches never see one. Strings
                            ' go through SetStringValue with a 255 limit, the width of string
                            ' fields in this storage layer. Dates are assigned directly. Any other
                            ' value is treated as a number, with infinity and NaN written as null.
                            If declaredColumn.ValueIsNull Then
                                outputWrapper.SetValueToNull(declaredColumn.Name)
                            ElseIf declaredColumn.ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues Then
                                outputWrapper.SetStringValue(declaredColumn.Name, CStr(declaredColumn.Value), 255)
                            ElseIf declaredColumn.ValueType = clsDPProjectColumn.ValueTypeEnum.DateValues Then
                                outputWrapper(declaredColumn.Name, False) = declaredColumn.Value
                            ElseIf Double.IsInfinity(declaredColumn.Value) OrElse Double.IsNaN(declaredColumn.Value) Then
                                ' Non-finite values are stored as null
                                outputWrapper.SetValueToNull(declaredColumn.Name)
                            Else
                                outputWrapper(declaredColumn.Name, False) = declaredColumn.Value
                            End If
                        Else
                            returnCode = False
                            errorMessage = "Column '" & declaredColumn.Name & "' not found."
                            Exit For
                        End If
                    End If
                Next declaredColumn

            Else
                returnCode = False
                errorMessage = "m_Columns not set."
            End If

        Catch ex As Exception
            ' Just catch
            returnCode = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod, errorMessage)
        CopyColumnsToOutputWrapper = returnCode
    End Function

    ''' <summary>
    ''' Returns whether the definition's source file is past its time limit. An invalid definition
    ''' counts as expired, and a DeploymentLicensed source never expires. Otherwise the clock starts
    ''' at the later of the first-deployment date and the creation date. If that date is still ahead
    ''' of the local clock, the file is accepted without counting hours.
    ''' </summary>
    Public Function HasExpired() As Boolean
        ' Returns whether the associated deployment file has expired

        If Not m_IsValid Then
            ' Gone south
            HasExpired = True
        ElseIf m_DeploymentLevelOfSourceFile = DeploymentLevelEnum.DeploymentLicensed Then
            ' Deployment licenses don't expire
            HasExpired = False
        Else
            Dim evaluationMode As DeploymentLevelEnum
            Dim deadlineDate As DateTime
            Dim timelimitInHours As Integer

            ' Find the correct date
            deadlineDate = m_DeploymentDate
            ' For a definition never read from a file the deployment date is an empty date, so the
            ' creation date decides.
            If m_CreationDate > deadlineDate Then
                deadlineDate = m_CreationDate
            End If
            If deadlineDate > Now Then
                ' Oh what the hey, go ahead and use it!
                HasExpired = False
            Else

                ' Based on the level, how long should this
                ' deployment continue?
                evaluationMode = m_DeploymentLevelOfSourceFile
                ' Examples: InfinityLicensed with a base date 50 hours ago is still valid and 80
                ' hours ago is expired; InfinityEvaluation, InfinityExport or Unset at 30 hours is
                ' expired.
                timelimitInHours = TIMEBOMB_INFINITYEVAL_IN_HOURS
                If evaluationMode = DeploymentLevelEnum.InfinityLicensed Then
                    timelimitInHours = TIMEBOMB_NODEPLOY_IN_HOURS
                End If

                ' Have we exceeded the time limit?
                HasExpired = (Now.Subtract(deadlineDate).TotalHours > timelimitInHours)
            End If

        End If
    End Function

    ''' <summary>
    ''' Must run before any production row. It loads the columns and allocates the temporal buffer,
    ''' which Buffer_Advance needs when the buffer size is above 0. It then initialises each column,
    ''' stopping at the first failure with that column's name put in front of its message.
    ''' </summary>
    Public Function InitializeProductionRun(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                            Optional ByRef errorMessage As String = "") As Boolean
        ' Prepare columns for use in production runs

        Dim returnCode As Boolean

        ' Assume success
        returnCode = True
        errorMessage = ""

        ' Load columns if we can
        If Storage_LoadColumns(connection) Then

            ' Allocate a temporal buffer if needed
            If Not Buffer_AllocateIfNew() Then
                returnCode = False
                errorMessage = "Buffer_AllocateIfNew failed."
            End If

            ' Initialize all columns
            If returnCode Then
                For Each prodColumn As clsDPProductionColumn In m_Columns
                    If Not prodColumn.RunProduction_Initialize(connection, errorMessage) Then
                        returnCode = False
                        errorMessage = prodColumn.Name & " initialize failed: " & errorMessage
                        Exit For
                    End If
                Next
            End If

        Else
            returnCode = False
            errorMessage = "Could not load columns."
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        InitializeProductionRun = returnCode
    End Function

    ''' <summary>
    ''' Runs each column's calculation once, in list order; generation appends raw and input columns
    ''' before the task output and postprocessing columns that follow them. The first failure ends
    ''' the row.
    ''' </summary>
    Protected Function RunProductionRowForCurrentValues(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                        Optional ByRef errorMessage As String = "") As Boolean
        ' Computes all nonstored values in one row of production

        Dim returnCode As Boolean
        ' Assume success
        returnCode = True

        errorMessage = ""

        Try
            If Not m_Columns Is Nothing Then
                ' Compute all required production values
                For Each prodColumn As clsDPProductionColumn In m_Columns
                    If Not prodColumn.RunProductionRow(connection) Then
                        returnCode = False
                        errorMessage = "Production row failed."
                        Exit For
                    End If
                Next

            Else
                ' No columns defined
                returnCode = False
                errorMessage = "Columns not defined."
            End If

        Catch ex As Exception
            ' Something went wrong
            returnCode = False
            errorMessage = "Exception during calculation: " & ex.Message
        End Try

        RunProductionRowForCurrentValues = returnCode
    End Function

    ''' <summary>
    ''' Computes one production row from arrays. The steps run in a fixed order: inputs into
    ''' columns, compute, outputs out, then advance the buffer. The row is therefore computed
    ''' against the previous history and only afterwards pushed into row 0. A failed step skips the
    ''' rest, and errorMessage keeps that step's text.
    ''' </summary>
    Public Function RunProductionRowFromInputArray(inputArray() As Object, _
                                                   ByRef outputArray() As Object, _
                                                   Optional inputGroup As InputColumnGroupEnum = InputColumnGroupEnum.RequiredInputsOnly, _
                                                   Optional outputGroup As OutputColumnGroupEnum = OutputColumnGroupEnum.FinalOutputsOnly, _
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                   Optional ByRef errorMessage As String = "") As Boolean
        ' Computes an entire record from a production definition

        Dim returnCode As Boolean

        ' Assume success
        returnCode = True

        ' Assume no message
        errorMessage = ""

        ' See if definition is valid
        If m_IsValid AndAlso _
            m_Columns IsNot Nothing Then

            ' Just running the production from an array
            ' 1. Copy inputs to definition columns
            If Not CopyInputArrayToColumns(inputArray, inputGroup, errorMessage) Then
                returnCode = False
            ElseIf Not RunProductionRowForCurrentValues(connection, errorMessage) Then
                returnCode = False
            ElseIf Not CopyColumnsToOutputArray(outputArray, outputGroup, inputGroup, errorMessage) Then
                returnCode = False
            ElseIf Not Buffer_Advance() Then
                returnCode = False
                errorMessage = "Could not advance production buffer."
            End If

        Else
            ' Invalid
            returnCode = False
            errorMessage = "Definition not in valid state."
        End If

        GenerateFailMessage(returnCode, "RunProductionRowFromInputArray", errorMessage)
        RunProductionRowFromInputArray = returnCode
    End Function

    ''' <summary>
    ''' Same flow as the array version, with record sets on both sides. The output record is created
    ''' with AddNew before copying and is written with Update only after the copy and the buffer
    ''' advance both succeed. When the input copy fails, this method's own fail message is skipped.
    ''' </summary>
    Public Function RunProductionRowFromDataSetWrappers(inputWrapper As clsDPDataSetWrapper, _
                                                        ByRef outputWrapper As clsDPDataSetWrapper, _
                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Computes an entire record from a production definition

        Dim returnCode As Boolean
        Dim errorMessage As String
        Dim haveMessage As Boolean

        ' Assume success
        returnCode = True
        errorMessage = ""
        haveMessage = False

        ' See if definition is valid
        Try
            If m_IsValid AndAlso _
                m_Columns IsNot Nothing Then

                ' See if inputs exist
                If Not CopyInputWrapperToColumns(inputWrapper) Then
                    errorMessage = "Could not copy from input wrapper."
                    returnCode = False
                    haveMessage = True
                    Exit Try
                ElseIf Not RunProductionRowForCurrentValues(connection) Then
                    errorMessage = "Run production row failed."
                    returnCode = False
                    Exit Try
                Else
                    ' AddNew must precede CopyColumnsToOutputWrapper because that copy writes into
                    ' the wrapper's current record.
                    outputWrapper.AddNew()
                    If Not CopyColumnsToOutputWrapper(outputWrapper) Then
                        errorMessage = "Could not copy to output wrapper."
                        returnCode = False
                    ElseIf Not Buffer_Advance() Then
                        errorMessage = "Could not advance production buffer."
                        returnCode = False
                    Else
                        outputWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange, False, "")
                    End If

                End If

            Else
                ' Invalid
                returnCode = False
                errorMessage = "Definition not in valid state."
            End If

        Catch ex As Exception
            ' Exception -- flag error
            returnCode = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
        End Try

        If Not haveMessage Then
            GenerateFailMessage(returnCode, "RunProductionRowFromDataSetWrappers", errorMessage)
        End If
        RunProductionRowFromDataSetWrappers = returnCode
    End Function

    ''' <summary>
    ''' Level precedence: a deployment license wins. Otherwise an export-only request gives
    ''' InfinityExport even in evaluation mode. Otherwise evaluation mode gives InfinityEvaluation,
    ''' and anything else InfinityLicensed.
    ''' </summary>
    Public Function DeploymentLevel(forExportOnly As Boolean) As DeploymentLevelEnum
        ' Gives the current deployment level
        ' Use forExportOnly if we're going to export this for deployment:
        '   if we're unlicensed, this thinks it's more like a timebomb ...

        If Engine_IsDeploymentLicensed() Then
            DeploymentLevel = DeploymentLevelEnum.DeploymentLicensed
        ElseIf forExportOnly Then
            DeploymentLevel = DeploymentLevelEnum.InfinityExport
        ElseIf Engine_IsInEvaluationMode() Then
            DeploymentLevel = DeploymentLevelEnum.InfinityEvaluation
        Else
            DeploymentLevel = DeploymentLevelEnum.InfinityLicensed
        End If
    End Function

    ''' <summary>
    ''' Writes the definition as an XML file. The model node is built first so its checksum is
    ''' known. The version key holds that checksum, the deployment level and the export time, and is
    ''' encrypted with a key derived from the checksum. The file is saved only when both nodes were
    ''' built.
    ''' </summary>
    Public Function ExportDefinitionToFile(fileName As String, _
                                           forExportOnly As Boolean, _
                                           Optional ByRef errorMessage As String = "", _
                                           Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Creates an XML associated with this file

        Dim returnCode As Boolean
        Dim xmlDocument As XmlDocument
        Dim xmlRoot As XmlElement
        Dim checkSum As Integer

        ' Return value
        returnCode = True

        ' Make sure filename is OK
        If fileName = "" Then
            returnCode = False
            errorMessage = "Filename missing."
        Else

            ' Start with XML document
            xmlDocument = New XmlDocument()
            xmlRoot = xmlDocument.CreateElement(XML_ROOTNODENAME)

            ' Construct the basic object
            checkSum = 0
            ' checkSum is ByRef and set by StoreDefinitionToXML; it has to exist before
            ' StoreVersionKeyToXML builds the key from it.
            If Not StoreDefinitionToXML(xmlDocument, xmlRoot, checkSum, connection) Then
                returnCode = False
                errorMessage = "Definition creation failed."
            Else
                ' Store the version key
                If Not StoreVersionKeyToXML(xmlDocument, xmlRoot, checkSum, forExportOnly) Then
                    returnCode = False
                    errorMessage = "Version key creation failed."
                Else
                    ' SAVE to file
                    Try
                        ' The root element is attached to the document only now, after both
                        ' children were appended to it.
                        xmlDocument.AppendChild(xmlRoot)
                        xmlDocument.Save(fileName)
                    Catch ex As Exception
                        returnCode = False
                        errorMessage = "Error saving file: " & ex.Message
                    End Try
                    ' Done!
                End If
            End If
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        ExportDefinitionToFile = returnCode
    End Function

    ''' <summary>
    ''' Reads a file written by ExportDefinitionToFile. The definition is loaded first, and for a
    ''' new object that already stores a record. Only then is the version key checked against the
    ''' checksum of the loaded model node. On failure the caller has to remove that record, as the
    ''' file constructor does.
    ''' </summary>
    Public Function LoadDefinitionFromFile(fileName As String, _
                                           Optional ByRef errorMessage As String = "", _
                                           Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Loads an XML associated with this file

        Dim returnCode As Boolean
        Dim xmlDocument As XmlDocument
        Dim xmlRoot As XmlElement
        Dim checkSum As Integer

        ' Return value
        returnCode = True

        ' Make sure filename is OK
        If fileName = "" Then
            returnCode = False
            errorMessage = "Filename missing."
        Else

            ' Start with XML document
            xmlDocument = New XmlDocument()
            ' Setting XmlResolver to Nothing stops XmlDocument from resolving external resources,
            ' such as DTDs or entities, referenced by the loaded file.
            xmlDocument.XmlResolver = Nothing
            Try
                xmlDocument.Load(fileName)
            Catch ex As Exception
                returnCode = False
                errorMessage = "Error loading file: " & ex.Message
            End Try

            If returnCode Then
                ' Get the root node
                xmlRoot = XML_GetChildNodeFromDocument(xmlDocument, XML_ROOTNODENAME)
                If xmlRoot Is Nothing Then
                    returnCode = False
                    errorMessage = "Root node not found."
                Else

                    ' Re-create object
                    checkSum = 0
                    ' The checksum produced here is passed on to LoadVersionKeyFromXML, so the two
                    ' calls must run in this order.
                    If Not LoadDefinitionFromXML(xmlDocument, xmlRoot, checkSum, connection) Then
                        returnCode = False
                        errorMessage = "Could not load definition."
                    Else

                        ' Load properties from XML
                        If Not LoadVersionKeyFromXML(xmlDocument, xmlRoot, checkSum) Then
                            returnCode = False
                            errorMessage = "Definition file altered."
                        End If
                    End If
                End If
            End If
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        LoadDefinitionFromFile = returnCode
    End Function

    ''' <summary>
    ''' Reads the first model node's name, buffer size, creation date and weight type; the project
    ''' and model IDs are not in the file. A new object (m_ID 0) gets a unique version of the file's
    ''' name and is stored before any column is created. Columns come from the Column children
    ''' numbered 1 to count. A missing or invalid column, or a node with no columns, fails the load.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As XmlDocument, _
                                          ByRef rootNode As XmlNode, _
                                          Optional ByRef checkSum As Integer = 0, _
                                          Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Loads this production definition from XML

        Dim returnCode As Boolean
        Dim modelNode As XmlElement
        Dim childCount As Integer, childIndex As Integer
        Dim childNode As XmlNode
        Dim newColumn As clsDPProductionColumn

        ' Assume success
        returnCode = True
        ' The checksum starts at 0 and is set only after every column loaded, so a failed load
        ' passes 0 to the version key check.
        checkSum = 0

        Try
            If Not xmlDocument Is Nothing AndAlso Not rootNode Is Nothing Then

                ' Reset content
                m_Columns = Nothing

                ' From the root node, find the lowest numbered node and
                ' get it loaded
                modelNode = XML_GetChildNode(rootNode, XML_MODELNODENAME, 0)
                If modelNode Is Nothing Then
                    ' No valid entry
                    returnCode = False
                    Exit Try
                End If

                ' Load model properties
                m_Name = XML_GetValueAsString(modelNode, s_Name, "")
                m_TemporalBufferSize = XML_GetValueAsInteger(modelNode, s_TemporalBufferSize, 0)
                m_CreationDate = XML_GetValueAsDate(modelNode, s_CreationDate, True)
                m_WeightType = CType(XML_GetValueAsInteger(modelNode, s_WeightType, 0), WeightTypeEnum)

                ' Add to storage so we can make columns (if new)
                If m_ID = 0 Then
                    ' The name from the file may already be taken, so it is made unique before the
                    ' record is added.
                    m_Name = Database_GenerateUniqueName(m_Name, Storage_TableNameConst, clsDPProductionDefinition.s_Name, "", "", "", "", connection)
                    If Not Storage_Add(connection) Then
                        returnCode = False
                    End If
                End If

                If returnCode Then
                    ' Make columns
                    childCount = XML_GetChildNodeNameCount(modelNode, "Column")
                    ' With no Column children the list stays Nothing and the load fails; a later
                    ' Storage_LoadColumns would then read from the database instead.
                    If childCount > 0 Then
                        m_Columns = New List(Of clsDPProductionColumn)
                        ' Read nodes sequentially
                        For childIndex = 1 To childCount
                            childNode = XML_GetChildNode(modelNode, "Column", childIndex)
                            If Not childNode Is Nothing Then
                                newColumn = New clsDPProductionColumn(Me, xmlDocument, childNode, connection)
                                If newColumn.IsValid Then
                                    m_Columns.Add(newColumn)
                                Else
                                    returnCode = False
                                End If
                            Else
                                returnCode = False
                            End If
                        Next childIndex
                    Else
                        ' No columns!
                        returnCode = False
                    End If
                End If

                ' Creation of checksum
                If returnCode Then
                    ' The checksum covers the model node's InnerText, the joined text of all its
                    ' descendants, so it equals the export-time value only while that text is
                    ' unchanged.
                    checkSum = ChecksumForString(modelNode.InnerText)
                End If

            Else
                ' The XML is not set up properly
                returnCode = False
            End If

        Catch ex As Exception
            ' An exception causes us to return False
            returnCode = False
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        LoadDefinitionFromXML = returnCode
    End Function

    ''' <summary>
    ''' Checks the version key. The stored text is decrypted with a key built from the checksum just
    ''' computed for the loaded model node, and must split on "|" into at least three fields. The
    ''' first field has to parse as an integer equal to that checksum. The second becomes
    ''' m_DeploymentLevelOfSourceFile and the third, parsed with the invariant culture,
    ''' m_DeploymentDate. Any missing node, empty key, bad field or exception gives False, which the
    ''' file loader reports as an altered file.
    ''' </summary>
    Public Function LoadVersionKeyFromXML(ByRef xmlDocument As XmlDocument, _
                                          ByRef rootNode As XmlNode, _
                                          checkSum As Integer, _
                                          Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Reads and checks the version key of this production definition

        Dim returnCode As Boolean
        Dim versionNode As XmlElement
        Dim encryptedKey As String
        Dim unpackedKey As String
        Dim keyElements() As String
        Dim fileChecksum As Integer

        ' Assume success
        returnCode = True

        Try
            If Not xmlDocument Is Nothing AndAlso Not rootNode Is Nothing Then

                ' Get the version node
                versionNode = XML_GetChildNode(rootNode, XML_VERSIONKEYNODENAME, 0)
                If versionNode Is Nothing Then
                    ' No valid entry
                    returnCode = False
                    Exit Try
                End If

                ' Load key
                encryptedKey = XML_GetValueAsString(versionNode, XML_VERSIONKEYNODENAME, "")
                If encryptedKey = "" Then
                    returnCode = False
                Else

                    ' Unpack, check for corresponding checksum and
                    ' that the deployment was not tampered with
                    unpackedKey = Decrypt(encryptedKey, checkSum.ToString & "VERSION-KEY-MASK-PLACEHOLDER")
                    ' Fields beyond the third are accepted and ignored; fewer than three fail.
                    keyElements = unpackedKey.Split("|"c)
                    ' There should be 3 items
                    If keyElements.Count < 3 Then
                        returnCode = False
                    Else
                        ' Make sure 1st element is the checksum: we have an integer here
                        fileChecksum = 0
                        ' NumberStyles.Any with the invariant culture accepts the integer text
                        ' ToString wrote at export, including a leading sign.
                        If Not Integer.TryParse(keyElements(0), NumberStyles.Any, CultureInfo.InvariantCulture, fileChecksum) Then
                            returnCode = False
                        ElseIf fileChecksum <> checkSum Then
                            returnCode = False
                        Else
                            ' 2nd element is the DeploymentLevel:
                            If Not Integer.TryParse(keyElements(1), _
                                                    NumberStyles.Any, _
                                                    CultureInfo.InvariantCulture, m_DeploymentLevelOfSourceFile) Then
                                returnCode = False
                            Else
                                ' 3rd element is the DateTime of first export
                                m_DeploymentDate = Convert.ToDateTime(keyElements(2), CultureInfo.InvariantCulture)
                                ' Done!
                            End If
                        End If
                    End If
                End If

            Else
                ' The XML is not set up properly
                returnCode = False
            End If

        Catch ex As Exception
            ' An exception causes us to return False
            returnCode = False
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        LoadVersionKeyFromXML = returnCode
    End Function

    ' Build the list of files needed for a deployment
    Public Function RequiredSupportFileList(Optional force32Bit As Boolean = False, _
                                            Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of String)
        Dim returnCode As Boolean
        Dim fileName As String

        ' We will return this list
        RequiredSupportFileList = New List(Of String)

        ' Assume success
        returnCode = True

        ' Load the columns because we need them
        If Storage_LoadColumns(connection) Then
            ' Collects each column's support file path in first-seen order, skipping empty paths
            ' and duplicates; when the columns cannot load the list comes back empty.
            For Each editColumn As clsDPProductionColumn In m_Columns
                fileName = editColumn.RequiredSupportFilePath(force32Bit, connection)
                If fileName <> "" AndAlso _
                    Not RequiredSupportFileList.Contains(fileName) Then _
                    RequiredSupportFileList.Add(fileName)
            Next
        Else
            ' Bad news
            returnCode = False
        End If

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
    End Function

    ''' <summary>
    ''' Builds the model node: the version, the four properties, then each column's own XML,
    ''' stopping at the first column failure. The checksum is taken from the finished node's
    ''' InnerText before it is appended to the parent. LoadDefinitionFromXML recomputes it the same
    ''' way. The columns are loaded first if needed, and the call fails if they cannot load.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As XmlDocument, _
                                         ByRef parentNode As XmlNode, _
                                         Optional ByRef checkSum As Integer = 0, _
                                         Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Creates an XML for this production definition

        Dim returnCode As Boolean

        ' Set default return
        returnCode = True

        Try
            If Not xmlDocument Is Nothing AndAlso Not parentNode Is Nothing Then
                If Storage_LoadColumns(connection) Then
                    Dim modelNode As XmlNode

                    ' Create a node for this model
                    modelNode = XML_CreateNewNode(xmlDocument, XML_MODELNODENAME)
                    ' Numbers are written as Long, so the enum and buffer size are converted
                    ' before storing.
                    XML_SetValue(xmlDocument, modelNode, s_XML_DefinitionVersion, CLng(XMLDefinitionFileVersion_Current))

                    ' Store model properties
                    XML_SetValue(xmlDocument, modelNode, s_Name, m_Name)
                    XML_SetValue(xmlDocument, modelNode, s_TemporalBufferSize, CLng(m_TemporalBufferSize))
                    XML_SetValue(xmlDocument, modelNode, s_CreationDate, m_CreationDate)
                    XML_SetValue(xmlDocument, modelNode, s_WeightType, CLng(CInt(m_WeightType)))

                    ' Store columns
                    For Each declaredColumn As clsDPProductionColumn In m_Columns
                        If Not declaredColumn.StoreDefinitionToXML(xmlDocument, modelNode, connection) Then
                            returnCode = False
                            Exit For
                        End If
                    Next

                    ' Sum the model node
                    checkSum = ChecksumForString(modelNode.InnerText)

                    ' Append it to the parent
                    XML_AppendNode(parentNode, modelNode)

                Else
                    returnCode = False
                End If

            Else
                ' The XML is not set up properly
                returnCode = False
            End If

        Catch ex As Exception
            returnCode = False
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        StoreDefinitionToXML = returnCode
    End Function

    ''' <summary>
    ''' Builds "checksum|level|time". For example, checksum 12345 with InfinityExport (1) gives
    ''' "12345|1|" followed by the export time in XML_DATEFORMAT. The text is encrypted with a key
    ''' formed from the checksum text and a fixed suffix, then stored in a VersionKey node under the
    ''' parent. LoadVersionKeyFromXML rebuilds the key from its own checksum and also compares the
    ''' first field with it.
    ''' </summary>
    Public Function StoreVersionKeyToXML(ByRef xmlDocument As XmlDocument, _
                                         ByRef parentNode As XmlNode, _
                                         checkSum As Integer, _
                                         forExportOnly As Boolean) As Boolean
        ' Creates a version key for this production definition

        Dim returnCode As Boolean

        ' Set default return
        returnCode = True

        Try

            Dim keyString As String
            Dim encryptedKey As String

            ' Version key:
            keyString = ""
            ' 1st element:  checksum
            keyString &= checkSum.ToString
            ' 2nd element: DeploymentLevel (as an integer)
            keyString &= "|" & CInt(DeploymentLevel(forExportOnly)).ToString
            ' 3rd element: DateTime of this export
            keyString &= "|" & Now.ToString(XML_DATEFORMAT, CultureInfo.InvariantCulture)
            ' Encrypt it
            encryptedKey = Encrypt(keyString, checkSum.ToString & "VERSION-KEY-MASK-PLACEHOLDER")
            ' Rock
            Dim newVersionNode As XmlNode
            ' The key text is stored as a child value of the same name inside the new node, which
            ' is where LoadVersionKeyFromXML reads it.
            newVersionNode = XML_CreateNewNode(xmlDocument, XML_VERSIONKEYNODENAME)
            XML_SetValue(xmlDocument, newVersionNode, XML_VERSIONKEYNODENAME, encryptedKey)
            XML_AppendNode(parentNode, newVersionNode)

        Catch ex As Exception
            returnCode = False
        End Try

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        StoreVersionKeyToXML = returnCode
    End Function

    ''' <summary>
    ''' Deletes the children before the definition itself: each column (when the columns load), then
    ''' every production output stored for this definition. If the columns cannot load, column
    ''' deletion is skipped without failing. Outputs are first read into a list and the reader
    ''' closed in Finally, and only then deleted one by one.
    ''' </summary>
    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean
        ' Delete all columns, outputs involving a production definition
        Dim returnCode As Boolean

        ' Assume success
        returnCode = True

        ' First try to load the production definitions
        If Storage_LoadColumns(connection) Then
            ' Delete each column
            For Each column As clsDPProductionColumn In m_Columns
                If Not column.Storage_Delete(errorMessage, connection, Nothing) Then returnCode = False
            Next
        End If

        ' Find all production outputs
        If returnCode Then
            Dim outputList As New List(Of clsDPProductionOutput)
            Dim queryString As String
            queryString = clsDPProductionOutput.QueryStringForProductionDefinitionID(CInt(ID), 0)
            If queryString <> "" Then
                Dim dataWrapper As clsDPDataSetWrapper
                dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not dataWrapper Is Nothing Then
                    Try
                        Do While Not dataWrapper.EOF
                            outputList.Add(New clsDPProductionOutput(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        returnCode = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "clsDPExperiment", "")
                    Finally
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    ' Couldn't get data wrapper
                    returnCode = False
                    errorMessage = "Could not access production outputs: " & g_DBAccess.GetLastError("")
                End If
            Else
                ' No output list!
                returnCode = False
                errorMessage = "Could not get clsDPProductionOutput query."
            End If

            ' Delete all outputs
            If returnCode Then
                For Each output As clsDPProductionOutput In outputList
                    ' A stop request marks failure, and the loop then visits the remaining outputs
                    ' without deleting them; the fail message below is passed success when a stop
                    ' was requested.
                    If (Not (threadController Is Nothing)) AndAlso threadController.StopRequested(False) Then
                        returnCode = False
                    Else
                        If Not output.Storage_Delete(errorMessage, connection, threadController) Then returnCode = False
                    End If
                Next
            End If

        End If

        GenerateFailMessage(returnCode OrElse ((Not threadController Is Nothing) AndAlso threadController.StopRequested(False)), System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
        Return returnCode

    End Function

    ''' <summary>
    ''' Loads the columns once. A Nothing list triggers a read of all stored column rows for m_ID,
    ''' while an existing list, even an empty one built in memory, counts as loaded. Reading stops
    ''' at the first invalid row, the reader is closed in Finally, and any failure sets the list
    ''' back to Nothing so the next call retries.
    ''' </summary>
    Protected Function Storage_LoadColumns(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns true on success.
        Dim returnCode As Boolean
        Dim queryString As String
        Dim database_Column As clsDPProductionColumn

        ' Be optimistic
        returnCode = True

        ' Load only once
        If m_Columns Is Nothing Then
            m_Columns = New List(Of clsDPProductionColumn)
            queryString = clsDPProductionColumn.QueryStringForProductionDefinitionID(m_ID)
            If queryString <> "" Then
                Dim dataWrapper As clsDPDataSetWrapper
                dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not dataWrapper Is Nothing Then
                    Try
                        ' An invalid row ends the loop through returnCode on the next test, after
                        ' MoveNext has already run for that row.
                        Do While returnCode AndAlso Not dataWrapper.EOF
                            database_Column = New clsDPProductionColumn(Me, dataWrapper)
                            If database_Column.IsValid Then
                                m_Columns.Add(database_Column)
                            Else
                                ' Interrupt the process at the first error
                                returnCode = False
                            End If
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        returnCode = False
                    Finally
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    returnCode = False
                End If
            Else
                returnCode = False
            End If
        End If

        ' Keep nothing from a failed load so a later call tries again
        If Not returnCode Then m_Columns = Nothing

        GenerateFailMessage(returnCode, System.Reflection.MethodInfo.GetCurrentMethod())
        Storage_LoadColumns = returnCode
    End Function

    ''' <summary>
    ''' Reads the seven stored fields from the current record with matching conversions; the enum
    ''' comes back through CType, and columns are loaded separately by Storage_LoadColumns.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        ' Read values from dataWrapper to reconstruct object.

        Dim returnCode As Boolean

        ' Start optimistic
        returnCode = True

        m_Name = CStr(dataWrapper(s_Name, False))
        m_SourceProjectID = CInt(dataWrapper(s_SourceProjectID, False))
        m_SourceModelID = CInt(dataWrapper(s_SourceModelID, False))
        m_TemporalBufferSize = CInt(dataWrapper(s_TemporalBufferSize, False))
        m_CreationDate = CDate(dataWrapper(s_CreationDate, False))
        m_WeightType = CType(dataWrapper(s_WeightType, False), WeightTypeEnum)
        m_LastExternalDataSourceID = CInt(dataWrapper(s_LastExternalDataSourceID, False))

        Storage_Reload_ClassSpecific = returnCode
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            ' Full table name
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Index 1 covers SourceModelID with WeightType, the pair QueryStringForModelIDAndWeightType
    ''' filters on; index 2 covers Name, the field unique-name generation searches.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_SourceModelID, s_WeightType, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_Name, "", "", "", "", "", "", "", "", "")

        Return success

    End Function

    ''' <summary>
    ''' The project link is declared with Cascade as its first action and NoAction as its second;
    ''' the model link uses NoAction for both.
    ''' </summary>
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim success As Boolean = True

        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_SourceProjectID, "Projects", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_SourceModelID, "Models", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success

    End Function


    ''' <summary>
    ''' Name holds up to 255 characters, matching the limit passed to SetStringValue when writing;
    ''' the integer fields default to 0 and CreationDate to 1/1/1900, the same empty date Clear
    ''' uses.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' Call subroutine to add or change fields.
        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_SourceProjectID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_SourceModelID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_TemporalBufferSize, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Date(success, connection, s_CreationDate, errorMessage, tableChanged, #1/1/1900#)
        Storage_VerifyColumn_Integer(success, connection, s_WeightType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_LastExternalDataSourceID, errorMessage, tableChanged, 0, False)
    End Sub

    ''' <summary>
    ''' Writes the same seven fields Storage_Reload_ClassSpecific reads back; the weight type is
    ''' stored as its integer value.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        ' Values written to record
        Dim returnCode As Boolean

        ' Update values in dataset
        returnCode = True

        dataWrapper.SetStringValue(s_Name, m_Name, 255)
        dataWrapper(s_SourceProjectID, True) = m_SourceProjectID
        dataWrapper(s_SourceModelID, True) = m_SourceModelID
        dataWrapper(s_TemporalBufferSize, False) = m_TemporalBufferSize
        dataWrapper(s_CreationDate, False) = m_CreationDate
        dataWrapper(s_WeightType, False) = m_WeightType
        dataWrapper(s_LastExternalDataSourceID, False) = m_LastExternalDataSourceID

        ' All done
        Storage_Write_ClassSpecific = returnCode
    End Function

    ''' <summary>
    ''' Lists ID, name (shown as Model Name) and creation date for every definition, ordered by
    ''' name.
    ''' </summary>
    Public Shared Function QueryStringForDisplay() As String
        ' Returns an appropriate querry to display all definitions

        QueryStringForDisplay = "SELECT " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Model Name", Storage_TableNameConst, s_Name, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Creation Date", Storage_TableNameConst, s_CreationDate, False) & _
            " FROM " & Storage_TableNameConst & _
            " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)
    End Function

    ''' <summary>
    ''' The ID is appended as a plain integer, so no quoting is involved.
    ''' </summary>
    Public Shared Function QueryStringForID(id As Integer) As String
        ' Returns an appropriate query to access this version

        QueryStringForID = "SELECT * FROM " & Storage_TableNameConst & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & CStr(id)
    End Function

    ''' <summary>
    ''' Selects every definition made from one model, of either weight type.
    ''' </summary>
    Public Shared Function QueryStringForModelID(modelID As Integer) As String
        ' Returns an appropriate query to access this version

        QueryStringForModelID = "SELECT * FROM " & Storage_TableNameConst & _
            " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceModelID, False) & " = " & CStr(modelID) & ")"
    End Function

    ''' <summary>
    ''' Adds the weight type as its integer value to the model filter; for example ProjectWeights
    ''' becomes 2 and ExperimentWeights 1.
    ''' </summary>
    Public Shared Function QueryStringForModelIDAndWeightType(modelID As Integer, weightType As WeightTypeEnum) As String
        ' Returns an appropriate query to access this version

        QueryStringForModelIDAndWeightType = "SELECT * FROM " & Storage_TableNameConst & _
            " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceModelID, False) & " = " & CStr(modelID) & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_WeightType, False) & " = " & CStr(CInt(weightType)) & ")"
    End Function

End Class
