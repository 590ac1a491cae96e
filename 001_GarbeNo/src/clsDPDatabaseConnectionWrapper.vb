''' <summary>
''' The type of the optional connection parameter of the production classes. GarbeNo works
''' without a database, so the parameter is always Nothing here; SELTEDOR has the full class.
''' </summary>
Public Class clsDPDatabaseConnectionWrapper
End Class
