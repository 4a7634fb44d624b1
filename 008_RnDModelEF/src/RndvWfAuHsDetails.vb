' Holds one changed property, with old and new text values, for the row identified by WF, AU and
' AUSEQ, tagged with the TR_SEQ and EV_SEQ of the change.
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWfAuHsDetails which maps to the view/table-type RND.RNDV_WF_AU_HS_DETAILS
''' </summary>
Public Class RndvWfAuHsDetails
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IExtendedAuditEntity
#Region "Columns"

    ''' <summary>
    ''' The key order is WF, AU, then AUSEQ, given by the EntityKey arguments 1 to 3, and all three
    ''' are needed to identify a row.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF As Decimal

    <EntityKey(2)>
    Public Property AU As Decimal

    <EntityKey(3)>
    Public Property AUSEQ As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
