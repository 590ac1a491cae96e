' Exposes an input-selection object to VB 6 callers by holding one inner selection instance and
' forwarding each call to it. Data arrives as flat Double arrays laid out record by record. It is
' copied into new arrays with the same layout and passed on through the second constructor or
' SetDataSet. Results come back as plain Integers and Integer arrays, matching the blittable
' interface VB 6 needs. With the parameterless constructor, data reaches the inner instance only
' through SetDataSet.
Option Explicit On 

Imports SELTEDOR.SupportingElements
Imports SELTEDOR.Utility

Namespace JALDATIX.DimensionReduction
	''' <summary>
	''' Wrapper on clsJALDATIXInputSelection class designed to be accessed from VB 6 programs
	''' </summary>
	''' <remarks></remarks>
	Public Class clsJALDATIXInputSelectionWrapper
		''' <summary>
		''' The inner selection instance, created in both constructors; every public member, Dispose
		''' included, delegates to it.
		''' </summary>
		Private m_InputSelection As SELTEDOR.DimensionReduction.clsJALDATIXInputSelection

		''' <summary>
		''' Forwards disposal to the inner instance, the only resource the wrapper holds.
		''' </summary>
		Public Sub Dispose()
			m_InputSelection.Dispose()
		End Sub

		Public Sub New()

			m_InputSelection = New SELTEDOR.DimensionReduction.clsJALDATIXInputSelection()

		End Sub

		''' <summary>
		''' Record i occupies inputArray positions i*numberOfInputs to
		''' i*numberOfInputs+numberOfInputs-1, and desiredOutputArray positions from
		''' i*numberOfClasses in the same way. With 3 inputs, input 1 of record 2 sits at index 7.
		''' Both arrays must hold at least numberOfRecords times those counts, or the copy throws
		''' IndexOutOfRangeException. The caller's arrays are only read.
		''' </summary>
		Public Sub New(ByRef inputArray() As Double, ByRef desiredOutputArray() As Double, ByVal numberOfInputs As Integer, ByVal numberOfRecords As Integer, ByVal numberOfClasses As Integer)

			' Convert 1-D inputArray & desiredOuputArray to 2-D input & output Datasets
			Dim i, j As Integer

			' With zero records the upper bound is -1, which in VB gives an empty array rather
			' than an error.
			Dim inputV() As Double = New Double((numberOfRecords * numberOfInputs) - 1) {}
			Dim outputV() As Double = New Double((numberOfRecords * numberOfClasses) - 1) {}

			For i = 0 To (numberOfRecords - 1)
				For j = 0 To (numberOfInputs - 1)
					inputV(i * numberOfInputs + j) = inputArray(i * numberOfInputs + j)
				Next j

				For j = 0 To (numberOfClasses - 1)
					outputV(i * numberOfClasses + j) = desiredOutputArray(i * numberOfClasses + j)
				Next j
			Next i

			m_InputSelection = New SELTEDOR.DimensionReduction.clsJALDATIXInputSelection(inputV, outputV, numberOfInputs, numberOfRecords, numberOfClasses)

			' m_Dataset is a complete replica of inputV & outputV, they can be freed now.
			inputV = Nothing
			outputV = Nothing

		End Sub

		Public Function SelectInputSet() As Integer
			Return m_InputSelection.SelectInputSet()
		End Function

		Public Function GetObjectiveType() As Integer
			Return m_InputSelection.GetObjectiveType()
		End Function

		Public Sub SetObjectiveType(ByVal objType As ObjectiveType)
			m_InputSelection.SetObjectiveType(objType)
		End Sub

		Public Function GetProblemType() As Integer
			Return m_InputSelection.GetProblemType()
		End Function

		Public Sub SetProblemType(ByVal probType As ProblemType)
			m_InputSelection.SetProblemType(probType)
		End Sub

		Public Function GetPerformanceBase() As Integer
			Return m_InputSelection.GetPerformanceBase()
		End Function

		Public Sub SetPerformanceBase(ByVal pBase As DataSetType)
			m_InputSelection.SetPerformanceBase(pBase)
		End Sub

		Public Function GetSearchType() As Integer
			Return m_InputSelection.GetSearchType()
		End Function

		Public Sub SetSearchType(ByVal searchType As SearchAlgorithmType)
			m_InputSelection.SetSearchType(searchType)
		End Sub

		Public Function GetStopCriteria() As Integer
			Return m_InputSelection.GetStopCriteria()
		End Function

		Public Sub SetStopCriteria(ByVal stopType As StopCriteriaType)
			m_InputSelection.SetStopCriteria(stopType)
		End Sub

		''' <summary>
		''' Each Double in the returned vector goes through CInt, which rounds to the nearest
		''' integer (halves to even), so indexes held as whole-number Doubles pass through
		''' unchanged. An empty vector gives an empty array.
		''' </summary>
		Public Function GetChosenInputs() As Integer()

			Dim i As Integer = 0
			Dim inputs() As Integer
			Dim chosenInputs As SELTEDOR.clsJALDATIXVector

			chosenInputs = m_InputSelection.GetChosenInputs()

			Dim temp As Integer = chosenInputs.Count()

			inputs = New Integer(temp - 1) {}

			' Convert vector of double into array of integers
			' NOTE: THIS IS DONE THIS WAY BECAUSE VB 6 REQUIRES THE PUBLIC INTERFACE TO BE BLITTABLE
			For i = 0 To (temp - 1)
				inputs(i) = CInt(chosenInputs(i))
			Next i

			Return inputs

		End Function

		Public Sub AddAttributeDefinition(ByVal iNumberOfLags As Integer, ByVal iNumberOfIntervals As Integer, ByVal bIsAnalog As Boolean, ByVal dType As DiscretizationType)
			m_InputSelection.AddAttributeDefinition(iNumberOfLags, iNumberOfIntervals, bIsAnalog, dType)
		End Sub

		Public Function Attributes(ByVal index As Integer) As SELTEDOR.DimensionReduction.AttributeDefinition
			Return m_InputSelection.Attributes(index)
		End Function

		''' <summary>
		''' Uses the same flat layout, size rules and copy as the second constructor, but replaces
		''' the data on the existing inner instance and passes its error code back unchanged.
		''' </summary>
		Public Function SetDataSet(ByRef inputArray() As Double, ByRef desiredOutputArray() As Double, ByVal numberOfInputs As Integer, ByVal numberOfRecords As Integer, ByVal numberOfClasses As Integer) As Integer

			' Convert 1-D inputArray & desiredOuputArray to 2-D input & output Datasets
			Dim i, j As Integer

			Dim inputV() As Double = New Double((numberOfRecords * numberOfInputs) - 1) {}
			Dim outputV() As Double = New Double((numberOfRecords * numberOfClasses) - 1) {}

			For i = 0 To (numberOfRecords - 1)
				For j = 0 To (numberOfInputs - 1)
					inputV(i * numberOfInputs + j) = inputArray(i * numberOfInputs + j)
				Next j

				For j = 0 To (numberOfClasses - 1)
					outputV(i * numberOfClasses + j) = desiredOutputArray(i * numberOfClasses + j)
				Next j
			Next i

			Dim iError As Integer = m_InputSelection.SetDataSet(inputV, outputV, numberOfInputs, numberOfRecords, _
																numberOfClasses)

			' m_Dataset is a complete replica of inputV & outputV, they can be freed now.
			inputV = Nothing
			outputV = Nothing

			Return iError

		End Function

		''' <summary>
		''' Passes the three portions and the randomize flag straight through and returns the inner
		''' result code; nothing here checks that the portions add up to 1.
		''' </summary>
		Public Function SetDataSetTag(ByVal dblTrainPortion As Double, ByVal dblCVPortion As Double, ByVal dblTestPortion As Double, ByVal bRandomize As Boolean) As Integer

			Return m_InputSelection.SetDataSetTag(dblTrainPortion, dblCVPortion, dblTestPortion, bRandomize)

		End Function

	End Class

End Namespace
