' Derives version numbers for this application from its product version string, and finds an
' external neural-network product and its spreadsheet add-in through registry values. Registry
' lookups try the 32-bit registry-view path first and fall back to the native path. The install
' checks build on the directory lookup, and the add-in directory is derived from the main one. The
' last method drives the product through late-bound COM automation to open a network file and
' attach data and weight files. Versioning and automation methods catch exceptions and report
' failure as 0, or as False with a message.
Imports System.Management
Imports System.IO
Imports System.Runtime.InteropServices

Module modNDProducts

#Region "Versioning"
    Public Function Versioning_BetaNumber() As Integer
        Dim retval As Integer = 0
        Return retval
    End Function

    Public Function Versioning_BuildNumber() As Integer
        Dim retval As Integer = 0

        Try
            Dim versionString As String = System.Windows.Forms.Application.ProductVersion
            Dim itemList() As String = Split(versionString, ".")
            Dim item As String
            For Each item In itemList
                Dim oneValue As Integer = 0
                ' NumberStyles.Any with the invariant culture keeps parsing independent of the
                ' user's locale settings.
                If Integer.TryParse(item, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, oneValue) Then
                    If oneValue >= 10 Then
                        ' Integer overflow here throws, and the catch then returns the total built
                        ' before the failing step.
                        retval = retval * 100 + oneValue
                    Else
                        retval = retval * 10 + oneValue
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Return retval
    End Function

    Public Function Versioning_MajorVersion() As Integer
        Dim retval As Integer = 0

        Try
            Dim versionString As String = System.Windows.Forms.Application.ProductVersion
            Dim itemList() As String = Split(versionString, ".")
            ' Only the first dot-separated part is parsed; if it is not numeric, TryParse leaves
            ' retval at 0.
            Integer.TryParse(itemList(0), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, retval)
        Catch ex As Exception
        End Try

        Return retval
    End Function
#End Region

#Region "NeuroSolutions"
    ''' <summary>
    ''' Converts the registry release text to Integer; empty or non-numeric text gives 0.
    ''' </summary>
    Public Function NDProduct_NeuroSolutions_CurrentRelease() As Integer
        Dim retval As Integer = 0

        Dim theLibraryReleaseAsString As String = NDProduct_NeuroSolutions_CurrentReleaseString()
        If (theLibraryReleaseAsString <> "") AndAlso IsNumeric(theLibraryReleaseAsString) Then
            retval = CType(theLibraryReleaseAsString, Integer)
        End If

        Return retval
    End Function

    Public Function NDProduct_NeuroSolutions_CurrentReleaseString() As String
        Dim retval As String = ""

        Dim registry As New clsNDRegistry()
        ' The Wow6432Node path, where 64-bit Windows keeps keys written by 32-bit installers, is
        ' read first. The native path is tried only when that read fails or yields empty text.
        If Not registry.ReadValue(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\Wow6432Node\GallaVan, Inc.\NeuroSolutions", "CurrentRelease", retval, Nothing, "") OrElse retval = "" Then
            registry.ReadValue(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\GallaVan, Inc.\NeuroSolutions", "CurrentRelease", retval, Nothing, "")
        End If

        Return retval
    End Function

    Public Function NDProduct_NeuroSolutions_InstallDirectory() As String
        Dim retval As String = ""

        Dim registry As New clsNDRegistry()
        ' Uses the same two-path lookup as the release string, this time for the InstallDirectory
        ' value.
        If Not registry.ReadValue(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\Wow6432Node\GallaVan, Inc.\NeuroSolutions", "InstallDirectory", retval, Nothing, "") OrElse retval = "" Then
            registry.ReadValue(Microsoft.Win32.Registry.LocalMachine, "SOFTWARE\GallaVan, Inc.\NeuroSolutions", "InstallDirectory", retval, Nothing, "")
        End If

        Return retval
    End Function

    Public Function NDProduct_NeuroSolutions_IsInstalled() As Boolean
        Dim retval As Boolean = False

        Dim installDirectory As String = NDProduct_NeuroSolutions_InstallDirectory()
        ' Both a registry entry and an existing folder are required, so a registry value left
        ' behind after the folder is removed gives False.
        If (installDirectory <> "") AndAlso FileSystem_FolderExists(installDirectory, False, False, 10, 1, True) Then
            retval = True
        End If

        Return retval
    End Function
#End Region

#Region "NeuroSolutions for Excel"
    Public Function NDProduct_NSExcel_InstallDirectory() As String
        Dim retval As String = ""

        Dim neuroSolutionsInstallDirectory As String = NDProduct_NeuroSolutions_InstallDirectory()
        If neuroSolutionsInstallDirectory <> "" Then
            ' The add-in folder is assumed to be the Excel subfolder of the main install
            ' directory; no separate registry value is read.
            retval = neuroSolutionsInstallDirectory & "\Excel"
        End If

        Return retval
    End Function

    Public Function NDProduct_NSExcel_IsInstalled() As Boolean
        Dim retval As Boolean = False

        Dim installDirectory As String = NDProduct_NSExcel_InstallDirectory()
        ' Uses the same check as the main install, so False covers both a missing main install and
        ' a missing subfolder.
        If (installDirectory <> "") AndAlso FileSystem_FolderExists(installDirectory, False, False, 10, 1, True) Then
            retval = True
        End If

        Return retval
    End Function
#End Region

#Region "NeuroSolutions utilities"
    ''' <summary>
    ''' This function will launch NeuroSolutions, load up a breadboard from file, an optional
    '''  .wts or .nid file, and some optional input and/or desired files.
    ''' </summary>
    ''' <param name="breadboardFilePath">The FULL path to an NS breadboard file.</param>
    ''' <param name="weightsOrNIDFilePath">The FULL path to an NS weights or .nid file.</param>
    ''' <param name="inputFilePath_Training">The FULL path to a .txt or .csv, etc file for the training InputFile data</param>
    ''' <param name="inputFilePath_CrossVal">The FULL path to a .txt or .csv, etc file for the cross-validation InputFile data</param>
    ''' <param name="inputFilePath_Testing">The FULL path to a .txt or .csv, etc file for the testing InputFile data</param>
    ''' <param name="desiredFilePath_Training">The FULL path to a .txt or .csv, etc file for the training DesiredFile data</param>
    ''' <param name="desiredFilePath_CrossVal">The FULL path to a .txt or .csv, etc file for the cross-validation DesiredFile data</param>
    ''' <param name="desiredFilePath_Testing">The FULL path to a .txt or .csv, etc file for the testing DesiredFile data</param>
    ''' <param name="errorMessage">In the event of an error, the function will return False and provide information in this parameter.</param>
    ''' <returns>True on success, or False otherwise.  See errorMessage for more information on failure.</returns>
    ''' <remarks></remarks>
    Public Function NDProduct_NeuroSolutions_LoadBreadboardAndFiles( _
            ByVal breadboardFilePath As String, _
            Optional ByVal weightsOrNIDFilePath As String = "", _
            Optional ByVal inputFilePath_Training As String = "", _
            Optional ByVal inputFilePath_CrossVal As String = "", _
            Optional ByVal inputFilePath_Testing As String = "", _
            Optional ByVal desiredFilePath_Training As String = "", _
            Optional ByVal desiredFilePath_CrossVal As String = "", _
            Optional ByVal desiredFilePath_Testing As String = "", _
            Optional ByRef errorMessage As String = "" _
        ) As Boolean

        Dim success As Boolean = True

        ' Cleared first so that a successful call returns an empty message even if the caller
        ' passed text in.
        errorMessage = ""

        Try
            ' Late-bound COM: CreateObject makes an instance of the server registered under this
            ' ProgID, and the member calls below are resolved at run time.
            Dim neuroSolutionsApp As Object = CreateObject("NeuroSolutions.Application")

            If Not (neuroSolutionsApp Is Nothing) Then
                Dim breadboardObject As Object = neuroSolutionsApp.openBreadboard(breadboardFilePath)
                If Not (breadboardObject Is Nothing) Then
                    ' Both file lists are emptied before anything is added, so files already
                    ' stored in the breadboard are replaced rather than appended to.
                    breadboardObject.Send("inputFile.removeAllFiles()")
                    breadboardObject.Send("desiredFile.removeAllFiles()")

                    If (inputFilePath_Training <> "") OrElse (inputFilePath_CrossVal <> "") OrElse (inputFilePath_Testing <> "") Then
                        If inputFilePath_Training <> "" Then
                            ' Each addFile is followed by calls that set the data set and
                            ' translator of the active file, so they must come directly after the
                            ' file they describe is added.
                            breadboardObject.Send("inputFile.addFile(""" & inputFilePath_Training & """,FALSE)")
                            breadboardObject.Send("inputFile.setDataSetForActiveFile(""Training"")")
                            breadboardObject.Send("inputFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        If inputFilePath_CrossVal <> "" Then
                            breadboardObject.Send("inputFile.addFile(""" & inputFilePath_CrossVal & """,FALSE)")
                            breadboardObject.Send("inputFile.setDataSetForActiveFile(""Cross Validation"")")
                            breadboardObject.Send("inputFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        If inputFilePath_Testing <> "" Then
                            breadboardObject.Send("inputFile.addFile(""" & inputFilePath_Testing & """,FALSE)")
                            breadboardObject.Send("inputFile.setDataSetForActiveFile(""Testing"")")
                            breadboardObject.Send("inputFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        ' Column matching runs once after all input files are added, and only if
                        ' at least one was given; the desired-file block below follows the same
                        ' pattern.
                        breadboardObject.Send("inputFile.matchPEsWithColumns()")
                    End If

                    If (desiredFilePath_Training <> "") OrElse (desiredFilePath_CrossVal <> "") OrElse (desiredFilePath_Testing <> "") Then
                        If desiredFilePath_Training <> "" Then
                            breadboardObject.Send("desiredFile.addFile(""" & desiredFilePath_Training & """,FALSE)")
                            breadboardObject.Send("desiredFile.setDataSetForActiveFile(""Training"")")
                            breadboardObject.Send("desiredFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        If desiredFilePath_CrossVal <> "" Then
                            breadboardObject.Send("desiredFile.addFile(""" & desiredFilePath_CrossVal & """,FALSE)")
                            breadboardObject.Send("desiredFile.setDataSetForActiveFile(""Cross Validation"")")
                            breadboardObject.Send("desiredFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        If desiredFilePath_Testing <> "" Then
                            breadboardObject.Send("desiredFile.addFile(""" & desiredFilePath_Testing & """,FALSE)")
                            breadboardObject.Send("desiredFile.setDataSetForActiveFile(""Testing"")")
                            breadboardObject.Send("desiredFile.setActiveTranslatorName(""ASCII - Column"",FALSE)")
                        End If
                        breadboardObject.Send("desiredFile.matchPEsWithColumns()")
                    End If
                    If weightsOrNIDFilePath <> "" Then
                        ' Weights are loaded last, after all data files are attached.
                        breadboardObject.Send("control.loadWeights(""" & weightsOrNIDFilePath & """,FALSE)")
                    End If
                Else
                    success = False
                    errorMessage = "Could not load breadboard: " & breadboardFilePath
                End If
                neuroSolutionsApp = Nothing
            Else
                success = False
                errorMessage = "Could not create NeuroSolutions object."
            End If

        Catch ex As Exception
            success = False
            ' Any exception from creating the object or from the calls ends here with success
            ' False and the exception text.
            errorMessage = "Exception: " & ex.Message
        End Try

        Return success
    End Function

#End Region

End Module
