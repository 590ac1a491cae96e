' Holds one imported data source record and persists it as a row of the ExternalDataSources table
' through the base object's storage methods. A record is a local or network file, an Excel sheet,
' or a table copied or accessed from another database, together with its parsing settings. Each
' single-field Set method changes its field only when the value differs and then stores it through
' HandleChange with the caller's connection, while the bulk Set...Parsing methods change memory
' only. Storage_Add and Storage_Reload_ClassSpecific both end in VerifyEntry, which derives the
' local data table name from the record ID and moves an Unused state to EntryCreated, saving again
' when it does. The shared QueryStringFor functions build SQL text for listing and finding records
' and for showing imported data, and the nested Import_Column class carries per-column analysis
' results.
Imports System.Globalization

Friend Class clsDPExternalDataSource
    Inherits clsDPObject

    ''' <summary>
    ''' The numeric values are stored in the Type column and index ExternalDataSourceTypeEnumString;
    ''' NumberOfTypes (6) is a count that bounds the loop in ComboColumnForType and is not a source
    ''' type itself.
    ''' </summary>
    Public Enum ExternalDataSourceTypeEnum
        Unused
        LocalFile
        NetworkFile
        CopiedExternalTable
        AccessedExternalTable
        ExcelSpreadsheet
        NumberOfTypes
    End Enum
    ''' <summary>
    ''' One label per real type in enum order, six in all, so the enum value indexes this array
    ''' directly; Unused (0) has the empty label and NumberOfTypes would fall past the end.
    ''' </summary>
    Public Shared ExternalDataSourceTypeEnumString() As String = { _
        "", "Local File", "Network File", _
        "Copied Table", "Accessed Table", "Excel Spreadsheet"}

    ''' <summary>
    ''' Stored as an integer in the State column; SetState stamps the import date on DataImported
    ''' and on the first move to DataAvailable, and QueryStringForDisplay lists only DataAvailable
    ''' rows.
    ''' </summary>
    Public Enum ExternalDataSourceStateEnum
        Unused
        EntryCreated
        TableCreated
        TableCreationFailed
        DataImported
        DataImportFailed
        DataAvailable
    End Enum
    ''' <summary>
    ''' Seven labels, one per state value from Unused (0) to DataAvailable (6), so a state value
    ''' indexes this array directly.
    ''' </summary>
    Public Shared ExternalDataSourceStateEnumString() As String = { _
        "", "Entry Created", "Table Created", "Table Creation Failed", _
        "Data Pre-Imported", "Data Import Failed", "Available"}

    Public Const Object_ClassNameConst As String = "clsDPExternalDataSource"
    Public Const Object_ClassFriendlyNameConst As String = "External Data Source"
    Public Const Storage_TableNameConst As String = "ExternalDataSources"
    ''' <summary>
    ''' VerifyEntry builds the local data table name as this prefix followed by the record ID, and
    ''' LocalDataTableName(True) appends the temp suffix, so record 42 uses ImportedData_42 and
    ''' ImportedData_42_Temp.
    ''' </summary>
    Public Const PREFIX_EXTERNAL_DATA_TABLE As String = "ImportedData_"
    Public Const SUFFIX_TEMP_DATA_TABLE As String = "_Temp"
    ''' <summary>
    ''' Row limits written into the TOP clause of QueryStringForDataTableDisplay (1000) and
    ''' QueryStringForColumnValueDisplay (100).
    ''' </summary>
    Public Const MAXIMUM_DISPLAY_ROWS As Integer = 1000
    Public Const MAXIMUM_DISPLAY_ROWS_FOR_COLUMNVALUE As Integer = 100

    Private m_DisplayName As String
    Private m_Type As ExternalDataSourceTypeEnum
    Private m_State As ExternalDataSourceStateEnum
    ''' <summary>
    ''' Name of the table in this database that holds the imported rows; empty until VerifyEntry
    ''' sets it once the record has an ID.
    ''' </summary>
    Private m_LocalDataTableName As String
    Private m_ImportingComputerName As String
    Private m_DateImported As Date
    Private m_DataIsSequential As Boolean
    Private m_SourceDescription As String

    Private m_Database_Server As String
    Private m_Database_Server_AuthenticationType As clsDPDatabaseAccess.AuthenticationTypeEnum
    Private m_Database_Server_Login As String
    ''' <summary>
    ''' Kept in memory exactly as set; Storage_Write_ClassSpecific passes it through Encrypt before
    ''' writing and Storage_Reload_ClassSpecific passes the stored text through Decrypt after
    ''' reading.
    ''' </summary>
    Private m_Database_Server_Password As String
    Private m_Database_Name As String
    Private m_Database_Table As String

    Private m_TextFile_DecimalSymbol As String
    Private m_TextFile_ColumnSeparator As String
    Private m_TextFile_RowTerminator As String
    Private m_TextFile_DateFormat As String
    Private m_TextFile_TimeFormat As String
    Private m_TextFile_DateTimeCombined As Boolean

    Private m_NonDatabase_SourceFilePath As String

    ''' <summary>
    ''' When true the first row read is a header row, so NonDatabase_FirstRow returns one more than
    ''' m_NonDatabase_FirstRowIncludingHeader.
    ''' </summary>
    Private m_NonDatabase_FirstRowHeaders As Boolean
    Private m_NonDatabase_FirstRowIncludingHeader As Integer
    Private m_NonDatabase_LastRow As Integer

    ''' <summary>
    ''' Per-column analysis results; this class never assigns the list, so it must be set before
    ''' EnsureColumnNamesUnique or HasDateColumn is called, or both throw on Nothing.
    ''' </summary>
    Public m_ColumnList As List(Of Import_Column)

    ''' <summary>
    ''' Set by the deferSave path of SetDisplayName and SetDisplayNameToDefault, and cleared
    ''' whenever Storage_Write_ClassSpecific writes the row.
    ''' </summary>
    Protected m_HasPendingChanges As Boolean
    Protected m_SampleDateString As String      'This should be reset between "AnalyzeDataTable" and "ImportFromFile"
    Protected m_TemporaryFileName As String

    ''' <summary>
    ''' Both are built lazily by DateProvider and DecimalProvider and set back to Nothing by Clear;
    ''' the decimal one is also dropped whenever the decimal symbol changes.
    ''' </summary>
    Protected m_DecimalProvider As CultureInfo
    Protected m_DateProvider As CultureInfo

    ''' <summary>
    ''' Column names in the ExternalDataSources table, shared by the reload, write, table-verify,
    ''' index and query code. The password field is stored under the column named by the value of
    ''' s_Database_Server_Password, and the first-row field under NonDatabase_FirstRow, not under
    ''' the field names.
    ''' </summary>
    Public Const s_DisplayName As String = "DisplayName"
    Public Const s_Type As String = "Type"
    Public Const s_State As String = "State"
    Public Const s_LocalDataTableName As String = "LocalDataTableName"
    Public Const s_ImportingComputerName As String = "ImportingComputerName"
    Public Const s_DateImported As String = "DateImported"
    Public Const s_DataIsSequential As String = "DataIsSequential"
    Public Const s_SourceDescription As String = "SourceDescription"
    Public Const s_Database_Server As String = "Database_Server"
    Public Const s_Database_Server_AuthenticationType As String = "Database_Server_AuthenticationType"
    Public Const s_Database_Server_Login As String = "Database_Server_Login"
    Public Const s_Database_Server_Password As String = "Database_Server_Settings"
    Public Const s_Database_Name As String = "Database_Name"
    Public Const s_Database_Table As String = "Database_Table"
    Public Const s_TextFile_DecimalSymbol As String = "TextFile_DecimalSymbol"
    Public Const s_TextFile_ColumnSeparator As String = "TextFile_ColumnSeparator"
    Public Const s_TextFile_RowTerminator As String = "TextFile_RowTerminator"
    Public Const s_TextFile_DateFormat As String = "TextFile_DateFormat"
    Public Const s_TextFile_TimeFormat As String = "TextFile_TimeFormat"
    Public Const s_TextFile_DateTimeCombined As String = "TextFile_DateTimeCombined"
    Public Const s_NonDatabase_SourceFilePath As String = "NonDatabase_SourceFilePath"
    Public Const s_NonDatabase_FirstRowHeaders As String = "NonDatabase_FirstRowHeaders"
    Public Const s_NonDatabase_FirstRowIncludingHeader As String = "NonDatabase_FirstRow"
    Public Const s_NonDatabase_LastRow As String = "NonDatabase_LastRow"

    'Public Class for returning the results of data analysis
    Public Class Import_Column
        Public m_Name As String
        Public m_Type As clsDPDatabaseAccess.ColumnDataTypeEnum
        Public m_MaxWidth As Integer
        Public m_ValidDateTimeFormats As List(Of String)
        Public m_DataIsSequential As Boolean  'This MUST be set by outside calling code
        Public m_LastNumericalValue As Double
        Public m_LastDateValue As Date

        ''' <summary>
        ''' A column no one has analysed yet is type_float with width 0, so it counts as numeric;
        ''' the last-value fields start at Double.MinValue and at OADate 0, the zero date this file
        ''' also uses for an unset import date.
        ''' </summary>
        Public Sub New()
            m_Name = ""
            m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
            m_MaxWidth = 0
            m_ValidDateTimeFormats = Nothing
            m_DataIsSequential = True
            m_LastNumericalValue = Double.MinValue
            m_LastDateValue = Date.FromOADate(0)
        End Sub

        ''' <summary>
        ''' Never less than 1, so a column whose widest value was 0 characters is still imported
        ''' with width 1.
        ''' </summary>
        Public ReadOnly Property ImportWidth() As Integer
            Get
                Return Math.Max(m_MaxWidth, 1)
            End Get
        End Property

        ''' <summary>
        ''' When defineTextNullColumnsAsText is true, every type IsNumeric accepts is returned as
        ''' type_nvarchar; otherwise, and for all non-numeric types, the analysed m_Type comes back
        ''' unchanged. A type_int column gives type_nvarchar with the flag set and type_int without
        ''' it.
        ''' </summary>
        Public ReadOnly Property ImportType(ByVal defineTextNullColumnsAsText As Boolean) As clsDPDatabaseAccess.ColumnDataTypeEnum
            Get
                If (IsNumeric AndAlso defineTextNullColumnsAsText) Then
                    Return clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                Else : Return m_Type
                End If
            End Get
        End Property

        Public ReadOnly Property IsDate() As Boolean
            Get
                Return (m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime)
            End Get
        End Property

        ''' <summary>
        ''' Whole-number types only; type_binary and type_bit count as integers, while type_decimal,
        ''' type_float, type_numeric and type_real are numeric but not integer.
        ''' </summary>
        Public ReadOnly Property IsInteger() As Boolean
            Get
                Select Case m_Type
                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bigint, clsDPDatabaseAccess.ColumnDataTypeEnum.type_binary, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_tinyint
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' The IsInteger set plus the four fractional types, so a column still at the default
        ''' type_float is numeric.
        ''' </summary>
        Public ReadOnly Property IsNumeric() As Boolean
            Get
                Select Case m_Type
                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bigint, clsDPDatabaseAccess.ColumnDataTypeEnum.type_binary, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit, clsDPDatabaseAccess.ColumnDataTypeEnum.type_decimal, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_numeric, clsDPDatabaseAccess.ColumnDataTypeEnum.type_real, _
                        clsDPDatabaseAccess.ColumnDataTypeEnum.type_tinyint
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Leaves every field at its default; nothing is read or stored.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Loads the object from the wrapper's current row through Storage_Reload, passing an empty
    ''' error message.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New()
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Creates and immediately stores a new record. The source path is kept only for LocalFile and
    ''' NetworkFile; Storage_Add then inserts the row, and VerifyEntry assigns the local table name
    ''' and the EntryCreated state. The connection goes by reference straight through to
    ''' Storage_Add.
    ''' </summary>
    Public Sub New(ByVal newName As String, ByVal newType As ExternalDataSourceTypeEnum, ByVal sourceFilePath As String, ByVal importingCompName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New()

        m_DisplayName = newName
        m_Type = newType
        m_ImportingComputerName = importingCompName

        Select Case m_Type
            Case ExternalDataSourceTypeEnum.LocalFile, ExternalDataSourceTypeEnum.NetworkFile
                m_NonDatabase_SourceFilePath = sourceFilePath
        End Select
        Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' Runs Clear_Object first, then resets the fields: the column separator to a comma, the
    ''' decimal symbol to a period, first-row headers to true and the authentication type to
    ''' WindowsAuthentication, and drops the cached culture providers so the next read rebuilds
    ''' them.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean = Clear_Object()

        m_DisplayName = ""
        m_Type = 0
        m_State = 0
        m_LocalDataTableName = ""
        m_ImportingComputerName = ""
        ' OADate 0 is the zero date that SetState treats as never imported.
        m_DateImported = Date.FromOADate(0)
        m_DataIsSequential = False
        m_SourceDescription = ""

        m_Database_Server = ""
        m_Database_Server_AuthenticationType = clsDPDatabaseAccess.AuthenticationTypeEnum.WindowsAuthentication
        m_Database_Server_Login = ""
        m_Database_Server_Password = ""
        m_Database_Name = ""
        m_Database_Table = ""

        m_TextFile_ColumnSeparator = ","
        m_TextFile_DecimalSymbol = "."
        m_TextFile_DateFormat = ""
        m_TextFile_TimeFormat = ""

        m_NonDatabase_SourceFilePath = ""

        m_NonDatabase_FirstRowHeaders = True
        m_NonDatabase_FirstRowIncludingHeader = 0
        m_NonDatabase_LastRow = 0

        m_HasPendingChanges = False

        m_SampleDateString = ""
        m_TemporaryFileName = ""

        m_DecimalProvider = Nothing
        m_DateProvider = Nothing

        Return success
    End Function

    Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ExternalDataSource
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
    ''' Only includeTypeForEmail changes the result, putting an 'External Data Source: ' prefix
    ''' before the display name; useShortName and includeParents have no effect here.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                      Optional ByVal includeTypeForEmail As Boolean = False, _
                                                      Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim elementString As String = Me.DisplayName
            If (includeTypeForEmail) Then
                elementString = "External Data Source: " & elementString
            End If
            Return elementString
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' A source named Sales with ID 12 gives 'Sales (EDS#12)'.
            Return Me.DisplayName & " (EDS#" & m_ID & ")"
        End Get
    End Property


    Public ReadOnly Property DataIsSequential() As Boolean
        Get
            Return m_DataIsSequential
        End Get
    End Property

    ''' <summary>
    ''' Like the other single-field setters, this writes through HandleChange only when the value
    ''' actually changes; an unchanged value returns True without touching storage.
    ''' </summary>
    Public Function SetDataIsSequential(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_DataIsSequential <> value) Then
            m_DataIsSequential = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Asks the database for the columns of the local data table on every read, so it reflects the
    ''' table as it now exists, not m_ColumnList.
    ''' </summary>
    Public ReadOnly Property DataTableColumnList(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPDatabaseAccess.ColumnInfo)
        Get
            Dim dtColumnList As List(Of clsDPDatabaseAccess.ColumnInfo) = Nothing
            g_DBAccess.ColumnsInTable(m_LocalDataTableName, dtColumnList, connection)
            Return dtColumnList
        End Get
    End Property

    ''' <summary>
    ''' Built on first use as a copy of the installed UI culture and then cached; Clone gives a
    ''' writable copy, unlike the read-only installed culture.
    ''' </summary>
    Public ReadOnly Property DateProvider() As System.Globalization.CultureInfo
        Get
            If (m_DateProvider Is Nothing) Then
                m_DateProvider = DirectCast(CultureInfo.InstalledUICulture.Clone(), System.Globalization.CultureInfo)
            End If
            Return m_DateProvider
        End Get
    End Property

    Public ReadOnly Property DecimalProvider() As System.Globalization.CultureInfo
        Get
            If (m_DecimalProvider Is Nothing) Then
                m_DecimalProvider = DirectCast(CultureInfo.InstalledUICulture.Clone(), System.Globalization.CultureInfo)
                ' The decimal separator is copied from the text file setting when the provider is
                ' first built. The provider is then kept until Clear or a change of the decimal
                ' symbol sets it back to Nothing.
                m_DecimalProvider.NumberFormat.NumberDecimalSeparator = Me.TextFile_DecimalCharacter
            End If
            Return m_DecimalProvider
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
    End Property

    ''' <summary>
    ''' With deferSave the new name stays in memory and only m_HasPendingChanges is set, leaving the
    ''' write to a later save; otherwise HandleChange stores it at once.
    ''' </summary>
    Public Function SetDisplayName(ByVal value As String, Optional ByVal deferSave As Boolean = False, _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_DisplayName <> value) Then
            m_DisplayName = value

            If (deferSave) Then
                m_HasPendingChanges = True

            Else        'Make the change permanent
                success = HandleChange(connection)
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Compares every pair of column names case-insensitively and appends ' (n)' to each later
    ''' duplicate, with n counting up from 2 for each earlier name. Names A, a, A become A, a (2), A
    ''' (3): while the first column is checked, both later ones match, and the renamed ones no
    ''' longer match each other. The result is always True.
    ''' </summary>
    Public Function EnsureColumnNamesUnique() As Boolean
        Dim success As Boolean = True
        Dim addString As Integer

        Dim iColumn As Integer
        For iColumn = 0 To m_ColumnList.Count - 2
            addString = 2
            Dim istart As Integer = iColumn + 1
            For jColumn = istart To m_ColumnList.Count - 1
                If (m_ColumnList(iColumn).m_Name.ToUpper() = m_ColumnList(jColumn).m_Name.ToUpper()) Then
                    m_ColumnList(jColumn).m_Name = m_ColumnList(jColumn).m_Name & " (" & addString & ")"
                    addString += 1
                End If
            Next jColumn
        Next iColumn

        Return success
    End Function

    ''' <summary>
    ''' True as soon as one column reports IsDate (type_datetime); an empty list gives False.
    ''' </summary>
    Public ReadOnly Property HasDateColumn() As Boolean
        Get
            Dim hasDateField As Boolean = False

            For Each iColumn In m_ColumnList
                If (iColumn.IsDate) Then
                    hasDateField = True
                    Exit For
                End If
            Next

            Return hasDateField
        End Get
    End Property

    Public ReadOnly Property HasPendingChanges() As Boolean
        Get
            Return m_HasPendingChanges
        End Get
    End Property

    Public ReadOnly Property ImportingComputerName() As String
        Get
            Return m_ImportingComputerName
        End Get
    End Property

    Public Function SetImportingComputerName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_ImportingComputerName <> value) Then
            m_ImportingComputerName = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Delegates to Database_ExternalDataSourceInUse with this record's ID, so the check runs
    ''' against the database on each read.
    ''' </summary>
    Public ReadOnly Property IsInUse(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Return Database_ExternalDataSourceInUse(m_ID, connection)
        End Get
    End Property

    ''' <summary>
    ''' Pass True to get the staging table name with the _Temp suffix instead of the final table
    ''' name.
    ''' </summary>
    Public ReadOnly Property LocalDataTableName(Optional ByVal tempTableName As Boolean = False) As String
        Get
            Dim tableName As String = m_LocalDataTableName
            If (tempTableName) Then
                tableName = tableName & SUFFIX_TEMP_DATA_TABLE
            End If
            Return tableName
        End Get
    End Property

    Public Property SampleDateString() As String
        Get
            Return m_SampleDateString
        End Get
        Set(value As String)
            m_SampleDateString = value
        End Set
    End Property

    Public ReadOnly Property State() As ExternalDataSourceStateEnum
        Get
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' The import date is stamped when the state becomes DataImported, or when it becomes
    ''' DataAvailable while the date is still OADate 0, so reaching DataAvailable after a pre-import
    ''' keeps the earlier stamp. The time comes from g_DBAccess.GetDatabaseTime when g_DBAccess
    ''' exists, else from the local clock, and the change is then stored through HandleChange.
    ''' </summary>
    Public Function SetState(ByVal value As ExternalDataSourceStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_State) Then
            m_State = value
            If (m_State = ExternalDataSourceStateEnum.DataImported OrElse _
                    (m_State = ExternalDataSourceStateEnum.DataAvailable AndAlso _
                    (m_DateImported = Date.FromOADate(0)))) Then
                If (Not g_DBAccess Is Nothing) Then
                    m_DateImported = g_DBAccess.GetDatabaseTime(connection, False)
                Else : m_DateImported = Now()
                End If
            End If
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public Property TemporaryFileName() As String
        Get
            Return m_TemporaryFileName
        End Get
        Set(value As String)
            m_TemporaryFileName = value
        End Set
    End Property

    Public ReadOnly Property [Type]() As ExternalDataSourceTypeEnum
        Get
            Return m_Type
        End Get
    End Property

    ''' <summary>
    ''' The type, server, database name, table and source path setters all rebuild
    ''' m_SourceDescription before HandleChange, so the stored description matches the new value.
    ''' </summary>
    Public Function SetType(ByVal value As ExternalDataSourceTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Type <> value) Then
            m_Type = value
            UpdateSourceDescription()
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Name() As String
        Get
            Return m_Database_Name
        End Get
    End Property

    Public Function SetDatabase_Name(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Name <> value) Then
            m_Database_Name = value
            UpdateSourceDescription()
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Server() As String
        Get
            Return m_Database_Server
        End Get
    End Property

    Public Function SetDatabase_Server(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Server <> value) Then
            m_Database_Server = value
            UpdateSourceDescription()
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Server_AuthenticationType() As clsDPDatabaseAccess.AuthenticationTypeEnum
        Get
            Return m_Database_Server_AuthenticationType
        End Get
    End Property

    Public Function SetDatabase_Server_AuthenticationType(ByVal value As clsDPDatabaseAccess.AuthenticationTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Server_AuthenticationType <> value) Then
            m_Database_Server_AuthenticationType = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Server_Login() As String
        Get
            Return m_Database_Server_Login
        End Get
    End Property

    Public Function SetDatabase_Server_Login(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Server_Login <> value) Then
            m_Database_Server_Login = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Server_Password() As String
        Get
            Return m_Database_Server_Password
        End Get
    End Property

    Public Function SetDatabase_Server_Password(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Server_Password <> value) Then
            m_Database_Server_Password = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Database_Table() As String
        Get
            Return m_Database_Table
        End Get
    End Property

    Public Function SetDatabase_Table(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Database_Table <> value) Then
            m_Database_Table = value
            UpdateSourceDescription()
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Row where the data starts: one past the configured first row when that row holds headers.
    ''' With headers on and a configured first row of 3 this returns 4; with headers off it returns
    ''' 3.
    ''' </summary>
    Public ReadOnly Property NonDatabase_FirstRow() As Integer
        Get
            If (m_NonDatabase_FirstRowHeaders) Then
                Return m_NonDatabase_FirstRowIncludingHeader + 1
            End If
            Return m_NonDatabase_FirstRowIncludingHeader
        End Get
    End Property

    Public ReadOnly Property NonDatabase_FirstRowHeaders() As Boolean
        Get
            Return m_NonDatabase_FirstRowHeaders
        End Get
    End Property

    Public Function SetNonDatabase_FirstRowHeaders(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_NonDatabase_FirstRowHeaders) Then
            m_NonDatabase_FirstRowHeaders = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property NonDatabase_FirstRowIncludingHeader() As Integer
        Get
            Return m_NonDatabase_FirstRowIncludingHeader
        End Get
    End Property

    Public Function SetNonDatabase_FirstRowIncludingHeader(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_NonDatabase_FirstRowIncludingHeader) Then
            m_NonDatabase_FirstRowIncludingHeader = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property NonDatabase_LastRow() As Integer
        Get
            Return m_NonDatabase_LastRow
        End Get
    End Property

    Public Function SetNonDatabase_LastRow(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_NonDatabase_LastRow) Then
            m_NonDatabase_LastRow = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property NonDatabase_SourceFilePath() As String
        Get
            Return m_NonDatabase_SourceFilePath
        End Get
    End Property

    Public Function SetNonDatabase_SourceFilePath(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_NonDatabase_SourceFilePath <> value) Then
            m_NonDatabase_SourceFilePath = value
            UpdateSourceDescription()
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Sets the Excel row settings in memory only. There is no HandleChange call and
    ''' m_HasPendingChanges is not set, so these values reach storage only when the record is next
    ''' written.
    ''' </summary>
    Public Function SetExcelFileParsing(ByVal firstRowHeaders As Boolean, ByVal firstRowIncludingHeader As Integer, ByVal lastRow As Integer) As Boolean
        Dim success As Boolean = True

        m_NonDatabase_FirstRowHeaders = firstRowHeaders
        m_NonDatabase_FirstRowIncludingHeader = firstRowIncludingHeader
        m_NonDatabase_LastRow = lastRow

        Return success
    End Function

    Public ReadOnly Property TextFile_ColumnSeparator() As String
        Get
            Return m_TextFile_ColumnSeparator
        End Get
    End Property

    ''' <summary>
    ''' Maps the stored separator to its label by checking the first five entries of the standard
    ''' delimiter arrays; a separator not among them is returned as stored.
    ''' </summary>
    Public ReadOnly Property TextFile_ColumnSeparatorDisplayText() As String
        Get
            Dim csString As String = m_TextFile_ColumnSeparator

            Dim iSym As Integer
            For iSym = 0 To 4
                If (csString = StandardColumnDelimitersEnumCharacterString(iSym)) Then
                    csString = StandardColumnDelimitersEnumDisplayString(iSym)
                End If
            Next

            Return csString
        End Get
    End Property

    ''' <summary>
    ''' Accepts either a label or a raw separator: the value is stored, then replaced by the
    ''' matching character string if it equals one of the five labels. The change test runs after
    ''' this mapping, so choosing the label of the separator already in use does not cause a save.
    ''' </summary>
    Public Function SetTextFile_ColumnSeparatorFromDisplayText(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        Dim oldSeparator As String = m_TextFile_ColumnSeparator

        m_TextFile_ColumnSeparator = value

        Dim iSym As Integer
        For iSym = 0 To 4
            If (m_TextFile_ColumnSeparator = StandardColumnDelimitersEnumDisplayString(iSym)) Then
                m_TextFile_ColumnSeparator = StandardColumnDelimitersEnumCharacterString(iSym)
            End If
        Next

        If (m_TextFile_ColumnSeparator <> oldSeparator) Then
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property TextFile_DateFormat() As String
        Get
            Return m_TextFile_DateFormat
        End Get
    End Property

    Public Function SetTextFile_DateFormat(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_TextFile_DateFormat) Then
            m_TextFile_DateFormat = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property TextFile_DateTimeCombined() As Boolean
        Get
            Return m_TextFile_DateTimeCombined
        End Get
    End Property

    Public Function SetTextFile_DateTimeCombined(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_TextFile_DateTimeCombined) Then
            m_TextFile_DateTimeCombined = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' With the combined flag the date and time formats are joined by one space, so 'dd/MM/yyyy'
    ''' and 'HH:mm' give 'dd/MM/yyyy HH:mm'; without the flag the time format is left out.
    ''' </summary>
    Public ReadOnly Property TextFile_DateTimeFormat() As String
        Get
            Dim dateTimeFormat As String
            If (m_TextFile_DateTimeCombined) Then
                dateTimeFormat = m_TextFile_DateFormat & " " & m_TextFile_TimeFormat
            Else : dateTimeFormat = m_TextFile_DateFormat
            End If
            Return dateTimeFormat
        End Get
    End Property

    Public ReadOnly Property TextFile_DecimalCharacter() As String
        Get
            Return m_TextFile_DecimalSymbol
        End Get
    End Property

    ''' <summary>
    ''' Same lookup as the separator display text, but over the two standard decimal symbols.
    ''' </summary>
    Public ReadOnly Property TextFile_DecimalCharacterDisplayText() As String
        Get
            Dim dcString As String = m_TextFile_DecimalSymbol

            Dim iSym As Integer
            For iSym = 0 To 1
                If (dcString = StandardDecimalSymbolsEnumCharacterString(iSym)) Then
                    dcString = StandardDecimalSymbolsEnumDisplayString(iSym)
                End If
            Next

            Return dcString
        End Get
    End Property

    ''' <summary>
    ''' Works like the separator setter. When the mapped symbol differs, the cached DecimalProvider
    ''' is dropped so its next read builds a culture with the new separator, and the record is
    ''' stored.
    ''' </summary>
    Public Function SetTextFile_DecimalCharacterFromDisplayText(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        Dim oldSeparator As String = m_TextFile_DecimalSymbol

        m_TextFile_DecimalSymbol = value

        Dim iSym As Integer
        For iSym = 0 To 1
            If (m_TextFile_DecimalSymbol = StandardDecimalSymbolsEnumDisplayString(iSym)) Then
                m_TextFile_DecimalSymbol = StandardDecimalSymbolsEnumCharacterString(iSym)
            End If
        Next

        If (m_TextFile_DecimalSymbol <> oldSeparator) Then
            m_DecimalProvider = Nothing
            success = HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property TextFile_RowTerminator() As String
        Get
            Return m_TextFile_RowTerminator
        End Get
    End Property

    ''' <summary>
    ''' Orders the first positions of 'y', 'M' and 'd' in the date format into a three-letter
    ''' day-month-year order. 'dd/MM/yyyy' has d at 0, M at 3 and y at 6, giving 'dmy'; 'yyyy-MM-dd'
    ''' gives 'ymd'. The search is case-sensitive, so a lowercase 'm' is not taken as the month, and
    ''' the result is empty if any of the three letters is missing.
    ''' </summary>
    Public ReadOnly Property TextFile_SQLDateFormat() As String
        Get
            Dim yearIndex As Integer = m_TextFile_DateFormat.IndexOf("y")
            Dim monthIndex As Integer = m_TextFile_DateFormat.IndexOf("M")
            Dim dayIndex As Integer = m_TextFile_DateFormat.IndexOf("d")

            Dim sqlDateFormat As String = ""
            If (yearIndex > -1 AndAlso monthIndex > -1 AndAlso dayIndex > -1) Then
                If (yearIndex < monthIndex AndAlso monthIndex < dayIndex) Then
                    sqlDateFormat = "ymd"
                ElseIf (yearIndex < dayIndex AndAlso dayIndex < monthIndex) Then
                    sqlDateFormat = "ydm"
                ElseIf (monthIndex < dayIndex AndAlso dayIndex < yearIndex) Then
                    sqlDateFormat = "mdy"
                ElseIf (dayIndex < monthIndex AndAlso monthIndex < yearIndex) Then
                    sqlDateFormat = "dmy"
                ElseIf (dayIndex < yearIndex AndAlso yearIndex < monthIndex) Then
                    sqlDateFormat = "dym"
                ElseIf (monthIndex < yearIndex AndAlso yearIndex < dayIndex) Then
                    sqlDateFormat = "myd"
                End If
            End If

            Return sqlDateFormat
        End Get
    End Property

    Public ReadOnly Property TextFile_TimeFormat() As String
        Get
            Return m_TextFile_TimeFormat
        End Get
    End Property

    Public Function SetTextFile_TimeFormat(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (value <> m_TextFile_TimeFormat) Then
            m_TextFile_TimeFormat = value
            success = HandleChange(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Replaces all text and row parsing settings at once, in memory only, as SetExcelFileParsing
    ''' does. The cached decimal culture is dropped before the symbol is assigned when the symbol
    ''' changes, so it is rebuilt from the new symbol.
    ''' </summary>
    Public Function SetTextFileParsing(ByVal columnSeparator As String, ByVal rowTerminator As String, ByVal decimalSymbol As String, _
                                   ByVal dateFormat As String, ByVal timeFormat As String, ByVal dateTimeCombined As Boolean, _
                                   ByVal firstRowHeaders As Boolean, ByVal firstRowIncludingHeader As Integer, ByVal lastRow As Integer) _
            As Boolean
        Dim success As Boolean = True

        m_TextFile_ColumnSeparator = columnSeparator
        m_TextFile_RowTerminator = rowTerminator
        If (m_TextFile_DecimalSymbol <> decimalSymbol) Then m_DecimalProvider = Nothing
        m_TextFile_DecimalSymbol = decimalSymbol
        m_TextFile_DateFormat = dateFormat
        m_TextFile_TimeFormat = timeFormat
        m_TextFile_DateTimeCombined = dateTimeCombined

        m_NonDatabase_FirstRowHeaders = firstRowHeaders
        m_NonDatabase_FirstRowIncludingHeader = firstRowIncludingHeader
        m_NonDatabase_LastRow = lastRow

        Return success
    End Function

    ''' <summary>
    ''' Database types take the table name, else the database or server name plus ' Data', else
    ''' 'Database Data'. Files take the file name from the source path, else 'Imported Data'. Excel
    ''' sources keep their current name. The result then goes through Database_GenerateUniqueName
    ''' against the DisplayName column, and is stored or deferred as in SetDisplayName, with no
    ''' connection.
    ''' </summary>
    Public Function SetDisplayNameToDefault(Optional ByVal deferSave As Boolean = False) As Boolean
        Dim success As Boolean = True

        Select Case m_Type
            Case ExternalDataSourceTypeEnum.AccessedExternalTable, ExternalDataSourceTypeEnum.CopiedExternalTable
                If (m_Database_Table <> "") Then
                    m_DisplayName = m_Database_Table
                ElseIf (m_Database_Name <> "") Then
                    m_DisplayName = m_Database_Name & " Data"
                ElseIf (m_Database_Server <> "") Then
                    m_DisplayName = m_Database_Server & " Data"
                Else : m_DisplayName = "Database Data"
                End If
            Case ExternalDataSourceTypeEnum.ExcelSpreadsheet
                'This gets handled by the import excel page where we know named ranges, sheets, etc...
            Case Else
                m_DisplayName = FileSystem_ExtractFileNameFromFilePath(m_NonDatabase_SourceFilePath, True)
                If (m_DisplayName = "") Then
                    m_DisplayName = "Imported Data"
                End If
        End Select
        m_DisplayName = Database_GenerateUniqueName(m_DisplayName, Storage_TableNameConst, s_DisplayName, "", "", "", "", Nothing)

        If (deferSave) Then
            m_HasPendingChanges = True
        Else        'Make the change permanent
            success = HandleChange(Nothing)
        End If
        Return success
    End Function

    ''' <summary>
    ''' Database types give server.database.table, leaving out the server part when it is blank, so
    ''' SRV, Sales and Orders give 'SRV.Sales.Orders' and no server gives 'Sales.Orders'; every
    ''' other type uses the source file path. Always returns True.
    ''' </summary>
    Private Function UpdateSourceDescription() As Boolean
        m_SourceDescription = ""
        Select Case m_Type
            Case ExternalDataSourceTypeEnum.AccessedExternalTable, ExternalDataSourceTypeEnum.CopiedExternalTable
                If (m_Database_Server <> "") Then
                    m_SourceDescription = m_Database_Server & "."
                End If
                m_SourceDescription = m_SourceDescription & m_Database_Name & "." & m_Database_Table
            Case Else
                m_SourceDescription = m_NonDatabase_SourceFilePath
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Needs m_ID, so it is called only once the row exists: from Storage_Add after the base insert
    ''' and from Storage_Reload_ClassSpecific after loading. It fills a missing local table name and
    ''' moves Unused to EntryCreated, saving once through HandleChange if either changed; a record
    ''' that already has both is left alone.
    ''' </summary>
    Private Function VerifyEntry(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        Dim requireAdditionalSave As Boolean = False

        If (m_LocalDataTableName = "") Then
            m_LocalDataTableName = PREFIX_EXTERNAL_DATA_TABLE & m_ID
            requireAdditionalSave = True
        End If

        If (m_State = ExternalDataSourceStateEnum.Unused) Then
            m_State = ExternalDataSourceStateEnum.EntryCreated
            requireAdditionalSave = True
        End If

        If (requireAdditionalSave) Then
            success = HandleChange(connection)
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        Return success
    End Function

    ''' <summary>
    ''' The base insert runs first so the new row has an ID for VerifyEntry; a VerifyEntry failure
    ''' makes the result False with its own message even though the base insert succeeded.
    ''' </summary>
    Public Overrides Function Storage_Add(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
        Dim success As Boolean = MyBase.Storage_Add(connection, errorMessage)

        If (success) Then
            If Not VerifyEntry(connection) Then
                success = False
                errorMessage = "VerifyEntry failed."
            End If
        End If

        Return success
    End Function

    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", _
                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean = True

        ' The local data table is dropped before any production output is loaded. If this step
        ' fails, no output is touched. An accessed table has no local table to drop.
        If (m_Type <> ExternalDataSourceTypeEnum.AccessedExternalTable) AndAlso Not Storage_Delete_DataTable(errorMessage, connection) Then
            success = False
        End If

        If (success) Then
            ' Production outputs are first collected into a list and the reader is closed; only
            ' then are they deleted one by one, so no delete runs while the read-only dataset is
            ' open.
            Dim productionOutputList As New List(Of clsDPProductionOutput)

            Dim querySql As String = clsDPProductionOutput.QueryStringForExternalDataSourceID(Me.ID)
            If (querySql <> "") Then
                Dim ProductionOutputDataWrapper As clsDPDataSetWrapper = _
                        g_DBAccess.GetDataSetWrapper(querySql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)

                If (Not ProductionOutputDataWrapper Is Nothing) Then
                    Try
                        Dim productionOutput As clsDPProductionOutput
                        While Not ProductionOutputDataWrapper.EOF
                            productionOutput = New clsDPProductionOutput(ProductionOutputDataWrapper)
                            productionOutputList.Add(productionOutput)
                            ProductionOutputDataWrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, _
                                System.Reflection.MethodBase.GetCurrentMethod(), Object_ClassName)
                    Finally
                        ' Closed in Finally so that an exception while building an output still
                        ' releases the dataset.
                        ProductionOutputDataWrapper.Close()
                        ProductionOutputDataWrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = "Could not access production outputs: " & g_DBAccess.GetLastError
                End If
            Else
                success = False
                errorMessage = "Could not get clsDPProjectDataTable query."
            End If

            If (success) Then
                ' A stop request is checked before each delete, and each output is deleted with
                ' the same connection and thread controller; a stop or a failed delete makes the
                ' result False with a fixed message.
                For Each productionOutput In productionOutputList
                    If (Not (threadController Is Nothing) AndAlso (threadController.StopRequested(False))) Then
                        success = False
                        errorMessage = "Stop requested."
                    ElseIf Not productionOutput.Storage_Delete(errorMessage, connection, threadController) Then
                        success = False
                        errorMessage = "clsDPProjectDataTable delete failed."
                    End If
                Next
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Drops the local data table only if it exists, so a record whose table was never created
    ''' deletes without error; for AccessedExternalTable it returns False with a message.
    ''' </summary>
    Public Function Storage_Delete_DataTable(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Type <> ExternalDataSourceTypeEnum.AccessedExternalTable) Then
            If g_DBAccess.TableExists(m_LocalDataTableName, connection, False) Then
                If Not g_DBAccess.DeleteTable(m_LocalDataTableName, connection) Then
                    errorMessage = "Could not delete " & m_LocalDataTableName
                End If
            End If

        Else                    'Shouldn't be here...
            success = False
            errorMessage = "Cannot delete external data references."
        End If

        Return success
    End Function

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean = True

        ' Reads every stored field back from the wrapper's current row; the password goes through
        ' Decrypt, the counterpart of the Encrypt call in Storage_Write_ClassSpecific.
        m_DisplayName = dataWrapper(s_DisplayName)
        m_State = CType(dataWrapper.Value(s_State), ExternalDataSourceStateEnum)
        m_Type = CType(dataWrapper(s_Type), ExternalDataSourceTypeEnum)
        m_LocalDataTableName = dataWrapper(s_LocalDataTableName)
        m_ImportingComputerName = dataWrapper(s_ImportingComputerName)
        m_DateImported = dataWrapper(s_DateImported)
        m_DataIsSequential = dataWrapper.Value(s_DataIsSequential)
        m_SourceDescription = dataWrapper(s_SourceDescription)

        m_Database_Server = dataWrapper(s_Database_Server)
        m_Database_Server_AuthenticationType = dataWrapper.Value(s_Database_Server_AuthenticationType)
        m_Database_Server_Login = dataWrapper(s_Database_Server_Login)
        m_Database_Server_Password = Decrypt(dataWrapper(s_Database_Server_Password), "PASSWORD")
        m_Database_Name = dataWrapper(s_Database_Name)
        m_Database_Table = dataWrapper(s_Database_Table)

        m_TextFile_DecimalSymbol = dataWrapper(s_TextFile_DecimalSymbol)
        m_TextFile_ColumnSeparator = dataWrapper(s_TextFile_ColumnSeparator)
        m_TextFile_RowTerminator = dataWrapper(s_TextFile_RowTerminator)
        m_TextFile_DateFormat = dataWrapper(s_TextFile_DateFormat)
        m_TextFile_TimeFormat = dataWrapper(s_TextFile_TimeFormat)
        m_TextFile_DateTimeCombined = dataWrapper.Value(s_TextFile_DateTimeCombined)

        m_NonDatabase_SourceFilePath = dataWrapper(s_NonDatabase_SourceFilePath)
        m_NonDatabase_FirstRowHeaders = dataWrapper.Value(s_NonDatabase_FirstRowHeaders)
        m_NonDatabase_FirstRowIncludingHeader = dataWrapper.Value(s_NonDatabase_FirstRowIncludingHeader)
        m_NonDatabase_LastRow = dataWrapper.Value(s_NonDatabase_LastRow)

        ' Run on the wrapper's own connection, so loading an older row that lacks a table name or
        ' state may write that row again.
        success = VerifyEntry(dataWrapper.Connection())

        Return success
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean = True

        ' Index 1 covers source path, type and computer, the columns QueryStringForSourceFilePath
        ' filters on; index 2 covers state and display name, which the state filters and name
        ' ordering in the query functions use.
        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, _
                s_NonDatabase_SourceFilePath, s_Type, s_ImportingComputerName, "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, _
                s_State, s_DisplayName, "", "", "", "", "", "", "", "")
        Return success
    End Function

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, _
                                                              ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' Most text columns are 255 wide, matching the 255 passed to SetStringValue in
        ' Storage_Write_ClassSpecific; the decimal symbol and column separator allow 3 characters
        ' and the row terminator 5.
        Storage_VerifyColumn_String(success, connection, s_DisplayName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_Type, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_String(success, connection, s_LocalDataTableName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_ImportingComputerName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Date(success, connection, s_DateImported, errorMessage, tableChanged, #1/1/1900#)
        Storage_VerifyColumn_Boolean(success, connection, s_DataIsSequential, errorMessage, tableChanged, False)
        Storage_VerifyColumn_String(success, connection, s_SourceDescription, 255, errorMessage, tableChanged, "", False)

        Storage_VerifyColumn_String(success, connection, s_Database_Server, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_Database_Server_AuthenticationType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_String(success, connection, s_Database_Server_Login, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_Database_Server_Password, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_Database_Name, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_Database_Table, 255, errorMessage, tableChanged, "", False)

        Storage_VerifyColumn_String(success, connection, s_TextFile_DecimalSymbol, 3, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_TextFile_ColumnSeparator, 3, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_TextFile_RowTerminator, 5, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_TextFile_DateFormat, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_String(success, connection, s_TextFile_TimeFormat, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Boolean(success, connection, s_TextFile_DateTimeCombined, errorMessage, tableChanged, False)

        Storage_VerifyColumn_String(success, connection, s_NonDatabase_SourceFilePath, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Boolean(success, connection, s_NonDatabase_FirstRowHeaders, errorMessage, tableChanged, False)
        Storage_VerifyColumn_Integer(success, connection, s_NonDatabase_FirstRowIncludingHeader, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_NonDatabase_LastRow, errorMessage, tableChanged, 0, False)
    End Sub

    ''' <summary>
    ''' Writes every field into the wrapper's current row, with the password passed through Encrypt;
    ''' m_HasPendingChanges is cleared because the in-memory values are now the ones being stored.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean = True

        dataWrapper.SetStringValue(s_DisplayName, m_DisplayName, 255)
        dataWrapper.Value(s_State) = m_State
        dataWrapper(s_Type) = m_Type
        dataWrapper.SetStringValue(s_LocalDataTableName, m_LocalDataTableName, 255)
        dataWrapper.SetStringValue(s_ImportingComputerName, m_ImportingComputerName, 255)
        dataWrapper(s_DateImported) = m_DateImported
        dataWrapper.Value(s_DataIsSequential) = m_DataIsSequential
        dataWrapper.SetStringValue(s_SourceDescription, m_SourceDescription, 255)

        dataWrapper.SetStringValue(s_Database_Server, m_Database_Server, 255)
        dataWrapper.Value(s_Database_Server_AuthenticationType) = m_Database_Server_AuthenticationType
        dataWrapper.SetStringValue(s_Database_Server_Login, m_Database_Server_Login, 255)
        dataWrapper.SetStringValue(s_Database_Server_Password, Encrypt(m_Database_Server_Password, "PASSWORD"), 255)
        dataWrapper.SetStringValue(s_Database_Name, m_Database_Name, 255)
        dataWrapper.SetStringValue(s_Database_Table, m_Database_Table, 255)

        dataWrapper(s_TextFile_DecimalSymbol) = m_TextFile_DecimalSymbol
        dataWrapper(s_TextFile_ColumnSeparator) = m_TextFile_ColumnSeparator
        dataWrapper(s_TextFile_RowTerminator) = m_TextFile_RowTerminator
        dataWrapper(s_TextFile_DateFormat) = m_TextFile_DateFormat
        dataWrapper(s_TextFile_TimeFormat) = m_TextFile_TimeFormat
        dataWrapper(s_TextFile_DateTimeCombined) = m_TextFile_DateTimeCombined

        dataWrapper.SetStringValue(s_NonDatabase_SourceFilePath, m_NonDatabase_SourceFilePath, 255)
        dataWrapper.Value(s_NonDatabase_FirstRowHeaders) = m_NonDatabase_FirstRowHeaders
        dataWrapper.Value(s_NonDatabase_FirstRowIncludingHeader) = m_NonDatabase_FirstRowIncludingHeader
        dataWrapper.Value(s_NonDatabase_LastRow) = m_NonDatabase_LastRow

        m_HasPendingChanges = False

        Return success
    End Function

    ''' <summary>
    ''' Builds an integer combo column for the Type field with one entry for each type value 0 to 5,
    ''' labelled from ExternalDataSourceTypeEnumString, so value 0 shows the empty Unused label.
    ''' </summary>
    Public Shared Function ComboColumnForType() As clsNDComboColumn
        Dim numericCombo As New clsNDComboColumn(s_Type, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        Dim typeIndex As Integer
        For typeIndex = 0 To clsDPExternalDataSource.ExternalDataSourceTypeEnum.NumberOfTypes - 1
            numericCombo.AddComboValue(typeIndex, ExternalDataSourceTypeEnumString(typeIndex))
        Next

        Return numericCombo
    End Function

    ''' <summary>
    ''' Every stored record, with no filter and no ordering.
    ''' </summary>
    Public Shared Function QueryStringForAllExternalData() As String
        Dim QueryString As String = "SELECT * FROM " & Storage_TableNameConst
        Return QueryString
    End Function

    ''' <summary>
    ''' Builds SELECT TOP 100 over every column of the local data table, ordered by columnName. It
    ''' returns an empty string when the record has no local table name, when the table reports no
    ''' columns or when columnName is empty. The last argument to ConstructColumnNameForQuery is
    ''' True for every column but the last.
    ''' </summary>
    Public Shared Function QueryStringForColumnValueDisplay(ByVal externalDataSource As clsDPExternalDataSource, _
                                                        ByVal columnName As String) As String
        Dim QueryString As String

        If (externalDataSource.LocalDataTableName <> "") Then
            Dim columnList As List(Of clsDPDatabaseAccess.ColumnInfo) = externalDataSource.DataTableColumnList
            If columnList.Count > 0 AndAlso columnName <> "" Then
                Dim columnInfo As clsDPDatabaseAccess.ColumnInfo
                Dim columnCount As Integer

                QueryString = "SELECT TOP " & MAXIMUM_DISPLAY_ROWS_FOR_COLUMNVALUE
                columnCount = 0
                For Each columnInfo In columnList
                    columnCount = columnCount + 1
                    QueryString = QueryString & " " & _
                        clsDPDatabaseAccess.ConstructColumnNameForQuery("", externalDataSource.LocalDataTableName, _
                                columnInfo.m_Column_Name, (columnCount < columnList.Count))
                Next

                QueryString = QueryString & " FROM " & externalDataSource.LocalDataTableName

                QueryString = QueryString & " ORDER BY " & _
                        clsDPDatabaseAccess.ConstructColumnNameForQuery("", externalDataSource.LocalDataTableName, columnName, False)
            Else : QueryString = ""
            End If

        Else : QueryString = ""
        End If

        Return QueryString
    End Function

    ''' <summary>
    ''' Lists at most 1000 rows, each column aliased as its name followed by the type label from
    ''' ValueTypeEnumStringForImportSample in parentheses. If the table reports no columns it falls
    ''' back to SELECT * with no row limit; with no local table name it returns an empty string.
    ''' </summary>
    Public Shared Function QueryStringForDataTableDisplay(ByVal externalDataSource As clsDPExternalDataSource) As String
        Dim QueryString As String

        If (externalDataSource.LocalDataTableName <> "") Then
            Dim columnList As List(Of clsDPDatabaseAccess.ColumnInfo) = externalDataSource.DataTableColumnList
            If columnList.Count = 0 Then
                QueryString = "SELECT * FROM " & externalDataSource.LocalDataTableName
            Else
                Dim columnInfo As clsDPDatabaseAccess.ColumnInfo
                Dim columnCount As Integer

                QueryString = "SELECT TOP " & MAXIMUM_DISPLAY_ROWS
                columnCount = 0
                For Each columnInfo In columnList
                    columnCount = columnCount + 1
                    Dim displayColumnName As String = columnInfo.m_Column_Name & _
                            " (" & clsDPProjectColumn.ValueTypeEnumStringForImportSample( _
                            clsDPProjectColumn.ConvertDatabaseDataTypeToValueType(columnInfo.m_Data_Type)) & ")"
                    QueryString = QueryString & " " & clsDPDatabaseAccess.ConstructColumnNameForQuery(displayColumnName, _
                            externalDataSource.LocalDataTableName, columnInfo.m_Column_Name, (columnCount < columnList.Count))
                Next

                QueryString = QueryString & " FROM " & externalDataSource.LocalDataTableName
            End If

        Else : QueryString = ""
        End If

        Return QueryString
    End Function

    ''' <summary>
    ''' All rows and columns, with no TOP limit, unlike the display queries.
    ''' </summary>
    Public Shared Function QueryStringForDataTableExport(ByVal externalDataSource As clsDPExternalDataSource) As String
        Dim QueryString As String

        If (externalDataSource.LocalDataTableName <> "") Then
            QueryString = "SELECT * FROM " & externalDataSource.LocalDataTableName
        Else : QueryString = ""
        End If

        Return QueryString
    End Function

    ''' <summary>
    ''' Lists ID, name, import date, computer, type and description for DataAvailable records only,
    ''' ordered by name.
    ''' </summary>
    Public Shared Function QueryStringForDisplay() As String
        Dim QueryString As String

        QueryString = "SELECT " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Date Imported", Storage_TableNameConst, s_DateImported, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Source Computer", Storage_TableNameConst, s_ImportingComputerName, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Source Type", Storage_TableNameConst, s_Type, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Source Description", Storage_TableNameConst, s_SourceDescription, False) & _
                " FROM " & Storage_TableNameConst

        ' The enum is joined with &, which writes its numeric value, so the filter reads State =
        ' 6.
        QueryString = QueryString & " WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & _
                        clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable & ")"

        QueryString = QueryString & " ORDER BY " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, False)

        Return QueryString
    End Function

    ''' <summary>
    ''' The integer id is concatenated directly, so it needs no quoting.
    ''' </summary>
    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        Dim QueryString As String = "SELECT * FROM " & Storage_TableNameConst & " WHERE " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & id
        Return QueryString
    End Function

    ''' <summary>
    ''' The default Unused means no state filter; any other state adds a State equality test on its
    ''' number, so EntryCreated gives State = 1.
    ''' </summary>
    Public Shared Function QueryStringForSelection(Optional ByVal desiredState As ExternalDataSourceStateEnum = ExternalDataSourceStateEnum.Unused) As String
        Dim QueryString = "SELECT " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Date Imported", Storage_TableNameConst, s_DateImported, False) & _
                " FROM " & Storage_TableNameConst

        If (desiredState <> ExternalDataSourceStateEnum.Unused) Then
            QueryString = QueryString & " WHERE (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & desiredState & ")"
        End If

        QueryString = QueryString & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, False)

        Return QueryString
    End Function

    ''' <summary>
    ''' Single quotes in the path and computer name are doubled so they stay inside the SQL string,
    ''' turning O'Neil.csv into O''Neil.csv. The computer name is matched only for LocalFile, so a
    ''' network file path matches records imported on any computer.
    ''' </summary>
    Public Shared Function QueryStringForSourceFilePath(ByVal dataType As ExternalDataSourceTypeEnum, ByVal filePath As String, _
            ByVal computerName As String) As String
        Dim QueryString As String = "SELECT * FROM " & Storage_TableNameConst & _
                " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_NonDatabase_SourceFilePath, False) & " = '" & Replace(filePath, "'", "''") & "')" & _
                " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & _
                                dataType & ")"
        If (dataType = ExternalDataSourceTypeEnum.LocalFile) Then
            QueryString = QueryString & _
                    " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImportingComputerName, False) & " = '" & Replace(computerName, "'", "''") & "')"
        End If
        Return QueryString
    End Function

    ''' <summary>
    ''' Like QueryStringForSelection but returns every column; Unused again means no state filter,
    ''' and rows are ordered by display name.
    ''' </summary>
    Public Shared Function QueryStringForState(ByVal desiredState As ExternalDataSourceStateEnum) As String
        Dim QueryString = "SELECT * FROM " & Storage_TableNameConst
        If (desiredState <> ExternalDataSourceStateEnum.Unused) Then
            QueryString = QueryString & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & desiredState & ")"
        End If
        QueryString = QueryString & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, False)
        Return QueryString
    End Function
End Class
