' J2/J3 and the statements of the data jobs, through the program's own database functions on the
' SQL Server stand-in (issues 9 and 10). Each test starts behind the licence gate (BehindTheGate).
Public Class DatabaseTests

    <Fact>
    Public Sub StartVerifiesTheDatabase()
        BehindTheGate.Open()
        Assert.NotNull(g_DBAccess)
    End Sub

End Class
