' Declares reading the competences of a method at a given version.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleMethodCompetences

    Function GetAll(ByVal aMethodId As Decimal?, ByVal aMethodVersion As Decimal?) As IEnumerable(Of CompetenceHeaderDTO)

  End Interface

End Namespace
