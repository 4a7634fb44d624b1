' Declares how related info fields are filled, from a root given either as a string or as an
' IHasInfoCards object. The object overload also takes an optional info card id and node. A third
' member runs a collection of post actions.
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Namespace InfoCard

    Public Interface IInfoCards

        Function FillRelatedInfoFields(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal,
            aRootDTO As String) As InfoCardFullDTO

        Function FillRelatedInfoFields(aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal,
            aInfoCardId As Decimal?, aInfoCardNodeNumber As Decimal?, aRootDTO As Model.Interfaces.IHasInfoCards) As InfoCardFullDTO

        Function ExecutePostActionCollection(aPostActionCollection As InfoFieldPostActionCollectionDTO) As InfoFieldPostActionResults

    End Interface

End Namespace
