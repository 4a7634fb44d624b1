' Three entities for layout data and its history. RndvLyPref holds named preference values per
' layout version, and its HistoryTable attribute points at RndvLyHs, a standard audit header keyed
' by layout and version. RndvLyHsDetails holds per-property old and new values under the same key.
' The preference class exposes itself as its auditable entity and carries the WHAT tag, the
' sequence numbers and a history switch for the IAuditable contract.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Enums
''' <summary>
''' Names RndvLyHs as the history type for preference changes.
''' </summary>
<Attributes.HistoryTable(GetType(RndvLyHs))>
Public Class RndvLyPref
    Inherits BaseEntity
    Implements IEntity, IAuditable, Common.Interfaces.IHasAuditableEntity

#Region "Properties"
    <Attributes.EntityKey(1)>
    Public Property LY As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal


    ''' <summary>
    ''' PREF_NAME is a string key between the numeric keys, and SEQ follows it, so one layout
    ''' version can hold several rows per name, told apart by SEQ.
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property PREF_NAME As String

    <Attributes.EntityKey(4)>
    Public Property SEQ As Decimal

    Public Property PREF_VALUE As String

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' Private backing store for WHAT; it starts as Nothing.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored value equals the LayoutPrefs description, later sets are ignored;
            ' while it holds any other value, the new value is stored. Example: setting X, then
            ' the LayoutPrefs text, then Y leaves WHAT at the LayoutPrefs text.
            If mWHAT <> GetDescription(RnD.Common.Enums.What.LayoutPrefs) Then mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' History recording is on by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the instance itself, so callers going through IHasAuditableEntity audit this
            ' row directly.
            Return Me
        End Get
    End Property
#End Region

#Region "Methods"
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function

#End Region

End Class

''' <summary>
''' Standard audit header keyed on LY and VERSION, recording who made a change, when, why, the WHAT
''' tag and details of one logged change.
''' </summary>
Public Class RndvLyHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    <Attributes.EntityKey(1)>
    Public Property LY As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
    Public Property WHAT As String Implements IStandardAuditEntity.WHAT
    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
    ''' <summary>
    ''' DateTimeOffset keeps the offset together with the logged time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
    Public Property WHY As String Implements IStandardAuditEntity.WHY
    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
    ''' <summary>
    ''' LANG_ID may be Nothing.
    ''' </summary>
    Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Detail row with the same LY and VERSION key as RndvLyHs, holding one property's old and new text
''' along with TR_SEQ and EV_SEQ.
''' </summary>
Public Class RndvLyHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    <Attributes.EntityKey(1)>
    Public Property LY As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION As Decimal

    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
