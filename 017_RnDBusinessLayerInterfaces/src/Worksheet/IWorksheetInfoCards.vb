' Reads the info cards of a worksheet, fully or lazily, together with the fields of each card, and
' saves lists of cards and lists of fields.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Worksheet
    Public Interface IWorksheetInfoCards

        Function GetAll(ByVal aWorksheetID As Decimal?) As IQueryable(Of InfoCardFullDTO)
        ''' <summary>
        ''' Takes the new and old card lists, the parent id and the parent object itself, which must
        ''' implement IHasInfoCards.
        ''' </summary>
        Sub UpdateInfoCards(ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aParentId As Decimal?, ByVal aParent As Model.Interfaces.IHasInfoCards)
        Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aWorksheetId As Decimal) As IEnumerable(Of InfoFieldDTO)
        ''' <summary>
        ''' Handles the fields of one card, found by card id, node and parent worksheet id, and
        ''' returns a list of InfoFieldDTO.
        ''' </summary>
        Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aParentId As Decimal) As List(Of InfoFieldDTO)
        Function GetLazy(ByVal aWorksheetID As Decimal?) As IQueryable(Of InfoCardFullDTO)


    End Interface
End Namespace
