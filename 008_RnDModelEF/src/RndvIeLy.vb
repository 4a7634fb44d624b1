' Defines a link entity between an RndvIe and an RndvLy, keyed by IE, VERSION, LY and LY_VERSION
' in that key order, with a short description and a default flag. It carries the same audit
' members as the other entities, including the sticky migration marker on WHAT. It also exposes
' navigation properties to both linked entities.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History

''' <summary>
''' The attribute ties this link's history to RndvIeHs.
''' </summary>
<HistoryTable(GetType(RndvIeHs))>
Public Class RndvIeLy
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity


    Public Property LY_SHORT_DESC As String
    <EntityKey(1)> Public Property IE As Decimal
    <EntityKey(2)> Public Property VERSION As Decimal
    <EntityKey(3)> Public Property LY As Decimal
    <EntityKey(4)> Public Property LY_VERSION As Decimal
    Public Property IS_DEFAULT As String

#Region " WHAT - Should Not manually use this property "

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once the data-migration marker is set it stays; any other current value is replaced
            ' by the new one.
            If mWHAT <> RnD.Common.Enums.What.OperationS3DataMigration.GetDescription() Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History recording is on by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Both navigation properties are Overridable, so the framework can supply the linked entities
    ''' itself.
    ''' </summary>
    Public Overridable Property RndvIe As RndvIe

    Public Overridable Property RndvLy As RndvLy

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
