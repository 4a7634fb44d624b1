' Manages the access rights of a sample's parameter method. Update passes DTOs and the parent
' method row to SetAccessRights. GetHeaders finds that row by its composite key and returns the
' base GetAll result for it.
Imports RnD.BusinessLayer.Facade

Namespace Sample
Public Class SampleParameterMethodAccessRights
    Inherits EF.AccessRight.AccessRights
    Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAccessRights

    Friend Sub New(aSession As EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Overloads Sub Update(aNewAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aOldAccessRightDtos As List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO), aParentEntity As RnD.Model.EF.RndvScMe) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAccessRights.Update
        ' A Nothing old list is replaced by an empty list, and the parent entity is passed on as
        ' given.
        MyBase.SetAccessRights(aNewAccessRightDtos, If(aOldAccessRightDtos, New List(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO)), aParentEntity)
    End Sub

    Public Overloads Function GetHeaders(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAccessRights.GetHeaders

        ' The lookup key has seven parts in this order: sample, parameter group and its node,
        ' parameter and its node, method and its node.
        Dim lEntity = Session.Context.RndvScMe.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aMethod, aMethodNode)

        Return MyBase.GetAll(lEntity)
    End Function

End Class

End Namespace
