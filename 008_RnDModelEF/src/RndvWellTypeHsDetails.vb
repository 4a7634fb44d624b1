' Holds one changed property of a well type as old and new text values, for the transaction and
' event given by TR_SEQ and EV_SEQ.
Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWellTypeHsDetails which maps to the view/table-type RND.RNDV_WELL_TYPE_HS_DETAILS
''' </summary>
Public Class RndvWellTypeHsDetails
    Inherits BaseEntity
    Implements Common.IEntity, Common.History.IExtendedAuditEntity
#Region "Columns"

    <EntityKey(1)>
    Public Property WELL_TP As Decimal

    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' The brackets escape PROPERTY, a Visual Basic keyword, so it can serve as a column name.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
