' Binds a native library's exported functions to delegates and exposes each one through an
' overridable wrapper that works on Double data. The constructor lets the base class load the
' library, then calls MapFunctions and then CreateNetwork. If either fails, it unloads the library
' and records an error, giving a wrong password its own error code. MapFunctions looks up exports
' by name, sorts them into groups and, depending on which groups are complete, lowers
' m_NetworkType or sets m_NetworkVersion. Each wrapper calls its native function with
' m_NetworkInstance only when IsInitialized returns True and its delegate was mapped; otherwise it
' returns -1.
Imports System.Reflection
Imports System.Runtime.InteropServices

Friend Class clsNDCSWNetwork_Double
    Inherits clsNDCSWNetwork

    Public Sub New(ByVal dllPathName As String, Optional ByVal password As String = "")
        ' The base constructor decides m_hDLL; when it is zero, the whole setup below is skipped
        ' and this constructor records no error of its own.
        MyBase.New(dllPathName)
        If m_hDLL <> IntPtr.Zero Then
            ' Starts as Unset so the check below can tell whether CreateNetwork ever reported a
            ' code; the value is read only after the combined test has run.
            Dim rcCreate As clsNDCSWNetwork.CreateNetworkRCEnum = CreateNetworkRCEnum.Unset
            ' OrElse short-circuits, so if MapFunctions returns False, CreateNetwork is never
            ' called and rcCreate stays Unset. Mapping therefore always runs before creation, and
            ' creation runs only if mapping succeeded.
            If Not MapFunctions() OrElse Not CreateNetwork(password, rcCreate) Then
                ' On any failure the library is released and the handle zeroed, so the object
                ' keeps no handle to a library it could not use.
                FreeLibrary(m_hDLL)
                m_hDLL = IntPtr.Zero
                ' Only an InvalidPassword code from CreateNetwork gives the password error.
                ' Example: a library lacking getResponse makes MapFunctions return False,
                ' CreateNetwork is skipped, rcCreate stays Unset, and the error becomes
                ' DLL_Not_Valid.
                If rcCreate = CreateNetworkRCEnum.InvalidPassword Then
                    m_NetworkError = NetworkErrorEnum.DLL_Password_Incorrect
                Else
                    m_NetworkError = NetworkErrorEnum.DLL_Not_Valid
                End If
            End If
        End If
    End Sub

#Region "Mapped Functions"

    '*** determine what functions exist, use for versioning
    Protected Overrides Function MapFunctions() As Boolean
        ' The Try covers every lookup and delegate creation, so a failure there is recorded as
        ' Internal_Error instead of escaping the constructor; the result is still decided by
        ' m_NetworkType at the end.
        Try
            ' The base mapping runs first and must return True. If it does not, none of the
            ' exports below are looked up, and whatever type the base left decides the return
            ' value.
            If MyBase.MapFunctions Then
                ' pfn is reused for every lookup, but each result is tested straight away, so a
                ' zero from one name never affects the next binding.
                Dim pfn As IntPtr

                'now look for and verify existence of low-level functions
                pfn = GetProcAddress(m_hDLL, "getResponse")
                ' Each delegate is assigned only when GetProcAddress finds its name, so a missing
                ' export raises nothing here; whether a group is complete is judged afterwards by
                ' the Boolean checks.
                If pfn <> IntPtr.Zero Then m_CSW_GetResponse_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetResponse_Double))
                pfn = GetProcAddress(m_hDLL, "getSensitivity")
                If pfn <> IntPtr.Zero Then m_CSW_GetSensitivity_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetSensitivity_Double))
                pfn = GetProcAddress(m_hDLL, "getSensitivityByVal")
                ' getSensitivityByVal is bound here but does not take part in the
                ' existsGetResponse check below, while GetSensitivity_Double calls only this
                ' delegate.
                If pfn <> IntPtr.Zero Then m_CSW_GetSensitivityByVal_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetSensitivityByVal_Double))

                ' Recall group: both getResponse and getSensitivity must have been found.
                Dim existsGetResponse As Boolean = (m_CSW_GetResponse_Double IsNot Nothing AndAlso m_CSW_GetSensitivity_Double IsNot Nothing)

                'now look for and verify existence of low-level functions for learning
                pfn = GetProcAddress(m_hDLL, "train")
                ' Training exports are looked up even when the recall group is missing; that case
                ' ignores them only at the final decision.
                If pfn <> IntPtr.Zero Then m_CSW_Train_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_Train_Double))
                pfn = GetProcAddress(m_hDLL, "getBestCost")
                If pfn <> IntPtr.Zero Then m_CSW_GetBestCost_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetBestCost_Double))
                pfn = GetProcAddress(m_hDLL, "setBestCost")
                If pfn <> IntPtr.Zero Then m_CSW_SetBestCost_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetBestCost_Double))

                ' Training group: train, getBestCost and setBestCost all have to be present, and a
                ' single missing export makes the whole group count as absent.
                Dim existsTrain As Boolean = (m_CSW_Train_Double IsNot Nothing AndAlso m_CSW_GetBestCost_Double IsNot Nothing AndAlso m_CSW_SetBestCost_Double IsNot Nothing)

                ' The remaining lookups only refine version and type. Every wrapper still checks
                ' its own delegate, so when a group is only partly present, the functions that
                ' were found stay callable.
                pfn = GetProcAddress(m_hDLL, "getCostData")
                If pfn <> IntPtr.Zero Then m_CSW_GetCostData_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetCostData_Double))
                pfn = GetProcAddress(m_hDLL, "getCrossValidationCostData")
                If pfn <> IntPtr.Zero Then m_CSW_GetCrossValidationCostData_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetCrossValidationCostData_Double))
                pfn = GetProcAddress(m_hDLL, "getInput")
                If pfn <> IntPtr.Zero Then m_CSW_GetInput_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetInput_Double))
                pfn = GetProcAddress(m_hDLL, "getInputNormMax")
                If pfn <> IntPtr.Zero Then m_CSW_GetInputNormMax_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetInputNormMax_Double))
                pfn = GetProcAddress(m_hDLL, "getInputNormMin")
                If pfn <> IntPtr.Zero Then m_CSW_GetInputNormMin_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetInputNormMin_Double))
                pfn = GetProcAddress(m_hDLL, "getOutputNormMax")
                If pfn <> IntPtr.Zero Then m_CSW_GetOutputNormMax_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetOutputNormMax_Double))
                pfn = GetProcAddress(m_hDLL, "getOutputNormMin")
                If pfn <> IntPtr.Zero Then m_CSW_GetOutputNormMin_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetOutputNormMin_Double))
                pfn = GetProcAddress(m_hDLL, "setInputNormMax")
                If pfn <> IntPtr.Zero Then m_CSW_SetInputNormMax_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetInputNormMax_Double))
                pfn = GetProcAddress(m_hDLL, "setInputNormMin")
                If pfn <> IntPtr.Zero Then m_CSW_SetInputNormMin_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetInputNormMin_Double))
                pfn = GetProcAddress(m_hDLL, "setOutputNormMax")
                If pfn <> IntPtr.Zero Then m_CSW_SetOutputNormMax_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetOutputNormMax_Double))
                pfn = GetProcAddress(m_hDLL, "setOutputNormMin")
                If pfn <> IntPtr.Zero Then m_CSW_SetOutputNormMin_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetOutputNormMin_Double))

                ' The cost-data, getInput and normalisation getters and setters, eleven exports in
                ' all, must all be present for this group.
                Dim existsExtendedGetSet As Boolean = _
                   (m_CSW_GetCostData_Double IsNot Nothing AndAlso _
                    m_CSW_GetCrossValidationCostData_Double IsNot Nothing AndAlso _
                    m_CSW_GetInput_Double IsNot Nothing AndAlso _
                    m_CSW_GetInputNormMax_Double IsNot Nothing AndAlso _
                    m_CSW_GetInputNormMin_Double IsNot Nothing AndAlso _
                    m_CSW_GetOutputNormMax_Double IsNot Nothing AndAlso _
                    m_CSW_GetOutputNormMin_Double IsNot Nothing AndAlso _
                    m_CSW_SetInputNormMax_Double IsNot Nothing AndAlso _
                    m_CSW_SetInputNormMin_Double IsNot Nothing AndAlso _
                    m_CSW_SetOutputNormMax_Double IsNot Nothing AndAlso _
                    m_CSW_SetOutputNormMin_Double IsNot Nothing)

                pfn = GetProcAddress(m_hDLL, "getCurrentCost")
                If pfn <> IntPtr.Zero Then m_CSW_GetCurrentCost_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetCurrentCost_Double))
                pfn = GetProcAddress(m_hDLL, "getCurrentCrossValidationCost")
                If pfn <> IntPtr.Zero Then m_CSW_GetCurrentCrossValidationCost_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetCurrentCrossValidationCost_Double))
                pfn = GetProcAddress(m_hDLL, "getGradient")
                If pfn <> IntPtr.Zero Then m_CSW_GetGradient_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetGradient_Double))
                pfn = GetProcAddress(m_hDLL, "getMomentum")
                If pfn <> IntPtr.Zero Then m_CSW_GetMomentum_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetMomentum_Double))
                pfn = GetProcAddress(m_hDLL, "getStepSize")
                If pfn <> IntPtr.Zero Then m_CSW_GetStepSize_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_GetStepSize_Double))

                pfn = GetProcAddress(m_hDLL, "bumpStepSizes")
                If pfn <> IntPtr.Zero Then m_CSW_BumpStepSizes_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_BumpStepSizes_Double))
                pfn = GetProcAddress(m_hDLL, "setDiscountRate")
                If pfn <> IntPtr.Zero Then m_CSW_SetDiscountRate_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetDiscountRate_Double))
                pfn = GetProcAddress(m_hDLL, "setLargeChangeRightDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetLargeChangeRightDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetLargeChangeRightDirectionScale_Double))
                pfn = GetProcAddress(m_hDLL, "setLargeChangeScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetLargeChangeScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetLargeChangeScale_Double))
                pfn = GetProcAddress(m_hDLL, "setLargeChangeWrongDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetLargeChangeWrongDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetLargeChangeWrongDirectionScale_Double))
                pfn = GetProcAddress(m_hDLL, "setMomentum")
                If pfn <> IntPtr.Zero Then m_CSW_SetMomentum_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetMomentum_Double))
                pfn = GetProcAddress(m_hDLL, "setRightDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetRightDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetRightDirectionScale_Double))
                pfn = GetProcAddress(m_hDLL, "setSmallChangeRightDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetSmallChangeRightDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetSmallChangeRightDirectionScale_Double))
                pfn = GetProcAddress(m_hDLL, "setSmallChangeScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetSmallChangeScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetSmallChangeScale_Double))
                pfn = GetProcAddress(m_hDLL, "setSmallChangeWrongDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetSmallChangeWrongDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetSmallChangeWrongDirectionScale_Double))
                pfn = GetProcAddress(m_hDLL, "setStepSize")
                If pfn <> IntPtr.Zero Then m_CSW_SetStepSize_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetStepSize_Double))
                pfn = GetProcAddress(m_hDLL, "setWrongDirectionScale")
                If pfn <> IntPtr.Zero Then m_CSW_SetWrongDirectionScale_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetWrongDirectionScale_Double))

                ' Back-propagation tuning group: the cost, gradient, momentum and step-size
                ' getters, bumpStepSizes, and the scale, momentum, step-size and discount-rate
                ' setters.
                Dim existsExtendedBackProp As Boolean = _
                      (m_CSW_GetCurrentCost_Double IsNot Nothing AndAlso _
                       m_CSW_GetCurrentCrossValidationCost_Double IsNot Nothing AndAlso _
                       m_CSW_GetGradient_Double IsNot Nothing AndAlso _
                       m_CSW_GetMomentum_Double IsNot Nothing AndAlso _
                       m_CSW_GetStepSize_Double IsNot Nothing AndAlso _
                       m_CSW_BumpStepSizes_Double IsNot Nothing AndAlso _
                       m_CSW_SetDiscountRate_Double IsNot Nothing AndAlso _
                       m_CSW_SetLargeChangeRightDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetLargeChangeScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetLargeChangeWrongDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetMomentum_Double IsNot Nothing AndAlso _
                       m_CSW_SetRightDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetSmallChangeRightDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetSmallChangeScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetSmallChangeWrongDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetSmallChangeRightDirectionScale_Double IsNot Nothing AndAlso _
                       m_CSW_SetStepSize_Double IsNot Nothing AndAlso _
                       m_CSW_SetWrongDirectionScale_Double IsNot Nothing)

                pfn = GetProcAddress(m_hDLL, "setHiddenLayerBeta")
                If pfn <> IntPtr.Zero Then m_CSW_SetHiddenLayerBeta_Double = Marshal.GetDelegateForFunctionPointer(pfn, GetType(CSW_SetHiddenLayerBeta_Double))

                ' setHiddenLayerBeta forms a group of its own and affects the outcome only
                ' together with the back-propagation group.
                Dim existsHiddenLayerBeta As Boolean = (m_CSW_SetHiddenLayerBeta_Double IsNot Nothing)

                'now figure out what kind of core we have
                If existsGetResponse Then
                    ' The nested checks run from the most basic group outward, so the first
                    ' missing group decides the outcome and later groups are not consulted. Each
                    ' branch that changes m_NetworkType compares enum values and only lowers the
                    ' type.
                    If existsTrain Then
                        If existsExtendedGetSet Then
                            If existsExtendedBackProp AndAlso existsHiddenLayerBeta Then
                                'A Version 1.0 Learning Network whose Beta values can be changed.
                                'The network is a Learning network with no further restrictions.
                                'This describes the Infinity Learn Minimal network.
                                'no need to change either version or type, start at lowest possible combination
                            Else
                                ' Everything except the back-propagation-plus-beta combination is
                                ' present, so the type is capped at Learning; a type that is
                                ' already lower stays as it is.
                                If m_NetworkType > NetworkTypeEnum.Learning Then m_NetworkType = NetworkTypeEnum.Learning
                            End If
                        Else
                            ' Recall and training are present but at least one extended get/set
                            ' export is missing, so the version becomes Float_v1 and the type is
                            ' left as it was.
                            m_NetworkVersion = NetworkVersionEnum.Float_v1
                        End If
                    Else
                        ' The recall group is present without the full training group, so the type
                        ' is capped at Recall.
                        If m_NetworkType > NetworkTypeEnum.Recall Then m_NetworkType = NetworkTypeEnum.Recall
                    End If
                Else
                    ' Without the recall group the type drops to None, which makes this function
                    ' return False and leads the constructor to unload the library.
                    If m_NetworkType > NetworkTypeEnum.None Then m_NetworkType = NetworkTypeEnum.None
                End If

            End If
        Catch ex As Exception
            ' The error is only recorded here; m_NetworkType is not reset, so the value it held
            ' when the exception hit decides the return.
            m_NetworkError = NetworkErrorEnum.Internal_Error
        End Try
        ' Returns True exactly when some type other than None survived. Example: a library
        ' exporting the recall and training groups but not getInput keeps its type, gets version
        ' Float_v1, and returns True unless the base had already set None.
        Return (m_NetworkType <> NetworkTypeEnum.None)
    End Function

#End Region

#Region "Public Learning Functions"

    ''' <summary>
    ''' Every wrapper below follows one pattern. rc starts at -1, the native function runs only when
    ''' IsInitialized returns True and its delegate was mapped, and m_NetworkInstance is always
    ''' passed first. A skipped call therefore returns -1 with nothing reported, and rc also stays
    ''' -1 if the native call throws.
    ''' </summary>
    Public Overrides Function BumpStepSizes(ByVal percent As Double) As Integer
        'improves learning proficency when the weights have not changed over a number of epochs.
        Dim rc As Integer = -1

        ' AndAlso stops before the delegate test when IsInitialized returns False. The delegate
        ' test matters because calling a Nothing delegate would throw a NullReferenceException
        ' into the Catch.
        If IsInitialized() AndAlso m_CSW_BumpStepSizes_Double IsNot Nothing Then
            Try
                rc = m_CSW_BumpStepSizes_Double(m_NetworkInstance, percent)
                ' HandleReturnCode receives the current method so that its report names this
                ' wrapper. If HandleReturnCode itself throws, the native code is still returned,
                ' because rc was assigned first.
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                ' Exceptions from the delegate or from HandleReturnCode go to HandleException and
                ' are not rethrown here, so callers learn about failures only from the returned
                ' value.
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Returns a value instead of a code: cost is handed to the native function as its second
    ''' argument, and the native return code goes only to HandleReturnCode. From the return value
    ''' alone, a caller cannot tell a skipped call from a real cost of -1.
    ''' </summary>
    Public Overrides Function GetBestCost() As Double
        Dim cost As Double = -1
        If IsInitialized() AndAlso m_CSW_GetBestCost_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetBestCost_Double(m_NetworkInstance, cost), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return cost
    End Function

    ''' <summary>
    ''' costData is passed by reference straight to the native function, and no length check or
    ''' allocation happens in this wrapper.
    ''' </summary>
    Public Overrides Function GetCostData_Double(ByRef costData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetCostData_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetCostData_Double(m_NetworkInstance, costData)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Works like GetCostData_Double but calls getCrossValidationCostData. It needs only its own
    ''' export, not the whole extended get/set group.
    ''' </summary>
    Public Overrides Function GetCrossValidationCostData_Double(ByRef costData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetCrossValidationCostData_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetCrossValidationCostData_Double(m_NetworkInstance, costData)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Works like GetBestCost: the value comes back through the argument, and -1 is returned when
    ''' IsInitialized fails or getCurrentCost was not exported.
    ''' </summary>
    Public Overrides Function GetCurrentCost() As Double
        Dim cost As Double = -1
        If IsInitialized() AndAlso m_CSW_GetCurrentCost_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetCurrentCost_Double(m_NetworkInstance, cost), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return cost
    End Function

    ''' <summary>
    ''' Same shape as GetCurrentCost, bound to getCurrentCrossValidationCost.
    ''' </summary>
    Public Overrides Function GetCurrentCrossValidationCost() As Double
        Dim cost As Double = -1
        If IsInitialized() AndAlso m_CSW_GetCurrentCrossValidationCost_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetCurrentCrossValidationCost_Double(m_NetworkInstance, cost), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return cost
    End Function

    ''' <summary>
    ''' The two arrays are passed in this order, costDerivativeData and then gradientData; swapping
    ''' them in the call would change which array the native function receives in each position
    ''' without any error here.
    ''' </summary>
    Public Overrides Function GetGradient_Double(ByRef costDerivativeData As Double(), ByRef gradientData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetGradient_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetGradient_Double(m_NetworkInstance, costDerivativeData, gradientData)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' deltaThreshold is the only argument passed by value. inputData, desiredData and newInputData
    ''' are passed by reference and handed over unchanged, in that order.
    ''' </summary>
    Public Overrides Function GetInput_Double(ByRef inputData As Double(), ByRef desiredData As Double(), ByVal deltaThreshold As Double, ByRef newInputData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetInput_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetInput_Double(m_NetworkInstance, inputData, desiredData, deltaThreshold, newInputData)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The normalisation getters share one shape: a local starting at -1 is passed to the native
    ''' function, so -1 comes back whenever IsInitialized fails or the export was not found.
    ''' </summary>
    Public Overrides Function GetInputNormMax() As Double
        Dim inputNormMax As Double = -1
        If IsInitialized() AndAlso m_CSW_GetInputNormMax_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetInputNormMax_Double(m_NetworkInstance, inputNormMax), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return inputNormMax
    End Function

    ''' <summary>
    ''' Mirrors GetInputNormMax, but bound to getInputNormMin.
    ''' </summary>
    Public Overrides Function GetInputNormMin() As Double
        Dim inputNormMin As Double = -1
        If IsInitialized() AndAlso m_CSW_GetInputNormMin_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetInputNormMin_Double(m_NetworkInstance, inputNormMin), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return inputNormMin
    End Function

    ''' <summary>
    ''' momentumNumber selects which momentum value to read and is passed through unchecked; this
    ''' wrapper enforces no range on it.
    ''' </summary>
    Public Overrides Function GetMomentum(ByVal momentumNumber As Integer) As Double
        Dim momentumData As Double = -1
        If IsInitialized() AndAlso m_CSW_GetMomentum_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetMomentum_Double(m_NetworkInstance, momentumNumber, momentumData), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return momentumData
    End Function

    ''' <summary>
    ''' Same shape as the input norm getters, bound to getOutputNormMax.
    ''' </summary>
    Public Overrides Function GetOutputNormMax() As Double
        Dim outputNormMax As Double = -1
        If IsInitialized() AndAlso m_CSW_GetOutputNormMax_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetOutputNormMax_Double(m_NetworkInstance, outputNormMax), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return outputNormMax
    End Function

    ''' <summary>
    ''' Bound to getOutputNormMin; otherwise identical to GetOutputNormMax.
    ''' </summary>
    Public Overrides Function GetOutputNormMin() As Double
        Dim outputNormMin As Double = -1
        If IsInitialized() AndAlso m_CSW_GetOutputNormMin_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetOutputNormMin_Double(m_NetworkInstance, outputNormMin), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return outputNormMin
    End Function

    ''' <summary>
    ''' inputData is passed by value and outputData by reference. exemplars is forwarded as given,
    ''' with no check against the length of either array.
    ''' </summary>
    Public Overrides Function GetResponse_Double(ByVal exemplars As Integer, ByVal inputData As Double(), ByRef outputData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetResponse_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetResponse_Double(m_NetworkInstance, exemplars, inputData, outputData)
                ' This wrapper reports under a fixed string rather than the MethodBase used
                ' elsewhere, so renaming the method does not change the label HandleReturnCode
                ' sees.
                HandleReturnCode(rc, "CSWNetwork_Double.GetResponse_Double")
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Calls the getSensitivityByVal export, not getSensitivity. A library that exports only
    ''' getSensitivity therefore passes the recall check in MapFunctions but gets -1 from this
    ''' wrapper.
    ''' </summary>
    Public Overrides Function GetSensitivity_Double(ByVal exemplars As Integer, ByVal inputData As Double(), ByRef sensitivityData As Double(), ByVal dither As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_GetSensitivityByVal_Double IsNot Nothing Then
            Try
                rc = m_CSW_GetSensitivityByVal_Double(m_NetworkInstance, exemplars, inputData, sensitivityData, dither)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' stepSizeNumber picks which step size to read and, like momentumNumber, is passed through
    ''' unchecked.
    ''' </summary>
    Public Overrides Function GetStepSize(ByVal stepSizeNumber As Integer) As Double
        Dim stepSize As Double = -1
        If IsInitialized() AndAlso m_CSW_GetStepSize_Double IsNot Nothing Then
            Try
                HandleReturnCode(m_CSW_GetStepSize_Double(m_NetworkInstance, stepSizeNumber, stepSize), MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return stepSize
    End Function

    ''' <summary>
    ''' The setters from here on return the native code rather than a value, and return -1 when the
    ''' call is skipped.
    ''' </summary>
    Public Overrides Function SetBestCost(ByVal bestCost As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetBestCost_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetBestCost_Double(m_NetworkInstance, bestCost)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' discountRate is forwarded unchanged, with no range check here.
    ''' </summary>
    Public Overrides Function SetDiscountRate(ByVal discountRate As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetDiscountRate_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetDiscountRate_Double(m_NetworkInstance, discountRate)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' layerNumber and beta are passed through unchecked. This delegate is mapped on its own, so it
    ''' works even when the back-propagation group is incomplete.
    ''' </summary>
    Public Overrides Function SetHiddenLayerBeta(ByVal layerNumber As Integer, ByVal beta As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetHiddenLayerBeta_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetHiddenLayerBeta_Double(m_NetworkInstance, layerNumber, beta)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The four norm setters need only their own export each, even though MapFunctions judges them
    ''' as part of the extended get/set group.
    ''' </summary>
    Public Overrides Function SetInputNormMax(ByVal inputNormMax As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetInputNormMax_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetInputNormMax_Double(m_NetworkInstance, inputNormMax)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetInputNormMin(ByVal inputNormMin As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetInputNormMin_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetInputNormMin_Double(m_NetworkInstance, inputNormMin)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' The six right, wrong, large-change and small-change scale setters differ only in which
    ''' export they call, and each forwards its value without validation.
    ''' </summary>
    Public Overrides Function SetLargeChangeRightDirectionScale(ByVal largeChangeRightDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetLargeChangeRightDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetLargeChangeRightDirectionScale_Double(m_NetworkInstance, largeChangeRightDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetLargeChangeScale(ByVal largeChangeScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetLargeChangeScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetLargeChangeScale_Double(m_NetworkInstance, largeChangeScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetLargeChangeWrongDirectionScale(ByVal largeChangeWrongDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetLargeChangeWrongDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetLargeChangeWrongDirectionScale_Double(m_NetworkInstance, largeChangeWrongDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' momentumNumber and momentum go to the native function in that order, matching GetMomentum's
    ''' use of the number as the first argument after the instance.
    ''' </summary>
    Public Overrides Function SetMomentum(ByVal momentumNumber As Integer, ByVal momentum As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetMomentum_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetMomentum_Double(m_NetworkInstance, momentumNumber, momentum)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetOutputNormMax(ByVal OutputNormMax As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetOutputNormMax_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetOutputNormMax_Double(m_NetworkInstance, OutputNormMax)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetOutputNormMin(ByVal OutputNormMin As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetOutputNormMin_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetOutputNormMin_Double(m_NetworkInstance, OutputNormMin)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Bound to setRightDirectionScale; a library missing this export makes the call return -1
    ''' without reporting anything.
    ''' </summary>
    Public Overrides Function SetRightDirectionScale(ByVal rightDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetRightDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetRightDirectionScale_Double(m_NetworkInstance, rightDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeRightDirectionScale(ByVal SmallChangeRightDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetSmallChangeRightDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetSmallChangeRightDirectionScale_Double(m_NetworkInstance, SmallChangeRightDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeScale(ByVal SmallChangeScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetSmallChangeScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetSmallChangeScale_Double(m_NetworkInstance, SmallChangeScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetSmallChangeWrongDirectionScale(ByVal SmallChangeWrongDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetSmallChangeWrongDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetSmallChangeWrongDirectionScale_Double(m_NetworkInstance, SmallChangeWrongDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' stepSizeNumber comes before the value, the same order SetMomentum uses.
    ''' </summary>
    Public Overrides Function SetStepSize(ByVal stepSizeNumber As Integer, ByVal stepSize As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetStepSize_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetStepSize_Double(m_NetworkInstance, stepSizeNumber, stepSize)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    Public Overrides Function SetWrongDirectionScale(ByVal WrongDirectionScale As Double) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_SetWrongDirectionScale_Double IsNot Nothing Then
            Try
                rc = m_CSW_SetWrongDirectionScale_Double(m_NetworkInstance, WrongDirectionScale)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Training without cross-validation uses the same native train export as the overload below.
    ''' </summary>
    Public Overrides Function Train_Double(ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData As Double(), ByVal desiredData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_Train_Double IsNot Nothing Then
            Try
                ' A one-element array is passed for both cross-validation arrays, together with a
                ' cross-validation count of 0, so Nothing never reaches the native function; the
                ' same array instance goes in twice.
                Dim ignored() As Double = New Double(0) {}    ' ignored cost data
                rc = m_CSW_Train_Double(m_NetworkInstance, epochs, exemplars, inputData, desiredData, 0, ignored, ignored)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

    ''' <summary>
    ''' Passes the cross-validation count and arrays through unchanged. As with exemplars, no
    ''' lengths are checked against the arrays before the native call.
    ''' </summary>
    Public Overrides Function Train_Double(ByVal epochs As Integer, ByVal exemplars As Integer, ByVal inputData As Double(), ByVal desiredData As Double(), _
                                           ByVal cvExemplars As Integer, ByVal cvInputData As Double(), ByVal cvDesiredData As Double()) As Integer
        Dim rc As Integer = -1
        If IsInitialized() AndAlso m_CSW_Train_Double IsNot Nothing Then
            Try
                rc = m_CSW_Train_Double(m_NetworkInstance, epochs, exemplars, inputData, desiredData, cvExemplars, cvInputData, cvDesiredData)
                HandleReturnCode(rc, MethodInfo.GetCurrentMethod)
            Catch ex As Exception
                HandleException(ex, MethodInfo.GetCurrentMethod)
            End Try
        End If
        Return rc
    End Function

#End Region

End Class
