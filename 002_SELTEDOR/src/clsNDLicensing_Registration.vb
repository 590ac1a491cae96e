''' <summary>
''' The user's registration details as kept by clsNDLicensing. ServerPassword is the password
''' (access code) the licence server issued for Email.
''' </summary>
Public Class clsNDLicensing_Registration
    Public Property FirstName As String = ""
    Public Property LastName As String = ""
    Public Property Company As String = ""
    Public Property Email As String = ""
    Public Property Telephone As String = ""
    Public Property Country As String = ""
    Public Property Allow_Emails As Boolean = False
    Public Property ServerPassword As String = ""
End Class
