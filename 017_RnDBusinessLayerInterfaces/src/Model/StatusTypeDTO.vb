' Adds approved, rejected, historic and active flags as NullableBool to BaseStatusDTO;
' LifeCycleStatusDTO and StatusDTO build on it.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
    Public Class StatusTypeDTO : Inherits BaseStatusDTO

        Public Property Approved As NullableBool
        Public Property Rejected As NullableBool
        Public Property Historic As NullableBool
        Public Property SsActive As NullableBool

    End Class
End Namespace
