' Loads a text file into a database table for the import panel, first by a bulk load into a
' temporary table followed by null and type conversion, and, if that fails, by a line-by-line load
' into the target table. The entry function chains the two paths and passes the fast path's error
' text to the slow path as the reason it shows. Both paths share the panel's data source, progress
' and status objects and the m_State field. After loading, each path checks that state, so a stop
' request or a state change during the load ends as failure instead of moving on to display.
Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Data.SqlClient

Imports NSLogger

Imports clsDPMessage

Partial Friend Class ctlDPPanel_ImportData
    Inherits ctlDPPanel

    ''' <summary>
    ''' Returns True if either path succeeds. If the fast path fails and a stop has been requested,
    ''' the slow path is skipped and the result is False.
    ''' </summary>
    Private Function Import_TextFile_ImportDataToTable(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim bSuccess = True
        Dim sFailMessage As String

        'As a first attempt, try the fast bulk import, importing to a temporary table (no type constraints), then convert/handle nulls, then insert fully formed into the required table.
        sFailMessage = ""
        ' sFailMessage is passed ByRef, so the fast path's error text is available below as the
        ' reason handed to the slow path.
        If Not Import_TextFile_ImportDataToTable_Fast(threadController, connection, sFailMessage) Then

            'OK, that didn't work. Drop back to importing a table without bulk import, reverting back to row-by-row importing (slow but tolerant)
            If threadController.StopRequested() OrElse Not Import_TextFile_ImportDataToTable_Slow(threadController, connection, sFailMessage) Then

                bSuccess = False

            End If

        End If

        Return bSuccess

    End Function

    ''' <summary>
    ''' Drops the temporary table whatever the outcome. Success also requires m_State to still be
    ''' LoadingData or ConvertingData afterwards, and the state then moves on to LoadingDisplay.
    ''' </summary>
    Private Function Import_TextFile_ImportDataToTable_Fast(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean

        Dim bSuccess = True
        errorMessage = ""

        Dim attemptRowBasedImport As Boolean = False

        Try

            ' The True flag here goes with the LocalDataTableName(True) table that is dropped
            ' after loading.
            If Not Database_ImportData_CreateTable(m_ExternalDataSource, True, connection, errorMessage) Then
                bSuccess = False
                errorMessage = "Could not create temporary table: " & errorMessage
            Else

                'Read from flat file into the SQL table
                If Not Database_ImportData_ImportFileToTable_BulkToTemp(m_ExternalDataSource, connection, threadController, m_ImportProgress, errorMessage) Then
                    bSuccess = False
                    errorMessage = "Could not read file into temporary table: " & errorMessage
                Else
                    ' A stop request between the bulk load and the conversion skips the conversion
                    ' and reports the import as cancelled.
                    If Not threadController.StopRequested() Then

                        SetState(ImportStateEnum.ConvertingData, "")

                        If Not Database_ImportData_HandleTextNullConversion(m_ExternalDataSource, connection, threadController, m_ImportProgress, m_ImportStatus, errorMessage) Then
                            bSuccess = False
                            errorMessage = "Could not convert data in temporary table to expected format: " & errorMessage
                        End If

                    Else
                        bSuccess = False
                        errorMessage = "Import cancelled."
                    End If
                End If

            End If


            'Drop the local import table
            g_DBAccess.DeleteTable(m_ExternalDataSource.LocalDataTableName(True), connection)


            ' This check runs even after a successful load: if m_State was moved out of
            ' LoadingData or ConvertingData during the import, the result is False with "Not in
            ' importing state." and no further state change is made.
            If (m_State = ImportStateEnum.LoadingData) OrElse (m_State = ImportStateEnum.ConvertingData) Then

                ' A stop request overrides the success flag and leaves the panel in InternalError,
                ' and the caller then skips the slow retry.
                If threadController.StopRequested() Then
                    SetState(ImportStateEnum.InternalError, "Stop Requested")
                Else
                    If bSuccess Then

                        If attemptRowBasedImport Then
                            If Not SetState(ImportStateEnum.LoadingRestart) Then
                                bSuccess = False
                                errorMessage = "Could not change state."
                                Exit Try
                            End If

                            attemptRowBasedImport = False

                            If bSuccess Then
                                If Not Database_ImportData_DeleteTable(m_ExternalDataSource, connection) Then
                                    bSuccess = False
                                    errorMessage = "Could not remove initial import."
                                End If
                            End If

                        Else
                            If Not SetState(ImportStateEnum.LoadingDisplay) Then
                                bSuccess = False
                                errorMessage = "Could not change state."
                            End If
                        End If

                    Else
                        ' The failure text from the step that failed becomes the InternalError
                        ' message, for example "Could not create temporary table: " followed by
                        ' the callee's error.
                        SetState(ImportStateEnum.InternalError, errorMessage)
                    End If
                End If

            Else
                bSuccess = False
                errorMessage = "Not in importing state."
            End If

        Catch ex As Exception
            bSuccess = False
            ' An exception skips every state change after the point where it was thrown; the
            ' temporary table is still dropped here.
            errorMessage = GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Try
                g_DBAccess.DeleteTable(m_ExternalDataSource.LocalDataTableName(True), connection)
            Catch
            End Try
        End Try

        'Reporting on failure here as, if we continue based on error, this is handled lower in process
        General_GenerateFailMessage(Not ((Not bSuccess) AndAlso (Not threadController.StopRequested)), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        ' The flag passed to General_GenerateFailMessage above reduces to bSuccess OrElse
        ' StopRequested, so it is False only for a failure without a stop request; a cancelled run
        ' passes True.
        Return bSuccess

    End Function

    ''' <summary>
    ''' This is the fallback path: it creates the target table (flag False) and reads the file into
    ''' it line by line while the panel is in LoadingData_Slow. reason is only shown in the state
    ''' message.
    ''' </summary>
    Private Function Import_TextFile_ImportDataToTable_Slow(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal reason As String = "") As Boolean

        Dim bSuccess = True
        Dim sError As String = ""
        Dim attemptRowBasedImport As Boolean = False

        Try

            'The external data source object should exist (created above)
            If m_ExternalDataSource Is Nothing Then
                bSuccess = False
                sError = "Data source object not available."
            Else


                ' ========== Create the import table ==========

                If Not Database_ImportData_CreateTable(m_ExternalDataSource, False, connection, sError) Then
                    bSuccess = False
                    sError = "Could not create target table: " & sError
                    ' This failure sets InternalError directly because the state check further
                    ' down is never reached on this branch.
                    SetState(ImportStateEnum.InternalError, sError)

                Else


                    ' ========== Import the data from file to table and convert data as necessary ==========

                    'The external data source object should exist (created above)
                    If Not (m_ExternalDataSource Is Nothing) Then
                        ' Given the reason "Timeout", the state message becomes "Attempting
                        ' Row-Based Import.", two new lines, then "Timeout"; an empty reason stays
                        ' empty.
                        If reason <> "" Then reason = "Attempting Row-Based Import." & vbNewLine & vbNewLine & reason
                        SetState(ImportStateEnum.LoadingData_Slow, reason)

                        'Copy the data from the file into the table
                        If Not Database_ImportData_ImportFileToTable_LineByLine(m_ExternalDataSource, connection, threadController, m_ImportProgress, sError, attemptRowBasedImport) Then
                            bSuccess = False
                            sError = "Could not read file into table: " & sError
                        End If

                        ' Any state other than LoadingData_Slow after the load, such as one set
                        ' while the load ran, turns the result into failure without another state
                        ' change.
                        If m_State = ImportStateEnum.LoadingData_Slow Then

                            If threadController.StopRequested() Then
                                SetState(ImportStateEnum.InternalError, "Stop Requested")
                            Else

                                If bSuccess Then

                                    ' When attemptRowBasedImport comes back True from the
                                    ' line-by-line import, the panel moves to LoadingRestart and
                                    ' the table just loaded is deleted, so a restart begins with
                                    ' no table. If the state change is refused, Exit Try skips the
                                    ' delete.
                                    If attemptRowBasedImport Then
                                        If Not SetState(ImportStateEnum.LoadingRestart) Then
                                            bSuccess = False
                                            sError = "Could not change state."
                                            Exit Try
                                        End If

                                        attemptRowBasedImport = False

                                        If bSuccess Then
                                            If Not Database_ImportData_DeleteTable(m_ExternalDataSource, connection) Then
                                                bSuccess = False
                                                sError = "Could not remove initial import."
                                            End If
                                        End If
                                    Else
                                        If Not SetState(ImportStateEnum.LoadingDisplay) Then
                                            bSuccess = False
                                            sError = "Could not change state."
                                        End If
                                    End If
                                Else
                                    ' A failed load with no stop request records its "Could not
                                    ' read file into table: " text as the InternalError message.
                                    SetState(ImportStateEnum.InternalError, sError)
                                End If
                            End If
                        Else
                            bSuccess = False
                            sError = "Not in importing state."
                        End If

                    Else
                        bSuccess = False
                        sError = "Data source object removed."
                    End If

                End If

            End If

        Catch ex As Exception
            bSuccess = False
            ' An exception leaves m_State as it was when the exception was thrown, and no table is
            ' dropped here; only the message is kept for the failure report below.
            sError = GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        'Reporting on failure here as, if we continue based on error, this is handled lower in process
        General_GenerateFailMessage(Not ((Not bSuccess) AndAlso (Not threadController.StopRequested)), System.Reflection.MethodBase.GetCurrentMethod(), sError, "")

        ' The same reporting rule as the fast path applies: the flag is False only when the load
        ' failed and no stop was requested.
        Return bSuccess

    End Function

End Class
