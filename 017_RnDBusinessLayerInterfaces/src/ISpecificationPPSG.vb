Imports RnD.Model.EF
''' <summary>
''' Each value is a nullable Double, so a parameter can be passed with Nothing.
''' </summary>
Public Interface ISpecificationPPSG

    ''' <summary>
    ''' aParams: Define aParameter.ID, aValue 
    ''' </summary>
    Sub SaveToSpecificationParameter(aRow As RndvSpIiPpsgRow, aParams As List(Of KeyValuePair(Of String, Double?)))

End Interface
