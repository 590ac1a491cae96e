''' <summary>
''' Holds a shared Double constant for pi, usable without an instance.
''' </summary>
Friend NotInheritable Class DefineConstants
	Public Const PI As Double = 3.1415926535897931
End Class
