' Maps one language-specific text row of a contact AU record, keyed by contact, AU, sequence and
' language, and makes the row itself the audited entity. Language handling reaches it through
' ILanguageEntityHasValue, whose LanguageId and Value are views over LANG_ID and VALUE. The
' IAuditable members carry the change reason and sequence numbers for the history types named in
' the attributes. ParentEntity leads back to the owning RndvContactAu through the navigation
' property.
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents the <see cref="RndvContactAuLang"/> entity in the database.
''' </summary>
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvContactHs))> _
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvContactAuHsDetails))>
Public Class RndvContactAuLang
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.ILanguageEntityHasValue
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable


    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.[RndvContactAu]
        End Get
    End Property


    ''' <summary>
    ''' Private, so the text is reachable as Value only through the interface; on the class itself
    ''' the same text is read and written as VALUE.
    ''' </summary>
    Private Property ILanguageEntityHasValue_Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Key order is CONTACT, AU, AUSEQ, then LANG_ID, so each language has one row per AU sequence
    ''' entry.
    ''' </summary>
    <EntityKey(1)> _
    Public Property CONTACT As Decimal
    <EntityKey(2)> _
    Public Property AU As Decimal
    <EntityKey(3)> _
    Public Property AUSEQ As Decimal
    <EntityKey(4)> _
    Public Property LANG_ID As Decimal
    Public Property VALUE As String


    Private Property mWHAT As String

    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the RnDLanguageChange description, later writes are dropped: set it
            ' to that text and then to any other, and the getter still returns the language-change
            ' text.
            If Not Me.mWHAT = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.RnDLanguageChange) Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Navigation property for the related <see cref="RndvContactAu"/> entity.
    ''' </summary>
    Public Overridable Property [RndvContactAu] As RndvContactAu

    ''' <summary>
    ''' Retruns strings that represents current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
