''' <summary>
''' Stores one link between a model and an experiment column at a given ordinal position, along with
''' two sensitivity values for that input. An instance is either filled from an existing data row or
''' built from values and added to storage at once. The referenced experiment column is fetched
''' lazily by Storage_LoadExperimentColumn, and ReleaseResources releases it only when this object
''' did the fetching. IncreaseTotalSensitivities sums sensitivities in memory, and
''' ConvertTotalSensitivitiesToAverage divides those sums by the contribution count and persists the
''' result through HandleChange. Shared functions build SQL text that selects inputs by model, by
''' column, or by column within models not in the Completed state.
''' </summary>
Class clsDPModelInput
    Inherits clsDPObject
    Public Const Object_ClassNameConst As String = "clsDPModelInput"
    Public Const Object_ClassFriendlyNameConst As String = "Model Input"

    Public Const Storage_TableNameConst As String = "ModelInputs"
    ''' <summary>
    ''' Key into the Models table. Storage_VerifyRelationships_ClassSpecific registers this link
    ''' with Cascade as its first action.
    ''' </summary>
    Protected m_ModelID As Integer

    Protected m_ExperimentColumnID As Integer
    Protected m_OrdinalPosition As Integer
    ''' <summary>
    ''' These hold running totals, not averages, once IncreaseTotalSensitivities has been called.
    ''' They become averages again only when ConvertTotalSensitivitiesToAverage runs.
    ''' </summary>
    Protected m_AveragePercentSensitivity As Double
    Protected m_AverageRelativeSensitivity As Double

    ''' <summary>
    ''' This is a cached column object. It is either shared from a source input by the copy
    ''' constructor or fetched by Storage_LoadExperimentColumn.
    ''' </summary>
    Protected m_ExperimentColumn As clsDPExperimentColumn
    ''' <summary>
    ''' Clear sets this to zero; no other member of this class reads or writes it.
    ''' </summary>
    Public m_OutputCount As Int32

    ''' <summary>
    ''' Counts the sensitivity contributions summed into the totals. The value-based constructors
    ''' start it at 1 for their initial values, and each IncreaseTotalSensitivities call adds one.
    ''' </summary>
    Protected m_CombinedInputCount As Integer
    ''' <summary>
    ''' This is set only by Storage_LoadExperimentColumn. It tells ReleaseResources whether the
    ''' cached column belongs to this instance and must be released.
    ''' </summary>
    Protected m_ExperimentColumnLoadedLocally As Boolean

    ''' <summary>
    ''' These column names are shared by reload, write, table and index verification, and the query
    ''' builders, so renaming one changes all of them together.
    ''' </summary>
    Public Const s_ModelID As String = "ModelID"
    Public Const s_ExperimentColumnID As String = "ExperimentColumnID"
    Public Const s_OrdinalPosition As String = "OrdinalPosition"
    Public Const s_AveragePercentSensitivity As String = "AveragePercentSensitivity"
    Public Const s_AverageRelativeSensitivity As String = "AverageRelativeSensitivity"

    Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Fields come from the data row through Storage_Reload. No storage insert happens, and the
    ''' combined count is not assigned here.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Me.Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Copies another input's column reference and values under a new model ID, then inserts a new
    ''' record. The loaded-locally flag stays False, so this copy never releases the column it
    ''' shares with the source.
    ''' </summary>
    Public Sub New(ByVal modelID As Integer, ByVal modelInput As clsDPModelInput, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)
        m_ModelID = modelID
        m_ExperimentColumn = modelInput.m_ExperimentColumn
        m_ExperimentColumnID = modelInput.m_ExperimentColumnID
        m_OrdinalPosition = modelInput.m_OrdinalPosition
        m_AveragePercentSensitivity = modelInput.m_AveragePercentSensitivity
        m_AverageRelativeSensitivity = modelInput.m_AverageRelativeSensitivity
        ' The copied sensitivities count as one contribution, so a later average divides by the
        ' correct number.
        m_CombinedInputCount = 1
        Me.Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' Builds an input from explicit values and stores it immediately through Storage_Add.
    ''' </summary>
    Public Sub New(ByVal modelID As Integer, ByVal experimentColumn As clsDPExperimentColumn, ByVal ordinalPosition As Integer, averagePercentSensitivity As Double, averageRelativeSensitivity As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)
        m_ModelID = modelID
        m_ExperimentColumn = experimentColumn
        ' A missing column is stored as ID 0. Storage_LoadExperimentColumn treats that as having
        ' no column, so DisplayName falls back to "Input #n" and the score becomes 0.
        If experimentColumn IsNot Nothing Then
            m_ExperimentColumnID = experimentColumn.ID
        Else
            m_ExperimentColumnID = 0
        End If
        m_OrdinalPosition = ordinalPosition
        m_AveragePercentSensitivity = averagePercentSensitivity
        m_AverageRelativeSensitivity = averageRelativeSensitivity
        m_CombinedInputCount = 1
        Me.Storage_Add(connection, "")
    End Sub

    Public Overrides Function Clear() As Boolean
        Dim success As Boolean

        ' The base object state is cleared first, and its result is what Clear returns; the field
        ' resets below cannot fail.
        success = Me.Clear_Object()

        m_ModelID = 0

        m_ExperimentColumnID = 0
        m_OrdinalPosition = 0
        m_AveragePercentSensitivity = 0
        m_AverageRelativeSensitivity = 0
        m_OutputCount = 0

        m_ExperimentColumn = Nothing

        m_CombinedInputCount = 0
        m_ExperimentColumnLoadedLocally = False

        Clear = success
    End Function

    ''' <summary>
    ''' Releases base resources first, then the column. Any exception during column release is
    ''' turned into a False result instead of propagating.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim success As Boolean
        Dim localExperimentColumn As clsDPExperimentColumn
        Dim tempException As Exception

        success = MyBase.ReleaseResources()

        Try
            If m_ExperimentColumn IsNot Nothing Then
                localExperimentColumn = m_ExperimentColumn
                ' The field is cleared before the column is released, so this object drops its
                ' reference even if that release fails or throws.
                m_ExperimentColumn = Nothing
                ' A column shared from another input is only detached here, because releasing it
                ' would affect its owner.
                If m_ExperimentColumnLoadedLocally Then
                    If Not localExperimentColumn.ReleaseResources() Then
                        success = False
                    End If
                    m_ExperimentColumnLoadedLocally = False
                End If
            End If
        Catch tempException
            success = False
        End Try

        ReleaseResources = success
    End Function

    Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
        Get
            Object_ClassID = ObjectClassIDEnum.ModelInputs
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim sourceText As String

            sourceText = Me.ReportString

            ' The e-mail form prefixes a type label. For model 12 and column 7 it gives "Inputs:
            ' 12/7"; otherwise the result is just "12/7".
            If includeTypeForEmail Then
                Object_MessageSourceText = "Inputs: " & sourceText
            Else
                Object_MessageSourceText = sourceText
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString As String
        Get
            ReportString = m_ModelID & "/" & m_ExperimentColumnID
        End Get
    End Property

    Public ReadOnly Property AveragePercentSensitivity As Double
        Get
            AveragePercentSensitivity = m_AveragePercentSensitivity
        End Get
    End Property

    Public ReadOnly Property AverageRelativeSensitivity As Double
        Get
            AverageRelativeSensitivity = m_AverageRelativeSensitivity
        End Get
    End Property

    ''' <summary>
    ''' Storage is touched only when the value actually changes. An equal value returns True without
    ''' calling HandleChange.
    ''' </summary>
    Public Function SetAverageRelativeSensitivity(ByVal value As Double, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True

        If m_AverageRelativeSensitivity <> value Then
            m_AverageRelativeSensitivity = value
            success = Me.HandleChange(connection)
        End If

        SetAverageRelativeSensitivity = success
    End Function

    Public ReadOnly Property DisplayName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' The column is loaded on demand. When it cannot be loaded, ordinal position 3 yields
            ' "Input #3".
            If Me.Storage_LoadExperimentColumn(connection) Then
                DisplayName = m_ExperimentColumn.DisplayName
            Else
                DisplayName = "Input #" & m_OrdinalPosition
            End If
        End Get
    End Property

    Public ReadOnly Property ExperimentColumnID As Integer
        Get
            ExperimentColumnID = m_ExperimentColumnID
        End Get
    End Property

    ''' <summary>
    ''' Delegates scoring to the column, passing basisString by reference so the column can fill it.
    ''' When no column is available the score is 0.
    ''' </summary>
    Public Function ExperimentColumnScore(Optional ByRef basisString As String = "", Optional ByVal modelPartialIndex As Integer = 0, Optional ByVal desiredColumnID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        If Me.Storage_LoadExperimentColumn(connection) Then
            ExperimentColumnScore = m_ExperimentColumn.Score(basisString, modelPartialIndex, desiredColumnID, connection)
        Else
            ExperimentColumnScore = 0
        End If
    End Function

    Public ReadOnly Property OrdinalPosition As Integer
        Get
            OrdinalPosition = m_OrdinalPosition
        End Get
    End Property

    Public ReadOnly Property RawInputPriority(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
        Get
            ' When the column cannot be loaded, the priority falls back to Regular.
            If Me.Storage_LoadExperimentColumn(connection) Then
                RawInputPriority = m_ExperimentColumn.RawInputPriority
            Else
                RawInputPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular
            End If
        End Get
    End Property

    ''' <summary>
    ''' Hands this input's model ID and both sensitivities to the column so it can record this
    ''' model's contribution. It returns False when the column cannot be loaded.
    ''' </summary>
    Public Function AddNeuralModelContribution(ByVal modelScore As Double, ByVal modelPartialIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        If Me.Storage_LoadExperimentColumn(connection) Then
            AddNeuralModelContribution = m_ExperimentColumn.AddNeuralModelContribution(m_ModelID, modelPartialIndex, modelScore, m_AveragePercentSensitivity, m_AverageRelativeSensitivity, connection)
        Else
            AddNeuralModelContribution = False
        End If
    End Function

    ''' <summary>
    ''' Turns the accumulated totals into averages. For example, a starting 0.4 plus increases of
    ''' 0.3 and 0.2 gives a total of 0.9 and a count of 3, so the stored average is 0.3. The count
    ''' is left unchanged, so a second call divides again.
    ''' </summary>
    Public Function ConvertTotalSensitivitiesToAverage(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True

        If m_CombinedInputCount > 0 Then
            m_AveragePercentSensitivity /= m_CombinedInputCount
            m_AverageRelativeSensitivity /= m_CombinedInputCount

            success = Me.HandleChange(connection)
        Else
            success = False
        End If

        ' This is called on both paths with the outcome, so the failure branch above is reported
        ' through GenerateFailMessage.
        Me.GenerateFailMessage(success, Reflection.MethodBase.GetCurrentMethod(), "", "")
        ConvertTotalSensitivitiesToAverage = success
    End Function

    ''' <summary>
    ''' Changes are made in memory only, and nothing is persisted here. The sums reach storage when
    ''' ConvertTotalSensitivitiesToAverage calls HandleChange.
    ''' </summary>
    Public Function IncreaseTotalSensitivities(ByVal percentSensitivity As Double, ByVal relativeSensitivity As Double) As Boolean
        m_AveragePercentSensitivity += percentSensitivity
        m_AverageRelativeSensitivity += relativeSensitivity
        m_CombinedInputCount += 1

        IncreaseTotalSensitivities = True
    End Function

#Region "Class-specific Storage Functions"
    Protected Function Storage_LoadExperimentColumn(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True
        ' IDs of zero or below mean there is no column, so the database is not queried.
        If m_ExperimentColumnID <= 0 Then
            success = False
        Else
            ' An already cached column is reused, and the call returns True without a lookup.
            If m_ExperimentColumn Is Nothing Then
                m_ExperimentColumn = Database_ExperimentColumnForID(m_ExperimentColumnID, connection)
                ' The flag is set even when the lookup returns Nothing. In that case success is
                ' False and the field stays Nothing, so the next call tries the lookup again.
                m_ExperimentColumnLoadedLocally = True
                success = Not m_ExperimentColumn Is Nothing
            End If
        End If

        Storage_LoadExperimentColumn = success
    End Function

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean

        success = True

        ' The cached column object is not touched here, even when the reloaded ExperimentColumnID
        ' differs from the previous one.
        m_ModelID = CInt(dataWrapper(s_ModelID))

        m_ExperimentColumnID = CInt(dataWrapper(s_ExperimentColumnID))
        m_OrdinalPosition = CInt(dataWrapper(s_OrdinalPosition))
        m_AveragePercentSensitivity = CDbl(dataWrapper(s_AveragePercentSensitivity))
        m_AverageRelativeSensitivity = CDbl(dataWrapper(s_AverageRelativeSensitivity))

        Storage_Reload_ClassSpecific = success
    End Function

    Public Overrides ReadOnly Property Storage_TableName As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        ' Index 1 pairs ModelID with AveragePercentSensitivity, matching the filter and order of
        ' QueryStringForModelID. Index 2 pairs ExperimentColumnID with OrdinalPosition, matching
        ' QueryStringForExperimentColumnID.
        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ModelID, s_AveragePercentSensitivity, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ExperimentColumnID, s_OrdinalPosition, "", "", "", "", "", "", "", "")

        Storage_VerifyIndices_ClassSpecific = success
    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        ' The Models link uses Cascade for its first action, while the ExperimentColumns link
        ' below uses NoAction for both.
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ModelID, "Models", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Storage_VerifyRelationships_ClassSpecific = success
    End Function

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' Integer columns default to 0 and double columns to 0.0. These match the values Clear
        ' resets the fields to.
        Me.Storage_VerifyColumn_Integer(success, connection, s_ModelID, errorMessage, tableChanged, 0, False)

        Me.Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnID, errorMessage, tableChanged, 0, False)
        Me.Storage_VerifyColumn_Integer(success, connection, s_OrdinalPosition, errorMessage, tableChanged, 0, False)
        Me.Storage_VerifyColumn_Double(success, connection, s_AveragePercentSensitivity, errorMessage, tableChanged, 0.0)
        Me.Storage_VerifyColumn_Double(success, connection, s_AverageRelativeSensitivity, errorMessage, tableChanged, 0.0)
    End Sub

    ''' <summary>
    ''' Writes exactly the five columns that Storage_Reload_ClassSpecific reads. The combined count,
    ''' output count and cached column are never stored.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean

        success = True

        dataWrapper.Value(clsDPModelInput.s_ModelID) = m_ModelID
        dataWrapper.Value(clsDPModelInput.s_ExperimentColumnID) = m_ExperimentColumnID
        dataWrapper.Value(clsDPModelInput.s_OrdinalPosition) = m_OrdinalPosition
        dataWrapper.Value(clsDPModelInput.s_AveragePercentSensitivity) = m_AveragePercentSensitivity
        dataWrapper.Value(clsDPModelInput.s_AverageRelativeSensitivity) = m_AverageRelativeSensitivity

        Storage_Write_ClassSpecific = success
    End Function

#End Region

    ''' <summary>
    ''' Selects one model's inputs with the highest percent sensitivity first. The integer ID is
    ''' concatenated straight into the SQL text.
    ''' </summary>
    Public Shared Function QueryStringForModelID(ByVal modelID As Integer) As String
        QueryStringForModelID = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
             clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) & " = " & modelID & _
             ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_AveragePercentSensitivity, False) & " DESC"
    End Function

    ''' <summary>
    ''' Selects every input that uses a given column, in ascending ordinal position, across all
    ''' models.
    ''' </summary>
    Public Shared Function QueryStringForExperimentColumnID(ByVal experimentColumnID As Integer) As String
        QueryStringForExperimentColumnID = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & _
                    ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_OrdinalPosition, False)
    End Function

    ''' <summary>
    ''' Joins each input to its model and keeps only rows whose model State differs from the integer
    ''' value of Completed. It has no ORDER BY, so row order is unspecified.
    ''' </summary>
    Public Shared Function QueryStringForExperimentColumnIDUsedInActiveModel(ByVal experimentColumnID As Integer) As String
        QueryStringForExperimentColumnIDUsedInActiveModel = "SELECT * FROM (" & Storage_TableNameConst & _
                    " INNER JOIN Models ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelID, False) & _
                    " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Models", s_ID, False) & _
                    ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ") AND (" & _
                            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Models", "State", False) & _
                            " <> " & CInt(clsDPModel.ModelStateEnum.Completed) & ")"
    End Function
End Class
