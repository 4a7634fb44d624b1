Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate
    Public Interface IPlateInfoCardAccessRights
        ''' <summary>
        ''' All three keys are nullable: plate, info card and info card node number.
        ''' </summary>
        Function GetHeaders(ByVal aPlateId As Decimal?, ByVal aInfoCardId As Decimal?, ByVal aInfoCardNodeNumber As Decimal?) As IEnumerable(Of AccessRightDTO)
    End Interface
End Namespace
