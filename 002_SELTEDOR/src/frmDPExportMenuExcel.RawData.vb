' Exports the project's raw external data into a new Excel worksheet and picks where project data
' comes from. Export_RawData adds a sheet and uses ProjectID to find the project's raw data table.
' It runs that table's recall query and writes the rows into the sheet; if a step fails, it puts
' an error text in the sheet's first cell. Data, Data_Initialize and ProjectID all use m_Model
' when it is set and otherwise m_WorkUnit, so they share one order of preference.
Option Explicit On

Partial Friend Class frmDPExportMenuExcel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False if any step fails; exceptions are caught and turned into the fail message. The
    ''' optional connection is passed to each database call.
    ''' </summary>
    Protected Function Export_RawData(ByRef objXLWorkbook As Object, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const FUNCTION_NAME As String = "Export_RawData"

        Dim blnSuccess As Boolean : blnSuccess = True

        Dim strFailMessage As String : strFailMessage = ""

        Try

            ' Add the sheet.

            Dim objSheet As Object = modNDExcelAccess.XLAddSheet(objXLWorkbook)
            If objSheet IsNot Nothing Then
                objSheet.Name = "Raw Data"

                Dim objDataTable As clsDPProjectDataTable = modDPDatabase.Database_ProjectDataTableForProjectID(ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)
                If objDataTable IsNot Nothing Then
                    Dim strQuery As String = objDataTable.RecallQuery(connection)

                    If strQuery <> "" Then
                        Dim dt As DataTable = g_DBAccess.GetDataTable(strQuery, connection)
                        If dt IsNot Nothing Then

                            ' A failed fill marks the export as failed, but Autofit still runs and
                            ' the error text below then overwrites cell (1,1).
                            If Not XLFillCellsFromDataTable(objSheet, dt, 1, 1, True, True, False) Then
                                blnSuccess = False
                            End If

                            objSheet.Columns.Autofit()

                        Else
                            blnSuccess = False
                            strFailMessage = "Could not get data table for: " & strQuery
                        End If
                    Else
                        blnSuccess = False
                        strFailMessage = "Could not create recall query."
                    End If
                Else
                    blnSuccess = False
                    strFailMessage = "Could not access project data table."
                End If

                ' Each failure inside the sheet branch ends here, so the reason is visible in the
                ' workbook itself. If the sheet could not be added, the failure is only reported
                ' below.
                If Not blnSuccess Then
                    Dim strErrorMessageInSheet As Object = "Error generating 'Raw Data' sheet: " & strFailMessage
                    XLFillCell(strErrorMessageInSheet, objSheet, 1, 1)
                End If
            Else
                blnSuccess = False
                strFailMessage = "Could not add 'Raw Data' sheet."
            End If


        Catch ex As Exception
            blnSuccess = False
            strFailMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

        ' Called on success and on failure alike; it gets blnSuccess together with the message.
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailMessage, "")
        Return blnSuccess

    End Function


    Private ReadOnly Property Data() As clsDPProcessingData
        Get

            ' When both are set, the model takes precedence over the work unit; when neither is
            ' set, the result is Nothing.
            If m_Model IsNot Nothing Then
                Return m_Model.Data
            ElseIf m_WorkUnit IsNot Nothing Then
                Return m_WorkUnit.Data
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Initializes storage on whichever object Data would return and passes includeSourceTree and
    ''' connection through. With neither object set, it fails with a message.
    ''' </summary>
    Private Function Data_Initialize(Optional ByVal includeSourceTree As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const FUNCTION_NAME As String = "Data_Initialize"

        Dim blnSuccess As Boolean : blnSuccess = True

        Dim strFailMessage As String : strFailMessage = ""

        If m_Model IsNot Nothing Then
            If Not m_Model.Storage_InitializeDataAccess(includeSourceTree, connection) Then
                blnSuccess = False
                strFailMessage = "Model initialize failed."
            End If
        ElseIf m_WorkUnit IsNot Nothing Then
            If Not m_WorkUnit.Storage_InitializeData(includeSourceTree, connection) Then
                blnSuccess = False
                strFailMessage = "Work unit initialize failed."
            End If
        Else
            blnSuccess = False
            strFailMessage = "No model or work unit available."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailMessage, "")
        Return blnSuccess

    End Function

    Private ReadOnly Property ProjectID() As Long
        Get

            If m_Model IsNot Nothing Then
                Return m_Model.ProjectID
            ElseIf m_WorkUnit IsNot Nothing Then
                Return m_WorkUnit.ProjectID(Nothing)
            Else
                ' Nothing converts to 0 for a Long, so callers get project ID 0 when there is
                ' neither a model nor a work unit.
                Return Nothing
            End If

        End Get
    End Property

End Class
