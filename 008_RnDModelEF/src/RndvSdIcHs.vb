' Holds one audit-history record for a catalogue node within an SD. It is keyed by SD, IC and
' ICNODE. It carries the same IStandardAuditEntity fields as RndvSdHs, so readers of the audit
' interface treat both alike. ToString goes through the shared RnDConnection.GetStringFunction.
Imports RnD.Common.History
Imports RnD.Common
Imports RnD.Common.Enums

''' <summary>
''' An instance of an Account Catalogue's history
''' </summary>
''' <remarks></remarks>
Public Class RndvSdIcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' Together with IC and ICNODE, this forms a three-part key, in positions 1 to 3.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property SD As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    ''' <summary>
    ''' The audit fields below have no key attribute, so many history rows can share one
    ''' SD/IC/ICNODE.
    ''' </summary>
    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID
    ''' <summary>
    ''' Same delegated formatting as the other entities.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
