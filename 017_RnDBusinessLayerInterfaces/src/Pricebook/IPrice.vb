Imports RnD.BusinessLayer.Interfaces.Model

Namespace Pricebook
    ''' <summary>
    ''' GetPriceableObjectId returns a nullable Decimal, so a lookup by type and short description
    ''' can yield no id.
    ''' </summary>
    Public Interface IPrice
        ''' <summary>
        ''' Returns full information about specific price.
        ''' </summary>
        ''' <param name="aPriceId">Unique ID of the price to be returned.</param>
        ''' <param name="aGetForCreatingNewVersion">If false the versions will not be ordered and the scroll will return first version. If true versions will ordered by number descending and scroll will return last version.</param>
        ''' <returns>Price information.</returns>
        ''' <remarks></remarks>

        Function GetFull(ByVal aPriceId As Decimal, ByVal aGetForCreatingNewVersion As Boolean) As PriceFullDTO

        ''' <summary>
        ''' Returns header information about specific price.
        ''' </summary>
        ''' <param name="aPriceId">Unique ID of the price to be returned.</param>
        ''' <returns>Price header.</returns>
        ''' <remarks></remarks>

        Function GetHeader(ByVal aPriceId As Decimal) As PriceHeaderDTO

        ''' <summary>
        ''' Create new price and return it's full information.
        ''' </summary>
        ''' <returns>Price full information.</returns>
        ''' <remarks></remarks>

        Function CreatePrice() As PriceFullDTO

        ''' <summary>
        ''' Update specific price - validate new values, update fields' values, post changes to database.
        ''' Version is not allowed to be updated directly - the correct way to set new version is to copy
        ''' existing price and update the new one - it will be automatically assigned a new version value.
        ''' </summary>
        ''' <param name="aNewPrice">New price information.</param>
        ''' <param name="aOldPrice">Old price information.</param>
        ''' <remarks></remarks>

        Sub UpdatePrice(ByVal aNewPrice As PriceFullDTO, ByVal aOldPrice As PriceFullDTO)

        ''' <summary>
        ''' Returns a priceable object id using priceable object type and priceable object short description
        ''' </summary>
        ''' <param name="aPriceableObjectType">Contains the Unique Identifier of the current Priceable Object Type</param>
        ''' <param name="aPriceableObjectShortDescription">Contains the description of the current Priceable Object Type</param>
        ''' <returns>Returns PriceableObjectId</returns>
        ''' <remarks></remarks>
        Function GetPriceableObjectId(ByVal aPriceableObjectType As String, ByVal aPriceableObjectShortDescription As String) As Decimal?
    End Interface
End Namespace
