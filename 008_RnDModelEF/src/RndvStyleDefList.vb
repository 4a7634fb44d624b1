' Entity whose key spans VISUAL_CF, PROP_NAME and PROP_VALUE, so one name pair can hold several
' values, one row each. It shares its first two key parts with RndvStyleDef.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvStyleDefList
    Inherits BaseEntity
    Implements IEntity

#Region " Property: VISUAL_CF "
    <EntityKey(1)>
    Public Property VISUAL_CF As String
#End Region

#Region " Property: PROP_NAME "
    <EntityKey(2)>
    Public Property PROP_NAME As String
#End Region

#Region " Property: PROP_VALUE "
    <EntityKey(3)>
    Public Property PROP_VALUE As String
#End Region

#Region " Navigation Properties "

    ''' <summary>
    ''' Single reference that pairs with the RndvStyleDefList collection on RndvStyleDef.
    ''' </summary>
    Public Overridable Property RndvStyleDef As RndvStyleDef

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
