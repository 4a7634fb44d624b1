' Declares the documents of a sample parameter: adding and assigning one, removing one, and
' listing them along a path of sample, parameter group and parameter with their node numbers.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleParameterDocuments

    Function AddAndAssignDocument(ByVal aDocument As ParameterDocumentDTO) As ParameterDocumentDTO

    Sub RemoveDocument(ByVal aDocument As ParameterDocumentDTO)

    Function GetDocuments(ByVal aSample As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?) As List(Of ParameterDocumentDTO)

  End Interface

End Namespace
