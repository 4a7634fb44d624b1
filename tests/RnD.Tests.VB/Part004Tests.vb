Imports Moq
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports Xunit

Public Class Part004Tests

    <Fact>
    Public Sub TheBusinessLayerResolvesTheEnquiryFactoryItsBindingFileNames()
        Dim lSession As New Mock(Of ISession(Of RnDConnection))

        ' The mocked session is loose, so its members return Moq defaults. Building the factory
        ' and its SCC part must get by with those defaults.
        Dim lFactory = New BusinessObjectFactory(lSession.Object).SCC

        Assert.IsType(Of RnD.SCC.EF.SCCBusinessObjectFactory)(lFactory)
        Assert.IsType(Of RnD.SCC.EF.Enquiry)(lFactory.Enquiry)
    End Sub

End Class
