Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Belmebex.Specifications
''' <summary>
''' Defines the methods used for performing data operations on the SpecificationInfoCard domain model.
''' </summary>
Public Interface ISpecificationInfoCards

    ''' <summary>
    ''' Get specification infocards by specification id and version
    ''' </summary>
    ''' <param name="SpecId"></param>
    ''' <param name="aSpecVersion"></param>
    ''' <returns></returns>
    Function GetAll(SpecId As Nullable(Of Decimal),
                    aSpecVersion As Nullable(Of Decimal),
                    Optional aFetchValueList As Boolean = True) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' Lazy counterpart of GetAll for one specification version. Both keys are nullable, as in
    ''' GetAll, but this method has no aFetchValueList switch.
    ''' </summary>
    Function GetLazy(aSpecId As Nullable(Of Decimal), aVersion As Nullable(Of Decimal)) As IQueryable(Of InfoCardFullDTO)

    ''' <summary>
    ''' Update specification infocards.
    ''' </summary>
    ''' <param name="aNewInfoCardDTOs">The new infocard state.</param>
    ''' <param name="aOldInfoCardDTOs">The old infocard state.</param>
    ''' <remarks></remarks>
    Sub UpdateInfoCards(
          ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO),
          ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO),
          ByVal aParentId As Decimal?,
          ByVal aParent As IHasInfoCards)

    ''' <summary>
    ''' aSpecVersion defaults to 0, so a call that omits it passes 0 as the version. Pass the
    ''' version explicitly whenever a specific one is meant. UpdateInfoFields uses the same 0
    ''' default for aParentVersion.
    ''' </summary>
    Function GetInfoFieldsOfInfoCard(aInfoCardId As Decimal, aInfoCardNode As Decimal, aSpecId As Decimal, Optional aSpecVersion As Decimal = 0) As IEnumerable(Of InfoFieldDTO)

    ''' <summary>
    ''' Takes all the infofields in aInfoFields (all Dtos from infocard)
    ''' if the parent id is different among the dtos, they are updated together, otherwise they are updated on child level
    ''' </summary>
    ''' <param name="aInfoFields"></param>
    ''' <param name="aInfoCardId"></param>
    ''' <param name="aInfoCardNode"></param>
    ''' <param name="aParentId"></param>
    ''' <param name="aParentVersion"></param>
    Function UpdateInfoFields(aInfoFields As List(Of InfoFieldDTO), aInfoCardId As Decimal, aInfoCardNode As Decimal, aParentId As Decimal, Optional aParentVersion As Decimal = 0) As List(Of InfoFieldDTO)

    Function CreateMatchingInfoCards(aOriginalInfoCards As List(Of InfoCardFullDTO), aComparedInfoCards As List(Of InfoCardFullDTO)) As List(Of SpecificationInfoCardCompare)
    Function CompareInfoCardPair(aInfoCardsToCompare As SpecificationInfoCardCompare) As Boolean

End Interface

End Namespace
