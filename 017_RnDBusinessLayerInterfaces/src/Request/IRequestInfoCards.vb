' Declares the request info-card services: card headers, a request's cards loaded lazily or in
' full, and reading or saving the fields of one card. A card is addressed by card id plus node
' number, so both travel with every field call.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Request

  ''' <summary>
  ''' Interface that defines all services concerning request infocards.
  ''' </summary>
  Public Interface IRequestInfoCards

    Function GetHeaders() As IQueryable(Of InfoCardHeaderDTO)

    Function GetLazy(ByVal aRequestId As Decimal?) As IQueryable(Of InfoCardFullDTO)

    Function GetAll(ByVal aRequestId As Decimal?) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' The new and old card lists are passed side by side, and the parent is given both as an id
    ''' and as an IHasInfoCards object.
    ''' </summary>
    Sub UpdateInfoCards(ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aParentId As Decimal?, ByVal aParent As IHasInfoCards)

    Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aRequestId As Decimal) As IEnumerable(Of InfoFieldDTO)

    Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aParentId As Decimal) As List(Of InfoFieldDTO)

    'RQ24448 - Rename CHEM_ID in Spec_Selection
    Sub TrySetSpreadSheet(ByVal aInfoField As InfoFieldDTO)

  End Interface

End Namespace
