' Stores an entry keyed by SC, LO_TYPE and SEQUENCE, together with an optional LO reference value.
' It links to RndvSc, RndvLoType and RndvLo through navigation properties. For filtering, it
' reports its RndvLoType as the configuring parent. Its audit marker WHAT cannot be changed once
' it holds the deleted-by-event description.
Imports System.Xml.Serialization
Imports System.Data.Entity.ModelConfiguration
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Historical

<HistoryTable(GetType(RndvScHs))>
<HistoryDetails(GetType(RndvScLoHsDetails))>
Public Class RndvScLo
    Inherits BaseEntity
    Implements IEventRules, IFilterableEntity, IEntity, IAuditable, IHasAuditableEntity

#Region "Properties"

    ''' <summary>
    ''' Composite key order is SC, then LO_TYPE, then SEQUENCE, as numbered in the EntityKey
    ''' attributes. Reordering the numbers changes the key's column order.
    ''' </summary>
    <EntityKey(1)>
    Public Property SC As Decimal
    <EntityKey(2)>
    Public Property LO_TYPE As Decimal
    <EntityKey(3)>
    Public Property SEQUENCE As Decimal
    ''' <summary>
    ''' LO is nullable, so an entry may exist without pointing at any RndvLo value.
    ''' </summary>
    Public Property LO As Nullable(Of Decimal)

    Public ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            ' Returns whatever the RndvLoType navigation currently holds, which is Nothing if that
            ' reference has not been loaded or set.
            Return Me.RndvLoType
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the deleted-by-event description is stored, any later assignment is discarded,
            ' keeping the deletion mark intact.
            If mWHAT <> RnD.Common.Enums.What.DELETED_BY_EVENT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Shortcode level configuration structures"

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    Public Overridable Property RndvSc As RndvSc
    Public Overridable Property RndvLoType As RndvLoType
    Public Overridable Property RndvLo As RndvLo

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
