' Holds one detail row of a change record: the name of a changed property with its old and new
' text values, for the record keyed by PT, VERSION and the X and Y coordinates.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvPltWellHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' EntityKey numbers fix the key order from 1 to 4; all four values together identify the row.
    ''' </summary>
    <EntityKey(1)>
    Public Property PT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property X_COORDINATE As Decimal

    <EntityKey(4)>
    Public Property Y_COORDINATE As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        ' Text formatting is left entirely to RnDConnection.GetStringFunction, like the other
        ' entities here.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
