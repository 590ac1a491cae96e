' Binds a native neural-network DLL to the single-precision side of the shared network base class.
' It turns each exported function into a typed delegate and forwards calls to it. Construction
' loads the library through the base, maps the exports, then creates the network; if either step
' fails, the library is unloaded and the reason is recorded. Mapping decides how much
' functionality the DLL supports, lowering m_NetworkType or marking the version when groups of
' exports are absent. Every public wrapper follows one pattern: check initialization and the
' delegate, narrow Double arguments to Single, pass m_NetworkInstance first, send the return code
' to HandleReturnCode and any exception to HandleException, and return -1 when no native call is
' made.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Single-precision implementation of the Neural Network DLL class.
''' </summary>
Friend Class clsNDCSWNetwork_Single
    Inherits clsNDCSWNetwork

#Region "Initialize / Finalize"

    ''' <summary>
    ''' Loads the library through the base constructor and, only when a handle was obtained, maps
    ''' the exports and creates the network with the optional password. When the base leaves m_hDLL
    ''' at zero, nothing more happens here, so whatever error the base recorded stands.
    ''' </summary>
    Public Sub New(ByVal dllPathName As String, Optional ByVal password As String = "")
        ' The base constructor runs first because it sets m_hDLL, which every GetProcAddress
        ' lookup in MapFunctions depends on.
        MyBase.New(dllPathName)
        If m_hDLL <> IntPtr.Zero Then
            ' Unset is the starting value so that a MapFunctions failure still reaches the Else
            ' branch and is reported as DLL_Not_Valid. In that case OrElse short-circuits and
            ' CreateNetwork, the only step that can change rc here, never runs.
            Dim rc As CreateNetworkRCEnum = CreateNetworkRCEnum.Unset
            ' The order matters: delegates must be mapped before the network can be created, and
            ' OrElse stops at the first step that returns False.
            If Not MapFunctions() OrElse Not CreateNetwork(password, rc) Then
                ' Freeing the library and zeroing m_hDLL together keeps the field from holding the
                ' handle of a module that has been unloaded.
                clsNDCSWNetwork.FreeLibrary(m_hDLL)
                m_hDLL = IntPtr.Zero
                ' Only an InvalidPassword result from CreateNetwork is singled out. Every other
                ' failure, including too few exports for recall, ends as DLL_Not_Valid.
                If rc = CreateNetworkRCEnum.InvalidPassword Then
                    m_NetworkError = NetworkErrorEnum.DLL_Password_Incorrect
                Else
                    m_NetworkError = NetworkErrorEnum.DLL_Not_Valid
                End If
            End If
        End If
    End Sub

#End Region

#Region "Initialization Functions"

    ''' <summary>
    ''' Map each function within the DLL to a delegate object... for single-precision.
    ''' </summary>
    Protected Overrides Function MapFunctions() As Boolean
        ' Runs the base mapping first and looks up the single-precision exports only when it
        ' succeeds. A lookup that finds nothing leaves its delegate field Nothing instead of
        ' throwing, and capability flags built from those fields set the level of support. The
        ' result is True unless m_NetworkType ends at None, so a failed base mapping returns
        ' whatever type the base left.
        Try
            If MyBase.MapFunctions Then

#Region "Base"

                ' pFunc and funcName are reused for every export, and each lookup assigns both
                ' before use, so no pointer carries over from a previous name.
                Dim pFunc As IntPtr
                Dim funcName As String

                ' GetProcAddress matches export names exactly, so each string must match the DLL's
                ' exported symbol, including case.
                funcName = "getResponse"
                pFunc = GetProcAddress(m_hDLL, funcName)
                ' GetDelegateForFunctionPointer builds a callable wrapper whose marshaling follows
                ' the declared delegate type. That declaration must match the native signature, or
                ' calls pass arguments the DLL does not expect.
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetResponse_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetResponse_Single)), CSW_GetResponse_Single)

                funcName = "getSensitivity"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetSensitivity_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetSensitivity_Single)), CSW_GetSensitivity_Single)

                ' Recall requires both the response export and the sensitivity export. If either
                ' is missing, the network type falls to None below and the DLL is rejected.
                Dim canRecall = (m_CSW_GetResponse_Single IsNot Nothing) AndAlso (m_CSW_GetSensitivity_Single IsNot Nothing)

#End Region

#Region "Learn"

                ' Each training-related export is mapped independently. A DLL that has train but
                ' not the best-cost pair still gets m_CSW_Train_Single, but it is still capped at
                ' Recall.
                funcName = "train"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_Train_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_Train_Single)), CSW_Train_Single)

                funcName = "getBestCost"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetBestCost_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetBestCost_Single)), CSW_GetBestCost_Single)

                funcName = "setBestCost"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetBestCost_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetBestCost_Single)), CSW_SetBestCost_Single)

                ' Learning requires all three of train, getBestCost and setBestCost.
                Dim canLearn = (m_CSW_Train_Single IsNot Nothing) AndAlso (m_CSW_GetBestCost_Single IsNot Nothing) AndAlso (m_CSW_SetBestCost_Single IsNot Nothing)

#End Region

#Region "Learn Enhancement"

                ' This group covers cost histories, input lookup and the input and output
                ' normalization bounds. All eleven exports must be present for canLearnEnhance to
                ' be True.
                funcName = "getCostData"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetCostData_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetCostData_Single)), CSW_GetCostData_Single)

                funcName = "getCrossValidationCostData"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetCrossValidationCostData_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetCrossValidationCostData_Single)), CSW_GetCrossValidationCostData_Single)

                funcName = "getInput"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetInput_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetInput_Single)), CSW_GetInput_Single)

                funcName = "getInputNormMax"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetInputNormMax_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetInputNormMax_Single)), CSW_GetInputNormMax_Single)

                funcName = "getInputNormMin"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetInputNormMin_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetInputNormMin_Single)), CSW_GetInputNormMin_Single)

                funcName = "getOutputNormMax"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetOutputNormMax_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetOutputNormMax_Single)), CSW_GetOutputNormMax_Single)

                funcName = "getOutputNormMin"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetOutputNormMin_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetOutputNormMin_Single)), CSW_GetOutputNormMin_Single)

                ' The four normalization setters are mapped separately from their getters, but the
                ' flag below needs both halves.
                funcName = "setInputNormMax"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetInputNormMax_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetInputNormMax_Single)), CSW_SetInputNormMax_Single)

                funcName = "setInputNormMin"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetInputNormMin_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetInputNormMin_Single)), CSW_SetInputNormMin_Single)

                funcName = "setOutputNormMax"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetOutputNormMax_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetOutputNormMax_Single)), CSW_SetOutputNormMax_Single)

                funcName = "setOutputNormMin"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetOutputNormMin_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetOutputNormMin_Single)), CSW_SetOutputNormMin_Single)

                ' If any one of these eleven exports is missing, the DLL is marked with the
                ' Float_v1 version, provided recall and learning are available.
                Dim canLearnEnhance = (m_CSW_GetCostData_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetCrossValidationCostData_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetInput_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetInputNormMax_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetInputNormMin_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetOutputNormMax_Single IsNot Nothing) AndAlso
                                      (m_CSW_GetOutputNormMin_Single IsNot Nothing) AndAlso
                                      (m_CSW_SetInputNormMax_Single IsNot Nothing) AndAlso
                                      (m_CSW_SetInputNormMin_Single IsNot Nothing) AndAlso
                                      (m_CSW_SetOutputNormMax_Single IsNot Nothing) AndAlso
                                      (m_CSW_SetOutputNormMin_Single IsNot Nothing)

#End Region

#Region "Learn Expert"

                ' This group exposes step sizes, momentum, gradients, a discount rate and the
                ' direction and change scale settings used to tune training.
                funcName = "getCurrentCost"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetCurrentCost_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetCurrentCost_Single)), CSW_GetCurrentCost_Single)

                funcName = "getCurrentCrossValidationCost"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetCurrentCrossValidationCost_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetCurrentCrossValidationCost_Single)), CSW_GetCurrentCrossValidationCost_Single)

                funcName = "getGradient"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetGradient_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetGradient_Single)), CSW_GetGradient_Single)

                funcName = "getMomentum"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetMomentum_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetMomentum_Single)), CSW_GetMomentum_Single)

                funcName = "getStepSize"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_GetStepSize_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_GetStepSize_Single)), CSW_GetStepSize_Single)

                ' bumpStepSizes takes a single percentage and is wrapped by BumpStepSizes near the
                ' end of this class.
                funcName = "bumpStepSizes"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_BumpStepSizes_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_BumpStepSizes_Single)), CSW_BumpStepSizes_Single)

                funcName = "setDiscountRate"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetDiscountRate_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetDiscountRate_Single)), CSW_SetDiscountRate_Single)

                funcName = "setLargeChangeRightDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetLargeChangeRightDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetLargeChangeRightDirectionScale_Single)), CSW_SetLargeChangeRightDirectionScale_Single)

                funcName = "setLargeChangeScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetLargeChangeScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetLargeChangeScale_Single)), CSW_SetLargeChangeScale_Single)

                funcName = "setLargeChangeWrongDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetLargeChangeWrongDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetLargeChangeWrongDirectionScale_Single)), CSW_SetLargeChangeWrongDirectionScale_Single)

                funcName = "setMomentum"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetMomentum_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetMomentum_Single)), CSW_SetMomentum_Single)

                funcName = "setRightDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetRightDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetRightDirectionScale_Single)), CSW_SetRightDirectionScale_Single)

                funcName = "setSmallChangeRightDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetSmallChangeRightDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetSmallChangeRightDirectionScale_Single)), CSW_SetSmallChangeRightDirectionScale_Single)

                funcName = "setSmallChangeScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetSmallChangeScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetSmallChangeScale_Single)), CSW_SetSmallChangeScale_Single)

                funcName = "setSmallChangeWrongDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetSmallChangeWrongDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetSmallChangeWrongDirectionScale_Single)), CSW_SetSmallChangeWrongDirectionScale_Single)

                funcName = "setStepSize"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetStepSize_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetStepSize_Single)), CSW_SetStepSize_Single)

                funcName = "setWrongDirectionScale"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetWrongDirectionScale_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetWrongDirectionScale_Single)), CSW_SetWrongDirectionScale_Single)

                ' Every delegate listed here must be mapped. A single gap caps the network type at
                ' Learning in the decision below, but only when the enhancement group is complete.
                Dim canLearnExpert = (m_CSW_GetCurrentCost_Single IsNot Nothing) AndAlso
                                     (m_CSW_GetCurrentCrossValidationCost_Single IsNot Nothing) AndAlso
                                     (m_CSW_GetGradient_Single IsNot Nothing) AndAlso
                                     (m_CSW_GetMomentum_Single IsNot Nothing) AndAlso
                                     (m_CSW_GetStepSize_Single IsNot Nothing) AndAlso
                                     (m_CSW_BumpStepSizes_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetDiscountRate_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetLargeChangeRightDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetLargeChangeScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetLargeChangeWrongDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetMomentum_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetRightDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetSmallChangeRightDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetSmallChangeScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetSmallChangeWrongDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetSmallChangeRightDirectionScale_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetStepSize_Single IsNot Nothing) AndAlso
                                     (m_CSW_SetWrongDirectionScale_Single IsNot Nothing)

#End Region

#Region "Learn Expert Hidden Layer"

                ' The hidden-layer beta setter stands alone in its own group, yet it counts as
                ' much as the whole expert group when the type is capped.
                funcName = "setHiddenLayerBeta"
                pFunc = GetProcAddress(m_hDLL, funcName)
                If (pFunc <> IntPtr.Zero) Then m_CSW_SetHiddenLayerBeta_Single = DirectCast(Marshal.GetDelegateForFunctionPointer(pFunc, GetType(CSW_SetHiddenLayerBeta_Single)), CSW_SetHiddenLayerBeta_Single)

                ' Kept separate so that a DLL that has every expert export but lacks this one is
                ' still recognised, and is capped at Learning.
                Dim canLearnExpertHiddenLayer = m_CSW_SetHiddenLayerBeta_Single IsNot Nothing

#End Region

                ' determine which level of functionality may be achieved with the mapped functions
                If canRecall Then
                    ' Each cap only lowers m_NetworkType, because every assignment is guarded by a
                    ' > comparison; the enum is treated as ordered from None through Recall to
                    ' Learning and above. Example: a DLL with every recall, learning and
                    ' enhancement export but no setHiddenLayerBeta gives canRecall, canLearn and
                    ' canLearnEnhance True and canLearnExpertHiddenLayer False, so a type above
                    ' Learning drops to Learning.
                    If canLearn Then
                        If Not canLearnEnhance Then
                            ' Missing enhancement exports change only m_NetworkVersion, not
                            ' m_NetworkType, and the expert flags are not consulted on this path.
                            m_NetworkVersion = NetworkVersionEnum.Float_v1
                        ElseIf Not canLearnExpert OrElse Not canLearnExpertHiddenLayer Then
                            ' Expert or hidden-layer exports are missing while enhancement is
                            ' complete, so anything above Learning is reduced to Learning.
                            If m_NetworkType > NetworkTypeEnum.Learning Then m_NetworkType = NetworkTypeEnum.Learning
                        End If
                    Else
                        ' Both recall exports are present but a learning export is missing, so the
                        ' type is capped at Recall.
                        If m_NetworkType > NetworkTypeEnum.Recall Then m_NetworkType = NetworkTypeEnum.Recall
                    End If
                Else
                    ' Without both recall exports the type becomes None, which makes this function
                    ' return False and the constructor unload the DLL.
                    If m_NetworkType > NetworkTypeEnum.None Then m_NetworkType = NetworkTypeEnum.None
                End If

            End If
        Catch ex As Exception
            ' An exception records Internal_Error but does not reset m_NetworkType. The return
            ' value therefore reflects whatever type was set when the exception was thrown.
            m_NetworkError = NetworkErrorEnum.Internal_Error
        End Try
        ' The constructor treats False as a mapping failure and unloads the library.
        Return m_NetworkType <> NetworkTypeEnum.None
    End Function

#End Region

#Region "Overridable Methods - Initialization"

    ''' <summary>
    ''' Narrows percent to Single and forwards it with the instance handle. rc stays -1 when the
    ''' object is not initialized or the export was not mapped, so -1 is also what a caller sees
    ''' when no native call was made.
    ''' </summary>
    Public Overrides Function BumpStepSizes(ByVal percent As Double) As Integer
        Dim rc = -1
        ' Every wrapper repeats this guard, so calling a function the DLL lacks is a quiet no-op
        ' rather than a null-reference error.
        If Me.IsInitialized AndAlso (m_CSW_BumpStepSizes_Single IsNot Nothing) Then
            Try
                rc = m_CSW_BumpStepSizes_Single.Invoke(m_NetworkInstance, CSng(percent))
                ' Each native return code goes to HandleReturnCode together with the calling
                ' method, so the base can attribute a failure to the right member.
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                ' Exceptions from the invoke, such as marshaling errors, go to HandleException
                ' instead of propagating. rc keeps -1 if the invoke never returned.
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

#End Region

#Region "Overridable Methods - Data Exchange"

    Public Overrides Function GetBestCost() As Double
        ' result starts at -1 and is handed to the delegate to be filled, so -1 comes back when
        ' the call is skipped. The native return code is not returned to the caller; it is only
        ' passed to HandleReturnCode.
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetBestCost_Single IsNot Nothing) Then
            Try
                ' The invoke is nested inside HandleReturnCode, so the return code is checked
                ' immediately without being stored.
                Me.HandleReturnCode(m_CSW_GetBestCost_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' costData is passed straight to the native function. No length check is made here, so the
    ''' array must already be sized for what the DLL writes.
    ''' </summary>
    Public Overrides Function GetCostData_Single(ByRef costData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_GetCostData_Single IsNot Nothing) Then
            Try
                rc = m_CSW_GetCostData_Single.Invoke(m_NetworkInstance, costData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Mirrors GetCostData_Single for the cross-validation cost history: the same sizing rule
    ''' applies, and -1 is returned when the call is skipped.
    ''' </summary>
    Public Overrides Function GetCrossValidationCostData_Single(ByRef costData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_GetCrossValidationCostData_Single IsNot Nothing) Then
            Try
                rc = m_CSW_GetCrossValidationCostData_Single.Invoke(m_NetworkInstance, costData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Reads the current cost into a Double seeded with -1, so a skipped call yields -1 rather than
    ''' 0.
    ''' </summary>
    Public Overrides Function GetCurrentCost() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetCurrentCost_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetCurrentCost_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The cross-validation counterpart of GetCurrentCost, with the same -1 default when the export
    ''' is missing or the object is not initialized.
    ''' </summary>
    Public Overrides Function GetCurrentCrossValidationCost() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetCurrentCrossValidationCost_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetCurrentCrossValidationCost_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The two arrays reach the native function in this order: costDerivativeData, then
    ''' gradientData. Neither length is checked here.
    ''' </summary>
    Public Overrides Function GetGradient_Single(ByRef costDerivativeData() As Single, ByRef gradientData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso Not (m_CSW_GetGradient_Single Is Nothing) Then
            Try
                rc = m_CSW_GetGradient_Single.Invoke(m_NetworkInstance, costDerivativeData, gradientData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' deltaThreshold is already Single, so it is passed without conversion. The three arrays go
    ''' through unchanged, and newInputData must be sized by the caller.
    ''' </summary>
    Public Overrides Function GetInput_Single(
       ByRef inputData() As Single,
       ByRef desiredData() As Single,
       ByVal deltaThreshold As Single,
       ByRef newInputData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_GetInput_Single IsNot Nothing) Then
            Try
                rc = m_CSW_GetInput_Single.Invoke(m_NetworkInstance, inputData, desiredData, deltaThreshold, newInputData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Like the other three normalization getters, this reads into a Double set to -1 first. A
    ''' returned -1 can therefore be either a real bound or a skipped call.
    ''' </summary>
    Public Overrides Function GetInputNormMax() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetInputNormMax_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetInputNormMax_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Lower input bound; follows the same -1 default and return-code handling as GetInputNormMax.
    ''' </summary>
    Public Overrides Function GetInputNormMin() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetInputNormMin_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetInputNormMin_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' momentumNumber selects which momentum value is read. It is passed unchanged, and its valid
    ''' range is left to the DLL.
    ''' </summary>
    Public Overrides Function GetMomentum(ByVal momentumNumber As Integer) As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetMomentum_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetMomentum_Single.Invoke(m_NetworkInstance, momentumNumber, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Output-side bounds mirror the input-side getters above, including the -1 default.
    ''' </summary>
    Public Overrides Function GetOutputNormMax() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetOutputNormMax_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetOutputNormMax_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    Public Overrides Function GetOutputNormMin() As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetOutputNormMin_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetOutputNormMin_Single.Invoke(m_NetworkInstance, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' exemplars is passed separately from inputData, so the count and the array length must agree
    ''' with what the DLL expects. outputData receives the network's response.
    ''' </summary>
    Public Overrides Function GetResponse_Single(
       ByVal exemplars As Integer,
       ByVal inputData() As Single,
       ByRef outputData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_GetResponse_Single IsNot Nothing) Then
            Try
                rc = m_CSW_GetResponse_Single.Invoke(m_NetworkInstance, exemplars, inputData, outputData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return CInt(rc)
    End Function

    ''' <summary>
    ''' dither is already Single and goes straight through. The per-input sensitivity results come
    ''' back in sensitivityData, which the caller must size.
    ''' </summary>
    Public Overrides Function GetSensitivity_Single(
       ByVal exemplars As Integer,
       ByVal inputData() As Single,
       ByRef sensitivityData() As Single,
       ByVal dither As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_GetSensitivity_Single IsNot Nothing) Then
            Try
                rc = m_CSW_GetSensitivity_Single.Invoke(m_NetworkInstance, exemplars, inputData, sensitivityData, dither)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' stepSizeNumber selects the step size to read. It is passed through without validation, the
    ''' same way GetMomentum passes momentumNumber.
    ''' </summary>
    Public Overrides Function GetStepSize(ByVal stepSizeNumber As Integer) As Double
        Dim result As Double = -1
        If Me.IsInitialized AndAlso (m_CSW_GetStepSize_Single IsNot Nothing) Then
            Try
                Me.HandleReturnCode(m_CSW_GetStepSize_Single.Invoke(m_NetworkInstance, stepSizeNumber, result), Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' bestCost is narrowed with CSng, so 0.1 becomes the nearest Single, about 0.100000001. A
    ''' later GetBestCost may therefore not equal the Double that was set.
    ''' </summary>
    Public Overrides Function SetBestCost(ByVal bestCost As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetBestCost_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetBestCost_Single.Invoke(m_NetworkInstance, CSng(bestCost))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Like every Double-taking setter here, this narrows its argument to Single before the native
    ''' call, so precision beyond Single is dropped.
    ''' </summary>
    Public Overrides Function SetDiscountRate(ByVal discountRate As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetDiscountRate_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetDiscountRate_Single.Invoke(m_NetworkInstance, CSng(discountRate))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' layerNumber goes through unchanged while beta is narrowed. Which layer numbers are valid is
    ''' decided by the DLL.
    ''' </summary>
    Public Overrides Function SetHiddenLayerBeta(ByVal layerNumber As Integer, ByVal beta As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetHiddenLayerBeta_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetHiddenLayerBeta_Single.Invoke(m_NetworkInstance, layerNumber, CSng(beta))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The four normalization setters each narrow one bound to Single. The code does not check that
    ''' a minimum stays below its maximum, so any bound rule is left to the DLL.
    ''' </summary>
    Public Overrides Function SetInputNormMax(ByVal inputNormMax As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetInputNormMax_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetInputNormMax_Single.Invoke(m_NetworkInstance, CSng(inputNormMax))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetInputNormMin(ByVal inputNormMin As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetInputNormMin_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetInputNormMin_Single.Invoke(m_NetworkInstance, CSng(inputNormMin))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The large-change, small-change, right-direction and wrong-direction scale setters that
    ''' follow differ only in the export they call; each narrows its one argument and returns the
    ''' native code, or -1 when skipped.
    ''' </summary>
    Public Overrides Function SetLargeChangeRightDirectionScale(
      ByVal largeChangeRightDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetLargeChangeRightDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetLargeChangeRightDirectionScale_Single.Invoke(
                   m_NetworkInstance, CSng(largeChangeRightDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetLargeChangeScale(ByVal largeChangeScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetLargeChangeScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetLargeChangeScale_Single.Invoke(m_NetworkInstance, CSng(largeChangeScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetLargeChangeWrongDirectionScale(ByVal largeChangeWrongDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetLargeChangeWrongDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetLargeChangeWrongDirectionScale_Single.Invoke(
                   m_NetworkInstance, CSng(largeChangeWrongDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' momentumNumber picks the momentum slot and the value is narrowed. This pairs with
    ''' GetMomentum, which reads the same slot numbering.
    ''' </summary>
    Public Overrides Function SetMomentum(
       ByVal momentumNumber As Integer,
       ByVal momentum As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetMomentum_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetMomentum_Single.Invoke(m_NetworkInstance, momentumNumber, CSng(momentum))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Sets the upper output bound, which GetOutputNormMax reads back after narrowing to Single.
    ''' </summary>
    Public Overrides Function SetOutputNormMax(ByVal OutputNormMax As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetOutputNormMax_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetOutputNormMax_Single.Invoke(m_NetworkInstance, CSng(OutputNormMax))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Sets the lower output bound, the counterpart of SetOutputNormMax.
    ''' </summary>
    Public Overrides Function SetOutputNormMin(ByVal OutputNormMin As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetOutputNormMin_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetOutputNormMin_Single.Invoke(m_NetworkInstance, CSng(OutputNormMin))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetRightDirectionScale(
      ByVal rightDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetRightDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetRightDirectionScale_Single.Invoke(m_NetworkInstance, CSng(rightDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeRightDirectionScale(
      ByVal SmallChangeRightDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetSmallChangeRightDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetSmallChangeRightDirectionScale_Single.Invoke(
                   m_NetworkInstance, CSng(SmallChangeRightDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeScale(ByVal SmallChangeScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetSmallChangeScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetSmallChangeScale_Single.Invoke(m_NetworkInstance, CSng(SmallChangeScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeWrongDirectionScale(ByVal SmallChangeWrongDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetSmallChangeWrongDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetSmallChangeWrongDirectionScale_Single.Invoke(
                   m_NetworkInstance, CSng(SmallChangeWrongDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' stepSizeNumber uses the same numbering as GetStepSize. BumpStepSizes changes these values by
    ''' a percentage rather than setting one directly.
    ''' </summary>
    Public Overrides Function SetStepSize(
            ByVal stepSizeNumber As Integer,
            ByVal stepSize As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetStepSize_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetStepSize_Single.Invoke(m_NetworkInstance, stepSizeNumber, CSng(stepSize))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetWrongDirectionScale(ByVal WrongDirectionScale As Double) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_SetWrongDirectionScale_Single IsNot Nothing) Then
            Try
                rc = m_CSW_SetWrongDirectionScale_Single.Invoke(m_NetworkInstance, CSng(WrongDirectionScale))
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Trains without cross-validation by passing a count of 0 and a one-element array for both
    ''' cross-validation arguments, so the native call never receives an empty array reference.
    ''' </summary>
    Public Overrides Function Train_Single(ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData() As Single, ByVal desiredData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_Train_Single IsNot Nothing) Then
            Try
                ' cvData(0) has upper bound 0, giving one element; the same array instance fills
                ' both the cross-validation input slot and the desired-output slot.
                Dim cvData(0) As Single
                rc = m_CSW_Train_Single.Invoke(m_NetworkInstance, epochs, exemplars, inputData, desiredData, 0, cvData, cvData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Passes the cross-validation data through unchanged. cvExemplars must match the lengths of
    ''' cvInputData and cvDesiredData as the DLL expects, just as exemplars must match inputData and
    ''' desiredData.
    ''' </summary>
    Public Overrides Function Train_Single(ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData() As Single, ByVal desiredData() As Single, ByVal cvExemplars As Integer, ByVal cvInputData() As Single, ByVal cvDesiredData() As Single) As Integer
        Dim rc = -1
        If Me.IsInitialized AndAlso (m_CSW_Train_Single IsNot Nothing) Then
            Try
                ' Both training overloads call the same native train export, so they differ only
                ' in the cross-validation arguments supplied.
                rc = m_CSW_Train_Single.Invoke(m_NetworkInstance, epochs, exemplars, inputData, desiredData, cvExemplars, cvInputData, cvDesiredData)
                HandleReturnCode(rc, Reflection.MethodBase.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, Reflection.MethodBase.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

#End Region

End Class
