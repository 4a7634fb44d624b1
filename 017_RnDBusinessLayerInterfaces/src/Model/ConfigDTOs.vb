Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.UIUtils
Imports RnD.Model.WS.CoreInterfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes

Namespace Model
End Namespace
