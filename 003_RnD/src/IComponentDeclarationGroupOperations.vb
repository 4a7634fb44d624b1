''' <summary>
''' Inherits IBaseCustomFunction, which is the constraint on IAPI.GetFunction(Of T), so an
''' implementation can be requested through that call. Per the member docs, OnIntermediateRollup
''' runs after a group total is calculated, OnRawMaterialRollup as components reach raw material
''' level, and ExecuteAfterComponentsGrouping after all grouping, before the abbreviated list is
''' built. Each hook returns its modified argument, so a handler that only reads should return what
''' it was given. All quantities are Decimal? and may be Nothing.
''' </summary>
Public Interface IComponentDeclarationGroupOperations
    Inherits Common.CustomFunctions.IBaseCustomFunction

    ''' <summary>
    ''' Event which is raised after inidividual components are rolled up to the group and rollup total is calculated.
    ''' Rollup total can be modified in delegate
    ''' </summary>
    ''' <param name="aIntermediateRollups">Modified object reference of IIntermediateRollups with all individual components and group totals</param>
    ''' <param name="aCurrentItemQuantity">Modified group total</param>
    ''' <param name="aCurrentItemChildQuantitiesSum">Sum of individual component quantities for the group</param>
    ''' <param name="aCurrentBomExplosionItem">Object reference of BomExplosionItem (contains parent and child code which defines the group, and the calculated quantity of the group)</param>
    ''' <param name="aCurrentItemGroup">Group object reference</param>
    ''' <param name="aUnit">Unit for rollup total</param>
    ''' <param name="aInfoCard">Info card object reference</param>
    ''' <returns>Retuns modified object reference of IIntermediateRollups</returns>
    Function OnIntermediateRollup(aIntermediateRollups As IIntermediateRollups, aCurrentItemQuantity As Decimal?, aCurrentItemChildQuantitiesSum As Decimal?, aCurrentBomExplosionItem As Model.Belmebex.BomExplosionItem, aCurrentItemGroup As Model.ISpecificationComponent, aUnit As String, aInfoCard As Model.IInfoCard) As IIntermediateRollups
    
    ''' <summary>
    ''' Event which is raised when individual component are rolled up to the raw material level after grouping
    ''' Rollup total can be modified in delegate
    ''' </summary>
    ''' <param name="aIntermediateRollup">Intermediate rollup object which mirrors structure of incorporation rules at a component level. Should be modified to contain modified individual component quantities</param>
    ''' <param name="aContributionQuantity">Quantity of the component which was rolled up to raw material level</param>
    ''' <param name="aUnit">Unit for rollup total</param>
    ''' <param name="aInfoCard">Info card object reference</param>
    ''' <returns>Returns modified instance of intermediate rollup</returns>
    Function OnRawMaterialRollup(aIntermediateRollup As IIntermediateRollup, aContributionQuantity As Decimal?, aUnit As String, aInfoCard As Model.IInfoCard) As IIntermediateRollup

    ''' <summary>
    ''' Event which is raised after all components are rolled up to raw materials and groups. Triggered before creation of abbreviated component list
    ''' </summary>
    ''' <param name="aComponentList">Object reference to all components list</param>
    ''' <param name="aInfoCard">Info card object reference</param>
    ''' <returns>Returns modified object reference of all components list</returns>
    Function ExecuteAfterComponentsGrouping(aComponentList As Model.ISpecificationComponentList, aInfoCard As Model.IInfoCard) As Model.ISpecificationComponentList
End Interface
