' Models one stored contribution record that links an input column to an output column through an
' output score and two sensitivity values. The record also keeps a cached input score multiplier,
' which is the output score taken as a percentage times the relative sensitivity. Objects are
' built either from a loaded data row or from raw values. When built from raw values, the
' multiplier is computed first and the record is then added to storage. UpdateValues recomputes
' the multiplier and calls HandleChange only when a value really differs. The storage overrides
' map every field to a column of the same name, and a shared query builder fetches rows by input
' column.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Data.SqlClient

''' <summary>
''' Both column IDs are tied to rows of ExperimentColumns by the relationship checks further down.
''' </summary>
Friend Class clsDPNeuralOutputContribution
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPNeuralOutputContribution"
    Public Const Object_ClassFriendlyNameConst As String = "Neural Output Contribution"
    ''' <summary>
    ''' The shared QueryStringForInputID has no instance, so it reads this constant instead of the
    ''' Storage_TableName property.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "NeuralOutputContributions"

    Protected m_InputColumnID As Integer
    Protected m_OutputColumnID As Integer
    Protected m_OutputScore As Double
    Protected m_PercentSensitivity As Double
    Protected m_RelativeSensitivity As Double
    ''' <summary>
    ''' This value is derived, not set directly. UpdateInputScoreMultiplier computes it from
    ''' m_OutputScore and m_RelativeSensitivity, and it is also persisted so queries can sort on it.
    ''' </summary>
    Protected m_InputScoreMultiplier As Double

    ''' <summary>
    ''' These names serve as the database column names in table verification, reload, write and the
    ''' query builder, so renaming one changes the schema.
    ''' </summary>
    Public Const s_InputColumnID As String = "InputColumnID"
    Public Const s_OutputColumnID As String = "OutputColumnID"
    Public Const s_OutputScore As String = "OutputScore"
    Public Const s_PercentSensitivity As String = "PercentSensitivity"
    Public Const s_RelativeSensitivity As String = "RelativeSensitivity"
    Public Const s_InputScoreMultiplier As String = "InputScoreMultiplier"

#Region "Constructors"

    ''' <summary>
    ''' Leaves every field at zero and touches no storage.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Fills the fields from the current row of the wrapper through the base Storage_Reload, which
    ''' dispatches to Storage_Reload_ClassSpecific.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    Public Sub New(ByVal inputID As Integer,
                   ByVal outputID As Integer,
                   ByVal outputScoreValue As Double,
                   ByVal percentSensitivityValue As Double,
                   ByVal relativeSensitivityValue As Double,
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        Me.m_InputColumnID = inputID
        Me.m_OutputColumnID = outputID

        Me.m_OutputScore = outputScoreValue
        Me.m_PercentSensitivity = percentSensitivityValue
        Me.m_RelativeSensitivity = relativeSensitivityValue

        ' This must run before Storage_Add, because Storage_Write_ClassSpecific copies
        ' m_InputScoreMultiplier as it stands, and that is still zero here.
        Me.UpdateInputScoreMultiplier()

        Me.Storage_Add(connection, "")
    End Sub

#End Region 'Constructors

#Region "Base Object Overrides"

    ''' <summary>
    ''' The base part is cleared first. Its result is what gets returned, since resetting the fields
    ''' below cannot fail.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success = Me.Clear_Object()

        Me.m_InputColumnID = 0
        Me.m_OutputColumnID = 0
        Me.m_OutputScore = 0
        Me.m_PercentSensitivity = 0
        Me.m_RelativeSensitivity = 0
        Me.m_InputScoreMultiplier = 0


        Clear = success
    End Function

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Object_ClassID = ObjectClassIDEnum.NeuralOutputContribution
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

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim retString As String


            ' For example, input 12 and output 34 give "12/34", or "Neural Contribution: 12/34"
            ' when includeTypeForEmail is set. The other two options are ignored.
            retString = CStr(Me.m_InputColumnID) & "/" & CStr(Me.m_OutputColumnID)

            If includeTypeForEmail Then
                retString = "Neural Contribution: " & retString
            End If

            Object_MessageSourceText = retString

        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' No separator follows the prefix. For example, IDs 12/34, score 80 and percent
            ' sensitivity 25 produce "Neural Contribution12/34=80/25".
            ReportString = "Neural Contribution" & Me.m_InputColumnID & "/" & Me.m_OutputColumnID & "=" & Me.m_OutputScore & "/" & Me.m_PercentSensitivity
        End Get
    End Property
#End Region 'Base Object Overrides

#Region "Properties"

    ''' <summary>
    ''' The Integer field widens to Long, and the same happens for OutputColumnID.
    ''' </summary>
    Public ReadOnly Property InputColumnID() As Long
        Get
            InputColumnID = Me.m_InputColumnID
        End Get
    End Property

    Public ReadOnly Property OutputColumnID() As Long
        Get
            OutputColumnID = Me.m_OutputColumnID
        End Get
    End Property

    Public ReadOnly Property OutputScore() As Double
        Get
            OutputScore = Me.m_OutputScore
        End Get
    End Property

    Public ReadOnly Property PercentSensitivity() As Double
        Get
            PercentSensitivity = Me.m_PercentSensitivity
        End Get
    End Property

    Public ReadOnly Property RelativeSensitivity() As Double
        Get
            RelativeSensitivity = Me.m_RelativeSensitivity
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached value without recomputing it. The ByRef debugString is overwritten with
    ''' the two factors to three decimals, for example "Neu(SC80.000*RS0.500)".
    ''' </summary>
    Public Function InputScoreMultiplier(ByRef debugString As String) As Double
        InputScoreMultiplier = Me.m_InputScoreMultiplier

        debugString = "Neu(SC" & Me.m_OutputScore.ToString("F3") & "*RS" & Me.m_RelativeSensitivity.ToString("F3") & ")"
    End Function

#End Region 'Properties

#Region "Update Functions"

    Public Function UpdateInputScoreMultiplier() As Boolean
        ' OutputScore is treated as a percentage. For example, a score of 80 with relative
        ' sensitivity 0.5 gives 0.8 * 0.5 = 0.4.
        Me.m_InputScoreMultiplier = CType((Me.m_OutputScore / 100) * Me.m_RelativeSensitivity, Double)

        UpdateInputScoreMultiplier = True
    End Function

    ''' <summary>
    ''' Each of the three values is compared with the stored one. Any difference marks changed, and
    ''' the multiplier is then recomputed before HandleChange is called, so the saved row stays
    ''' consistent.
    ''' </summary>
    Public Function UpdateValues(ByVal newScore As Double,
                                 ByVal newPercentSensitivity As Double,
                                 ByVal newRelativeSensitivity As Double,
                                 Optional ByRef changed As Boolean = False,
                                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success = True
        ' Reset here so that callers passing a variable ByRef never see a stale True.
        changed = False

        If newScore <> Me.m_OutputScore Then
            Me.m_OutputScore = newScore
            changed = True
        End If

        If newPercentSensitivity <> Me.m_PercentSensitivity Then
            Me.m_PercentSensitivity = newPercentSensitivity
            changed = True
        End If

        If newRelativeSensitivity <> Me.m_RelativeSensitivity Then
            Me.m_RelativeSensitivity = newRelativeSensitivity
            changed = True
        End If

        ' When nothing differs, HandleChange is skipped and the method returns True. Both steps
        ' run even if the first one fails.
        If changed Then
            If Not Me.UpdateInputScoreMultiplier() Then success = False

            If Not Me.HandleChange(connection) Then success = False
        End If

        UpdateValues = success
    End Function

#End Region 'Update Functions

#Region "Storage Functions"

    ''' <summary>
    ''' The stored multiplier is read back as is rather than recomputed, so a row saved under a
    ''' different formula keeps its old value until the next change.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success = True

        Me.m_InputColumnID = CType(dataWrapper.Value(s_InputColumnID), Integer)
        Me.m_OutputColumnID = CType(dataWrapper.Value(s_OutputColumnID), Integer)

        Me.m_OutputScore = CType(dataWrapper.Value(s_OutputScore), Double)
        Me.m_PercentSensitivity = CType(dataWrapper.Value(s_PercentSensitivity), Double)
        Me.m_RelativeSensitivity = CType(dataWrapper.Value(s_RelativeSensitivity), Double)

        Me.m_InputScoreMultiplier = CType(dataWrapper.Value(s_InputScoreMultiplier), Double)

        Storage_Reload_ClassSpecific = success
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success = True

        ' Index 1 covers the same input and output pair that QueryStringForInputID filters on. The
        ' unused trailing column slots are passed as empty strings.
        Database_VerifyIndexWithCheck(success, 1, Me.Storage_TableName, connection, errorMessage,
                                      s_InputColumnID, s_OutputColumnID, "", "", "", "", "", "", "", "")

        Storage_VerifyIndices_ClassSpecific = success
    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success = True

        ' Both ID columns reference the s_ID column of ExperimentColumns, and both use the same
        ' pair of actions, Cascade then NoAction.
        Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_InputColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_OutputColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Storage_VerifyRelationships_ClassSpecific = success
    End Function

    ''' <summary>
    ''' Every column here defaults to 0. The Integer checks also pass False for their last option.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        Storage_VerifyColumn_Integer(success, connection, s_InputColumnID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_OutputColumnID, errorMessage, tableChanged, 0, False)

        Storage_VerifyColumn_Double(success, connection, s_OutputScore, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_PercentSensitivity, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_RelativeSensitivity, errorMessage, tableChanged, 0)

        Storage_VerifyColumn_Double(success, connection, s_InputScoreMultiplier, errorMessage, tableChanged, 0)
    End Sub

    ''' <summary>
    ''' Writes every field, including the cached multiplier, so it mirrors
    ''' Storage_Reload_ClassSpecific column for column.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean = True

        dataWrapper.Value(s_InputColumnID) = Me.m_InputColumnID
        dataWrapper.Value(s_OutputColumnID) = Me.m_OutputColumnID

        dataWrapper.Value(s_OutputScore) = Me.m_OutputScore
        dataWrapper.Value(s_PercentSensitivity) = Me.m_PercentSensitivity
        dataWrapper.Value(s_RelativeSensitivity) = Me.m_RelativeSensitivity

        dataWrapper.Value(s_InputScoreMultiplier) = Me.m_InputScoreMultiplier

        Storage_Write_ClassSpecific = success
    End Function


    ''' <summary>
    ''' Builds SQL text by concatenating integers. For example, inputID 5 with topOnly set gives
    ''' "SELECT TOP 1 * FROM NeuralOutputContributions WHERE (&lt;InputColumnID&gt; = 5) ORDER BY
    ''' &lt;InputScoreMultiplier&gt; DESC", where each column name is the form produced by
    ''' ConstructColumnNameForQuery.
    ''' </summary>
    Public Shared Function QueryStringForInputID(ByVal inputID As Integer, Optional ByVal outputID As Integer = 0, Optional ByVal topOnly As Boolean = False) As String
        Dim queryString As String

        If topOnly Then
            queryString = "SELECT TOP 1 * FROM " & clsDPNeuralOutputContribution.Storage_TableNameConst
        Else
            queryString = "SELECT * FROM " & clsDPNeuralOutputContribution.Storage_TableNameConst
        End If

        queryString &= " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralOutputContribution.Storage_TableNameConst, s_InputColumnID, False) & " = " & CStr(inputID) & ")"

        ' An outputID of 0 means no output filter, so rows whose output ID is 0 cannot be selected
        ' on their own.
        If outputID <> 0 Then
            queryString &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralOutputContribution.Storage_TableNameConst, s_OutputColumnID, False) & " = " & CStr(outputID) & ")"
        End If

        ' The descending order makes TOP 1 return the row with the largest multiplier for the
        ' input. Without topOnly, no order is applied.
        If topOnly Then
            queryString &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralOutputContribution.Storage_TableNameConst, s_InputScoreMultiplier, False) & " DESC"
        End If

        QueryStringForInputID = queryString
    End Function

#End Region 'Storage Functions

End Class
