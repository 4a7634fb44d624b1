Imports RnD.BusinessLayer.Interfaces.Model

Namespace Workflow
    ''' <summary>
    ''' Workflow counterpart of IWorksheetInfoCards, with the same parameter shapes.
    ''' </summary>
    Public Interface IWorkflowInfoCards

#Region "Get"
        ''' <summary>
        ''' Returns a set of full dto's to the defined Workflow
        ''' </summary>
        ''' <param name="aId">Identifier of Workflow</param>
        ''' <returns>An IQueryable(Of InfoCardFullDTO)</returns>
        Function GetAll(ByVal aId As Decimal?) As IQueryable(Of InfoCardFullDTO)

#End Region

#Region "Update"
        ''' <summary>
        ''' Updates all Workflow InfoCards at once by processing Create, Update and Delete commands
        ''' </summary>
        ''' <param name="aNewInfoCardDTOs">The to be updated InfoCards</param>
        ''' <param name="aOldInfoCardDTOs">The InfoCards as they existed before the update</param>
        ''' <param name="aParentId">Identifier of Workflow</param>
        ''' <param name="aParent">Workflow instance itself (for passing attributes after each sample)</param>
        Sub UpdateInfoCards(ByVal aNewInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aOldInfoCardDTOs As List(Of InfoCardFullDTO), ByVal aParentId As Decimal?, ByVal aParent As Model.Interfaces.IHasInfoCards)

        ''' <summary>
        ''' Updates all Workflow InfoFields
        ''' </summary>
        ''' <param name="aInfoFields">The to created InfoFields</param>
        ''' <param name="aInfoCardId">Identifier of the Workflow InfoCard</param>
        ''' <param name="aInfoCardNode">Identifier of the Workflow InfoCard Node</param>
        ''' <param name="aParentId">Identifier of Workflow</param>
        Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aParentId As Decimal) As List(Of InfoFieldDTO)


        ''' <summary>
        ''' The workflow id comes last, while IWorkflowInfoCardAttributes.GetAll puts it first.
        ''' </summary>
        Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aId As Decimal) As IEnumerable(Of InfoFieldDTO)

        ''' <summary>
        ''' Nullable id. Returns a composable IQueryable.
        ''' </summary>
        Function GetLazy(ByVal aId As Decimal?) As IQueryable(Of InfoCardFullDTO)

#End Region

    End Interface
End Namespace
