' The licence gate: with the refusing licence server nothing is activated, so the engine's
' start stops at the registration dialog.
Public Class LicenceGateTests

    <Fact>
    Public Sub RefusingServerLeavesTheProductUnactivated()
        Dim licensing As New clsNDLicensing(False)
        Assert.True(licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", 0) < clsNDLicensing_Enums.NDProductLevel.Level1)
    End Sub

End Class
