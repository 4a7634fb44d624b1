Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Common

Namespace Common
Partial Public Class StatusModifier
    Inherits BusinessObject
    Implements IStatusModifier

End Class
End Namespace
