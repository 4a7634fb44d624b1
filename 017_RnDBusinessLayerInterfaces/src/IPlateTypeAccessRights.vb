Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IPlateTypeAccessRights

    ''' <summary>
    ''' Returns a List, so the rows are already loaded when the call returns.
    ''' </summary>
    Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO)

End Interface
