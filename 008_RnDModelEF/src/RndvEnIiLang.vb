' Maps one language-specific row of an EN II record, keyed by EN, IC, IC node, II node and
' language, and audits changes on the row itself. LanguageId and Value are interface views over
' LANG_ID and IIVALUE, and the IAuditable members carry the change reason and sequence numbers.
' Its history table attribute names RndvEnIcHs, the same type RndvEnIcLang uses, while details go
' to RndvEnIiHsDetails.
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents the <see cref="RndvEnIiLang"/> entity in the database.
''' </summary>
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvEnIcHs))> _
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvEnIiHsDetails))>
Public Class RndvEnIiLang
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.ILanguageEntityHasValue
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable


    Public Property LanguageId As Decimal Implements RnD.Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return Me.[RndvEnIi]
        End Get
    End Property

    ''' <summary>
    ''' Public Value and IIVALUE share the same storage, so writing either one changes the other.
    ''' </summary>
    Public Property Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Key order numbers skip 2: EN, IC, ICNODE, IINODE and LANG_ID take 1 and 3 to 6, and
    ''' II_SHORT_DESC is not part of the key.
    ''' </summary>
    <EntityKey(1)>
    Public Property EN As Decimal
    Public Property II_SHORT_DESC As String
    <EntityKey(3)>
    Public Property IC As Decimal
    <EntityKey(4)>
    Public Property ICNODE As Decimal
    <EntityKey(5)>
    Public Property IINODE As Decimal
    <EntityKey(6)>
    Public Property LANG_ID As Decimal
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String

    Private Property mWHAT As String

    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the RnDLanguageChange description, a later assignment leaves that
            ' text in place, so the recorded reason stays a language change.
            If Not Me.mWHAT = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.RnDLanguageChange) Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Audits this row itself rather than the RndvEnIi parent.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Navigation property for the related <see cref="RndvEnIi"/> entity.
    ''' </summary>
    Public Overridable Property [RndvEnIi] As RndvEnIi

    ''' <summary>
    ''' Retruns strings that represents current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
