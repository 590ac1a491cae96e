' Models one stored potential record that links an input column to a desired column through a
' correlation and a high/low detection value. Its cached input score multiplier is the larger of
' the absolute correlation and the detection value. NaN and infinite inputs are turned to zero in
' the raw-value constructor and rejected in UpdateValues, so the multiplier is computed only from
' finite values. The raw-value constructor computes the multiplier before the record is added to
' storage. UpdateValues recomputes the multiplier and calls HandleChange only on a real change.
' The storage overrides map fields to same-named columns, and a shared query builder fetches rows
' by input column, optionally returning only the top-scoring row.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Data.SqlClient
Imports System.Reflection

''' <summary>
''' Both ID columns are tied to ExperimentColumns by the relationship checks below.
''' </summary>
Friend Class clsDPNeuralPotential
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPNeuralPotential"
    Public Const Object_ClassFriendlyNameConst As String = "Neural Potential"
    Public Const Storage_TableNameConst As String = "NeuralPotentials"

    Protected m_InputColumnID As Integer
    Protected m_DesiredColumnID As Integer
    Protected m_Correlation As Double
    Protected m_HighLowDetection As Double
    ''' <summary>
    ''' This value is derived from m_Correlation and m_HighLowDetection by
    ''' UpdateInputScoreMultiplier. It is persisted so the indexes and queries can sort on it.
    ''' </summary>
    Protected m_InputScoreMultiplier As Double

    ''' <summary>
    ''' These names are used as the database column names everywhere in the class, so renaming one
    ''' alters the schema.
    ''' </summary>
    Public Const s_InputColumnID As String = "InputColumnID"
    Public Const s_DesiredColumnID As String = "DesiredColumnID"
    Public Const s_Correlation As String = "Correlation"
    Public Const s_HighLowDetection As String = "HighLowDetection"
    Public Const s_InputScoreMultiplier As String = "InputScoreMultiplier"

#Region "Constructors"

    Public Sub New()
        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Fills the fields from the wrapper's current row through the base Storage_Reload.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' NaN or infinite values are stored as 0 rather than rejected, so this constructor always goes
    ''' on to add the record.
    ''' </summary>
    Public Sub New(ByVal inputID As Integer,
                   ByVal desiredID As Integer,
                   ByVal correlationValue As Double,
                   ByVal highLowDetectionValue As Double,
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        Me.m_InputColumnID = inputID
        Me.m_DesiredColumnID = desiredID

        If Double.IsNaN(correlationValue) OrElse Double.IsInfinity(correlationValue) Then
            Me.m_Correlation = 0
        Else
            Me.m_Correlation = correlationValue
        End If

        If Double.IsNaN(highLowDetectionValue) OrElse Double.IsInfinity(highLowDetectionValue) Then
            Me.m_HighLowDetection = 0
        Else
            Me.m_HighLowDetection = highLowDetectionValue
        End If

        ' This must come before Storage_Add, since the write copies the cached multiplier and it
        ' would otherwise be saved as zero.
        Me.UpdateInputScoreMultiplier()

        Me.Storage_Add(connection, "")
    End Sub

#End Region 'Constructors

#Region "Base Object Overrides"

    ''' <summary>
    ''' The result of the base clear is returned, and the field resets below cannot change it.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim success = Me.Clear_Object()

        Me.m_InputColumnID = 0
        Me.m_DesiredColumnID = 0
        Me.m_Correlation = 0
        Me.m_HighLowDetection = 0
        Me.m_InputScoreMultiplier = 0

        Clear = success
    End Function

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Object_ClassID = ObjectClassIDEnum.NeuralPotential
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

            ' For example, input 12 and desired 34 give "12/34", with a "Neural Potential: "
            ' prefix when includeTypeForEmail is set.
            retString = CStr(Me.m_InputColumnID) & "/" & CStr(Me.m_DesiredColumnID)

            If includeTypeForEmail Then
                retString = "Neural Potential: " & retString
            End If

            Object_MessageSourceText = retString

        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' The friendly name runs straight into the IDs. For example, IDs 12/34 with
            ' correlation 0.5 produce "Neural Potential12/34=0.5".
            ReportString = Object_ClassFriendlyNameConst & Me.m_InputColumnID & "/" & Me.m_DesiredColumnID & "=" & Me.m_Correlation
        End Get
    End Property
#End Region 'Base Object Overrides

#Region "Properties"

    Public ReadOnly Property Correlation() As Double
        Get
            Correlation = Me.m_Correlation
        End Get
    End Property

    ''' <summary>
    ''' The Integer field widens to Long, as it also does for InputColumnID.
    ''' </summary>
    Public ReadOnly Property DesiredColumnID() As Long
        Get
            DesiredColumnID = Me.m_DesiredColumnID
        End Get
    End Property

    Public ReadOnly Property HighLowDetection() As Double
        Get
            HighLowDetection = Me.m_HighLowDetection
        End Get
    End Property

    Public ReadOnly Property InputColumnID() As Long
        Get
            InputColumnID = Me.m_InputColumnID
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached value, and the debug string names whichever factor won the Max. A tie
    ''' falls to the else branch. For example, correlation -0.7 with detection 0.3 gives
    ''' "Pot(C0.700&gt;HL30.0%)", while 0.3 and 0.3 give "Pot(HL30.0%&gt;C0.300)".
    ''' </summary>
    Public Function InputScoreMultiplier(ByRef debugString As String) As Double
        InputScoreMultiplier = Me.m_InputScoreMultiplier

        If Math.Abs(Me.m_Correlation) > Me.m_HighLowDetection Then
            debugString = "Pot(C" & Math.Abs(Me.m_Correlation).ToString("F3") & ">HL" & (Me.m_HighLowDetection * 100).ToString("F1") & "%)"
        Else
            debugString = "Pot(HL" & (Me.m_HighLowDetection * 100).ToString("F1") & "%>C" & Math.Abs(Me.m_Correlation).ToString("F3") & ")"
        End If
    End Function

#End Region 'Properties

#Region "Update Functions"

    Public Function UpdateInputScoreMultiplier() As Boolean
        ' The sign of the correlation is dropped before the comparison. For example, correlation
        ' -0.7 with detection 0.3 gives Max(0.7, 0.3) = 0.7.
        Me.m_InputScoreMultiplier = Math.Max(Math.Abs(Me.m_Correlation), Me.m_HighLowDetection)

        UpdateInputScoreMultiplier = True
    End Function


    ''' <summary>
    ''' An invalid value sets success to False and keeps its old value, yet a valid value passed
    ''' alongside it is still applied and saved. Only the last failure reason survives in
    ''' errorMessage.
    ''' </summary>
    Public Function UpdateValues(ByVal newCorrelation As Double,
                                 ByVal newHighLowDetection As Double,
                                 Optional ByRef changed As Boolean = False,
                                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success = True
        Dim errorMessage = ""

        ' Reset first so that a caller's ByRef flag reports only this call.
        changed = False

        If Double.IsNaN(newCorrelation) OrElse Double.IsInfinity(newCorrelation) Then
            success = False
            errorMessage = "Correlation invalid."
        ElseIf newCorrelation <> Me.m_Correlation Then
            Me.m_Correlation = newCorrelation
            changed = True
        End If

        If Double.IsNaN(newHighLowDetection) OrElse Double.IsInfinity(newHighLowDetection) Then
            success = False
            errorMessage = "H/L Detection invalid."
        ElseIf newHighLowDetection <> Me.m_HighLowDetection Then
            Me.m_HighLowDetection = newHighLowDetection
            changed = True
        End If


        ' Both steps run even if the first one fails, and each one overwrites errorMessage when it
        ' fails.
        If changed Then
            If Not Me.UpdateInputScoreMultiplier() Then
                success = False
                errorMessage = "UpdateInputScoreMultiplier failed."
            End If

            If Not Me.HandleChange(connection) Then
                success = False
                errorMessage = "HandleChange failed."
            End If

        End If

        ' This is called on every path, passing the final success and the last recorded message.
        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

        UpdateValues = success
    End Function

#End Region 'Update Functions

#Region "Storage Functions"


    ''' <summary>
    ''' The stored multiplier is taken as saved rather than recomputed from the loaded correlation
    ''' and detection values.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success = True

        Me.m_InputColumnID = CType(dataWrapper.Value(s_InputColumnID), Integer)
        Me.m_DesiredColumnID = CType(dataWrapper.Value(s_DesiredColumnID), Integer)

        Me.m_Correlation = CType(dataWrapper.Value(s_Correlation), Double)
        Me.m_HighLowDetection = CType(dataWrapper.Value(s_HighLowDetection), Double)

        Me.m_InputScoreMultiplier = CType(dataWrapper.Value(s_InputScoreMultiplier), Double)

        Storage_Reload_ClassSpecific = success
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean = True

        ' Index 1 matches a query filtered by input alone and sorted by multiplier. Index 2 adds
        ' the desired column for the filtered form. Unused slots are empty strings.
        Database_VerifyIndexWithCheck(success, 1, Me.Storage_TableName, connection, errorMessage,
                                      s_InputColumnID, s_InputScoreMultiplier, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Me.Storage_TableName, connection, errorMessage,
                                      s_InputColumnID, s_DesiredColumnID, s_InputScoreMultiplier, "", "", "", "", "", "", "")

        Storage_VerifyIndices_ClassSpecific = success
    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success = True

        ' Both ID columns reference ExperimentColumns by s_ID, with the actions Cascade then
        ' NoAction.
        Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_InputColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Me.Storage_TableName, s_DesiredColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Storage_VerifyRelationships_ClassSpecific = success
    End Function


    ''' <summary>
    ''' Each column is verified with a default of 0. The Integer checks also pass False for their
    ''' last option.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        Storage_VerifyColumn_Integer(success, connection, s_InputColumnID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DesiredColumnID, errorMessage, tableChanged, 0, False)

        Storage_VerifyColumn_Double(success, connection, s_Correlation, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_HighLowDetection, errorMessage, tableChanged, 0)

        Storage_VerifyColumn_Double(success, connection, s_InputScoreMultiplier, errorMessage, tableChanged, 0)
    End Sub

    ''' <summary>
    ''' Writes every field, including the cached multiplier, mirroring the reload column for column.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean = True

        dataWrapper.Value(s_InputColumnID) = Me.m_InputColumnID
        dataWrapper.Value(s_DesiredColumnID) = Me.m_DesiredColumnID

        dataWrapper.Value(s_Correlation) = Me.m_Correlation
        dataWrapper.Value(s_HighLowDetection) = Me.m_HighLowDetection

        dataWrapper.Value(s_InputScoreMultiplier) = Me.m_InputScoreMultiplier

        Storage_Write_ClassSpecific = success
    End Function


    ''' <summary>
    ''' Builds SQL by concatenating integer IDs. For example, inputID 5, desiredID 9 and topOnly set
    ''' give "SELECT TOP 1 * FROM NeuralPotentials WHERE (&lt;InputColumnID&gt; = 5) AND
    ''' (&lt;DesiredColumnID&gt; = 9) ORDER BY &lt;InputScoreMultiplier&gt; DESC".
    ''' </summary>
    Public Shared Function QueryStringForInputID(ByVal inputID As Integer, Optional ByVal desiredID As Integer = 0, Optional ByVal topOnly As Boolean = False) As String
        Dim queryString As String

        If topOnly Then
            queryString = "SELECT TOP 1 * FROM " & clsDPNeuralPotential.Storage_TableNameConst
        Else
            queryString = "SELECT * FROM " & clsDPNeuralPotential.Storage_TableNameConst
        End If

        queryString &= " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralPotential.Storage_TableNameConst, s_InputColumnID, False) & " = " & CStr(inputID) & ")"

        ' A desiredID of 0 means no desired-column filter, so 0 cannot be used as a real ID here.
        If desiredID <> 0 Then
            queryString &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralPotential.Storage_TableNameConst, s_DesiredColumnID, False) & " = " & CStr(desiredID) & ")"
        End If

        ' The descending sort makes TOP 1 return the highest multiplier. Without topOnly, rows
        ' come back in no set order.
        If topOnly Then
            queryString &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPNeuralPotential.Storage_TableNameConst, s_InputScoreMultiplier, False) & " DESC"
        End If

        QueryStringForInputID = queryString
    End Function

#End Region 'Storage Functions

End Class
