''' <summary>
''' Enumerations shared by clsNDLicensing and its callers.
''' </summary>
Public Class clsNDLicensing_Enums

    ''' <summary>
    ''' The products this program licenses. The values are those of the licence web service's own
    ''' product list (WelbeRa.RalmeLio), which spells the deployment product Infinity_Deployment,
    ''' so a value converts directly for the service calls.
    ''' </summary>
    Public Enum RalmeLio
        Accelerator = WelbeRa.RalmeLio.Accelerator
        Infinity = WelbeRa.RalmeLio.Infinity
        InfinityDeploy = WelbeRa.RalmeLio.Infinity_Deployment
    End Enum

    ''' <summary>
    ''' Licence level of a product on this computer. Callers compare the values as numbers:
    ''' Level1 and above is a purchased activation, Evaluation is below Level1, a drop below
    ''' Evaluation means the licence is no longer held, and Invalid, ServerNotAvailable and
    ''' OutsideOfMaintenance are the errors below -2. Evaluation is 0, the default of an unset
    ''' variable, so every level must be assigned explicitly.
    ''' </summary>
    Public Enum NDProductLevel
        Invalid = -5
        ServerNotAvailable = -4
        OutsideOfMaintenance = -3
        EvaluationExpired = -2
        Unset = -1
        Evaluation = 0
        Level1 = 1
        Level2 = 2
        Level3 = 3
    End Enum

End Class
