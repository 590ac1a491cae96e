Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Binds a native network engine DLL at run time. The constructor loads it by path and probes
''' precision and version. MapFunctions resolves exports by name into Cdecl delegates and grades the
''' DLL as Recall, Learning or Super from which export groups are complete. CreateNetwork makes one
''' engine instance, and the wrapper methods pass that handle to the delegates. The calls are
''' expected in that order, with ReleaseResources last. The handles, the delegate fields and the
''' graded type are instance state that all of these share.
''' </summary>
Friend Class clsNDCSWNetwork

    ' ReSharper disable InconsistentNaming
    ' ReSharper disable UnusedMember.Global
    ' ReSharper disable MemberCanBePrivate.Global
    ' ReSharper disable UnusedMemberInSuper.Global

    ' These values are currently set "manually" using literal values, so we shouldn't change them.
    ' There's probably a better way to do this but since the NS client code doesn't go anywhere these days, let's leave it well alone.
    Public Const NSVERSION_NID_FILE_LOAD As Integer = 7005
    ''' <summary>
    ''' The text is the digits of NSVERSION_NID_FILE_LOAD separated by dots, so 7005 reads 7.0.0.5.
    ''' Changing one form without the other leaves the two disagreeing.
    ''' </summary>
    Public Const NSVERSION_NID_FILE_LOAD_STRING As String = "7.0.0.5"

#Region "Public enums"

    ''' <summary>
    ''' These are the Windows LoadLibraryEx flag values and must keep these exact numbers.
    ''' </summary>
    Public Enum LoadLibraryExFlags As UInteger
        ''' <summary>
        ''' Maps the module without calling its entry point or loading the modules it depends on.
        ''' </summary>
        DONT_RESOLVE_DLL_REFERENCES = &H1
        ''' <summary>
        ''' Maps the file as data only. Its resources can be read, but no code from it runs.
        ''' </summary>
        LOAD_LIBRARY_AS_DATAFILE = &H2
        ''' <summary>
        ''' Searches for dependencies starting in the folder of the absolute path given, instead of
        ''' the application folder.
        ''' </summary>
        LOAD_WITH_ALTERED_SEARCH_PATH = &H8
        ''' <summary>
        ''' Loads the module without checking it against the system's code authorization policies.
        ''' </summary>
        LOAD_IGNORE_CODE_AUTHZ_LEVEL = &H10
        ''' <summary>
        ''' Maps the file as an image for reading resources. It is normally combined with one of the
        ''' data-file flags.
        ''' </summary>
        LOAD_LIBRARY_AS_IMAGE_RESOURCE = &H20
        ''' <summary>
        ''' Works like LOAD_LIBRARY_AS_DATAFILE, but other processes cannot open the file for
        ''' writing while it is mapped.
        ''' </summary>
        LOAD_LIBRARY_AS_DATAFILE_EXCLUSIVE = &H40
        ''' <summary>
        ''' One half of the constructor's flag pair (0x100). It adds the folder holding the loaded
        ''' DLL to the dependency search.
        ''' </summary>
        LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR = &H100
        ''' <summary>
        ''' Adds the application's own folder to the dependency search.
        ''' </summary>
        LOAD_LIBRARY_SEARCH_APPLICATION_DIR = &H200
        ''' <summary>
        ''' Adds folders registered through AddDllDirectory or SetDllDirectory to the dependency
        ''' search.
        ''' </summary>
        LOAD_LIBRARY_SEARCH_USER_DIRS = &H400
        ''' <summary>
        ''' Adds the System32 folder to the dependency search.
        ''' </summary>
        LOAD_LIBRARY_SEARCH_SYSTEM32 = &H800
        ''' <summary>
        ''' The other half of the constructor's pair. It stands for the application folder, System32
        ''' and user folders together. Combined with LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR, the value
        ''' passed is 0x100 Or 0x1000 = 0x1100.
        ''' </summary>
        LOAD_LIBRARY_SEARCH_DEFAULT_DIRS = &H1000
    End Enum

    ''' <summary>
    ''' These are the Windows SetErrorMode flag values.
    ''' </summary>
    Public Enum SetErrorModeFlags As UInteger
        ''' <summary>
        ''' Zero restores the system default, under which Windows may show its own error dialogs
        ''' again.
        ''' </summary>
        SEM_NONE = &H0
        ''' <summary>
        ''' Critical-error dialogs are not shown; the error is returned to the calling process
        ''' instead.
        ''' </summary>
        SEM_FAILCRITICALERRORS = &H1
        ''' <summary>
        ''' The system does not show its dialog for a general protection fault.
        ''' </summary>
        SEM_NOGPFAULTERRORBOX = &H2
        ''' <summary>
        ''' The system corrects misaligned memory accesses without reporting them to the
        ''' application.
        ''' </summary>
        SEM_NOALIGNMENTFAULTEXCEPT = &H4
        ''' <summary>
        ''' No message box appears when a file cannot be found. The constructor combines this with
        ''' SEM_FAILCRITICALERRORS, passing 0x8001.
        ''' </summary>
        SEM_NOOPENFILEERRORBOX = &H8000
    End Enum

    ''' <summary>
    ''' Success through InvalidPassword (0 to 4) are createNetwork's return codes. Unset (-1) is
    ''' only a local marker for "no call made yet", and other codes from the engine are cast to
    ''' values outside these members.
    ''' </summary>
    Public Enum CreateNetworkRCEnum As Integer
        ''' <summary>
        ''' CreateNetwork writes this into retCode just before its first engine call. If a call that
        ''' passed the preconditions returns with retCode still Unset, that first engine call threw.
        ''' </summary>
        Unset = -1
        ''' <summary>
        ''' Zero is also the success code of every other engine call in this class. HandleReturnCode
        ''' reports anything else.
        ''' </summary>
        Success                             ' 0
        ''' <summary>
        ''' CreateNetwork has no fallback for this code, because its retries react only to 2, 3 and
        ''' 4. A 1 therefore ends the call with False.
        ''' </summary>
        InvalidNetworkType                  ' 1
        ''' <summary>
        ''' Triggers the drop straight to Recall for any requested type above Recall. A Super
        ''' request answered with 2 therefore skips Learning entirely, because the Learning step
        ''' reacts only to 3.
        ''' </summary>
        LearningNotSupported                ' 2
        ''' <summary>
        ''' For a Super request this first triggers a Learning attempt. For a Learning request it
        ''' goes straight to the Recall attempt.
        ''' </summary>
        NetworkTypeNotAvailable             ' 3
        ''' <summary>
        ''' Triggers one retry with a fixed password, but only when the caller's password is not
        ''' empty. VB compares Nothing as equal to "", so a Nothing password is not retried either.
        ''' </summary>
        InvalidPassword                     ' 4
    End Enum

    ''' <summary>
    ''' NetworkErrorEnumString holds one text per member in this order, so adding or moving a member
    ''' means changing the array as well.
    ''' </summary>
    Public Enum NetworkErrorEnum
        ''' <summary>
        ''' Set by the constructor when LoadLibraryEx returns a handle. A later exception in the
        ''' constructor or in MapFunctions replaces it with Internal_Error.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Recorded for load error 87 and for a zero handle with no error code.
        ''' NetworkErrorEnumString(1) holds its text.
        ''' </summary>
        DLL_Not_Found
        ''' <summary>
        ''' Recorded for load error 193. Its text is NetworkErrorEnumString(2).
        ''' </summary>
        DLL_Wrong_Bit_Depth
        ''' <summary>
        ''' Recorded for load error 126, whose text is at index 3 of NetworkErrorEnumString.
        ''' </summary>
        DLL_Dependency_Missing
        DLL_Not_Valid
        DLL_Password_Incorrect
        DLL_Recall_Only
        DLL_Learning_Only
        ''' <summary>
        ''' Written by the catch blocks of both the constructor and MapFunctions, replacing whatever
        ''' error was recorded before. Its text is at index 8.
        ''' </summary>
        Internal_Error
    End Enum

    ''' <summary>
    ''' Values not listed here can still be stored, since the number from getVersionNumber is cast
    ''' directly.
    ''' </summary>
    Public Enum NetworkVersionEnum
        ''' <summary>
        ''' The constructor sets this before probing. It survives only if the probe throws between
        ''' that assignment and the version being set.
        ''' </summary>
        Unset = -1
        Float_v1 = 0        ' Before v2.0           (versionNumber <= 0)
        ''' <summary>
        ''' Given to every DLL that lacks getVersionNumber, without any call being made.
        ''' </summary>
        Float_v2 = 200      ' 2.0 to before 3.0     (versionNumber >= 200)
        ''' <summary>
        ''' The fallback when getVersionNumber exists but returns a non-zero code.
        ''' </summary>
        Double_v5 = 500
    End Enum

    ''' <summary>
    ''' The order Recall &lt; Learning &lt; Super is relied on by the range check and the "&gt;
    ''' Recall" downgrade test in CreateNetwork. These values are also passed to createNetwork as
    ''' the network type, so reordering or renumbering breaks both.
    ''' </summary>
    Public Enum NetworkTypeEnum As Integer
        ''' <summary>
        ''' The constructor's starting value. It is also MapFunctions' result when any core export
        ''' is missing, and CreateNetwork refuses to run while it holds.
        ''' </summary>
        None = -1
        ''' <summary>
        ''' All seven core exports are present, but the training-aid set is incomplete.
        ''' </summary>
        Recall                          ' 0
        ''' <summary>
        ''' Core and all eight training-aid exports are present, but the advanced or backprop set is
        ''' incomplete. CreateNetwork also lands here when a Super request falls back one step and
        ''' that attempt succeeds.
        ''' </summary>
        Learning                        ' 1
        ''' <summary>
        ''' Core, training-aid, advanced and backprop sets are all complete, which means 7 + 8 + 27
        ''' + 7 = 49 exports bound.
        ''' </summary>
        Super                           ' 2
    End Enum

    ''' <summary>
    ''' GetUpdateMethod returns the engine's update method as a raw Integer, and SetUpdateMethod
    ''' takes one. This enum names those integers.
    ''' </summary>
    Public Enum UpdateMethodEnum As Integer
        ''' <summary>
        ''' Equals the -1 that GetUpdateMethod returns when it skips the call, so casting that
        ''' result gives Unset.
        ''' </summary>
        Unset = -1
        Online          ' 0
        Batch           ' 1
        Custom          ' 2
    End Enum

    ''' <summary>
    ''' Unset takes 0 so that Axon starts at 1.
    ''' </summary>
    Public Enum TransferFunctionEnum As Integer
        Unset = 0
        Axon                   ' 1
        BiasAxon               ' 2
        LinearAxon             ' 3
        SigmoidAxon            ' 4
        TanhAxon               ' 5
        LinearSigmoidAxon      ' 6
        ''' <summary>
        ''' The highest value is 7. SetOutputLayerTransferFunction passes the number as it is, so a
        ''' value above 7 also reaches the engine unchecked.
        ''' </summary>
        LinearTanhAxon         ' 7
    End Enum

    ''' <summary>
    ''' Unset takes 0, which shifts StepMethod to 1.
    ''' </summary>
    Public Enum GradientDescentMethodEnum As Integer
        Unset = 0
        ' These must match those in CSW_Network.h
        StepMethod
        Momentum
        QuickProp
        DeltaBarDelta
        ConjugateGradient
        LevenbergMarquardt
        RProp
        ''' <summary>
        ''' Takes the value 8, one more than RProp's 7, because Unset occupies 0 and StepMethod
        ''' through RProp fill 1 to 7.
        ''' </summary>
        NumberOfGradientDescentMethods
    End Enum

#End Region

#Region "Protected Class MarshaledUnsafeArrays"

    ''' <summary>
    ''' Holds Double arrays of length 1, 2 and 3, marshalled as SAFEARRAYs of VT_DATE. VT_DATE is
    ''' stored as an 8-byte floating value, the same size as Double.
    ''' </summary>
    Protected Class MarshaledUnsafeArrays

        ''' <summary>
        ''' Array.CreateInstance builds each array as a Double array, so each field starts at its
        ''' fixed length with every element 0.
        ''' </summary>
        Public Sub New()
            ValueArray1 = Array.CreateInstance(GetType(Double), 1)
            ValueArray2 = Array.CreateInstance(GetType(Double), 2)
            ValueArray3 = Array.CreateInstance(GetType(Double), 3)
        End Sub

        <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_DATE)> Public ValueArray1 As Array
        <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_DATE)> Public ValueArray2 As Array
        <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_DATE)> Public ValueArray3 As Array
    End Class

#End Region

#Region "Protected Member variables"

    ' note some sources have the marshalling on these but we've already replicated it in code...
    Public m_NetworkError As NetworkErrorEnum  ' NetworkErrorEnum
    ''' <summary>
    ''' This is the Windows error code from a failed load, and 0 after a successful one.
    ''' </summary>
    Public m_DLLError As Integer
    ''' <summary>
    ''' Written by the constructor (None), by MapFunctions (the graded type) and by CreateNetwork
    ''' (lowered after a successful fallback). It is Public, so it can be changed between
    ''' MapFunctions and CreateNetwork, and CreateNetwork requests whatever value it then holds.
    ''' </summary>
    Public m_NetworkType As NetworkTypeEnum
    ''' <summary>
    ''' Written only in the constructor within this class. Its value comes from the getVersionNumber
    ''' probe, or from the Float_v2 and Double_v5 fallbacks.
    ''' </summary>
    Public m_NetworkVersion As NetworkVersionEnum
    ''' <summary>
    ''' Zero means no library is loaded; IsLoaded and ReleaseResources test exactly this.
    ''' </summary>
    Protected m_hDLL As IntPtr
    ''' <summary>
    ''' Zero means no network instance; it is set by CreateNetwork and cleared by ReleaseResources.
    ''' </summary>
    Protected m_NetworkInstance As IntPtr
    ''' <summary>
    ''' Fixed in the constructor by whether getVersionNumber is exported.
    ''' </summary>
    Protected m_UseDoubles As Boolean
    ''' <summary>
    ''' Passed to LoadLibraryEx. The "DLL:" text handed with every reported return code or exception
    ''' is built from it.
    ''' </summary>
    Protected m_DLLPathName As String

#End Region

#Region "Kernel32 interop calls"

    ''' <summary>
    ''' CharSet.Auto resolves to LoadLibraryExW on Unicode Windows. With SetLastError the failure
    ''' code can be read from Err.LastDllError.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Auto, SetLastError:=True, EntryPoint:="LoadLibraryEx")> _
    Protected Shared Function LoadLibraryEx(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef LibFilePath As String, ByVal hFile As IntPtr, ByVal dwFlags As LoadLibraryExFlags) As IntPtr
    End Function

    ''' <summary>
    ''' Export names are always ANSI. ExactSpelling stops the marshaller from looking for A or W
    ''' variants, which GetProcAddress does not have.
    ''' </summary>
    <DllImport("kernel32", CallingConvention:=CallingConvention.StdCall, CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True, EntryPoint:="GetProcAddress")> _
    Protected Shared Function GetProcAddress(ByVal ModuleHandle As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ProcName As String) As IntPtr
    End Function

    ''' <summary>
    ''' The return value is a BOOL (non-zero on success), and ReleaseResources does not check it.
    ''' </summary>
    <DllImport("kernel32", CallingConvention:=CallingConvention.StdCall, CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True, EntryPoint:="FreeLibrary")> _
    Protected Shared Function FreeLibrary(ByVal ModuleHandle As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The return value is the previous error mode.
    ''' </summary>
    <DllImport("kernel32", CallingConvention:=CallingConvention.StdCall, CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True, EntryPoint:="SetErrorMode")> _
    Protected Shared Function SetErrorMode(ByVal uMode As SetErrorModeFlags) As IntPtr
    End Function

#End Region

    ' It's not good to have a string transfer describing enums with one characturistic missing
    ' Perhaps a description class with an element 'connected enum like that done with CStep
    Public Shared NetworkErrorEnumString() As String = {"None", "DLL Not Found", "DLL Wrong Bit Depth", "DLL Dependency Missing", "DLL Not Valid", _
                                         "DLL Password Incorrect", "DLL Recall Only", "DLL Learning Only", "Internal Error"}


#Region "CSW Interop Calls"

    ''' <summary>
    ''' Every CSW import is Cdecl, and this has to match how the DLL exports it; a mismatch
    ''' unbalances the stack on return. Boolean parameters marshal as 4-byte BOOL and String
    ''' parameters as ANSI by default, so the native signatures must use those types.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_BumpStepSizes_Double(ByVal network As IntPtr, ByVal percent As Double) As Integer

    ''' <summary>
    ''' The Single twin of the Double delegate above: percent crosses as a 4-byte float instead of 8
    ''' bytes. BumpStepSizes in this class returns -1 without calling either one.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_BumpStepSizes_Single(ByVal network As IntPtr, ByVal percent As Single) As Integer

    ''' <summary>
    ''' network is ByRef because the engine writes the new instance handle into it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_CreateNetwork(ByRef network As IntPtr, ByVal networkType As NetworkTypeEnum, ByVal password As String) As Integer

    ''' <summary>
    ''' Bound from "destroyNetwork", one of the seven core exports. ReleaseResources is its only
    ''' caller and passes the handle that CreateNetwork received.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_DestroyNetwork(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' Bound from "getAutoComputeInputNormCoeff" among the normalization lookups. The engine writes
    ''' the flag into the ByRef Boolean, which GetAutoComputeInputNormCoeff then returns.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetAutoComputeInputNormCoeff(ByVal network As IntPtr, ByRef autoComputeInputNormCoeff As Boolean) As Integer

    ''' <summary>
    ''' Output counterpart of the delegate above, bound from "getAutoComputeOutputNormCoeff" in the
    ''' same group of lookups.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetAutoComputeOutputNormCoeff(ByVal network As IntPtr, ByRef autoComputeOutputNormCoeff As Boolean) As Integer

    ''' <summary>
    ''' MapFunctions looks up no export for this delegate or its Single twin, and GetBestCost here
    ''' returns -1D, so within this class the field stays Nothing.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetBestCost_Double(ByVal network As IntPtr, ByRef bestCost As Double) As Integer

    ''' <summary>
    ''' Single twin: the engine writes a 4-byte float into bestCost instead of an 8-byte Double.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetBestCost_Single(ByVal network As IntPtr, ByRef bestCost As Single) As Integer

    ''' <summary>
    ''' Bound from "getBestWeightsPathName". It is one of the eight training-aid exports whose
    ''' presence lifts the grade from Recall to Learning.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetBestWeightsPathName(ByVal network As IntPtr, ByRef bestWeightsPathName As String, ByVal bufferLength As Integer, ByRef pathNameLength As Integer) As Integer

    ''' <summary>
    ''' The StringBuilder is the output buffer. bufferLength must not exceed its capacity, and the
    ''' needed length comes back in weightsStringLength.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetBestWeightsString(ByVal network As IntPtr, ByVal bestWeightsString As System.Text.StringBuilder, ByVal bufferLength As Integer, ByRef weightsStringLength As Integer) As Integer

    ''' <summary>
    ''' Blittable arrays are pinned for the call, so what the engine writes into the array is
    ''' visible to the caller afterwards. The caller allocates the array at the size the engine
    ''' expects.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCostData_Double(ByVal network As IntPtr, ByVal costData() As Double) As Integer

    ''' <summary>
    ''' Single twin: the engine writes 4-byte floats, so the caller allocates a Single array of the
    ''' needed length rather than a Double one.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCostData_Single(ByVal network As IntPtr, ByVal costData() As Single) As Integer

    ''' <summary>
    ''' Same in-place contract as GetCostData_Double, for the cross-validation costs. The caller
    ''' sizes the array.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCrossValidationCostData_Double(ByVal network As IntPtr, ByVal CVCostData() As Double) As Integer

    ''' <summary>
    ''' Single twin of the cross-validation cost delegate above.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCrossValidationCostData_Single(ByVal network As IntPtr, ByVal CVCostData() As Single) As Integer

    ''' <summary>
    ''' Bound from "getCrossValidationEnabled". It and its set counterpart are both among the eight
    ''' training-aid exports.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCrossValidationEnabled(ByVal network As IntPtr, ByRef crossValidationEnabled As Boolean) As Integer

    ' Get the best cost (for training or cross validation) - cached
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCurrentCost_Double(ByVal network As IntPtr, ByRef currentCost As Double) As Integer

    ' Get the best cost (for training or cross validation) - cached
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCurrentCost_Single(ByVal network As IntPtr, ByRef currentCost As Single) As Integer

    ' Get the best cross validation cost - cached
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCurrentCrossValidationCost_Double(ByVal network As IntPtr, ByRef currentCVCost As Double) As Integer

    ' Get the best cross validation cost - cached
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCurrentCrossValidationCost_Single(ByVal network As IntPtr, ByRef currentCVCost As Single) As Integer

    ''' <summary>
    ''' Bound from "getCurrentWeightsString", one of the seven backprop exports.
    ''' GetCurrentWeightsString calls it twice: first only to learn the length, then to fill a
    ''' buffer of that size.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCurrentWeightsString(ByVal network As IntPtr, ByVal currentWeightsString As System.Text.StringBuilder, ByVal bufferLength As Integer, ByRef weightsStringLength As Integer) As Integer

    ''' <summary>
    ''' Bound from "getCustomExemplarsPerUpdate", the first of the 27 advanced exports that a Super
    ''' grade needs.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetCustomExemplarsPerUpdate(ByVal network As IntPtr, ByRef customExemplarsPerUpdate As Integer) As Integer

    ''' <summary>
    ''' This export is looked up among the normalization exports and checked in that group, not with
    ''' the training aids.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetEpochOfBestCost(ByVal network As IntPtr, ByRef epoch As Integer) As Integer

    ''' <summary>
    ''' The GPU and multi-CPU exports, this one included, are bound when found but never affect
    ''' m_NetworkType.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUDeviceCount(ByVal network As IntPtr, ByRef deviceCount As Integer) As Integer

    ''' <summary>
    ''' Read by GetGPUDoublePrecision. Its counterpart is bound from "setGPUDoublePrecision" in the
    ''' same group of lookups.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUDoublePrecision(ByVal network As IntPtr, ByRef gpuDoublePrecision As Boolean) As Integer

    ''' <summary>
    ''' Read by GetGPUEnabled, which returns False both for a disabled GPU and for a skipped call.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUEnabled(ByVal network As IntPtr, ByRef gpuEnabled As Boolean) As Integer

    ''' <summary>
    ''' Both sizes are written back through the two ByRef Integer arguments, each a 32-bit value.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUMemInfo(ByVal network As IntPtr, ByRef freeMemory As Integer, ByRef totalMemory As Integer) As Integer

    ''' <summary>
    ''' The three inputs are passed unchanged from GetGPUMemoryAvailable. Only the ByRef Boolean is
    ''' written back.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUMemoryAvailable(ByVal network As IntPtr, ByVal matrixSize As Integer, ByVal outputCount As Integer, ByVal precision As Integer, ByRef GPUMemoryAvailable As Boolean) As Integer

    ''' <summary>
    ''' Uses the same length-then-fill contract as the weights-string delegates, with anIndex added
    ''' ahead of the buffer. The buffer parameter is named bestWeightsString here too but receives
    ''' the platform name.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGPUPlatformName(ByVal network As IntPtr, ByVal anIndex As Integer, ByVal bestWeightsString As System.Text.StringBuilder, ByVal bufferLength As Integer, ByRef weightsStringLength As Integer) As Integer

    ''' <summary>
    ''' Both arrays are blittable Double arrays, so the engine works on memory the caller allocated.
    ''' GetGradient_Double in this class returns -1 without calling it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGradient_Double(ByVal network As IntPtr, ByVal costDerivativeData() As Double, ByVal gradientData() As Double) As Integer

    ''' <summary>
    ''' Single twin of the gradient delegate above, with 4-byte floats in both arrays.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetGradient_Single(ByVal network As IntPtr, ByVal costDerivativeData() As Single, ByVal gradientData() As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInput_Double(ByVal network As IntPtr, ByRef inputData() As Double, ByVal desiredData() As Double, ByVal deltaThreshhold As Double, ByVal newInputData() As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInput_Single(ByVal network As IntPtr, ByRef inputData() As Single, ByVal desiredData() As Single, ByVal deltaThreshhold As Single, ByVal newInputData() As Single) As Integer

    ''' <summary>
    ''' The mask is an Integer array filled in place. GetInputDataMask hands the caller's array
    ''' straight to it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputDataMask(ByVal network As IntPtr, ByVal inputDataMask() As Integer) As Integer

    ''' <summary>
    ''' Input normalization bounds come as Double and Single pairs for both min and max.
    ''' MapFunctions looks up none of the four.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputNormMax_Double(ByVal network As IntPtr, ByRef inputNormMax As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputNormMax_Single(ByVal network As IntPtr, ByRef inputNormMax As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputNormMin_Double(ByVal network As IntPtr, ByRef inputNormMin As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputNormMin_Single(ByVal network As IntPtr, ByRef inputNormMin As Single) As Integer

    ''' <summary>
    ''' Bound from "getInputOutputInfo", a core export. GetInputOutputInfo, GetInputs and GetOutputs
    ''' all call it, each keeping the counts it needs.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetInputOutputInfo(ByVal network As IntPtr, ByRef numInputs As Integer, ByRef numOutputs As Integer) As Integer

    ''' <summary>
    ''' Bound from "getLogisticRegressionMode". The two logistic-regression exports do not affect
    ''' the network type.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetLogisticRegressionMode(ByVal network As IntPtr, ByRef logisticRegressionMode As Boolean) As Integer

    ''' <summary>
    ''' momentumNumber selects which momentum to read. The Double and Single twins differ only in
    ''' the width of the value written back.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetMomentum_Double(ByVal network As IntPtr, ByVal momentumNumber As Integer, ByRef momentum As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetMomentum_Single(ByVal network As IntPtr, ByVal momentumNumber As Integer, ByRef momentum As Single) As Integer

    ''' <summary>
    ''' Bound from "getMultiCPURunAllowed", the last of the GPU and multi-CPU lookups in
    ''' MapFunctions.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetMultiCPURunAllowed(ByVal network As IntPtr, ByRef multiCPURunAllowed As Boolean) As Integer

    ''' <summary>
    ''' Bound from "getNormalizeInputByChannel" among the normalization lookups. Its output
    ''' counterpart follows.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNormalizeInputByChannel(ByVal network As IntPtr, ByRef normalizeInputByChannel As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNormalizeOutputByChannel(ByVal network As IntPtr, ByRef normalizeOutputByChannel As Boolean) As Integer

    ''' <summary>
    ''' Bound from "getNumberOfEpochsTrained", which MapFunctions also places among the
    ''' normalization lookups.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfEpochsTrained(ByVal network As IntPtr, ByRef numberOfEpochsTrained As Integer) As Integer

    ''' <summary>
    ''' layerNumber is passed through unchecked from GetNumberOfHiddenLayerPEs. The count is written
    ''' into the ByRef Integer.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfHiddenLayerPEs(ByVal network As IntPtr, ByVal layerNumber As Integer, ByRef numberOfHiddenLayerPEs As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfHiddenLayers(ByVal network As IntPtr, ByRef numberOfHiddenLayers As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfMomentums(ByVal network As IntPtr, ByRef numberOfMomentums As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfStepSizes(ByVal network As IntPtr, ByRef numberOfStepSizes As Integer) As Integer

    ''' <summary>
    ''' axonNumber is passed through unchecked from GetNumberOfTDNNAxonTaps. The tap count comes
    ''' back through the ByRef Integer.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfTDNNAxonTaps(ByVal network As IntPtr, ByVal axonNumber As Integer, ByRef numberOfTDNNAxonTaps As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetNumberOfTDNNAxons(ByVal network As IntPtr, ByRef numberOfTDNNAxons As Integer) As Integer

    ''' <summary>
    ''' Bound from "getOptimizeRegularization", one of the six regularization lookups, none of which
    ''' affects the type.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetOptimizeRegularization(ByVal network As IntPtr, ByRef optimizeRegularization As Boolean) As Integer

    ''' <summary>
    ''' Like the input bounds, the output normalization bounds come as Double and Single pairs that
    ''' MapFunctions does not look up.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetOutputNormMax_Double(ByVal network As IntPtr, ByRef outputNormMax As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetOutputNormMax_Single(ByVal network As IntPtr, ByRef outputNormMax As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetOutputNormMin_Double(ByVal network As IntPtr, ByRef outputNormMin As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetOutputNormMin_Single(ByVal network As IntPtr, ByRef outputNormMin As Single) As Integer

    ''' <summary>
    ''' Unlike most numeric exports, regularization alpha has only a Double form. It is bound
    ''' whatever m_UseDoubles says.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetRegularizationAlpha(ByVal network As IntPtr, ByRef regularizationAlpha As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetRegularizationEnabled(ByVal network As IntPtr, ByRef regularizationEnabled As Boolean) As Integer

    ''' <summary>
    ''' exemplars is passed as a count alongside the two arrays, which are used in place.
    ''' GetResponse_Double in this class returns -1 without calling it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetResponse_Double(ByVal network As IntPtr, ByVal exemplars As Integer, ByVal inputData() As Double, ByVal outputData() As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetResponse_Single(ByVal network As IntPtr, ByVal exemplars As Integer, ByVal inputData() As Single, ByVal outputData() As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSamplesPerExemplar(ByVal network As IntPtr, ByRef samplesPerExemplar As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSamplesPerExemplarBackprop(ByVal network As IntPtr, ByRef samplesPerExemplarBackprop As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSaveBestWeightsEnabled(ByVal network As IntPtr, ByRef saveBestWeightsEnabled As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSaveBestWeightsForTraining(ByVal network As IntPtr, ByRef saveBestWeightsForTraining As Boolean) As Integer

    ''' <summary>
    ''' Matches GetSensitivity_Double below except that sensitivityData is ByVal. It has no Single
    ''' twin and no lookup in this class.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSensitivityByVal_Double(ByVal network As IntPtr, ByVal exemplars As Integer, ByVal inputData() As Double, ByVal sensitivityData() As Double, ByVal dither As Double) As Integer

    ''' <summary>
    ''' sensitivityData is ByRef here, unlike the ByVal variant above, so the two delegates expect
    ''' different native parameter shapes.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSensitivity_Double(ByVal network As IntPtr, ByVal exemplars As Integer, ByVal inputData() As Double, ByRef sensitivityData() As Double, ByVal dither As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetSensitivity_Single(ByVal network As IntPtr, ByVal exemplars As Integer, ByVal inputData() As Single, ByRef sensitivityData() As Single, ByVal dither As Single) As Integer

    ''' <summary>
    ''' stepSizeNumber picks the step size to read, and the engine writes its value into stepSize.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetStepSize_Double(ByVal network As IntPtr, ByVal stepSizeNumber As Integer, ByRef stepSize As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetStepSize_Single(ByVal network As IntPtr, ByVal stepSizeNumber As Integer, ByRef stepSize As Single) As Integer

    ''' <summary>
    ''' The method arrives as a plain Integer. UpdateMethodEnum names the values 0 to 2, with -1 as
    ''' Unset.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetUpdateMethod(ByVal network As IntPtr, ByRef updateMethod As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetUseMultiCPU(ByVal network As IntPtr, ByRef useMultiCPU As Boolean) As Integer

    ''' <summary>
    ''' This takes no network argument, so it can be called before any instance exists, which is how
    ''' the constructor uses it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_GetVersionNumber(ByRef version As Integer) As Integer

    ''' <summary>
    ''' Bound from "isDynamicNetwork", one of the 27 advanced exports, so any DLL graded Super has
    ''' it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_IsDynamicNetwork(ByVal network As IntPtr, ByRef dynamicNetwork As Double) As Integer

    ''' <summary>
    ''' Bound from the core export "loadWeights". The path crosses as ANSI text, so characters
    ''' outside the system code page do not arrive as written.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_LoadWeights(ByVal network As IntPtr, ByVal weightsPathName As String) As Integer

    ''' <summary>
    ''' A backprop export. The weights text also crosses as ANSI.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_LoadWeightsFromString(ByVal network As IntPtr, ByVal weightsString As String) As Integer

    ''' <summary>
    ''' This delegate has no UnmanagedFunctionPointer attribute, so the pointer handed to the engine
    ''' uses the platform default StdCall, not Cdecl like the imports.
    ''' </summary>
    Public Delegate Function CSW_OnEpochEndedCallbackFunction(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' Bound from the core export "randomizeWeights". RandomizeWeights is its only caller.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_RandomizeWeights(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' An advanced export that takes only the handle. RemoveInputDataMask calls it.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_RemoveInputDataMask(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' A normalization export that takes only the handle. The output counterpart follows.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_RemoveInputNormalization(ByVal network As IntPtr) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_RemoveOutputNormalization(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' Bound from the core export "resetNetwork". ResetNetwork calls it with only the handle.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_ResetNetwork(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' Bound from the core export "saveWeights". The path crosses as ANSI text, like the one for
    ''' loadWeights.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SaveWeights(ByVal network As IntPtr, ByVal weightsPathName As String) As Integer

    ''' <summary>
    ''' A backprop export that takes only the handle. Its wrapper returns just the engine's code.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SaveWeightsToString(ByVal network As IntPtr) As Integer

    ''' <summary>
    ''' The seed is a 32-bit unsigned value, so a seed such as 4000000000 fits without overflow.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SeedRandom(ByVal network As IntPtr, ByVal seed As UInteger) As Integer

    ''' <summary>
    ''' A normalization export. The flag crosses as a BOOL, as for the getter.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetAutoComputeInputNormCoeff(ByVal network As IntPtr, ByVal autoComputeInputNormCoeff As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetAutoComputeOutputNormCoeff(ByVal network As IntPtr, ByVal autoComputeOutputNormCoeff As Boolean) As Integer

    ''' <summary>
    ''' An unbound pair in this class. SetBestCost here returns -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetBestCost_Double(ByVal network As IntPtr, ByVal bestCost As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetBestCost_Single(ByVal network As IntPtr, ByVal bestCost As Single) As Integer

    ''' <summary>
    ''' A training-aid export. The path crosses as ANSI text.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetBestWeightsPathName(ByVal network As IntPtr, ByVal bestWeightsPathName As String) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetCrossValidationEnabled(ByVal network As IntPtr, ByVal crossValidationEnabled As Boolean) As Integer

    ''' <summary>
    ''' An advanced export. The count passes through unchecked.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetCustomExemplarsPerUpdate(ByVal network As IntPtr, ByVal customExemplarsPerUpdate As Integer) As Integer

    ''' <summary>
    ''' An advanced export among the 27 that Super requires.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetDataPreDifferenced(ByVal network As IntPtr, ByVal dataPreDifferenced As Boolean) As Integer

    ''' <summary>
    ''' An unbound pair in this class. SetDiscountRate here returns -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetDiscountRate_Double(ByVal network As IntPtr, ByVal discountRate As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetDiscountRate_Single(ByVal network As IntPtr, ByVal discountRate As Single) As Integer

    ''' <summary>
    ''' The native side always receives four device slots. nDevices says how many are in use, and
    ''' SetGPUDeviceMap fills unused slots with -1 by default.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetGPUDeviceMap(ByVal network As IntPtr, ByVal nDevices As Integer, ByVal device1 As Integer, ByVal device2 As Integer, ByVal device3 As Integer, ByVal device4 As Integer) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetGPUDoublePrecision(ByVal network As IntPtr, ByVal gpuDoublePrecision As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetGPUEnabled(ByVal network As IntPtr, ByVal gpuEnabled As Boolean) As Integer

    ''' <summary>
    ''' A backprop export. GradientDescentMethodEnum values arrive as plain integers, with
    ''' StepMethod as 1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetGradientDescentMethod(ByVal network As IntPtr, ByVal gradientDescentMethod As Integer) As Integer

    ''' <summary>
    ''' layerNumber picks the hidden layer. No beta export is looked up in this class.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetHiddenLayerBeta_Double(ByVal network As IntPtr, ByVal layerNumber As Integer, ByVal hiddenLayerBeta As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetHiddenLayerBeta_Single(ByVal network As IntPtr, ByVal layerNumber As Integer, ByVal hiddenLayerBeta As Single) As Integer

    ''' <summary>
    ''' An advanced export. The engine reads the mask array in place, so its length is whatever the
    ''' caller allocated.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetInputDataMask(ByVal network As IntPtr, ByVal inputDataMask() As Integer) As Integer

    ''' <summary>
    ''' Unbound pairs for the input normalization bounds. SetInputNormMax and SetInputNormMin here
    ''' return -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetInputNormMax_Double(ByVal network As IntPtr, ByVal inputNormMax As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetInputNormMax_Single(ByVal network As IntPtr, ByVal inputNormMax As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetInputNormMin_Double(ByVal network As IntPtr, ByVal inputNormMin As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetInputNormMin_Single(ByVal network As IntPtr, ByVal inputNormMin As Single) As Integer

    ''' <summary>
    ''' Each of the six large and small change scale setters has Double and Single forms, and none
    ''' is looked up in this class.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeRightDirectionScale_Double(ByVal network As IntPtr, ByVal largeChangeRightDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeRightDirectionScale_Single(ByVal network As IntPtr, ByVal largeChangeRightDirectionScale As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeScale_Double(ByVal network As IntPtr, ByVal largeChangeScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeScale_Single(ByVal network As IntPtr, ByVal largeChangeScale As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeWrongDirectionScale_Double(ByVal network As IntPtr, ByVal largeChangeWrongDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLargeChangeWrongDirectionScale_Single(ByVal network As IntPtr, ByVal largeChangeWrongDirectionScale As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetLogisticRegressionMode(ByVal network As IntPtr, ByVal logisticRegressionMode As Boolean) As Integer

    ''' <summary>
    ''' momentumNumber picks which momentum to set. SetMomentum here returns -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetMomentum_Double(ByVal network As IntPtr, ByVal momentumNumber As Integer, ByVal momentum As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetMomentum_Single(ByVal network As IntPtr, ByVal momentumNumber As Integer, ByVal momentum As Single) As Integer

    ''' <summary>
    ''' A normalization export. The output counterpart follows.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNormalizeInputByChannel(ByVal network As IntPtr, ByVal normalizeInputByChannel As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNormalizeOutputByChannel(ByVal network As IntPtr, ByVal normalizeOutputByChannel As Boolean) As Integer

    ''' <summary>
    ''' An advanced export. Both integers come unchecked from SetNumberOfHiddenLayerPEs.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNumberOfHiddenLayerPEs(ByVal network As IntPtr, ByVal layerNumber As Integer, ByVal numberOfHiddenLayerPEs As Integer) As Integer

    ''' <summary>
    ''' An advanced export. The input count passes unchecked.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNumberOfInputs(ByVal network As IntPtr, ByVal numberOfInputs As Integer) As Integer

    ''' <summary>
    ''' An advanced export. The output count passes unchecked.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNumberOfOutputs(ByVal network As IntPtr, ByVal numberOfOutputs As Integer) As Integer

    ''' <summary>
    ''' An advanced export. axonNumber and the tap count pass unchecked.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetNumberOfTDNNAxonTaps(ByVal network As IntPtr, ByVal axonNumber As Integer, ByVal numberOfTDNNAxonTaps As Integer) As Integer

    ''' <summary>
    ''' The callback delegate is turned into a native function pointer for this call. A Nothing
    ''' delegate reaches the engine as a null pointer.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOnEpochEndedFunctionPointer(ByVal network As IntPtr, ByVal onEpochEndedFunctionPointer As CSW_OnEpochEndedCallbackFunction) As Integer

    ''' <summary>
    ''' A regularization export, with no effect on the graded type.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOptimizeRegularization(ByVal network As IntPtr, ByVal optimizeRegularization As Boolean) As Integer

    ''' <summary>
    ''' A backprop export. TransferFunctionEnum values arrive as integers, with Axon as 1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOutputLayerTransferFunction(ByVal network As IntPtr, ByVal transferFunction As Integer) As Integer

    ''' <summary>
    ''' Unbound pairs for the output normalization bounds. The matching Overridable setters here
    ''' return -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOutputNormMax_Double(ByVal network As IntPtr, ByVal outputNormMax As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOutputNormMax_Single(ByVal network As IntPtr, ByVal outputNormMax As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOutputNormMin_Double(ByVal network As IntPtr, ByVal outputNormMin As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetOutputNormMin_Single(ByVal network As IntPtr, ByVal outputNormMin As Single) As Integer

    ''' <summary>
    ''' Double only, like its getter, and bound whatever the precision.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetRegularizationAlpha(ByVal network As IntPtr, ByVal regularizationAlpha As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetRegularizationEnabled(ByVal network As IntPtr, ByVal regularizationEnabled As Boolean) As Integer

    ''' <summary>
    ''' An unbound pair. SetRightDirectionScale here returns -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetRightDirectionScale_Double(ByVal network As IntPtr, ByVal rightDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetRightDirectionScale_Single(ByVal network As IntPtr, ByVal rightDirectionScale As Single) As Integer

    ''' <summary>
    ''' An advanced export. The sample count passes unchecked.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSamplesPerExemplar(ByVal network As IntPtr, ByVal samplesPerExemplar As Integer) As Integer

    ''' <summary>
    ''' An advanced export, separate from the plain samples-per-exemplar setter above.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSamplesPerExemplarBackprop(ByVal network As IntPtr, ByVal samplesPerExemplarBackprop As Integer) As Integer

    ''' <summary>
    ''' A training-aid export. Its getter is also a training aid.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSaveBestWeightsEnabled(ByVal network As IntPtr, ByVal saveBestWeightsEnabled As Boolean) As Integer

    ''' <summary>
    ''' A training-aid export, the last of the setters in that group.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSaveBestWeightsForTraining(ByVal network As IntPtr, ByVal saveBestWeightsForTraining As Boolean) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeRightDirectionScale_Double(ByVal network As IntPtr, ByVal smallChangeRightDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeRightDirectionScale_Single(ByVal network As IntPtr, ByVal smallChangeRightDirectionScale As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeScale_Double(ByVal network As IntPtr, ByVal smallChangeScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeScale_Single(ByVal network As IntPtr, ByVal smallChangeScale As Single) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeWrongDirectionScale_Double(ByVal network As IntPtr, ByVal smallChangeWrongDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetSmallChangeWrongDirectionScale_Single(ByVal network As IntPtr, ByVal smallChangeWrongDirectionScale As Single) As Integer

    ''' <summary>
    ''' stepSizeNumber picks the step size to set. This pair is not looked up in this class.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetStepSize_Double(ByVal network As IntPtr, ByVal stepSizeNumber As Integer, ByVal stepSize As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetStepSize_Single(ByVal network As IntPtr, ByVal stepSizeNumber As Integer, ByVal stepSize As Single) As Integer

    ''' <summary>
    ''' An advanced export. SetUpdateMethod passes any integer to it unchanged.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUpdateMethod(ByVal network As IntPtr, ByVal updateMethod As Integer) As Integer

    ''' <summary>
    ''' An advanced export among the three scaling switches that Super requires.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUseDirectionOfChangeScaling(ByVal network As IntPtr, ByVal useDirectionOfChangeScaling As Boolean) As Integer

    ''' <summary>
    ''' An advanced export, the magnitude counterpart of the direction switch above.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUseMagnitudeOfChangeScaling(ByVal network As IntPtr, ByVal useMagnitudeOfChangeScaling As Boolean) As Integer

    ''' <summary>
    ''' In the GPU and multi-CPU group, which does not affect the type.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUseMultiCPU(ByVal network As IntPtr, ByVal useMultiCPU As Boolean) As Integer

    ''' <summary>
    ''' An advanced export, the third of the scaling switches.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUseRecencyOfObservationScaling(ByVal network As IntPtr, ByVal useRecencyOfObservationScaling As Boolean) As Integer

    ''' <summary>
    ''' A backprop export. It takes only a BOOL flag besides the handle.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetUseStringForWeights(ByVal network As IntPtr, ByVal useStringForWeights As Boolean) As Integer

    ''' <summary>
    ''' An unbound pair. SetWrongDirectionScale here returns -1.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetWrongDirectionScale_Double(ByVal network As IntPtr, ByVal wrongDirectionScale As Double) As Integer

    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_SetWrongDirectionScale_Single(ByVal network As IntPtr, ByVal wrongDirectionScale As Single) As Integer

    ''' <summary>
    ''' Takes eight parameters, including the cross-validation count and arrays. The Train_Double
    ''' overloads here take either four arguments or all seven after the handle.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_Train_Double(ByVal network As IntPtr, ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData() As Double, ByVal desiredData() As Double, ByVal cvExemplars As Integer, ByVal cvInputData() As Double, ByVal cvDesiredData() As Double) As Integer

    ''' <summary>
    ''' Single twin of the train delegate, with 4-byte floats in all four arrays.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Protected Delegate Function CSW_Train_Single(ByVal network As IntPtr, ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData() As Single, ByVal desiredData() As Single, ByVal cvExemplars As Integer, ByVal cvInputData() As Single, ByVal cvDesiredData() As Single) As Integer

#End Region

#Region "CSW Function Pointers"

    ''' <summary>
    ''' Each field stays Nothing until MapFunctions finds its export. Nothing is how every wrapper
    ''' knows the DLL lacks that function.
    ''' </summary>
    Protected m_CSW_BumpStepSizes_Double As CSW_BumpStepSizes_Double = Nothing
    Protected m_CSW_BumpStepSizes_Single As CSW_BumpStepSizes_Single = Nothing
    ''' <summary>
    ''' CreateNetwork checks this field before anything else and returns False when it is Nothing.
    ''' </summary>
    Protected m_CSW_CreateNetwork As CSW_CreateNetwork = Nothing
    ''' <summary>
    ''' ReleaseResources checks this separately from IsInitialized, so a missing export still lets
    ''' the instance handle be cleared.
    ''' </summary>
    Protected m_CSW_DestroyNetwork As CSW_DestroyNetwork = Nothing
    Protected m_CSW_GetBestCost_Double As CSW_GetBestCost_Double = Nothing
    Protected m_CSW_GetBestCost_Single As CSW_GetBestCost_Single = Nothing
    Protected m_CSW_GetBestWeightsPathName As CSW_GetBestWeightsPathName = Nothing
    Protected m_CSW_GetBestWeightsString As CSW_GetBestWeightsString = Nothing
    Protected m_CSW_GetCrossValidationEnabled As CSW_GetCrossValidationEnabled = Nothing
    Protected m_CSW_GetCurrentCost_Double As CSW_GetCurrentCost_Double = Nothing
    Protected m_CSW_GetCurrentCost_Single As CSW_GetCurrentCost_Single = Nothing
    Protected m_CSW_GetCurrentCrossValidationCost_Double As CSW_GetCurrentCrossValidationCost_Double = Nothing
    Protected m_CSW_GetCurrentCrossValidationCost_Single As CSW_GetCurrentCrossValidationCost_Single = Nothing
    Protected m_CSW_GetCurrentWeightsString As CSW_GetCurrentWeightsString = Nothing
    Protected m_CSW_GetAutoComputeInputNormCoeff As CSW_GetAutoComputeInputNormCoeff = Nothing
    Protected m_CSW_GetAutoComputeOutputNormCoeff As CSW_GetAutoComputeOutputNormCoeff = Nothing
    Protected m_CSW_GetCostData_Double As CSW_GetCostData_Double = Nothing
    Protected m_CSW_GetCostData_Single As CSW_GetCostData_Single = Nothing
    Protected m_CSW_GetCrossValidationCostData_Double As CSW_GetCrossValidationCostData_Double = Nothing
    Protected m_CSW_GetCrossValidationCostData_Single As CSW_GetCrossValidationCostData_Single = Nothing
    Protected m_CSW_GetCustomExemplarsPerUpdate As CSW_GetCustomExemplarsPerUpdate = Nothing
    Protected m_CSW_GetEpochOfBestCost As CSW_GetEpochOfBestCost = Nothing
    Protected m_CSW_GetGPUDeviceCount As CSW_GetGPUDeviceCount = Nothing
    Protected m_CSW_GetGPUDoublePrecision As CSW_GetGPUDoublePrecision = Nothing
    Protected m_CSW_GetGPUEnabled As CSW_GetGPUEnabled = Nothing
    Protected m_CSW_GetGPUMemoryAvailable As CSW_GetGPUMemoryAvailable = Nothing
    Protected m_CSW_GetGPUMemInfo As CSW_GetGPUMemInfo = Nothing
    Protected m_CSW_GetGPUPlatformName As CSW_GetGPUPlatformName = Nothing
    Protected m_CSW_GetGradient_Double As CSW_GetGradient_Double = Nothing
    Protected m_CSW_GetGradient_Single As CSW_GetGradient_Single = Nothing
    Protected m_CSW_GetInput_Double As CSW_GetInput_Double = Nothing
    Protected m_CSW_GetInput_Single As CSW_GetInput_Single = Nothing
    Protected m_CSW_GetInputDataMask As CSW_GetInputDataMask = Nothing
    Protected m_CSW_GetInputNormMax_Double As CSW_GetInputNormMax_Double = Nothing
    Protected m_CSW_GetInputNormMax_Single As CSW_GetInputNormMax_Single = Nothing
    Protected m_CSW_GetInputNormMin_Double As CSW_GetInputNormMin_Double = Nothing
    Protected m_CSW_GetInputNormMin_Single As CSW_GetInputNormMin_Single = Nothing
    ''' <summary>
    ''' Shared by GetInputOutputInfo, GetInputs and GetOutputs, which all call the same export.
    ''' </summary>
    Protected m_CSW_GetInputOutputInfo As CSW_GetInputOutputInfo = Nothing
    Protected m_CSW_GetLogisticRegressionMode As CSW_GetLogisticRegressionMode = Nothing
    Protected m_CSW_GetMomentum_Double As CSW_GetMomentum_Double = Nothing
    Protected m_CSW_GetMomentum_Single As CSW_GetMomentum_Single = Nothing
    Protected m_CSW_GetMultiCPURunAllowed As CSW_GetMultiCPURunAllowed = Nothing
    Protected m_CSW_GetNormalizeInputByChannel As CSW_GetNormalizeInputByChannel = Nothing
    Protected m_CSW_GetNormalizeOutputByChannel As CSW_GetNormalizeOutputByChannel = Nothing
    Protected m_CSW_GetNumberOfEpochsTrained As CSW_GetNumberOfEpochsTrained = Nothing
    Protected m_CSW_GetNumberOfHiddenLayerPEs As CSW_GetNumberOfHiddenLayerPEs = Nothing
    Protected m_CSW_GetNumberOfHiddenLayers As CSW_GetNumberOfHiddenLayers = Nothing
    Protected m_CSW_GetNumberOfMomentums As CSW_GetNumberOfMomentums = Nothing
    Protected m_CSW_GetNumberOfStepSizes As CSW_GetNumberOfStepSizes = Nothing
    Protected m_CSW_GetNumberOfTDNNAxons As CSW_GetNumberOfTDNNAxons = Nothing
    Protected m_CSW_GetNumberOfTDNNAxonTaps As CSW_GetNumberOfTDNNAxonTaps = Nothing
    Protected m_CSW_GetOptimizeRegularization As CSW_GetOptimizeRegularization = Nothing
    Protected m_CSW_GetOutputNormMax_Double As CSW_GetOutputNormMax_Double = Nothing
    Protected m_CSW_GetOutputNormMax_Single As CSW_GetOutputNormMax_Single = Nothing
    Protected m_CSW_GetOutputNormMin_Double As CSW_GetOutputNormMin_Double = Nothing
    Protected m_CSW_GetOutputNormMin_Single As CSW_GetOutputNormMin_Single = Nothing
    Protected m_CSW_GetRegularizationAlpha As CSW_GetRegularizationAlpha = Nothing
    Protected m_CSW_GetRegularizationEnabled As CSW_GetRegularizationEnabled = Nothing
    Protected m_CSW_GetResponse_Double As CSW_GetResponse_Double = Nothing
    Protected m_CSW_GetResponse_Single As CSW_GetResponse_Single = Nothing
    Protected m_CSW_GetSamplesPerExemplar As CSW_GetSamplesPerExemplar = Nothing
    Protected m_CSW_GetSamplesPerExemplarBackprop As CSW_GetSamplesPerExemplarBackprop = Nothing
    Protected m_CSW_GetSaveBestWeightsEnabled As CSW_GetSaveBestWeightsEnabled = Nothing
    Protected m_CSW_GetSaveBestWeightsForTraining As CSW_GetSaveBestWeightsForTraining = Nothing
    Protected m_CSW_GetSensitivity_Double As CSW_GetSensitivity_Double = Nothing
    Protected m_CSW_GetSensitivityByVal_Double As CSW_GetSensitivityByVal_Double = Nothing
    Protected m_CSW_GetSensitivity_Single As CSW_GetSensitivity_Single = Nothing
    Protected m_CSW_GetStepSize_Double As CSW_GetStepSize_Double = Nothing
    Protected m_CSW_GetStepSize_Single As CSW_GetStepSize_Single = Nothing
    Protected m_CSW_GetUpdateMethod As CSW_GetUpdateMethod = Nothing
    Protected m_CSW_GetUseMultiCPU As CSW_GetUseMultiCPU = Nothing
    ''' <summary>
    ''' Set in the constructor, not in MapFunctions, and only when the export exists. Its presence
    ''' is what makes m_UseDoubles True.
    ''' </summary>
    Protected m_CSW_GetVersionNumber As CSW_GetVersionNumber = Nothing
    Protected m_CSW_IsDynamicNetwork As CSW_IsDynamicNetwork = Nothing
    Protected m_CSW_LoadWeights As CSW_LoadWeights = Nothing
    Protected m_CSW_LoadWeightsFromString As CSW_LoadWeightsFromString = Nothing
    Protected m_CSW_SaveWeights As CSW_SaveWeights = Nothing
    Protected m_CSW_SaveWeightsToString As CSW_SaveWeightsToString = Nothing
    Protected m_CSW_RandomizeWeights As CSW_RandomizeWeights = Nothing
    Protected m_CSW_RemoveInputDataMask As CSW_RemoveInputDataMask = Nothing
    Protected m_CSW_RemoveInputNormalization As CSW_RemoveInputNormalization = Nothing
    Protected m_CSW_RemoveOutputNormalization As CSW_RemoveOutputNormalization = Nothing
    Protected m_CSW_ResetNetwork As CSW_ResetNetwork = Nothing
    Protected m_CSW_SeedRandom As CSW_SeedRandom = Nothing
    Protected m_CSW_SetAutoComputeInputNormCoeff As CSW_SetAutoComputeInputNormCoeff = Nothing
    Protected m_CSW_SetAutoComputeOutputNormCoeff As CSW_SetAutoComputeOutputNormCoeff = Nothing
    Protected m_CSW_SetBestCost_Double As CSW_SetBestCost_Double = Nothing
    Protected m_CSW_SetBestCost_Single As CSW_SetBestCost_Single = Nothing
    Protected m_CSW_SetBestWeightsPathName As CSW_SetBestWeightsPathName = Nothing
    Protected m_CSW_SetCrossValidationEnabled As CSW_SetCrossValidationEnabled = Nothing
    Protected m_CSW_SetCustomExemplarsPerUpdate As CSW_SetCustomExemplarsPerUpdate = Nothing
    Protected m_CSW_SetDataPreDifferenced As CSW_SetDataPreDifferenced = Nothing
    Protected m_CSW_SetDiscountRate_Double As CSW_SetDiscountRate_Double = Nothing
    Protected m_CSW_SetDiscountRate_Single As CSW_SetDiscountRate_Single = Nothing
    Protected m_CSW_SetGPUDeviceMap As CSW_SetGPUDeviceMap = Nothing
    Protected m_CSW_SetGPUDoublePrecision As CSW_SetGPUDoublePrecision = Nothing
    Protected m_CSW_SetGPUEnabled As CSW_SetGPUEnabled = Nothing
    Protected m_CSW_SetGradientDescentMethod As CSW_SetGradientDescentMethod = Nothing
    Protected m_CSW_SetHiddenLayerBeta_Double As CSW_SetHiddenLayerBeta_Double = Nothing
    Protected m_CSW_SetHiddenLayerBeta_Single As CSW_SetHiddenLayerBeta_Single = Nothing
    Protected m_CSW_SetInputDataMask As CSW_SetInputDataMask = Nothing
    Protected m_CSW_SetInputNormMax_Double As CSW_SetInputNormMax_Double = Nothing
    Protected m_CSW_SetInputNormMax_Single As CSW_SetInputNormMax_Single = Nothing
    Protected m_CSW_SetInputNormMin_Double As CSW_SetInputNormMin_Double = Nothing
    Protected m_CSW_SetInputNormMin_Single As CSW_SetInputNormMin_Single = Nothing
    Protected m_CSW_SetLargeChangeRightDirectionScale_Double As CSW_SetLargeChangeRightDirectionScale_Double = Nothing
    Protected m_CSW_SetLargeChangeRightDirectionScale_Single As CSW_SetLargeChangeRightDirectionScale_Single = Nothing
    Protected m_CSW_SetLargeChangeScale_Double As CSW_SetLargeChangeScale_Double = Nothing
    Protected m_CSW_SetLargeChangeScale_Single As CSW_SetLargeChangeScale_Single = Nothing
    Protected m_CSW_SetLargeChangeWrongDirectionScale_Double As CSW_SetLargeChangeWrongDirectionScale_Double = Nothing
    Protected m_CSW_SetLargeChangeWrongDirectionScale_Single As CSW_SetLargeChangeWrongDirectionScale_Single = Nothing
    Protected m_CSW_SetLogisticRegressionMode As CSW_SetLogisticRegressionMode = Nothing
    Protected m_CSW_SetMomentum_Double As CSW_SetMomentum_Double = Nothing
    Protected m_CSW_SetMomentum_Single As CSW_SetMomentum_Single = Nothing
    Protected m_CSW_SetNormalizeInputByChannel As CSW_SetNormalizeInputByChannel = Nothing
    Protected m_CSW_SetNormalizeOutputByChannel As CSW_SetNormalizeOutputByChannel = Nothing
    Protected m_CSW_SetNumberOfHiddenLayerPEs As CSW_SetNumberOfHiddenLayerPEs = Nothing
    Protected m_CSW_SetNumberOfInputs As CSW_SetNumberOfInputs = Nothing
    Protected m_CSW_SetNumberOfOutputs As CSW_SetNumberOfOutputs = Nothing
    Protected m_CSW_SetNumberOfTDNNAxonTaps As CSW_SetNumberOfTDNNAxonTaps = Nothing
    Protected m_CSW_SetOnEpochEndedFunctionPointer As CSW_SetOnEpochEndedFunctionPointer = Nothing
    Protected m_CSW_SetOptimizeRegularization As CSW_SetOptimizeRegularization = Nothing
    Protected m_CSW_SetOutputLayerTransferFunction As CSW_SetOutputLayerTransferFunction = Nothing
    Protected m_CSW_SetOutputNormMax_Double As CSW_SetOutputNormMax_Double = Nothing
    Protected m_CSW_SetOutputNormMax_Single As CSW_SetOutputNormMax_Single = Nothing
    Protected m_CSW_SetOutputNormMin_Double As CSW_SetOutputNormMin_Double = Nothing
    Protected m_CSW_SetOutputNormMin_Single As CSW_SetOutputNormMin_Single = Nothing
    Protected m_CSW_SetRegularizationAlpha As CSW_SetRegularizationAlpha = Nothing
    Protected m_CSW_SetRegularizationEnabled As CSW_SetRegularizationEnabled = Nothing
    Protected m_CSW_SetRightDirectionScale_Double As CSW_SetRightDirectionScale_Double = Nothing
    Protected m_CSW_SetRightDirectionScale_Single As CSW_SetRightDirectionScale_Single = Nothing
    Protected m_CSW_SetSamplesPerExemplar As CSW_SetSamplesPerExemplar = Nothing
    Protected m_CSW_SetSamplesPerExemplarBackprop As CSW_SetSamplesPerExemplarBackprop = Nothing
    Protected m_CSW_SetSaveBestWeightsEnabled As CSW_SetSaveBestWeightsEnabled = Nothing
    Protected m_CSW_SetSaveBestWeightsForTraining As CSW_SetSaveBestWeightsForTraining = Nothing
    Protected m_CSW_SetSmallChangeRightDirectionScale_Double As CSW_SetSmallChangeRightDirectionScale_Double = Nothing
    Protected m_CSW_SetSmallChangeRightDirectionScale_Single As CSW_SetSmallChangeRightDirectionScale_Single = Nothing
    Protected m_CSW_SetSmallChangeScale_Double As CSW_SetSmallChangeScale_Double = Nothing
    Protected m_CSW_SetSmallChangeScale_Single As CSW_SetSmallChangeScale_Single = Nothing
    Protected m_CSW_SetSmallChangeWrongDirectionScale_Double As CSW_SetSmallChangeWrongDirectionScale_Double = Nothing
    Protected m_CSW_SetSmallChangeWrongDirectionScale_Single As CSW_SetSmallChangeWrongDirectionScale_Single = Nothing
    Protected m_CSW_SetStepSize_Double As CSW_SetStepSize_Double = Nothing
    Protected m_CSW_SetStepSize_Single As CSW_SetStepSize_Single = Nothing
    Protected m_CSW_SetUpdateMethod As CSW_SetUpdateMethod = Nothing
    Protected m_CSW_SetUseDirectionOfChangeScaling As CSW_SetUseDirectionOfChangeScaling = Nothing
    Protected m_CSW_SetUseMagnitudeOfChangeScaling As CSW_SetUseMagnitudeOfChangeScaling = Nothing
    Protected m_CSW_SetUseMultiCPU As CSW_SetUseMultiCPU = Nothing
    Protected m_CSW_SetUseRecencyOfObservationScaling As CSW_SetUseRecencyOfObservationScaling = Nothing
    Protected m_CSW_SetUseStringForWeights As CSW_SetUseStringForWeights = Nothing
    Protected m_CSW_SetWrongDirectionScale_Double As CSW_SetWrongDirectionScale_Double = Nothing
    Protected m_CSW_SetWrongDirectionScale_Single As CSW_SetWrongDirectionScale_Single = Nothing
    Protected m_CSW_Train_Double As CSW_Train_Double = Nothing
    Protected m_CSW_Train_Single As CSW_Train_Single = Nothing

#End Region

    ''' <summary>
    ''' Loads the library and detects its precision and version. The constructor never throws: load
    ''' failures go to m_NetworkError and m_DLLError, and anything unexpected becomes
    ''' Internal_Error, which can overwrite a load error already recorded.
    ''' </summary>
    Public Sub New(dllPathName As String)
        ' Everything below runs inside one Try. A throw at any step leaves the later fields at
        ' their defaults, and only m_NetworkError records it.
        Try
            ' Stored first. Later return-code and exception reports append this path even when the
            ' load fails.
            m_DLLPathName = dllPathName

            ' This stops Windows from showing critical-error and missing-file dialogs while the
            ' library and its dependencies load. A failure then comes back only as a zero handle
            ' and an error code.
            SetErrorMode(SetErrorModeFlags.SEM_FAILCRITICALERRORS Or SetErrorModeFlags.SEM_NOOPENFILEERRORBOX)
            ' With LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR, dependencies are searched for in the DLL's
            ' own folder as well as the default directories. That flag needs a fully qualified
            ' path; a relative one makes the load fail with error 87, which is handled below as
            ' not found.
            m_hDLL = LoadLibraryEx(m_DLLPathName, IntPtr.Zero, LoadLibraryExFlags.LOAD_LIBRARY_SEARCH_DLL_LOAD_DIR Or LoadLibraryExFlags.LOAD_LIBRARY_SEARCH_DEFAULT_DIRS)
            ' Read immediately, before the SetErrorMode call below. That import also uses
            ' SetLastError, so calling it first would replace the load's error code.
            Dim loadError As Integer = Err.LastDllError
            ' Dialogs are suppressed for the load only; the mode is set to SEM_NONE straight after
            ' it.
            SetErrorMode(SetErrorModeFlags.SEM_NONE)

            ' A non-zero handle is the only test of success. The error code is not consulted on
            ' this branch.
            If m_hDLL <> IntPtr.Zero Then
                m_NetworkError = NetworkErrorEnum.None
                ' Cleared so that m_DLLError is 0 exactly when a handle exists.
                m_DLLError = 0
            Else
                ' The raw Windows code is kept here whatever m_NetworkError becomes below. For
                ' 193, m_DLLError is 193 and m_NetworkError is DLL_Wrong_Bit_Depth.
                m_DLLError = loadError
                ' Any code other than the three handled here is stored negated, outside the named
                ' members. Error 5, for instance, becomes -5, which matches no entry of
                ' NetworkErrorEnumString.
                If m_DLLError = 193 Then
                    ' 193 Is "Bad Format" (i.e. was an NS DLL, so most likely a bit depth mistake
                    m_NetworkError = NetworkErrorEnum.DLL_Wrong_Bit_Depth
                ElseIf m_DLLError = 126 Then
                    ' 126 is module not found, which actually seem to occur when a dependent dll (i.e. MKL) is not found
                    m_NetworkError = NetworkErrorEnum.DLL_Dependency_Missing
                ElseIf m_DLLError = 87 Then
                    ' 87 Is the name invalid DLL name which we treat as 'DLL not found'
                    m_NetworkError = NetworkErrorEnum.DLL_Not_Found
                ElseIf m_DLLError > 0 Then
                    ' If there is an error, then it is a positive number
                    ' Negate it to make it negative (i.e. DLL_Error)
                    m_NetworkError = CType(-m_DLLError, NetworkErrorEnum)
                Else
                    ' A zero handle with no error code is still treated as a missing DLL, so
                    ' m_NetworkError is never None after a failed load.
                    m_NetworkError = NetworkErrorEnum.DLL_Not_Found
                End If
            End If

            ' The type stays None until MapFunctions runs, and the version stays Unset until the
            ' probe below sets it.
            m_NetworkType = NetworkTypeEnum.None
            m_NetworkVersion = NetworkVersionEnum.Unset

            ' check the reference was valid or not
            Dim functionAddress As IntPtr = GetProcAddress(m_hDLL, "getVersionNumber")

            ' Whether getVersionNumber exists decides the precision. With it, the engine is taken
            ' as Double; without it, as Single with a pre-version-number float build.
            If functionAddress <> IntPtr.Zero Then
                ' Bound here rather than in MapFunctions, so the version is known as soon as
                ' construction ends.
                m_CSW_GetVersionNumber = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetVersionNumber)), CSW_GetVersionNumber)
                ' Set before the call, so a DLL whose getVersionNumber returns an error is still
                ' treated as Double.
                m_UseDoubles = True
                ' Starts at 0, so a successful call that writes nothing yields 0, which is
                ' Float_v1.
                Dim version As Integer = 0
                ' If the call returns non-zero, Double_v5 is assumed. A returned number that is
                ' not a member, for example 510, is stored as it is.
                If (m_CSW_GetVersionNumber(version)) = 0 Then
                    ' Precision and version are set independently. A DLL that reports 200 gets
                    ' Float_v2 while m_UseDoubles stays True.
                    m_NetworkVersion = CType(version, NetworkVersionEnum)
                Else
                    m_NetworkVersion = NetworkVersionEnum.Double_v5
                End If
            Else
                ' Without the export, precision stays Single for the life of the object; nothing
                ' later probes it again.
                m_UseDoubles = False
                m_NetworkVersion = NetworkVersionEnum.Float_v2      ' just set a version number greater than the v1.something (floats) to bring in calls
            End If
        Catch ex As Exception
            ' Set the private error member and the public property
            m_NetworkError = NetworkErrorEnum.Internal_Error
        End Try
    End Sub

    ''' <summary>
    ''' Every wrapper requires both the library and a created instance, so all of them skip the call
    ''' until CreateNetwork succeeds.
    ''' </summary>
    Public Function IsInitialized() As Boolean
        ' The handle test comes from IsLoaded. After ReleaseResources zeroes m_hDLL this is False,
        ' whatever m_NetworkInstance holds.
        If IsLoaded() AndAlso m_NetworkInstance <> CType(0, IntPtr) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only the handle is checked. A DLL that loaded but exports nothing useful still counts as
    ''' loaded.
    ''' </summary>
    Public Function IsLoaded() As Boolean
        Return (m_hDLL <> CType(0, IntPtr))
    End Function

    ''' <summary>
    ''' The value is fixed at construction and does not change when a network is created.
    ''' </summary>
    Public Function UseDoubles() As Boolean
        Return m_UseDoubles
    End Function

    ''' <summary>
    ''' Resolves every export by name and sets m_NetworkType from the groups of exports that are
    ''' complete. Returns False when the core exports are missing or mapping threw before the type
    ''' was set. CreateNetwork depends on the type chosen here.
    ''' </summary>
    Protected Overridable Function MapFunctions() As Boolean
        ' TP2014-1098; 2014-04-22; Need to be able to check version numbers <= Version 5 dll was exitst (i.e. function getVersionNumber() does not exist)
        Try
            ' check each function
            Dim functionAddress As IntPtr = GetProcAddress(m_hDLL, "createNetwork")
            ' A missing export leaves its field Nothing. Each wrapper checks its field and skips
            ' the call, returning its default, so a partial DLL never causes a failed call here.
            If functionAddress <> System.IntPtr.Zero Then
                ' Each found address is wrapped once and the delegate is stored, so later calls
                ' reuse it without looking the name up again.
                m_CSW_CreateNetwork = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_CreateNetwork)), CSW_CreateNetwork)
            End If

            ' All lookups reuse one functionAddress variable, and each If tests the lookup just
            ' before it. A lookup moved without its If would test a stale address.
            functionAddress = GetProcAddress(m_hDLL, "destroyNetwork")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_DestroyNetwork = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_DestroyNetwork)), CSW_DestroyNetwork)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getInputOutputInfo")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetInputOutputInfo = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetInputOutputInfo)), CSW_GetInputOutputInfo)
            End If

            ' GetProcAddress matches names case-sensitively, so "loadWeights" does not find an
            ' export spelled LoadWeights.
            functionAddress = GetProcAddress(m_hDLL, "loadWeights")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_LoadWeights = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_LoadWeights)), CSW_LoadWeights)
            End If

            functionAddress = GetProcAddress(m_hDLL, "saveWeights")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SaveWeights = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SaveWeights)), CSW_SaveWeights)
            End If

            functionAddress = GetProcAddress(m_hDLL, "randomizeWeights")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_RandomizeWeights = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_RandomizeWeights)), CSW_RandomizeWeights)
            End If

            functionAddress = GetProcAddress(m_hDLL, "resetNetwork")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_ResetNetwork = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_ResetNetwork)), CSW_ResetNetwork)
            End If

            ' All seven core exports are required; without any one of them the type stays None and
            ' CreateNetwork will refuse to run.
            Dim isBrain As Boolean = (m_CSW_CreateNetwork IsNot Nothing AndAlso _
              m_CSW_DestroyNetwork IsNot Nothing AndAlso _
              m_CSW_GetInputOutputInfo IsNot Nothing AndAlso _
              m_CSW_LoadWeights IsNot Nothing AndAlso _
              m_CSW_SaveWeights IsNot Nothing AndAlso _
              m_CSW_RandomizeWeights IsNot Nothing AndAlso _
              m_CSW_ResetNetwork IsNot Nothing)

            ' The training-aid lookups come after isBrain is computed. Each group flag reads only
            ' its own fields, so the order of the groups does not change the grade.
            functionAddress = GetProcAddress(m_hDLL, "getBestWeightsPathName")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetBestWeightsPathName = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetBestWeightsPathName)), CSW_GetBestWeightsPathName)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setBestWeightsPathName")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetBestWeightsPathName = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetBestWeightsPathName)), CSW_SetBestWeightsPathName)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getSaveBestWeightsEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetSaveBestWeightsEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetSaveBestWeightsEnabled)), CSW_GetSaveBestWeightsEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setSaveBestWeightsEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetSaveBestWeightsEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetSaveBestWeightsEnabled)), CSW_SetSaveBestWeightsEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getSaveBestWeightsForTraining")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetSaveBestWeightsForTraining = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetSaveBestWeightsForTraining)), CSW_GetSaveBestWeightsForTraining)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setSaveBestWeightsForTraining")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetSaveBestWeightsForTraining = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetSaveBestWeightsForTraining)), CSW_SetSaveBestWeightsForTraining)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getCrossValidationEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetCrossValidationEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetCrossValidationEnabled)), CSW_GetCrossValidationEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setCrossValidationEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetCrossValidationEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetCrossValidationEnabled)), CSW_SetCrossValidationEnabled)
            End If

            ' Training aids turn a Recall engine into at least Learning. All eight get/set pairs
            ' must be present.
            Dim isTrainingAids As Boolean = (m_CSW_GetBestWeightsPathName IsNot Nothing AndAlso _
              m_CSW_SetBestWeightsPathName IsNot Nothing AndAlso _
              m_CSW_GetSaveBestWeightsEnabled IsNot Nothing AndAlso _
                  m_CSW_SetSaveBestWeightsEnabled IsNot Nothing AndAlso _
                  m_CSW_GetSaveBestWeightsForTraining IsNot Nothing AndAlso _
                  m_CSW_SetSaveBestWeightsForTraining IsNot Nothing AndAlso _
                  m_CSW_GetCrossValidationEnabled IsNot Nothing AndAlso _
                  m_CSW_SetCrossValidationEnabled IsNot Nothing)

            ' Normalization
            functionAddress = GetProcAddress(m_hDLL, "getAutoComputeInputNormCoeff")
            ' A DLL that lacks some normalization exports still gets the others bound. Only the
            ' wrappers whose own field is Nothing skip their call.
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetAutoComputeInputNormCoeff = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetAutoComputeInputNormCoeff)), CSW_GetAutoComputeInputNormCoeff)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getAutoComputeOutputNormCoeff")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetAutoComputeOutputNormCoeff = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetAutoComputeOutputNormCoeff)), CSW_GetAutoComputeOutputNormCoeff)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getEpochOfBestCost")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetEpochOfBestCost = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetEpochOfBestCost)), CSW_GetEpochOfBestCost)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNormalizeInputByChannel")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNormalizeInputByChannel = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNormalizeInputByChannel)), CSW_GetNormalizeInputByChannel)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNormalizeOutputByChannel")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNormalizeOutputByChannel = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNormalizeOutputByChannel)), CSW_GetNormalizeOutputByChannel)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfEpochsTrained")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfEpochsTrained = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfEpochsTrained)), CSW_GetNumberOfEpochsTrained)
            End If

            functionAddress = GetProcAddress(m_hDLL, "removeInputNormalization")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_RemoveInputNormalization = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_RemoveInputNormalization)), CSW_RemoveInputNormalization)
            End If

            functionAddress = GetProcAddress(m_hDLL, "removeOutputNormalization")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_RemoveOutputNormalization = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_RemoveOutputNormalization)), CSW_RemoveOutputNormalization)
            End If

            functionAddress = GetProcAddress(m_hDLL, "seedRandom")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SeedRandom = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SeedRandom)), CSW_SeedRandom)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setAutoComputeInputNormCoeff")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetAutoComputeInputNormCoeff = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetAutoComputeInputNormCoeff)), CSW_SetAutoComputeInputNormCoeff)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setAutoComputeOutputNormCoeff")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetAutoComputeOutputNormCoeff = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetAutoComputeOutputNormCoeff)), CSW_SetAutoComputeOutputNormCoeff)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNormalizeInputByChannel")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNormalizeInputByChannel = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNormalizeInputByChannel)), CSW_SetNormalizeInputByChannel)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNormalizeOutputByChannel")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNormalizeOutputByChannel = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNormalizeOutputByChannel)), CSW_SetNormalizeOutputByChannel)
            End If

            Dim isNormalization As Boolean = (m_CSW_GetAutoComputeInputNormCoeff IsNot Nothing AndAlso _
              m_CSW_GetAutoComputeOutputNormCoeff IsNot Nothing AndAlso _
              m_CSW_GetEpochOfBestCost IsNot Nothing AndAlso _
              m_CSW_GetNormalizeInputByChannel IsNot Nothing AndAlso _
              m_CSW_GetNormalizeOutputByChannel IsNot Nothing AndAlso _
              m_CSW_GetNumberOfEpochsTrained IsNot Nothing AndAlso _
              m_CSW_RemoveInputNormalization IsNot Nothing AndAlso _
              m_CSW_RemoveOutputNormalization IsNot Nothing AndAlso _
              m_CSW_SeedRandom IsNot Nothing AndAlso _
              m_CSW_SetAutoComputeInputNormCoeff IsNot Nothing AndAlso _
              m_CSW_SetAutoComputeOutputNormCoeff IsNot Nothing AndAlso _
              m_CSW_SetNormalizeInputByChannel IsNot Nothing AndAlso _
              m_CSW_SetNormalizeOutputByChannel IsNot Nothing)

            ' Multi CPU and/or GPU
            functionAddress = GetProcAddress(m_hDLL, "setGPUEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetGPUEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetGPUEnabled)), CSW_SetGPUEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUEnabled)), CSW_GetGPUEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUMemInfo")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUMemInfo = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUMemInfo)), CSW_GetGPUMemInfo)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUMemoryAvailable")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUMemoryAvailable = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUMemoryAvailable)), CSW_GetGPUMemoryAvailable)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setGPUDeviceMap")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetGPUDeviceMap = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetGPUDeviceMap)), CSW_SetGPUDeviceMap)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUseMultiCPU")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUseMultiCPU = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUseMultiCPU)), CSW_SetUseMultiCPU)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getUseMultiCPU")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetUseMultiCPU = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetUseMultiCPU)), CSW_GetUseMultiCPU)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setGPUDoublePrecision")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetGPUDoublePrecision = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetGPUDoublePrecision)), CSW_SetGPUDoublePrecision)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUDoublePrecision")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUDoublePrecision = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUDoublePrecision)), CSW_GetGPUDoublePrecision)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUPlatformName")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUPlatformName = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUPlatformName)), CSW_GetGPUPlatformName)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getGPUDeviceCount")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetGPUDeviceCount = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetGPUDeviceCount)), CSW_GetGPUDeviceCount)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getMultiCPURunAllowed")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetMultiCPURunAllowed = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetMultiCPURunAllowed)), CSW_GetMultiCPURunAllowed)
            End If

            ' Training
            functionAddress = GetProcAddress(m_hDLL, "getCustomExemplarsPerUpdate")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetCustomExemplarsPerUpdate = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetCustomExemplarsPerUpdate)), CSW_GetCustomExemplarsPerUpdate)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getInputDataMask")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetInputDataMask = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetInputDataMask)), CSW_GetInputDataMask)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfHiddenLayerPEs")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfHiddenLayerPEs = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfHiddenLayerPEs)), CSW_GetNumberOfHiddenLayerPEs)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfHiddenLayers")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfHiddenLayers = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfHiddenLayers)), CSW_GetNumberOfHiddenLayers)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfMomentums")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfMomentums = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfMomentums)), CSW_GetNumberOfMomentums)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfStepSizes")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfStepSizes = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfStepSizes)), CSW_GetNumberOfStepSizes)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfTDNNAxons")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfTDNNAxons = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfTDNNAxons)), CSW_GetNumberOfTDNNAxons)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getNumberOfTDNNAxonTaps")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetNumberOfTDNNAxonTaps = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetNumberOfTDNNAxonTaps)), CSW_GetNumberOfTDNNAxonTaps)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getSamplesPerExemplar")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetSamplesPerExemplar = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetSamplesPerExemplar)), CSW_GetSamplesPerExemplar)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getSamplesPerExemplarBackprop")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetSamplesPerExemplarBackprop = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetSamplesPerExemplarBackprop)), CSW_GetSamplesPerExemplarBackprop)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getUpdateMethod")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetUpdateMethod = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetUpdateMethod)), CSW_GetUpdateMethod)
            End If

            functionAddress = GetProcAddress(m_hDLL, "isDynamicNetwork")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_IsDynamicNetwork = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_IsDynamicNetwork)), CSW_IsDynamicNetwork)
            End If

            functionAddress = GetProcAddress(m_hDLL, "removeInputDataMask")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_RemoveInputDataMask = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_RemoveInputDataMask)), CSW_RemoveInputDataMask)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setCustomExemplarsPerUpdate")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetCustomExemplarsPerUpdate = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetCustomExemplarsPerUpdate)), CSW_SetCustomExemplarsPerUpdate)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setDataPreDifferenced")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetDataPreDifferenced = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetDataPreDifferenced)), CSW_SetDataPreDifferenced)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setInputDataMask")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetInputDataMask = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetInputDataMask)), CSW_SetInputDataMask)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNumberOfHiddenLayerPEs")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNumberOfHiddenLayerPEs = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNumberOfHiddenLayerPEs)), CSW_SetNumberOfHiddenLayerPEs)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNumberOfInputs")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNumberOfInputs = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNumberOfInputs)), CSW_SetNumberOfInputs)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNumberOfOutputs")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNumberOfOutputs = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNumberOfOutputs)), CSW_SetNumberOfOutputs)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setNumberOfTDNNAxonTaps")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetNumberOfTDNNAxonTaps = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetNumberOfTDNNAxonTaps)), CSW_SetNumberOfTDNNAxonTaps)
            End If

            ' This export is required for Super. A DLL without it stays at Learning even with
            ' every other advanced export present.
            functionAddress = GetProcAddress(m_hDLL, "setOnEpochEndedFunctionPointer")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetOnEpochEndedFunctionPointer = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetOnEpochEndedFunctionPointer)), CSW_SetOnEpochEndedFunctionPointer)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setSamplesPerExemplar")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetSamplesPerExemplar = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetSamplesPerExemplar)), CSW_SetSamplesPerExemplar)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setSamplesPerExemplarBackprop")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetSamplesPerExemplarBackprop = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetSamplesPerExemplarBackprop)), CSW_SetSamplesPerExemplarBackprop)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUpdateMethod")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUpdateMethod = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUpdateMethod)), CSW_SetUpdateMethod)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUseDirectionOfChangeScaling")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUseDirectionOfChangeScaling = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUseDirectionOfChangeScaling)), CSW_SetUseDirectionOfChangeScaling)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUseMagnitudeOfChangeScaling")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUseMagnitudeOfChangeScaling = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUseMagnitudeOfChangeScaling)), CSW_SetUseMagnitudeOfChangeScaling)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUseRecencyOfObservationScaling")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUseRecencyOfObservationScaling = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUseRecencyOfObservationScaling)), CSW_SetUseRecencyOfObservationScaling)
            End If

            ' Super needs every one of these advanced exports in addition to the backprop group
            ' below. Even one missing export caps the type at Learning.
            Dim isAdvanced As Boolean = (m_CSW_GetCustomExemplarsPerUpdate IsNot Nothing AndAlso _
              m_CSW_GetInputDataMask IsNot Nothing AndAlso _
              m_CSW_GetNumberOfHiddenLayerPEs IsNot Nothing AndAlso _
              m_CSW_GetNumberOfHiddenLayers IsNot Nothing AndAlso _
              m_CSW_GetNumberOfMomentums IsNot Nothing AndAlso _
              m_CSW_GetNumberOfStepSizes IsNot Nothing AndAlso _
              m_CSW_GetNumberOfTDNNAxons IsNot Nothing AndAlso _
              m_CSW_GetNumberOfTDNNAxonTaps IsNot Nothing AndAlso _
              m_CSW_GetSamplesPerExemplar IsNot Nothing AndAlso _
              m_CSW_GetSamplesPerExemplarBackprop IsNot Nothing AndAlso _
              m_CSW_GetUpdateMethod IsNot Nothing AndAlso _
              m_CSW_IsDynamicNetwork IsNot Nothing AndAlso _
              m_CSW_RemoveInputDataMask IsNot Nothing AndAlso _
              m_CSW_SetCustomExemplarsPerUpdate IsNot Nothing AndAlso _
              m_CSW_SetDataPreDifferenced IsNot Nothing AndAlso _
              m_CSW_SetInputDataMask IsNot Nothing AndAlso _
              m_CSW_SetNumberOfHiddenLayerPEs IsNot Nothing AndAlso _
              m_CSW_SetNumberOfInputs IsNot Nothing AndAlso _
              m_CSW_SetNumberOfOutputs IsNot Nothing AndAlso _
              m_CSW_SetNumberOfTDNNAxonTaps IsNot Nothing AndAlso _
              m_CSW_SetOnEpochEndedFunctionPointer IsNot Nothing AndAlso _
              m_CSW_SetSamplesPerExemplar IsNot Nothing AndAlso _
              m_CSW_SetSamplesPerExemplarBackprop IsNot Nothing AndAlso _
              m_CSW_SetUpdateMethod IsNot Nothing AndAlso _
              m_CSW_SetUseDirectionOfChangeScaling IsNot Nothing AndAlso _
              m_CSW_SetUseMagnitudeOfChangeScaling IsNot Nothing AndAlso _
              m_CSW_SetUseRecencyOfObservationScaling IsNot Nothing)

            ' Backpropagation
            functionAddress = GetProcAddress(m_hDLL, "setOutputLayerTransferFunction")
            If functionAddress <> System.IntPtr.Zero Then
                ' The backprop lookups run after isAdvanced is fixed. The two flags are combined
                ' only in the grading below.
                m_CSW_SetOutputLayerTransferFunction = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetOutputLayerTransferFunction)), CSW_SetOutputLayerTransferFunction)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setGradientDescentMethod")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetGradientDescentMethod = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetGradientDescentMethod)), CSW_SetGradientDescentMethod)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getBestWeightsString")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetBestWeightsString = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetBestWeightsString)), CSW_GetBestWeightsString)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getCurrentWeightsString")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetCurrentWeightsString = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetCurrentWeightsString)), CSW_GetCurrentWeightsString)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setUseStringForWeights")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetUseStringForWeights = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetUseStringForWeights)), CSW_SetUseStringForWeights)
            End If

            functionAddress = GetProcAddress(m_hDLL, "saveWeightsToString")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SaveWeightsToString = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SaveWeightsToString)), CSW_SaveWeightsToString)
            End If

            functionAddress = GetProcAddress(m_hDLL, "loadWeightsFromString")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_LoadWeightsFromString = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_LoadWeightsFromString)), CSW_LoadWeightsFromString)
            End If

            ' The backprop group also covers weights held as strings. GetBestWeightsString and
            ' LoadWeightsFromString rely on these exports.
            Dim isBackprop As Boolean = (m_CSW_SetOutputLayerTransferFunction IsNot Nothing AndAlso _
              m_CSW_SetGradientDescentMethod IsNot Nothing AndAlso _
              m_CSW_GetBestWeightsString IsNot Nothing AndAlso _
              m_CSW_GetCurrentWeightsString IsNot Nothing AndAlso _
              m_CSW_SetUseStringForWeights IsNot Nothing AndAlso _
              m_CSW_SaveWeightsToString IsNot Nothing AndAlso _
              m_CSW_LoadWeightsFromString IsNot Nothing)

            ' Logistic regression
            functionAddress = GetProcAddress(m_hDLL, "getLogisticRegressionMode")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetLogisticRegressionMode = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetLogisticRegressionMode)), CSW_GetLogisticRegressionMode)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setLogisticRegressionMode")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetLogisticRegressionMode = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetLogisticRegressionMode)), CSW_SetLogisticRegressionMode)
            End If

            ' Regularization
            functionAddress = GetProcAddress(m_hDLL, "getRegularizationEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetRegularizationEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetRegularizationEnabled)), CSW_GetRegularizationEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setRegularizationEnabled")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetRegularizationEnabled = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetRegularizationEnabled)), CSW_SetRegularizationEnabled)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getOptimizeRegularization")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetOptimizeRegularization = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetOptimizeRegularization)), CSW_GetOptimizeRegularization)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setOptimizeRegularization")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetOptimizeRegularization = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetOptimizeRegularization)), CSW_SetOptimizeRegularization)
            End If

            functionAddress = GetProcAddress(m_hDLL, "getRegularizationAlpha")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_GetRegularizationAlpha = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_GetRegularizationAlpha)), CSW_GetRegularizationAlpha)
            End If

            functionAddress = GetProcAddress(m_hDLL, "setRegularizationAlpha")
            If functionAddress <> System.IntPtr.Zero Then
                m_CSW_SetRegularizationAlpha = DirectCast(Marshal.GetDelegateForFunctionPointer(functionAddress, GetType(CSW_SetRegularizationAlpha)), CSW_SetRegularizationAlpha)
            End If

            ' Example: core and training-aid exports present and one advanced export missing gives
            ' Learning. The normalization, GPU/multi-CPU, logistic-regression and regularization
            ' exports play no part in the type; each wrapper checks its own field.
            If isBrain Then
                If isTrainingAids Then
                    If isAdvanced AndAlso isBackprop Then
                        ' Reached only when all 49 graded exports are bound.
                        m_NetworkType = NetworkTypeEnum.Super
                    Else
                        m_NetworkType = NetworkTypeEnum.Learning
                    End If
                Else
                    ' Example: all seven core exports but no "setCrossValidationEnabled" gives
                    ' Recall, however many advanced and backprop exports are present.
                    m_NetworkType = NetworkTypeEnum.Recall
                End If
            Else
                ' Any missing core export lands here, even if every other group is complete.
                m_NetworkType = NetworkTypeEnum.None
            End If

        Catch ex As Exception
            ' Set the private error member and the public property
            m_NetworkError = NetworkErrorEnum.Internal_Error
        End Try

        ' m_NetworkType is still None here if mapping threw before it was assigned, so an
        ' exception also returns False.
        Return (m_NetworkType <> NetworkTypeEnum.None)
    End Function

    ''' <summary>
    ''' Creates the native network for m_NetworkType and falls back to lower types when the engine
    ''' refuses the requested one. The order is: the password as given, then a retry when the
    ''' password is refused, then Super down to Learning, then down to Recall. retCode ends up
    ''' holding the code of the last attempt. If the preconditions fail, retCode is left as the
    ''' caller passed it.
    ''' </summary>
    Protected Function CreateNetwork(password As String, Optional ByRef retCode As CreateNetworkRCEnum = CreateNetworkRCEnum.Unset) As Boolean
        ' Starts True and is only ever lowered. A single attempt that throws, or a final code
        ' other than Success, makes the result False.
        Dim success As Boolean = True
        ' MapFunctions has to run first. The constructor leaves m_NetworkType at None (-1), which
        ' fails this range check, so calling CreateNetwork straight after construction always
        ' returns False.
        If m_CSW_CreateNetwork Is Nothing OrElse m_NetworkType < NetworkTypeEnum.Recall OrElse m_NetworkType > NetworkTypeEnum.Super Then
            ' retCode is not touched on this path, and no engine call is made.
            success = False
        Else
            Dim intRC As Integer
            ' Reset here so a value the caller passed in cannot satisfy the retry tests below.
            retCode = CreateNetworkRCEnum.Unset
            Try
                ' m_NetworkInstance is passed ByRef and receives the engine's handle.
                ' IsInitialized, and with it every wrapper below, depends on this handle being
                ' non-zero.
                intRC = m_CSW_CreateNetwork(m_NetworkInstance, m_NetworkType, password)
                ' Any integer is stored as it is. An engine code of 7 matches none of the retry
                ' tests and ends as False at the final check.
                retCode = CType(intRC, CreateNetworkRCEnum)
            Catch ex As Exception
                ' If this first call throws, retCode stays Unset, which also fails the final
                ' Success check.
                success = False
            End Try

            ' If the password is incorrect, try again with any string, because the brain-wizard sends a random filled string to a dll that has no password
            If retCode = CreateNetworkRCEnum.InvalidPassword AndAlso password <> "" Then
                ' This is only reached when a non-empty password was refused. An empty password
                ' would just be refused again, so it is not retried.
                Try
                    ' try again with any string, because the brain-wizard sends a random filled string to a dll that has no password
                    intRC = m_CSW_CreateNetwork(m_NetworkInstance, m_NetworkType, 0)
                    ' If this retry also returns 4, none of the type fallbacks below apply and the
                    ' call ends with False.
                    retCode = CType(intRC, CreateNetworkRCEnum)
                Catch ex As Exception
                    success = False
                End Try
            End If

            ' This runs before the Recall step below, so a Super request can fall two levels. For
            ' example, the engine returns 3 for Super, then 2 for Learning; retCode is then 2 and
            ' the next block retries with Recall. If Recall returns 0, m_NetworkType ends as
            ' Recall.
            If retCode = CreateNetworkRCEnum.NetworkTypeNotAvailable AndAlso m_NetworkType = NetworkTypeEnum.Super Then
                ' this is not ideal, but is due to a DLL defect
                Try
                    ' Like the password retry, this attempt and the Recall one pass the literal 0,
                    ' which implicit conversion turns into the text "0". The caller's password is
                    ' not sent again.
                    intRC = m_CSW_CreateNetwork(m_NetworkInstance, NetworkTypeEnum.Learning, 0)
                    retCode = CType(intRC, CreateNetworkRCEnum)
                    ' m_NetworkType only changes when the retry succeeds. A failed retry keeps the
                    ' type that was asked for.
                    If retCode = CreateNetworkRCEnum.Success Then
                        ' The type is lowered only here and at the Recall step. When CreateNetwork
                        ' returns True, m_NetworkType names the level the engine accepted.
                        m_NetworkType = NetworkTypeEnum.Learning
                    End If
                Catch ex As Exception
                    success = False
                End Try
            End If

            ' retCode here may come from the Learning retry above rather than from the first call.
            If retCode = CreateNetworkRCEnum.LearningNotSupported OrElse retCode = CreateNetworkRCEnum.NetworkTypeNotAvailable Then
                ' this is not ideal, but is due to a DLL defect
                If m_NetworkType > NetworkTypeEnum.Recall Then
                    ' A Recall request that gets code 2 or 3 is not retried, because there is no
                    ' lower type. It ends with False.
                    Try
                        intRC = m_CSW_CreateNetwork(m_NetworkInstance, NetworkTypeEnum.Recall, 0)
                        retCode = CType(intRC, CreateNetworkRCEnum)
                        If retCode = CreateNetworkRCEnum.Success Then
                            m_NetworkType = NetworkTypeEnum.Recall
                        End If
                    Catch ex As Exception
                        success = False
                    End Try
                End If
            End If

            ' success is True only if the last attempt returned Success and no attempt threw. An
            ' exception in an earlier attempt keeps success False even when a later retry creates
            ' the network.
            If retCode <> CreateNetworkRCEnum.Success Then
                success = False
            End If
        End If
        Return success
    End Function

    ''' <summary>
    ''' The network is destroyed before the library is freed because destroyNetwork lives inside the
    ''' library. After FreeLibrary, the mapped delegates point at unloaded code. Calling this again
    ''' after a release does nothing and returns True.
    ''' </summary>
    Public Overridable Function ReleaseResources() As Boolean
        Dim success As Boolean = True

        ' The outer Try turns a throw from the checks or from FreeLibrary into a False result. Any
        ' step not yet reached is then left undone.
        Try
            ' After a previous release m_hDLL is zero, so IsInitialized is False here. That is how
            ' repeat calls skip the destroy.
            If IsInitialized() Then
                Dim rc As Integer = -1
                Try
                    If m_CSW_DestroyNetwork IsNot Nothing Then
                        rc = m_CSW_DestroyNetwork(m_NetworkInstance)
                    End If
                Catch ex As Exception
                    ' A throw inside the destroy call is caught here. The handle is still cleared
                    ' and the library still freed below, and the method returns False.
                    success = False
                End Try
                ' The handle is cleared even when destroyNetwork threw or was not mapped, so a
                ' second release never destroys the same instance twice.
                m_NetworkInstance = CType(0, IntPtr)
            End If

            ' Tested on its own, so a library that loaded but never got an instance is still
            ' freed.
            If IsLoaded() Then
                ' The delegate fields keep their values after this. Every wrapper checks
                ' IsInitialized, which needs m_hDLL to be non-zero, so none of them calls into the
                ' freed library.
                FreeLibrary(m_hDLL)
                ' Zeroing the handle makes IsLoaded False, so a second call does not free the
                ' library again.
                m_hDLL = CType(0, IntPtr)
            End If

        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

#Region "Universal calls"

    ''' <summary>
    ''' Zero is the engine's success code and is not reported. Any other code is reported with the
    ''' method and the DLL path.
    ''' </summary>
    Public Sub HandleReturnCode(rc As Integer, methodBase As Reflection.MethodBase)
        If rc <> 0 Then
            ' For rc 3 the arguments are "RC=3" and "DLL:" followed by m_DLLPathName. False sits
            ' where GetBestWeightsString passes its success flag.
            General_GenerateFailMessage(False, methodBase, "RC=" & rc, "DLL:" & m_DLLPathName)
        End If
    End Sub

    ''' <summary>
    ''' Overload for callers that have a method name rather than a MethodBase.
    ''' </summary>
    Public Sub HandleReturnCode(rc As Integer, methodName As String)
        If rc <> 0 Then
            ' Builds the same report as the MethodBase overload, with the method identified by its
            ' name as text.
            General_GenerateFailMessage(False, methodName, "RC=" & rc, "DLL:" & m_DLLPathName)
        End If
    End Sub

    ''' <summary>
    ''' Every exception is reported; there is no filtering by type.
    ''' </summary>
    Public Sub HandleException(ex As Exception, methodBase As Reflection.MethodBase)
        ' The DLL path goes in the third argument, and the fourth is left empty.
        General_GenerateExceptionMessage(ex, methodBase, "DLL:" & m_DLLPathName, "")
    End Sub

    ''' <summary>
    ''' Getter pattern: the default is returned when the network is not initialized or the export is
    ''' missing. For Boolean getters that default is False, so a skipped call cannot be told apart
    ''' from a real False.
    ''' </summary>
    Public Function GetAutoComputeInputNormCoeff() As Boolean
        Dim autoComputeInputNormCoeff As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetAutoComputeInputNormCoeff IsNot Nothing Then
            Try
                ' The engine writes through the ByRef argument before HandleReturnCode sees the
                ' code. The value is returned even when the code was non-zero.
                HandleReturnCode(m_CSW_GetAutoComputeInputNormCoeff(m_NetworkInstance, autoComputeInputNormCoeff), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return autoComputeInputNormCoeff
    End Function

    ''' <summary>
    ''' Same pattern as GetAutoComputeInputNormCoeff, for the output side. The export is looked up
    ''' with the normalization group.
    ''' </summary>
    Public Function GetAutoComputeOutputNormCoeff() As Boolean
        Dim autoComputeOutputNormCoeff As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetAutoComputeOutputNormCoeff IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetAutoComputeOutputNormCoeff(m_NetworkInstance, autoComputeOutputNormCoeff), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return autoComputeOutputNormCoeff
    End Function

    Public Function GetBestWeightsPathName() As String
        Return ""
    End Function

    ''' <summary>
    ''' Uses two calls: the first, with a one-character buffer, only reports the needed length; the
    ''' second fills a buffer sized from it.
    ''' </summary>
    Public Function GetBestWeightsString() As String
        Dim bestWeightsString As String = ""

        Dim success As Boolean = True
        If IsInitialized() AndAlso m_CSW_GetBestWeightsString IsNot Nothing Then
            Try
                ' Preset to 0, so a sizing call that writes nothing leaves the fill step skipped
                ' and returns "".
                Dim weightStringLength As Integer = 0
                ' Capacity 1 matches the bufferLength of 1 passed in the sizing call.
                Dim stringBuilder As New System.Text.StringBuilder(1)
                ' The return code of this sizing call is ignored; only weightStringLength is used.
                Dim rc As Integer = m_CSW_GetBestWeightsString(m_NetworkInstance, stringBuilder, 1, weightStringLength)
                ' A reported length of 0 returns "" and still counts as success.
                If weightStringLength > 0 Then
                    ' Two characters of headroom are added to the reported length. A reported 100
                    ' gives a 102-character buffer, and the same 102 is passed as bufferLength.
                    stringBuilder = New System.Text.StringBuilder(weightStringLength + 2)
                    ' weightStringLength goes in ByRef again, so after this call it holds whatever
                    ' length the engine reports.
                    rc = m_CSW_GetBestWeightsString(m_NetworkInstance, stringBuilder, weightStringLength + 2, weightStringLength)
                    If rc = 0 Then
                        ' ToString takes the text up to the terminator the engine wrote, so the
                        ' two spare characters do not appear in the result.
                        bestWeightsString = stringBuilder.ToString()
                    Else
                        ' Only the fill call's code is reported. A failing sizing call shows up
                        ' only as a length of 0.
                        HandleReturnCode(rc, MethodBase.GetCurrentMethod)
                        success = False
                    End If
                End If
            Catch ex As Exception
                HandleException(ex, MethodBase.GetCurrentMethod)
                success = False
            End Try
        Else
            ' Unlike the simple getters, a missing export or an uninitialized network is reported
            ' as a failure here.
            success = False
        End If

        ' This is called on every path, including success, and is passed the outcome flag.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, "", "")
        ' Every failure path returns "", so an empty result does not tell a failure from an engine
        ' that reported length 0.
        Return bestWeightsString
    End Function

    Public Function GetCrossValidationEnabled() As Boolean
        Dim crossValidationEnabled As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetCrossValidationEnabled IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetCrossValidationEnabled(m_NetworkInstance, crossValidationEnabled), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return crossValidationEnabled
    End Function

    ''' <summary>
    ''' Same two-call sizing as GetBestWeightsString, for the current weights rather than the best
    ''' ones.
    ''' </summary>
    Public Function GetCurrentWeightsString() As String
        Dim currentWeightsString As String = ""

        Dim success As Boolean = True
        ' Only the single field is checked, not the grade. The method works whenever
        ' "getCurrentWeightsString" is bound, even if the rest of the backprop group is missing.
        If IsInitialized() AndAlso m_CSW_GetCurrentWeightsString IsNot Nothing Then
            Try
                Dim weightStringLength As Integer = 0
                Dim stringBuilder As New System.Text.StringBuilder(1)
                Dim rc As Integer = m_CSW_GetCurrentWeightsString(m_NetworkInstance, stringBuilder, 1, weightStringLength)
                If weightStringLength > 0 Then
                    stringBuilder = New System.Text.StringBuilder(weightStringLength + 2)
                    rc = m_CSW_GetCurrentWeightsString(m_NetworkInstance, stringBuilder, weightStringLength + 2, weightStringLength)
                    If rc = 0 Then
                        currentWeightsString = stringBuilder.ToString()
                    Else
                        HandleReturnCode(rc, MethodBase.GetCurrentMethod)
                        success = False
                    End If
                End If
            Catch ex As Exception
                HandleException(ex, MethodBase.GetCurrentMethod)
                success = False
            End Try
        Else
            success = False
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, "", "")
        Return currentWeightsString
    End Function

    ''' <summary>
    ''' Integer getters start at -1, and -1 is returned unchanged when the call is skipped.
    ''' </summary>
    Public Function GetCustomExemplarsPerUpdate() As Integer
        Dim customExemplarsPerUpdate As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetCustomExemplarsPerUpdate IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetCustomExemplarsPerUpdate(m_NetworkInstance, customExemplarsPerUpdate), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return customExemplarsPerUpdate
    End Function

    ''' <summary>
    ''' The export is looked up with the normalization group. The getter works whenever that one
    ''' export is bound.
    ''' </summary>
    Public Function GetEpochOfBestCost() As Integer
        Dim epochOfBestCost As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetEpochOfBestCost IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetEpochOfBestCost(m_NetworkInstance, epochOfBestCost), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return epochOfBestCost
    End Function

    ''' <summary>
    ''' Returns -1 rather than 0 for a skipped call, so a 0 result means the engine itself reported
    ''' no devices.
    ''' </summary>
    Public Function GetGPUDeviceCount() As Integer
        Dim gpuDeviceCount As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetGPUDeviceCount IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetGPUDeviceCount(m_NetworkInstance, gpuDeviceCount), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return gpuDeviceCount
    End Function

    Public Function GetGPUDoublePrecision() As Boolean
        Dim gpuDoublePrecision As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetGPUDoublePrecision IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetGPUDoublePrecision(m_NetworkInstance, gpuDoublePrecision), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return gpuDoublePrecision
    End Function

    Public Function GetGPUEnabled() As Boolean
        Dim gpuEnabled As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetGPUEnabled IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetGPUEnabled(m_NetworkInstance, gpuEnabled), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return gpuEnabled
    End Function

    ''' <summary>
    ''' Both outputs are preset to -1 so the caller sees -1 when no call was made. The result is
    ''' True only when the engine returns 0.
    ''' </summary>
    Public Function GetGPUMemInfo(ByRef freeMemory As Integer, ByRef totalMemory As Integer) As Boolean
        Dim success As Boolean = False
        ' Preset before the initialization test, so the caller's variables are overwritten even
        ' when no call is made.
        freeMemory = -1
        totalMemory = -1

        If IsInitialized() AndAlso m_CSW_GetGPUMemInfo IsNot Nothing Then
            Try
                Dim rc As Integer = m_CSW_GetGPUMemInfo(m_NetworkInstance, freeMemory, totalMemory)
                ' The code is reported before it is tested, so a failure yields both a message and
                ' a False result.
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
                If rc = 0 Then
                    success = True
                End If
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return success
    End Function

    ''' <summary>
    ''' The three inputs pass through unchecked. False comes back both when the engine answers False
    ''' and when the call is skipped.
    ''' </summary>
    Public Function GetGPUMemoryAvailable(matrixSize As Integer, outputCount As Integer, precision As Integer) As Boolean
        Dim gpuMemoryAvailable As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetGPUMemoryAvailable IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetGPUMemoryAvailable(m_NetworkInstance, matrixSize, outputCount, precision, gpuMemoryAvailable), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return gpuMemoryAvailable
    End Function

    ''' <summary>
    ''' Same two-call sizing as the weights strings. Here a missing export, an uninitialized network
    ''' or a zero length just returns "" with no failure message.
    ''' </summary>
    Public Function GetGPUPlatformName(anIndex As Integer) As String
        Dim gpuPlatformName As String = ""

        If IsInitialized() AndAlso m_CSW_GetGPUPlatformName IsNot Nothing Then
            Try
                Dim weightStringLength As Integer = 0
                Dim stringBuilder As New System.Text.StringBuilder(1)
                ' anIndex is sent unchanged to both calls, so the length from the first call
                ' belongs to the same entry the second call fills.
                Dim rc As Integer = m_CSW_GetGPUPlatformName(m_NetworkInstance, anIndex, stringBuilder, 1, weightStringLength)
                If weightStringLength > 0 Then
                    stringBuilder = New System.Text.StringBuilder(weightStringLength + 2)
                    ' A reported length of 10 gives a 12-character buffer and a bufferLength of
                    ' 12.
                    rc = m_CSW_GetGPUPlatformName(m_NetworkInstance, anIndex, stringBuilder, weightStringLength + 2, weightStringLength)
                    If rc = 0 Then
                        gpuPlatformName = stringBuilder.ToString()
                    Else
                        ' HandleReturnCode reports this code, but unlike the weights-string
                        ' getters no General_GenerateFailMessage call with the outcome follows.
                        HandleReturnCode(rc, MethodBase.GetCurrentMethod)
                    End If
                End If
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return gpuPlatformName
    End Function

    ''' <summary>
    ''' The array is passed to the engine, which writes the mask into it. The caller must size it
    ''' before the call.
    ''' </summary>
    Public Function GetInputDataMask(ByRef inputDataMask() As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetInputDataMask IsNot Nothing Then
            Try
                ' The ByRef applies only to this method. The delegate takes the array ByVal, so
                ' the engine fills the caller's array but cannot replace it with another.
                rc = m_CSW_GetInputDataMask(m_NetworkInstance, inputDataMask)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Both ByRef counts go straight to the engine. On a skipped call they keep the caller's values
    ''' and -1 is returned.
    ''' </summary>
    Public Function GetInputOutputInfo(ByRef numberOfInputs As Integer, ByRef numberOfOutputs As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetInputOutputInfo IsNot Nothing Then
            Try
                rc = m_CSW_GetInputOutputInfo(m_NetworkInstance, numberOfInputs, numberOfOutputs)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Shares getInputOutputInfo with GetOutputs and discards the output count. Returns -1 if the
    ''' call is skipped.
    ''' </summary>
    Public Function GetInputs() As Integer
        Dim numberOfInputs As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetInputOutputInfo IsNot Nothing Then
            Try
                ' Must be a variable because the delegate writes through it, even though its value
                ' is then discarded.
                Dim numberOfOutputs As Integer = 0
                HandleReturnCode(m_CSW_GetInputOutputInfo(m_NetworkInstance, numberOfInputs, numberOfOutputs), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfInputs
    End Function

    Public Function GetLogisticRegressionMode() As Boolean
        Dim logisticRegressionMode As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetLogisticRegressionMode IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetLogisticRegressionMode(m_NetworkInstance, logisticRegressionMode), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return logisticRegressionMode
    End Function

    Public Function GetMultiCPURunAllowed() As Boolean
        Dim multiCPURunAllowed As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetMultiCPURunAllowed IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetMultiCPURunAllowed(m_NetworkInstance, multiCPURunAllowed), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return multiCPURunAllowed
    End Function

    Public Function GetNormalizeInputByChannel() As Boolean
        Dim normalizeInputByChannel As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetNormalizeInputByChannel IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNormalizeInputByChannel(m_NetworkInstance, normalizeInputByChannel), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return normalizeInputByChannel
    End Function

    Public Function GetNormalizeOutputByChannel() As Boolean
        Dim normalizeOutputByChannel As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetNormalizeOutputByChannel IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNormalizeOutputByChannel(m_NetworkInstance, normalizeOutputByChannel), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return normalizeOutputByChannel
    End Function

    Public Function GetNumberOfEpochsTrained() As Integer
        Dim numberOfEpochsTrained As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfEpochsTrained IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfEpochsTrained(m_NetworkInstance, numberOfEpochsTrained), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfEpochsTrained
    End Function

    ''' <summary>
    ''' layerNumber is not range-checked here. An out-of-range layer is left to the engine, and its
    ''' code goes to HandleReturnCode.
    ''' </summary>
    Public Function GetNumberOfHiddenLayerPEs(layerNumber As Integer) As Integer
        Dim numberOfHiddenLayerPEs As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfHiddenLayerPEs IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfHiddenLayerPEs(m_NetworkInstance, layerNumber, numberOfHiddenLayerPEs), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfHiddenLayerPEs
    End Function

    Public Function GetNumberOfHiddenLayers() As Integer
        Dim numberOfHiddenLayers As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfHiddenLayers IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfHiddenLayers(m_NetworkInstance, numberOfHiddenLayers), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfHiddenLayers
    End Function

    Public Function GetNumberOfMomentums() As Integer
        Dim numberOfMomentums As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfMomentums IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfMomentums(m_NetworkInstance, numberOfMomentums), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfMomentums
    End Function

    Public Function GetNumberOfStepSizes() As Integer
        Dim numberOfStepSizes As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfStepSizes IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfStepSizes(m_NetworkInstance, numberOfStepSizes), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfStepSizes
    End Function

    Public Function GetNumberOfTDNNAxons() As Integer
        Dim numberOfTDNNAxons As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfTDNNAxons IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfTDNNAxons(m_NetworkInstance, numberOfTDNNAxons), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfTDNNAxons
    End Function

    ''' <summary>
    ''' As with the layer number above, axonNumber is not range-checked before the engine call.
    ''' </summary>
    Public Function GetNumberOfTDNNAxonTaps(axonNumber As Integer) As Integer
        Dim numberOfTDNNAxonTaps As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetNumberOfTDNNAxonTaps IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetNumberOfTDNNAxonTaps(m_NetworkInstance, axonNumber, numberOfTDNNAxonTaps), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfTDNNAxonTaps
    End Function

    Public Function GetOptimizeRegularization() As Boolean
        Dim optimizeRegularization As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetOptimizeRegularization IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetOptimizeRegularization(m_NetworkInstance, optimizeRegularization), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return optimizeRegularization
    End Function

    ''' <summary>
    ''' Shares getInputOutputInfo with GetInputs and discards the input count. Returns -1 if the
    ''' call is skipped.
    ''' </summary>
    Public Function GetOutputs() As Integer
        Dim numberOfOutputs As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetInputOutputInfo IsNot Nothing Then
            Try
                ' Written by the engine and then discarded. Only the output count is returned.
                Dim numberOfInputs As Integer = 0
                HandleReturnCode(m_CSW_GetInputOutputInfo(m_NetworkInstance, numberOfInputs, numberOfOutputs), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return numberOfOutputs
    End Function

    ''' <summary>
    ''' A Double getter with the same -1 preset as the Integer getters. The export has no Single
    ''' form, so this works for either precision.
    ''' </summary>
    Public Function GetRegularizationAlpha() As Double
        Dim regularizationAlpha As Double = -1

        If IsInitialized() AndAlso m_CSW_GetRegularizationAlpha IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetRegularizationAlpha(m_NetworkInstance, regularizationAlpha), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return regularizationAlpha
    End Function

    Public Function GetRegularizationEnabled() As Boolean
        Dim regularizationEnabled As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetRegularizationEnabled IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetRegularizationEnabled(m_NetworkInstance, regularizationEnabled), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return regularizationEnabled
    End Function

    Public Function GetSamplesPerExemplar() As Integer
        Dim samplesPerExemplar As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetSamplesPerExemplar IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetSamplesPerExemplar(m_NetworkInstance, samplesPerExemplar), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return samplesPerExemplar
    End Function

    Public Function GetSamplesPerExemplarBackprop() As Integer
        Dim samplesPerExemplarBackprop As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetSamplesPerExemplarBackprop IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetSamplesPerExemplarBackprop(m_NetworkInstance, samplesPerExemplarBackprop), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return samplesPerExemplarBackprop
    End Function

    Public Function GetSaveBestWeightsEnabled() As Boolean
        Dim saveBestWeightsEnabled As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetSaveBestWeightsEnabled IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetSaveBestWeightsEnabled(m_NetworkInstance, saveBestWeightsEnabled), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return saveBestWeightsEnabled
    End Function

    Public Function GetSaveBestWeightsForTraining() As Boolean
        Dim saveBestWeightsForTraining As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetSaveBestWeightsForTraining IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetSaveBestWeightsForTraining(m_NetworkInstance, saveBestWeightsForTraining), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return saveBestWeightsForTraining
    End Function

    Public Function GetUpdateMethod() As Integer
        Dim updateMethod As Integer = -1

        If IsInitialized() AndAlso m_CSW_GetUpdateMethod IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetUpdateMethod(m_NetworkInstance, updateMethod), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return updateMethod
    End Function

    Public Function GetUseMultiCPU() As Boolean
        Dim useMultiCPU As Boolean = False

        If IsInitialized() AndAlso m_CSW_GetUseMultiCPU IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetUseMultiCPU(m_NetworkInstance, useMultiCPU), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return useMultiCPU
    End Function

    ''' <summary>
    ''' Bound from "isDynamicNetwork", an advanced export, so a Super-graded DLL always has it.
    ''' </summary>
    Public Function IsDynamicNetwork() As Boolean
        Dim dynamicNetwork As Boolean = False

        If IsInitialized() AndAlso m_CSW_IsDynamicNetwork IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_IsDynamicNetwork(m_NetworkInstance, dynamicNetwork), MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return dynamicNetwork
    End Function

    ''' <summary>
    ''' Wrapper pattern: -1 is returned when the call is skipped; otherwise the engine's own code is
    ''' returned after any non-zero code has been reported. An engine code of -1 looks the same as a
    ''' skipped call.
    ''' </summary>
    Public Function LoadWeights(pathName As String) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_LoadWeights IsNot Nothing Then
            Try
                ' The path reaches the engine as ANSI text. The engine decides whether the file
                ' can be read and returns its code.
                rc = m_CSW_LoadWeights(m_NetworkInstance, pathName)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Bound from "loadWeightsFromString", a backprop export. The call works whenever that export
    ''' alone is bound.
    ''' </summary>
    Public Function LoadWeightsFromString(weightString As String) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_LoadWeightsFromString IsNot Nothing Then
            Try
                rc = m_CSW_LoadWeightsFromString(m_NetworkInstance, weightString)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A core export, bound on every DLL that MapFunctions grades above None.
    ''' </summary>
    Public Function RandomizeWeights() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_RandomizeWeights IsNot Nothing Then
            Try
                rc = m_CSW_RandomizeWeights(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export that takes no arguments beyond the handle.
    ''' </summary>
    Public Function RemoveInputDataMask() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_RemoveInputDataMask IsNot Nothing Then
            Try
                rc = m_CSW_RemoveInputDataMask(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A core export, so it is bound on every graded DLL.
    ''' </summary>
    Public Function ResetNetwork() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_ResetNetwork IsNot Nothing Then
            Try
                rc = m_CSW_ResetNetwork(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A normalization export. Input and output normalization are removed by separate calls.
    ''' </summary>
    Public Function RemoveInputNormalization() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_RemoveInputNormalization IsNot Nothing Then
            Try
                rc = m_CSW_RemoveInputNormalization(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    Public Function RemoveOutputNormalization() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_RemoveOutputNormalization IsNot Nothing Then
            Try
                rc = m_CSW_RemoveOutputNormalization(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A core export. The path crosses as ANSI text, like LoadWeights'.
    ''' </summary>
    Public Function SaveWeights(pathName As String) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SaveWeights IsNot Nothing Then
            Try
                rc = m_CSW_SaveWeights(m_NetworkInstance, pathName)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' The engine returns only a code, and this wrapper returns that code and nothing else.
    ''' </summary>
    Public Function SaveWeightsToString() As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SaveWeightsToString IsNot Nothing Then
            Try
                rc = m_CSW_SaveWeightsToString(m_NetworkInstance)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' UInteger covers 0 to 4294967295, so any seed in that range passes without conversion.
    ''' </summary>
    Public Function SeedRandom(seed As UInteger) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SeedRandom IsNot Nothing Then
            Try
                rc = m_CSW_SeedRandom(m_NetworkInstance, seed)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    Public Function SetAutoComputeInputNormCoeff(autoComputeInputNormCoeff As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetAutoComputeInputNormCoeff IsNot Nothing Then
            Try
                rc = m_CSW_SetAutoComputeInputNormCoeff(m_NetworkInstance, autoComputeInputNormCoeff)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    Public Function SetAutoComputeOutputNormCoeff(autoComputeOutputNormCoeff As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetAutoComputeOutputNormCoeff IsNot Nothing Then
            Try
                rc = m_CSW_SetAutoComputeOutputNormCoeff(m_NetworkInstance, autoComputeOutputNormCoeff)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A training-aid export. The path crosses as ANSI text.
    ''' </summary>
    Public Function SetBestWeightsPathName(pathName As String) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetBestWeightsPathName IsNot Nothing Then
            Try
                rc = m_CSW_SetBestWeightsPathName(m_NetworkInstance, pathName)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A training-aid export. The flag crosses as a BOOL.
    ''' </summary>
    Public Function SetCrossValidationEnabled(crossValidationEnabled As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetCrossValidationEnabled IsNot Nothing Then
            Try
                rc = m_CSW_SetCrossValidationEnabled(m_NetworkInstance, crossValidationEnabled)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. The count passes unchecked.
    ''' </summary>
    Public Function SetCustomExemplarsPerUpdate(customExemplarsPerUpdate As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetCustomExemplarsPerUpdate IsNot Nothing Then
            Try
                rc = m_CSW_SetCustomExemplarsPerUpdate(m_NetworkInstance, customExemplarsPerUpdate)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. The flag crosses as a BOOL.
    ''' </summary>
    Public Function SetDataPreDifferenced(dataPreDifferenced As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetDataPreDifferenced IsNot Nothing Then
            Try
                rc = m_CSW_SetDataPreDifferenced(m_NetworkInstance, dataPreDifferenced)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Up to four device indexes can be passed. Optional slots default to -1, and nDevices tells
    ''' the engine how many slots are in use.
    ''' </summary>
    Public Function SetGPUDeviceMap(nDevices As Integer, device1 As Integer, Optional device2 As Integer = -1,
                                    Optional device3 As Integer = -1, Optional device4 As Integer = -1) As Integer
        ' Example: nDevices 2 with devices 0 and 1 sends 2, 0, 1, -1, -1.
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetGPUDeviceMap IsNot Nothing Then
            Try
                rc = m_CSW_SetGPUDeviceMap(m_NetworkInstance, nDevices, device1, device2, device3, device4)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' In the GPU and multi-CPU group, so it is bound independently of the grade.
    ''' </summary>
    Public Function SetGPUDoublePrecision(gpuDoublePrecision As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetGPUDoublePrecision IsNot Nothing Then
            Try
                rc = m_CSW_SetGPUDoublePrecision(m_NetworkInstance, gpuDoublePrecision)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    Public Function SetGPUEnabled(gpuEnabled As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetGPUEnabled IsNot Nothing Then
            Try
                rc = m_CSW_SetGPUEnabled(m_NetworkInstance, gpuEnabled)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' The enum goes to the engine as a plain integer. Unset takes 0, so StepMethod is 1 and RProp
    ''' is 7.
    ''' </summary>
    Public Function SetGradientDescentMethod(gradientDescentMethod As GradientDescentMethodEnum) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetGradientDescentMethod IsNot Nothing Then
            Try
                ' The enum widens implicitly to the Integer parameter. Momentum, for example, is
                ' sent as 2.
                rc = m_CSW_SetGradientDescentMethod(m_NetworkInstance, gradientDescentMethod)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' The array goes ByVal to the engine, which reads it in place. Nothing here checks its length.
    ''' </summary>
    Public Function SetInputDataMask(inputDataMask() As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetInputDataMask IsNot Nothing Then
            Try
                rc = m_CSW_SetInputDataMask(m_NetworkInstance, inputDataMask)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A logistic-regression export, with no effect on the type.
    ''' </summary>
    Public Function SetLogisticRegressionMode(logisticRegressionMode As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetLogisticRegressionMode IsNot Nothing Then
            Try
                rc = m_CSW_SetLogisticRegressionMode(m_NetworkInstance, logisticRegressionMode)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A normalization export. Input and output have separate setters.
    ''' </summary>
    Public Function SetNormalizeInputByChannel(normalizeInputByChannel As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNormalizeInputByChannel IsNot Nothing Then
            Try
                rc = m_CSW_SetNormalizeInputByChannel(m_NetworkInstance, normalizeInputByChannel)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    Public Function SetNormalizeOutputByChannel(normalizeOutputByChannel As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNormalizeOutputByChannel IsNot Nothing Then
            Try
                rc = m_CSW_SetNormalizeOutputByChannel(m_NetworkInstance, normalizeOutputByChannel)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. Both numbers pass unchecked.
    ''' </summary>
    Public Function SetNumberOfHiddenLayerPEs(layerNumber As Integer, numberOfHiddenLayerPEs As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNumberOfHiddenLayerPEs IsNot Nothing Then
            Try
                rc = m_CSW_SetNumberOfHiddenLayerPEs(m_NetworkInstance, layerNumber, numberOfHiddenLayerPEs)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. The count is sent as given.
    ''' </summary>
    Public Function SetNumberOfInputs(numberOfInputs As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNumberOfInputs IsNot Nothing Then
            Try
                rc = m_CSW_SetNumberOfInputs(m_NetworkInstance, numberOfInputs)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. The count is sent as given.
    ''' </summary>
    Public Function SetNumberOfOutputs(numberOfOutputs As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNumberOfOutputs IsNot Nothing Then
            Try
                rc = m_CSW_SetNumberOfOutputs(m_NetworkInstance, numberOfOutputs)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. axonNumber passes unchecked.
    ''' </summary>
    Public Function SetNumberOfTDNNAxonTaps(axonNumber As Integer, numberOfTDNNAxonTaps As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetNumberOfTDNNAxonTaps IsNot Nothing Then
            Try
                rc = m_CSW_SetNumberOfTDNNAxonTaps(m_NetworkInstance, axonNumber, numberOfTDNNAxonTaps)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' The engine keeps only the function pointer and this class holds no reference to the
    ''' delegate. The caller has to keep the delegate alive for as long as the engine may call it,
    ''' or the pointer can outlive the delegate after garbage collection.
    ''' </summary>
    Public Function SetOnEpochEndedFunctionPointer(onEpochEndedFunctionPointer As CSW_OnEpochEndedCallbackFunction) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetOnEpochEndedFunctionPointer IsNot Nothing Then
            Try
                ' A Nothing delegate reaches the engine as a null function pointer.
                rc = m_CSW_SetOnEpochEndedFunctionPointer(m_NetworkInstance, onEpochEndedFunctionPointer)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A regularization export, with no effect on the type.
    ''' </summary>
    Public Function SetOptimizeRegularization(optimizeRegularization As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetOptimizeRegularization IsNot Nothing Then
            Try
                rc = m_CSW_SetOptimizeRegularization(m_NetworkInstance, optimizeRegularization)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Passed as a plain integer. Unset takes 0, so Axon is 1 and LinearTanhAxon is 7.
    ''' </summary>
    Public Function SetOutputLayerTransferFunction(transferFunction As TransferFunctionEnum) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetOutputLayerTransferFunction IsNot Nothing Then
            Try
                ' The enum widens implicitly to Integer. LinearAxon, for example, is sent as 3.
                rc = m_CSW_SetOutputLayerTransferFunction(m_NetworkInstance, transferFunction)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Double only, regardless of m_UseDoubles.
    ''' </summary>
    Public Function SetRegularizationAlpha(regularizationAlpha As Double) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetRegularizationAlpha IsNot Nothing Then
            Try
                rc = m_CSW_SetRegularizationAlpha(m_NetworkInstance, regularizationAlpha)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A regularization export, with no effect on the type.
    ''' </summary>
    Public Function SetRegularizationEnabled(regularizationEnabled As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetRegularizationEnabled IsNot Nothing Then
            Try
                rc = m_CSW_SetRegularizationEnabled(m_NetworkInstance, regularizationEnabled)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export. The count passes unchecked.
    ''' </summary>
    Public Function SetSamplesPerExemplar(samplesPerExemplar As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetSamplesPerExemplar IsNot Nothing Then
            Try
                rc = m_CSW_SetSamplesPerExemplar(m_NetworkInstance, samplesPerExemplar)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export, separate from SetSamplesPerExemplar.
    ''' </summary>
    Public Function SetSamplesPerExemplarBackprop(samplesPerExemplarBackprop As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetSamplesPerExemplarBackprop IsNot Nothing Then
            Try
                rc = m_CSW_SetSamplesPerExemplarBackprop(m_NetworkInstance, samplesPerExemplarBackprop)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A training-aid export. The flag crosses as a BOOL.
    ''' </summary>
    Public Function SetSaveBestWeightsEnabled(saveBestWeightsEnabled As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetSaveBestWeightsEnabled IsNot Nothing Then
            Try
                rc = m_CSW_SetSaveBestWeightsEnabled(m_NetworkInstance, saveBestWeightsEnabled)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A training-aid export. The flag crosses as a BOOL.
    ''' </summary>
    Public Function SetSaveBestWeightsForTraining(saveBestWeightsForTraining As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetSaveBestWeightsForTraining IsNot Nothing Then
            Try
                rc = m_CSW_SetSaveBestWeightsForTraining(m_NetworkInstance, saveBestWeightsForTraining)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Takes a raw integer. The UpdateMethodEnum values are Online 0, Batch 1 and Custom 2.
    ''' </summary>
    Public Function SetUpdateMethod(updateMethod As Integer) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUpdateMethod IsNot Nothing Then
            Try
                ' There is no range check: 5, for example, goes to the engine unchanged and its
                ' code comes back.
                rc = m_CSW_SetUpdateMethod(m_NetworkInstance, updateMethod)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export, one of the three scaling switches Super requires.
    ''' </summary>
    Public Function SetUseDirectionOfChangeScaling(useDirectionOfChangeScaling As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUseDirectionOfChangeScaling IsNot Nothing Then
            Try
                rc = m_CSW_SetUseDirectionOfChangeScaling(m_NetworkInstance, useDirectionOfChangeScaling)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export, one of the three scaling switches.
    ''' </summary>
    Public Function SetUseMagnitudeOfChangeScaling(useMagnitudeOfChangeScaling As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUseMagnitudeOfChangeScaling IsNot Nothing Then
            Try
                rc = m_CSW_SetUseMagnitudeOfChangeScaling(m_NetworkInstance, useMagnitudeOfChangeScaling)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' In the GPU and multi-CPU group, so it does not affect the type.
    ''' </summary>
    Public Function SetUseMultiCPU(useMultiCPU As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUseMultiCPU IsNot Nothing Then
            Try
                rc = m_CSW_SetUseMultiCPU(m_NetworkInstance, useMultiCPU)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' An advanced export, one of the three scaling switches.
    ''' </summary>
    Public Function SetUseRecencyOfObservationScaling(useRecencyOfObservationScaling As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUseRecencyOfObservationScaling IsNot Nothing Then
            Try
                rc = m_CSW_SetUseRecencyOfObservationScaling(m_NetworkInstance, useRecencyOfObservationScaling)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' A backprop export. The flag crosses as a BOOL.
    ''' </summary>
    Public Function SetUseStringForWeights(useStringForWeights As Boolean) As Integer
        Dim rc As Integer = -1

        If IsInitialized() AndAlso m_CSW_SetUseStringForWeights IsNot Nothing Then
            Try
                rc = m_CSW_SetUseStringForWeights(m_NetworkInstance, useStringForWeights)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, System.Reflection.MethodBase.GetCurrentMethod())
            End Try
        End If

        Return rc
    End Function

    ' Double/single functions
    Public Overridable Function BumpStepSizes(percent As Double) As Integer
        ' The base class maps no precision-specific exports. These Overridable members return -1
        ' and make no call unless a derived class overrides them.
        Return -1
    End Function

    ''' <summary>
    ''' The result is Double whatever UseDoubles reports, while CSW_GetBestCost_Single writes a
    ''' 4-byte Single.
    ''' </summary>
    Public Overridable Function GetBestCost() As Double
        Return -1D
    End Function

    Public Overridable Function GetCurrentCost() As Double
        Return -1D
    End Function

    Public Overridable Function GetCurrentCrossValidationCost() As Double
        Return -1D
    End Function

    Public Overridable Function GetInputNormMax() As Double
        Return -1D
    End Function

    Public Overridable Function GetInputNormMin() As Double
        Return -1D
    End Function

    ''' <summary>
    ''' momentumNumber is ignored here. The index reaches the engine only through an override.
    ''' </summary>
    Public Overridable Function GetMomentum(momentumNumber As Integer) As Double
        Return -1D
    End Function

    Public Overridable Function GetOutputNormMax() As Double
        Return -1D
    End Function

    Public Overridable Function GetOutputNormMin() As Double
        Return -1D
    End Function

    ''' <summary>
    ''' stepSizeNumber is likewise ignored in this base version.
    ''' </summary>
    Public Overridable Function GetStepSize(stepSizeNumber As Integer) As Double
        Return -1D
    End Function

    Public Overridable Function SetBestCost(bestCost As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetDiscountRate(discountRate As Double) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Both arguments are ignored here. The Single delegate for this export takes beta as a 4-byte
    ''' Single.
    ''' </summary>
    Public Overridable Function SetHiddenLayerBeta(layerNumber As Integer, beta As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetInputNormMax(inputNormMax As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetInputNormMin(inputNormMin As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetLargeChangeRightDirectionScale(largeChangeRightDirectionScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetLargeChangeScale(largeChangeScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetLargeChangeWrongDirectionScale(largeChangeWrongDirectionScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetMomentum(momentumNumber As Integer, momentum As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetOutputNormMax(OutputNormMax As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetOutputNormMin(OutputNormMin As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetRightDirectionScale(rightDirectionScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetSmallChangeRightDirectionScale(smallChangeRightDirectionScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetSmallChangeScale(smallChangeScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetSmallChangeWrongDirectionScale(smallChangeWrongDirectionScale As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetStepSize(stepSizeNumber As Integer, stepSize As Double) As Integer
        Return -1
    End Function

    Public Overridable Function SetWrongDirectionScale(WrongDirectionScale As Double) As Integer
        Return -1
    End Function

#End Region

#Region "Double Calls"

    ''' <summary>
    ''' The base class returns -1 for every Double array call; only an override reaches the engine.
    ''' </summary>
    Public Overridable Function GetCostData_Double(ByRef costData() As Double) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Returns the same -1 as GetCostData_Double, for the cross-validation costs.
    ''' </summary>
    Public Overridable Function GetCrossValidationCostData_Double(ByRef costData() As Double) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Both arrays are ignored here, so the caller's arrays come back as they were passed.
    ''' </summary>
    Public Overridable Function GetGradient_Double(ByRef costDerivativeData() As Double, ByRef gradientData() As Double) As Integer
        Return -1
    End Function

    Public Overridable Function GetInput_Double(ByRef inputData() As Double, ByRef desiredData() As Double, deltaThreshold As Double, ByRef newInputData() As Double) As Integer
        Return -1
    End Function

    Public Overridable Function GetResponse_Double(exemplars As Integer, inputData() As Double, ByRef outputData() As Double) As Integer
        Return -1
    End Function

    Public Overridable Function GetSensitivity_Double(exemplars As Integer, inputData() As Double, ByRef sensitivityData() As Double, dither As Double) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' The four-argument form has no cross-validation inputs, while the native train delegate
    ''' always takes a cross-validation count and two arrays.
    ''' </summary>
    Public Overridable Function Train_Double(epochs As Integer, exemplars As Integer, inputData() As Double, desiredData() As Double) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' This seven-argument form lines up one to one with the parameters of CSW_Train_Double after
    ''' the handle.
    ''' </summary>
    Public Overridable Function Train_Double(epochs As Integer, exemplars As Integer, inputData() As Double, desiredData() As Double, cvExemplars As Integer, cvInputData() As Double, cvDesiredData() As Double) As Integer
        Return -1
    End Function

#End Region

#Region "Single Calls"

    ''' <summary>
    ''' The base class returns -1 for every Single array call; only an override reaches the engine.
    ''' </summary>
    Public Overridable Function GetCostData_Single(ByRef costData() As Single) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Returns the same -1 as GetCostData_Single, for the cross-validation costs.
    ''' </summary>
    Public Overridable Function GetCrossValidationCostData_Single(ByRef costData() As Single) As Integer
        Return -1
    End Function

    Public Overridable Function GetGradient_Single(ByRef costDerivativeData() As Single, ByRef gradientData() As Single) As Integer
        Return -1
    End Function

    Public Overridable Function GetInput_Single(ByRef inputData() As Single, ByRef desiredData() As Single, deltaThreshold As Single, ByRef newInputData() As Single) As Integer
        Return -1
    End Function

    Public Overridable Function GetResponse_Single(exemplars As Integer, inputData() As Single, ByRef outputData() As Single) As Integer
        Return -1
    End Function

    Public Overridable Function GetSensitivity_Single(exemplars As Integer, inputData() As Single, ByRef sensitivityData() As Single, dither As Single) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Four-argument Single form, with no cross-validation inputs, like its Double counterpart.
    ''' </summary>
    Public Overridable Function Train_Single(epochs As Integer, exemplars As Integer, inputData() As Single, desiredData() As Single) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Lines up one to one with CSW_Train_Single after the handle.
    ''' </summary>
    Public Overridable Function Train_Single(epochs As Integer, exemplars As Integer, inputData() As Single, desiredData() As Single, cvExemplars As Integer, cvInputData() As Single, cvDesiredData() As Single) As Integer
        Return -1
    End Function

#End Region

End Class
