' Stores one language's short description for a UC and VERSION pair, with LANG_ID as the third key
' part.
Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvUcLang
    Inherits BaseEntity
    Implements IEntity

    <EntityKey(1)>
    Public Property UC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal
    Public Property SHORT_DESC As String
    ''' <summary>
    ''' Overridable so that Entity Framework proxies can lazy-load the related RndvUc.
    ''' </summary>
    Public Overridable Property RndvUc As RndvUc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
