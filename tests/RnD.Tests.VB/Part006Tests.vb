Imports RnD.API
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports Siemens.OpcenterLorriVioLibrary.ExtendedAPI
Imports Xunit

Public Class Part006Tests

    ''' <summary>
    ''' The extended API is built over the business object factory it reads from the advanced API's
    ''' private field; an advanced API that holds none is refused.
    ''' </summary>
    <Fact>
    Public Sub ExtendedCustomFunctionTakesTheFactoryOfItsAdvancedApi()
        Dim lFactory As New BusinessObjectFactory(CType(Nothing, ISession(Of RnDConnection)))
        Assert.IsType(Of ExtendedAPI)(New ExtendedCustomFunction(New AdvancedAPI(lFactory)).API)
        Dim lError = Assert.Throws(Of ArgumentException)(Function() New ExtendedCustomFunction(New AdvancedAPI(Nothing)))
        Assert.Equal("Object factory not correctly initialized! Could not initialize API!", lError.Message)
    End Sub

End Class
