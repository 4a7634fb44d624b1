' Holds three layout entries for a formulation type, one each for node, grid and component, each
' an AssignedFormulationTypeLayoutDTO carrying RT, LY, their versions and a LayoutType.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums

Namespace FWB.Model
Public Class AssignedFormulationTypeLayouts
    Public Property NodeFormulationLayout As AssignedFormulationTypeLayoutDTO
    Public Property GridFormultaionLayout As AssignedFormulationTypeLayoutDTO
    Public Property ComponentFormulationLayout As AssignedFormulationTypeLayoutDTO
End Class

''' <summary>
''' YAXLib writes this class under the element name FormulationTypeLayoutNode rather than its class
''' name.
''' </summary>
<YAXLib.YAXSerializeAsAttribute("FormulationTypeLayoutNode")>
Public Class AssignedFormulationTypeLayoutDTO
    Inherits BaseDTO
    Public Property RT As Decimal
    Public Property RT_Version As Decimal
    Public Property LY As Decimal
    Public Property LY_Version As Decimal
    Public Property LayoutType As LayoutType

End Class
End Namespace
