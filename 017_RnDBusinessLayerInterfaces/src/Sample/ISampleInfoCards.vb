' Declares the sample info-card services: loading a sample's cards completely or lazily, saving
' the card set against its earlier state, checking required comments, and reading or saving the
' fields of one card, addressed by card id and node number.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Sample

  Public Interface ISampleInfoCards

    Function GetAll(ByVal aSampleID As Decimal?) As IQueryable(Of InfoCardFullDTO)

    Function GetLazy(ByVal aSampleID As Decimal?) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' The parent is passed both as an id and as an IHasInfoCards object.
    ''' </summary>
    Sub UpdateInfoCards(ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aParentId As Decimal?, ByVal aParent As IHasInfoCards)

    Sub CheckCommentRequired(ByVal aInfoCards As List(Of InfoCardFullDTO), ByVal aParentId As Decimal?)

    Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aSampleId As Decimal) As IEnumerable(Of InfoFieldDTO)

    Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aParentId As Decimal) As List(Of InfoFieldDTO)

    'RQ24448 - Rename CHEM_ID in Spec_Selection
    Sub TrySetSpreadSheet(ByVal aInfoField As InfoFieldDTO)

  End Interface

End Namespace
