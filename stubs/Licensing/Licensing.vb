' STAND-IN for com.softwarekey.Client.Licensing.LicenseError of the SoftwareKey Protection PLUS
' .NET SDK, which no registry serves.

Namespace com.softwarekey.Client.Licensing

    Public Class LicenseError
        Public Enum ErrorCategoryConstants
            General_Success = 0
        End Enum

        Private ReadOnly m_ErrorCategory As ErrorCategoryConstants

        Public Sub New(ByVal errorCategory As ErrorCategoryConstants)
            m_ErrorCategory = errorCategory
        End Sub

        Public ReadOnly Property ErrorCategory() As ErrorCategoryConstants
            Get
                Return m_ErrorCategory
            End Get
        End Property
    End Class

End Namespace
