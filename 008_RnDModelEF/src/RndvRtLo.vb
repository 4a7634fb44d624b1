' Holds a row keyed by RT, VERSION, LO_TYPE and SEQUENCE that may point at an LO, with parent
' navigations to RndvRt, RndvLoType and RndvLo. For filtering, it reports RndvLoType as its
' configurational parent. For auditing, it carries WHAT and the sequence fields and returns itself
' as the auditable entity. History is typed by RndvRtHs, with details by RndvRtLoHsDetails.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtLoHsDetails))>
Public Class RndvRtLo
    Inherits BaseEntity
    Implements Common.Interfaces.IFilterableEntity, IEntity, IAuditable, RnD.Common.Interfaces.IHasAuditableEntity

#Region "EF Function Properties"
    Public ReadOnly Property ConfigurationalEntity As Common.Interfaces.IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            ' Returns the navigation as it stands, so this is Nothing until RndvLoType is assigned
            ' or loaded.
            Return RndvLoType
        End Get
    End Property
#End Region

#Region "EF Properties"
    <EntityKey(1)>
    Public Property RT As Decimal = Nothing
    <EntityKey(2)>
    Public Property VERSION As Decimal = Nothing
    <EntityKey(3)>
    Public Property LO_TYPE As Decimal = Nothing
    ''' <summary>
    ''' SEQUENCE is the last key part, so several rows can share one RT, VERSION and LO_TYPE and
    ''' differ only by sequence.
    ''' </summary>
    <EntityKey(4)>
    Public Property SEQUENCE As Decimal = Nothing
    ''' <summary>
    ''' This is nullable, unlike the key parts: Nothing means no LO is set, which is different from
    ''' 0.
    ''' </summary>
    Public Property LO As Decimal? = Nothing

#End Region

#Region "EF Audit Properties"
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Set(value As String)
            ' The same sticky rule as other audited entities applies: after WHAT equals the
            ' What.Unknown description, setting WHAT does nothing.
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
    Public Overridable Property RndvRt As RndvRt
    Public Overridable Property RndvLoType As RndvLoType
    Public Overridable Property RndvLo As RndvLo

#End Region

#Region "Child Relations"
#End Region

#End Region

#Region "Interface implementation"
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "BOH - String Function"
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction, not from the fields here.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
