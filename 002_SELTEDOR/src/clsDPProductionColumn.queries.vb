Partial Friend Class clsDPProductionColumn

#Region " Special Queries"

    Public Shared Function QueryStringForID(ByVal id As Integer) As String

        ' The id column name comes from clsDPDatabaseAccess.ConstructColumnNameForQuery with an
        ' empty first argument, and the integer id is appended as literal text, so an id of 42
        ' yields a WHERE clause comparing that column to 42.
        QueryStringForID = "SELECT * FROM " & Storage_TableNameConst & _
                " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id

    End Function

    ''' <summary>
    ''' Ordered by ColumnIndex, so a definition's columns load in calculation order.
    ''' </summary>
    Public Shared Function QueryStringForProductionDefinitionID(ByVal defID As Integer) As String

        ' The filter sits in parentheses ahead of the ORDER BY; a defID of 7 returns every column
        ' row of definition 7, with no paging or limit.
        QueryStringForProductionDefinitionID = _
                    "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProductionDefinitionID) & " = " & _
                    defID & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ColumnIndex)

    End Function


#End Region

End Class
