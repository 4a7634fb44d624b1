Imports RnD.Common.Enums

Namespace Model.Interfaces
    ''' <summary>
    ''' Implement this interface to get common behaviour regarding AllowModify (which is based on Accessrights and AllowModify
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IHasComputedAllowModify
        Inherits IHasAccessRights, IHasAllowModify

#Region "Properties"

        ''' <summary>
        ''' Read-only because it is derived from AccessRight and AllowModify; change those instead.
        ''' </summary>
        ReadOnly Property ComputedAllowModify() As AllowModify

#End Region

    End Interface
End Namespace
