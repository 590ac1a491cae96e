''' <summary>
''' Holds pi to double precision as a single named constant.
''' </summary>
Friend Class DefineConstants
    Public Const PI As Double = 3.141592653589793
End Class
