' Declares how access rights for one method in a sample are read and saved, addressed by the full
' key chain: sample, parameter group and node, parameter and node, and method and node.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample
    Public Interface ISampleParameterMethodAccessRights


        Function GetHeaders(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As IEnumerable(Of AccessRightDTO)


        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvScMe)

    End Interface
End Namespace
