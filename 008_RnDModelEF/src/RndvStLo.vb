' Mirrors the RT-keyed layout rows for ST. It holds a row keyed by ST, VERSION, LO_TYPE and
' SEQUENCE, with an optional LO and parents RndvSt, RndvLoType and RndvLo. RndvLoType serves as
' the configurational parent for filtering. The audit fields and the self-returning
' AuditableEntity let the row be tracked, with history typed by RndvStHs and details by
' RndvStLoHsDetails.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStLoHsDetails))>
Public Class RndvStLo
    Inherits BaseEntity
    Implements Common.Interfaces.IFilterableEntity, IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

#Region "EF Function Properties"
    Public ReadOnly Property ConfigurationalEntity As Common.Interfaces.IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            ' This is Nothing whenever the RndvLoType navigation has not been set or loaded.
            ' Callers filtering on it should expect that case.
            Return RndvLoType
        End Get
    End Property
#End Region

#Region "EF Properties"
    <EntityKey(1)>
    Public Property ST As Decimal = Nothing
    <EntityKey(2)>
    Public Property VERSION As Decimal = Nothing
    <EntityKey(3)>
    Public Property LO_TYPE As Decimal = Nothing
    <EntityKey(4)>
    Public Property SEQUENCE As Decimal = Nothing
    ''' <summary>
    ''' Nothing here means the row refers to no LO.
    ''' </summary>
    Public Property LO As Decimal? = Nothing
#End Region

#Region "EF Audit Properties"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' After What.Unknown's description is stored, later values are dropped without error.
            If mWHAT <> Common.Enums.What.Unknown.GetDescription Then mWHAT = value
        End Set
        Get
            Return mWHAT
        End Get
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region
#Region "BOH - EF Navigation Properties"

#Region "Parent Relations"
    Public Overridable Property RndvSt As RndvSt
    Public Overridable Property RndvLoType As RndvLoType
    Public Overridable Property RndvLo As RndvLo
#End Region

#Region "Child Relations"
#End Region


#End Region

#Region "Interface implementation"
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The row itself is the IAuditable handed to audit code.
            Return Me
        End Get
    End Property
#End Region

#Region "BOH - String Function"
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
