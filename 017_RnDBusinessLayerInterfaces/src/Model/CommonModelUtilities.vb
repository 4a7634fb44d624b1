Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Model.WS.CoreInterfaces
Imports RnD.Common
Imports RnD.Common.Utils
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Model

#Region "Exceptions"

#End Region

End Namespace
