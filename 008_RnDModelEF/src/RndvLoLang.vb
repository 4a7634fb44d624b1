' Holds SHORT_DESC and DESCRIPTION in one language for an RndvLo row, keyed by LO then LANG_ID.
' The row is its own auditable entity: it implements IAuditable, returns itself from
' AuditableEntity, and names RndvLoHs and RndvLoHsDetails as its history types. ParentEntity
' exposes the RndvLo navigation.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums

<HistoryTable(GetType(RndvLoHs)),
HistoryDetails(GetType(RndvLoHsDetails))>
Partial Public Class RndvLoLang
    Inherits BaseEntity
    Implements ILanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    Public Property LanguageId() As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity() As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvLo
        End Get
    End Property
    <EntityKey(1)>
    Public Property LO() As Decimal
    <EntityKey(2)>
    Public Property LANG_ID() As Decimal
    Public Property SHORT_DESC() As String
    Public Property DESCRIPTION() As String

    Private Property mWHAT() As String
    Public Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' An assignment sticks until the stored value equals the description of What._Do; from
            ' then on the setter leaves mWHAT unchanged.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What._Do) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' This starts as True for every new instance, and other code can switch it off on any single
    ''' instance.
    ''' </summary>
    Public Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' ParentEntity returns this directly, so that property is Nothing until this navigation is
    ''' loaded or set.
    ''' </summary>
    Public Overridable Property RndvLo() As RndvLo

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
