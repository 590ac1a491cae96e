' STAND-IN for the Protection PLUS 4 compatibility web form calls of the SoftwareKey .NET SDK
' (com.softwarekey.Client.Compatibility.ProtectionPLUS4), which no registry serves. None posts
' anything.

Imports com.softwarekey.Client.Utils

Namespace com.softwarekey.Client.Compatibility.ProtectionPLUS4

    Public Class GetLicenseStatus
        Inherits WebFormCall
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

    Public Class GetRegData
        Inherits WebFormCall
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

    Public Class GetTcData
        Inherits WebFormCall
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

    Public Class PostEvalData
        Inherits WebFormCall
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

    Public Class PostRegData
        Inherits WebFormCall
        Public Sub New(ByVal url As String)
            MyBase.New(url)
        End Sub
    End Class

End Namespace
