' Defines three language rows owned by a workflow type version: short and long descriptions, a
' VALUE per AU/AUSEQ entry, and a VALUE per AU/AUSEQ entry under a SEQ and IP. Each key starts
' with WF_TP and WF_TP_VERSION and ends with LANG_ID. All three classes name RndvWfTpHs as their
' history table, and each picks its own details type. Every class enables history in its
' constructor and reports itself as the audited entity. Each reaches its owner through an
' Overridable navigation property that ParentEntity returns, and each has the same WHAT guard that
' keeps a Created marker from being overwritten.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Utils
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpHsDetails))>
Public Class RndvWfTpLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntity, IAuditable

    ''' <summary>
    ''' History is on for each new instance, so set EnableHistory to False after construction to
    ''' keep a change out of RndvWfTpHs.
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
    ''' <summary>
    ''' Gives language handling the owning RndvWfTp, which is Nothing until that navigation property
    ''' is set or loaded.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvWfTp
        End Get
    End Property

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns Me rather than the parent, so changes to these descriptions are recorded as changes
    ''' of this row.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "EntityKeys In Order"
    <EntityKey(1)>
    Public Property WF_TP As Decimal

    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal
#End Region

#Region "Non Key Properties"
    Public Property SHORT_DESC As String

    Public Property DESCRIPTION As String

    ''' <summary>
    ''' Keys are numbered WF_TP, WF_TP_VERSION, then LANG_ID at position 5, so one workflow type
    ''' version has at most one SHORT_DESC and DESCRIPTION pair per language.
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
            ' For example, after WHAT is set to the Created description, assigning the value for
            ' an update leaves it as Created. Any other stored value can be replaced freely.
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

    ''' <summary>
    ''' Overridable lets Entity Framework substitute a lazy-loading proxy for this navigation
    ''' property.
    ''' </summary>
    Public Overridable Property RndvWfTp As RndvWfTp

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class


''' <summary>
''' Shares the RndvWfTpHs history table with RndvWfTpLang but records its detail changes through
''' RndvWfTpAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpAuHsDetails))>
Public Class RndvWfTpAuLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntityHasValue, IAuditable

    Public Sub New()
        EnableHistory = True
    End Sub
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

#Region "Auditable Stuff"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWfTpAu
        End Get
    End Property

    ''' <summary>
    ''' The setter needs Me.VALUE because Visual Basic names are case-insensitive. Without it, the
    ''' parameter would be assigned to itself.
    ''' </summary>
    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "EntityKeys In Order"
    ''' <summary>
    ''' A row is identified by the workflow type version, the AU and AUSEQ pair and the language, so
    ''' each AU entry carries one VALUE per language.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF_TP As Decimal

    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal

    <EntityKey(3)>
    Public Property AU As Decimal

    <EntityKey(4)>
    Public Property AUSEQ As Decimal

    <EntityKey(5)>
    Public Property LANG_ID As Decimal

#End Region

#Region "Non Key Properties"
    Public Property VALUE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvWfTpAu As RndvWfTpAu

#End Region

#Region "Non Persisted Properties"
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Same guard as in RndvWfTpLang: a Created marker survives later assignments, while
            ' other values are replaced.
            If mWHAT <> RnD.Common.Enums.What.Created.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Has the same shape as RndvWfTpAuLang with SEQ and IP added to the key, and its history details
''' go to RndvWfTpIpAuHsDetails.
''' </summary>
<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpIpAuHsDetails))>
Public Class RndvWfTpIpAuLang
    Inherits BaseEntity
    Implements IHasAuditableEntity
    Implements ILanguageEntityHasValue, IAuditable
    Public Sub New()
        EnableHistory = True
    End Sub
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

#Region "Auditable Stuff"
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvWfTpIpAu
        End Get
    End Property

    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "EntityKeys In Order"
    ''' <summary>
    ''' As numbered by EntityKey, the order is WF_TP, WF_TP_VERSION, SEQ, AU, AUSEQ, IP, LANG_ID.
    ''' SEQ precedes AU while IP follows AUSEQ, so code that builds keys by position must keep this
    ''' order.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF_TP As Decimal

    <EntityKey(2)>
    Public Property WF_TP_VERSION As Decimal

    <EntityKey(3)>
    Public Property SEQ As Decimal

    <EntityKey(4)>
    Public Property AU As Decimal

    <EntityKey(5)>
    Public Property AUSEQ As Decimal

    <EntityKey(6)>
    Public Property IP As Decimal

    <EntityKey(7)>
    Public Property LANG_ID As Decimal

#End Region

#Region "Non Key Properties"
    Public Property VALUE As String

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' ParentEntity returns this record, so it has to be set or loaded before language handling can
    ''' reach the owner.
    ''' </summary>
    Public Overridable Property RndvWfTpIpAu As RndvWfTpIpAu


#End Region

#Region "Non Persisted Properties"
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Created.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction, as in the other classes
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
