''' <summary>
''' Holds a server's text ID and name, and Status copies them into a StatusStructure, converting the
''' ID with CInt, which throws if the text isn't numeric.
''' </summary>
Public Class clsDPServerDefinition

    Public m_ServerID As String
    Public m_ServerName As String

    Public Structure StatusStructure
		Public m_ServerID As Integer
		Public m_ServerName As String

		Public ReadOnly Property ID() As Int64
			Get
				Return m_ServerID
			End Get
		End Property
		Public ReadOnly Property Name() As String
			Get
				Return m_ServerName
			End Get
		End Property
	End Structure
    Public Function Status() As StatusStructure
        Status.m_ServerID = CInt(m_ServerID)
        Status.m_ServerName = m_ServerName
    End Function
End Class
