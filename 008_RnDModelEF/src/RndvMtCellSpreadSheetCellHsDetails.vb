' Holds one change record keyed by six EntityKey columns, from MT through ID. TR_SEQ and EV_SEQ
' satisfy IAuditEntity, which IExtendedAuditEntity must inherit for these Implements clauses to
' compile. PROPERTY, OLD_VALUE and NEW_VALUE store a property name and its old and new values as
' text.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvMtCellSpreadSheetCellHsDetails
    Inherits BaseEntity
    Implements RnD.Common.IEntity, IExtendedAuditEntity

    <EntityKey(1)>
    Public Property MT() As Decimal
    <EntityKey(2)>
    Public Property VERSION() As Decimal
    <EntityKey(3)>
    Public Property SS_ID() As Decimal
    <EntityKey(4)>
    Public Property WS_ID() As Decimal
    <EntityKey(5)>
    Public Property ROW_ID() As Decimal
    <EntityKey(6)>
    Public Property ID() As Decimal
    Public Property TR_SEQ() As Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' The brackets are needed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction, as in the spreadsheet link
    ''' entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
