''' <summary>
''' Declares a class visible only within its assembly; this declaration adds no members.
''' </summary>
Friend Class frmDPModifyAction

End Class
