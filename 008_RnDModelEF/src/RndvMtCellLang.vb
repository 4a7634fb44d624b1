' Entity for one language's text of a cell, keyed by MT, VERSION, CELL and LANG_ID. It exposes its
' language and text through the language-entity interfaces. For auditing it acts as its own
' auditable entity. History tracking is switched on at construction, and the class attributes name
' the history detail and table types.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<EF.Attributes.HistoryDetails(GetType(RndvMtCellHsDetails))>
<EF.Attributes.HistoryTable(GetType(RndvMtHs))>
Public Class RndvMtCellLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Implements IAuditable

    Public Sub New()
        ' New instances take part in history by default; callers must clear this to skip it.
        EnableHistory = True

    End Sub

    ''' <summary>
    ''' LanguageId reads and writes LANG_ID, so both names change the same key column.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvMtCell
        End Get
    End Property

    Public Property Value As String Implements ILanguageEntityHasValue.VALUE
        Get
            Return VALUE_S
        End Get
        Set(ByVal value As String)
            VALUE_S = value
        End Set
    End Property

    ''' <summary>
    ''' Key order runs 1 to 4: MT, VERSION, CELL, LANG_ID.
    ''' </summary>
    <EF.Attributes.EntityKey(1)>
    Public Property MT As Decimal

    <EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    <EF.Attributes.EntityKey(3)>
    Public Property CELL As Decimal

    <EF.Attributes.EntityKey(4)>
    Public Property LANG_ID As Decimal

    Public Property DSP_TITLE As String

    Public Property VALUE_S As String
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(Value As String)
            ' Once WHAT holds the EVENT description, later sets are ignored, so setting EVENT and
            ' then another value leaves EVENT in place.
            If Me.mWHAT <> Global.RnD.Common.Enums.What.EVENT.GetDescription Then
                Me.mWHAT = Value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Overrides Function ToString() As String
        ' Text form is built by the shared connection helper.
        Return RnDConnection.GetStringFunction(Me)
    End Function
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Audit fields come from this row itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvMtCell As RndvMtCell


End Class
