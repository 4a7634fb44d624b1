' Reads the regulations of a synonym and saves an edited list against the previous one; the save
' takes a nullable synonym id.
Imports System.ServiceModel
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Public Interface ISynonymRegulations

    Function GetRegulations(aSynonymId As Decimal) As IEnumerable(Of RegulationDTO)

    Sub UpdateRegulations(aNewRegulations As List(Of RegulationDTO), aOldRegulations As List(Of RegulationDTO), aSynonymId As Decimal?)

End Interface
