Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate
    Public Interface IPlateInfoCardAccessRights
        ''' <summary>
        ''' All three keys are nullable: plate, info card and info card node number.
        ''' </summary>
        Function GetHeaders(ByVal aPlateId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO)
        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvPlIc)

    End Interface
End Namespace
