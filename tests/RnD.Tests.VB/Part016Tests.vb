Imports System.ServiceModel
Imports RnD.BusinessLayer.EF.Licensing
Imports RnD.Common.Exceptions
Imports Xunit

<Collection("LicenseServer")>
Public Class Part016Tests

    ''' <summary>
    ''' The licence check a session makes first: the licence server (here the refusing stand-in,
    ''' hosted in the test at the address App.config's client endpoint names) grants no server
    ''' licence, so the grant fails with the business error.
    ''' </summary>
    <Fact>
    Public Sub TryGrant_WhenTheLicenseServerGrantsNothing_IsRefused()
        Using lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
            lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
            lHost.Open()
            Dim lError = Assert.Throws(Of BusinessException)(Sub() LicenseManager.TryGrant("TestDb", "WSDualHttpBinding_IServerLicenseChecker"))
            Assert.Equal("No server license is available!", lError.Message)
        End Using
    End Sub

End Class
