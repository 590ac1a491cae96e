' Specialises the dataset wrapper for SQL Server by building a SqlDataAdapter and
' SqlCommandBuilder from the query, connection, transaction and command held by the base class.
' SetCommandParameter binds a value on the command and then rebuilds the adapter through
' CreateAdapter, so the adapter always wraps the current command. When identity return is enabled
' and an identity field name is set, the row-update handlers extend each insert to capture
' SCOPE_IDENTITY() and write it back into the dataset.
#Region "clsDPDataSetWrapper_SQLServer"

Class clsDPDataSetWrapper_SQLServer
    Inherits clsDPDataSetWrapper


    Public Sub New(ByVal databaseAccess As clsDPDatabaseAccess, ByVal query As String, _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
        Optional ByVal lockType As LockTypeEnum = LockTypeEnum.ReadOnly_NoLock, _
        Optional ByVal allowRetries As Boolean = True, _
        Optional ByVal commandTimeout As Integer = 30, _
        Optional ByVal allowDuringMaintenance As Boolean = False)
        ' The empty argument leaves the base constructor's optional parameter at that position at
        ' its default.
        MyBase.New(databaseAccess, query, connection, lockType, allowRetries, commandTimeout, , allowDuringMaintenance)
    End Sub

    Public Sub New(ByVal databaseAccess As clsDPDatabaseAccess, _
                   ByRef cmdObject As System.Data.Common.DbCommand, _
                   Optional ByVal allowRetries As Boolean = True)
        MyBase.New(databaseAccess, cmdObject, allowRetries)
    End Sub

    ''' <summary>
    ''' Returns False when there is no command or binding throws; an existing parameter of the same
    ''' name has its value replaced rather than being added twice.
    ''' </summary>
    Public Overrides Function SetCommandParameter(ByVal parameterName As String, ByVal value As Object) As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        If Not m_CommandObject Is Nothing Then
            Try
                With CType(m_CommandObject, System.Data.SqlClient.SqlCommand)
                    If .Parameters.Contains(parameterName) Then
                        .Parameters(parameterName).Value = value
                    Else
                        .Parameters.AddWithValue(parameterName, value)
                    End If
                End With
            Catch ex As Exception
                ' Not successful
                blnSuccess = False
            End Try
        Else
            'Not successful
            blnSuccess = False
        End If

        If blnSuccess Then
            ' Because a command exists here, CreateAdapter takes one of its command-based branches
            ' and the new adapter wraps the updated command.
            blnSuccess = CreateAdapter(m_DatabaseAccess, True)
        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Branches are tried in order: a bare adapter, then the transaction's connection, then an
    ''' existing command, then an open connection, then a connection string. Exceptions are
    ''' swallowed, so a failure leaves any earlier adapter in place and still returns True.
    ''' </summary>
    Protected Overrides Function CreateAdapter(ByVal databaseAccess As clsDPDatabaseAccess, _
                                               Optional ByVal withQuery As Boolean = True) As Boolean

        ' Returns True if success
        ' Returns False if an error

        Try
            If Not withQuery Then
                m_Adapter = New System.Data.SqlClient.SqlDataAdapter
            ElseIf Not m_Connection Is Nothing AndAlso _
                   Not m_Connection.Transaction Is Nothing Then
                If m_CommandObject Is Nothing Then
                    ' A command is created only when none exists, so a command passed to the
                    ' second constructor is kept and reused as is.
                    m_CommandObject = New System.Data.SqlClient.SqlCommand(m_Query, m_Connection.Connection, m_Connection.Transaction)
                End If

                m_Adapter = New System.Data.SqlClient.SqlDataAdapter(CType(m_CommandObject, System.Data.SqlClient.SqlCommand))
            ElseIf Not m_CommandObject Is Nothing Then
                m_Adapter = New System.Data.SqlClient.SqlDataAdapter(CType(m_CommandObject, System.Data.SqlClient.SqlCommand))
            ElseIf Not m_Connection Is Nothing Then
                m_Adapter = New System.Data.SqlClient.SqlDataAdapter(m_Query, m_Connection.Connection)
            Else
                m_Adapter = New System.Data.SqlClient.SqlDataAdapter(m_Query, databaseAccess.ConnectionString())
            End If
        Catch ex As Exception
            ' Ignore any errors
        End Try

        Return Not m_Adapter Is Nothing

    End Function

    Protected Overrides Function CreateCommandBuilder() As Boolean

        ' Returns True if success
        ' Returns False if an error

        If Not m_Adapter Is Nothing Then
            Try
                If m_CommandBuilder Is Nothing Then
                    m_CommandBuilder = New System.Data.SqlClient.SqlCommandBuilder(CType(m_Adapter, System.Data.SqlClient.SqlDataAdapter))
                    ' With OverwriteChanges, the generated update and delete statements match rows
                    ' by primary key only, so concurrent edits by others are overwritten.
                    m_CommandBuilder.ConflictOption = ConflictOption.OverwriteChanges
                Else
                    ' RefreshSchema makes the builder regenerate its commands on next use, for
                    ' example after the adapter has been replaced.
                    m_CommandBuilder.RefreshSchema()
                End If
            Catch ex As Exception
                ' Ignore any errors
            End Try
        End If

        Return Not m_CommandBuilder Is Nothing

    End Function

    Protected Overrides Sub SetAdapterHandlers()
        ' The same condition guards RemoveAdapterHandlers, so every added handler pair can later
        ' be removed.
        If Not m_Adapter Is Nothing AndAlso m_ReturnInsertedRowIdentityValue AndAlso m_IdentityFieldName <> "" Then
            AddHandler CType(m_Adapter, System.Data.SqlClient.SqlDataAdapter).RowUpdating, AddressOf OnRowUpdating
            AddHandler CType(m_Adapter, System.Data.SqlClient.SqlDataAdapter).RowUpdated, AddressOf OnRowUpdated
        End If
    End Sub

    Protected Overrides Sub RemoveAdapterHandlers()
        If Not m_Adapter Is Nothing AndAlso m_ReturnInsertedRowIdentityValue AndAlso m_IdentityFieldName <> "" Then
            RemoveHandler CType(m_Adapter, System.Data.SqlClient.SqlDataAdapter).RowUpdating, AddressOf OnRowUpdating
            RemoveHandler CType(m_Adapter, System.Data.SqlClient.SqlDataAdapter).RowUpdated, AddressOf OnRowUpdated
        End If
    End Sub

    ''' <summary>
    ''' This handler runs before each row's command executes; only inserts still in Continue status
    ''' are altered.
    ''' </summary>
    Private Sub OnRowUpdating(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatingEventArgs)
        Dim sqlParameter As System.Data.SqlClient.SqlParameter

        If e.Status = UpdateStatus.Continue AndAlso e.StatementType = StatementType.Insert AndAlso _
                 m_ReturnInsertedRowIdentityValue AndAlso m_IdentityFieldName <> "" Then

            ' Create the parameter for the output identity field
            With e.Command
                'Append the code to return the identity value from the command
                .CommandText += "; SET @" + m_IdentityFieldName + " = SCOPE_IDENTITY()"

                e.Command.UpdatedRowSource = UpdateRowSource.FirstReturnedRecord

                ' Add the parameter for the result
                sqlParameter = New System.Data.SqlClient.SqlParameter(m_IdentityFieldName, SqlDbType.BigInt)
                sqlParameter.Direction = ParameterDirection.Output
                sqlParameter.SourceColumn = "@" + m_IdentityFieldName
                e.Command.Parameters.Add(sqlParameter)

            End With
        End If

    End Sub

    ''' <summary>
    ''' This handler runs after the insert executes, when the output parameter holds the new
    ''' identity value.
    ''' </summary>
    Private Sub OnRowUpdated(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlRowUpdatedEventArgs)

        If e.Status = UpdateStatus.Continue AndAlso e.StatementType = StatementType.Insert AndAlso _
                 m_ReturnInsertedRowIdentityValue AndAlso m_IdentityFieldName <> "" Then

            ' Retrieve the parameter for the output identity field and update the corresponding DataSet value
            Dim paramValue As Object = e.Command.Parameters(m_IdentityFieldName).Value
            ' Writes the database-generated identity into the dataset field of the same name, so
            ' the in-memory row matches the stored row.
            Me.Value(m_IdentityFieldName, False) = paramValue

        End If

    End Sub

End Class

#End Region
