' Holds one language row for an Au parent, keyed by AU, VERSION and LANG_ID, and serves both as a
' language entity with a value and as its own auditable record. LanguageId and Value pass straight
' through to LANG_ID and DEFAULT_VALUE, so interface callers and direct callers read and write the
' same storage. ParentEntity walks back to the RndvAu navigation property. AuditableEntity returns
' the row itself, so the audit state (WHAT, TR_SEQ, EV_SEQ) is tracked on this row rather than on
' the parent.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvAuHs))>
<HistoryDetails(GetType(RndvAuHsDetails))>
Public Class RndvAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Implements IAuditable

#Region "Auto Generated Properties"
    ''' <summary>
    ''' Setting LanguageId writes LANG_ID, which is also the third key part, so changing the
    ''' language changes the entity's key.
    ''' </summary>
    <HideFromSexyCode("Use The Language enum as the index.")>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    <HideFromSexyCode()>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvAu
        End Get
    End Property
    ''' <summary>
    ''' Value maps only to DEFAULT_VALUE, so SHORT_DESC and DESCRIPTION are not reachable through
    ''' the ILanguageEntityHasValue interface.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return DEFAULT_VALUE
        End Get
        Set(value As String)
            DEFAULT_VALUE = value
        End Set
    End Property

    Private _AU As Decimal
    ''' <summary>
    ''' AU, VERSION and LANG_ID carry EntityKey positions 1, 2 and 3, in that order.
    ''' </summary>
    <EntityKey(1)>
    Public Property AU As Decimal
        Get
            Return _AU
        End Get
        Set(value As Decimal)
            _AU = value
        End Set
    End Property

    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    Private _LANG_ID As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal
        Get
            Return _LANG_ID
        End Get
        Set(value As Decimal)
            _LANG_ID = value
        End Set
    End Property

    Private _SHORT_DESC As String
    Public Property SHORT_DESC As String
        Get
            Return _SHORT_DESC
        End Get
        Set(value As String)
            _SHORT_DESC = value
        End Set
    End Property

    Private _DESCRIPTION As String
    Public Property DESCRIPTION As String
        Get
            Return _DESCRIPTION
        End Get
        Set(value As String)
            _DESCRIPTION = value
        End Set
    End Property

    Private _DEFAULT_VALUE As String
    Public Property DEFAULT_VALUE As String
        Get
            Return _DEFAULT_VALUE
        End Get
        Set(value As String)
            _DEFAULT_VALUE = value
        End Set
    End Property

    Private Property mWHAT() As String
    ''' <summary>
    ''' Once WHAT holds the Deleted description, every later assignment is silently dropped, so a
    ''' row marked deleted cannot be switched to another state. Before that, any value is accepted,
    ''' including Nothing. Shadows hides any inherited WHAT, so the guard applies only when the
    ''' property is reached through this class or through IAuditable.
    ''' </summary>
    Public Shadows Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Deleted.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default for each new row and must be turned off explicitly.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    <HideFromSexyCode()>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvAu As RndvAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
