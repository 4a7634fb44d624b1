' Maps one language-specific description row of an EN IC record, keyed by EN, IC, node and
' language, and audits changes on the row itself. LanguageId reads and writes LANG_ID for
' ILanguageEntity. The IAuditable members hold the change reason and the transaction and event
' sequence numbers for the history types named in the attributes. ParentEntity returns the
' RndvEnIc navigation property without a cast.
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents the <see cref="RndvEnIcLang"/> entity in the database.
''' </summary>
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvEnIcHs))> _
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvEnIcHsDetails))> _
Public Class RndvEnIcLang
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.ILanguageEntity
    Implements RnD.Common.IEntity
    Implements RnD.Common.History.IAuditable
    Implements RnD.Common.Interfaces.IHasAuditableEntity


    Public Property LanguageId As Decimal Implements RnD.Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(ByVal value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return Me.[RndvEnIc]
        End Get
    End Property

    <EntityKey(1)> _
    Public Property EN As Decimal
    <EntityKey(2)> _
    Public Property IC As Decimal
    <EntityKey(3)> _
    Public Property ICNODE As Decimal
    <EntityKey(4)> _
    Public Property LANG_ID As Decimal
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String


    Private Property mWHAT As String

    Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(value As String)
            ' The setter locks once it holds the RnDLanguageChange description; any later value,
            ' such as an ordinary edit reason, is ignored, so the language-change reason survives.
            If Not Me.mWHAT = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.RnDLanguageChange) Then
                Me.mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' Starts as True for every new instance, so history applies unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the row itself, unlike entities that pass auditing to their parent.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Navigation property for the related <see cref="RndvEnIc"/> entity.
    ''' </summary>
    Public Overridable Property [RndvEnIc] As RndvEnIc

    ''' <summary>
    ''' Retruns strings that represents current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
