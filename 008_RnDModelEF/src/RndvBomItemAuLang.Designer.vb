Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvBomItemHs)), HistoryDetails(GetType(RndvBomItemAuHsDetails))>
Partial Public Class RndvBomItemAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, IAuditable, Common.Interfaces.IHasAuditableEntity
    <EntityKey(1)> Public Property SP As Decimal
    <EntityKey(2)> Public Property SP_VERSION As Decimal
    <EntityKey(3)> Public Property LO As Decimal
    <EntityKey(4)> Public Property ALTERNATIVE As Decimal
    <EntityKey(5)> Public Property BOM_USAGE As Decimal
    <EntityKey(6)> Public Property ITEM_NUMBER As Decimal
    <EntityKey(7)> Public Property ICNODE As Decimal
    <EntityKey(8)> Public Property IINODE As Decimal
    <EntityKey(9)> Public Property AU As Decimal
    <EntityKey(10)> Public Property AUSEQ As Decimal
    <EntityKey(11)> Public Property LANG_ID As Decimal

    Public Property VALUE As String
    Private Property mWHAT As String

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.Historical) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvBomItemAu As RndvBomItemAu

    Public Overrides Function ToString() As String

        Return RnD.Model.EF.RnDConnection.GetStringFunction(Me)

    End Function

End Class
