' Holds the language-specific DESCRIPTION text for one RndvFr record, keyed by the parent's FR,
' FR_VERSION and CONTEXT plus a language id. The row is audited as itself. It switches history on
' at construction, names its history and detail types through attributes, and still exposes its
' RndvFr owner through ParentEntity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Utils
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvFrHs))>
<HistoryDetails(GetType(RndvFrHsDetails))>
Public Class RndvFrLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntity, IAuditable

    ''' <summary>
    ''' History is on for every new instance, so set EnableHistory to False after construction to
    ''' keep a change out of history.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

#Region "Auditable Stuff"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvFr
        End Get
    End Property

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region


#Region "EntityKeys In Order"
    <EntityKey(1)>
    Public Property FR As Decimal

    <EntityKey(2)>
    Public Property FR_VERSION As Decimal

    <EntityKey(3)>
    Public Property CONTEXT As Decimal

#End Region

#Region "Non Key Properties"
    Public Property DESCRIPTION As String

    ''' <summary>
    ''' LANG_ID is the last key part (order 5) even though it sits among the non-key properties, so
    ''' each FR, FR_VERSION and CONTEXT combination holds at most one row per language.
    ''' </summary>
    <EntityKey(5)>
    Public Property LANG_ID As Decimal

#End Region


#Region "Non Persisted Properties"
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Created description it sticks. A later assignment, such as one
            ' for an update, is ignored, so a newly added row that is then edited still reports as
            ' created.
            If mWHAT <> RnD.Common.Enums.What.Created.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvFr As RndvFr

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
