Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Plate

    ''' <summary>
    ''' Info cards of a plate. GetAll and GetLazy return IQueryable, so filters the caller adds are
    ''' composed before execution.
    ''' </summary>
    Public Interface IPlateInfoCards
        ''' <summary>
        ''' Full load. GetLazy is the variant that skips documents of info fields.
        ''' </summary>
        Function GetAll(ByVal aPlateID As Decimal?) As IQueryable(Of InfoCardFullDTO)
        ''' <summary>
        ''' Takes the parent both as an id and as an IHasInfoCards object, next to the new and old
        ''' card lists.
        ''' </summary>
        Sub UpdateInfoCards(ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO),
                            ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO),
                            ByVal aParentId As Decimal?,
                            ByVal aParent As IHasInfoCards)
        ''' <summary>
        ''' Gets the infofields of InfoCard for Plate by plate id and info card node
        ''' </summary>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoCardNode"></param>
        ''' <param name="aPlateId"></param>
        ''' <returns></returns>
        ''' <remarks>Returns empty collection instead of throwing exception when either info card or plate doesn't exist in DB</remarks>
        Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aPlateId As Decimal) As IEnumerable(Of InfoFieldDTO)

        ''' <summary>
        ''' Updates infofields of Plate by info card id and info card node
        ''' </summary>
        ''' <param name="aInfoCardId"></param>
        ''' <param name="aInfoFields"></param>
        ''' <param name="aInfoCardNode"></param>
        ''' <param name="aParentId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO),
                                  ByVal aInfoCardId As Decimal,
                                  ByVal aInfoCardNode As Decimal,
                                  ByVal aParentId As Decimal) As List(Of InfoFieldDTO)
        ''' <summary>
        ''' Gets all plate information cards.
        ''' </summary>
        ''' <returns>An queryalbe of plate information card dtos.</returns>
        ''' <remarks>This method does not load documents for infa fields.</remarks>
        Function GetLazy(ByVal aPlateID As Decimal?) As IQueryable(Of InfoCardFullDTO)

    End Interface


    ''' <summary>
    ''' Info fields of one plate info card, addressed by plate id, info card id and node number.
    ''' </summary>
    Public Interface IPlateInfoField

        ''' <summary>
        ''' Gets only the new and old field lists. No plate, card or node keys are passed.
        ''' </summary>
        Sub UpdateInfoFields(ByVal aNewInfoFields As IEnumerable(Of InfoFieldDTO), ByVal aOldInfoFields As IEnumerable(Of InfoFieldDTO))

        ''' <summary>
        ''' Gets all info fields of an InfoCard for a particular plate id.
        ''' </summary>
        ''' <param name="aPlateId">The plate id.</param>
        ''' <param name="aInfoCard">The info card id.</param>
        ''' <param name="aInfoCardNodeNumber">The ifno card node number.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLazy(ByVal aPlateId As Decimal, ByVal aInfoCard As Decimal,
                         ByVal aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

        ''' <summary>
        ''' Updates documents of field.
        ''' </summary>
        ''' <param name="aNewInfoFieldDto"></param>
        ''' <param name="aOldInfoFieldDto"></param>
        ''' <remarks></remarks>
        Sub UpdateInfoFieldDocuments(ByVal aNewInfoFieldDto As InfoFieldDTO, ByVal aOldInfoFieldDto As InfoFieldDTO)

    End Interface
End Namespace
