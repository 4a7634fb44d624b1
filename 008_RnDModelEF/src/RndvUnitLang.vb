' Holds the language-specific UNIT text of an RndvUnit row, keyed by UNIT_ID then LANG_ID. It
' carries its own audit fields and the RndvUnitHs history attributes, and AuditableEntity returns
' the row itself. LanguageId is only a second name for LANG_ID, and ParentEntity reaches the
' owning RndvUnit.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvUnitHs))>
<HistoryDetails(GetType(RndvUnitHsDetails))>
Public Class RndvUnitLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity
    <EntityKey(1)>
    Public Property UNIT_ID As Decimal

    <EntityKey(2)>
    Public Property LANG_ID As Decimal
    ''' <summary>
    ''' Satisfies ILanguageEntity.LanguageId by wrapping LANG_ID, so both names read and write one
    ''' value while LANG_ID stays the key column.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property UNIT As String

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT equals the SYSTEM description, later assignments are silently discarded.
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.SYSTEM) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True, so history is written unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvUnit
        End Get
    End Property
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvUnit As RndvUnit

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
