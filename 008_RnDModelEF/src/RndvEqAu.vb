' Entity row that links an RndvEq to an RndvAu attribute. It is keyed by EQ, which is also exposed
' as ROOT_PARENT_ID, and by VERSION, and carries audit fields plus the history types named in its
' attributes. Its string VALUE is localizable. When UpdateLanguageInstanceDelegate is set, writes
' go to that delegate and reads come from a private cached copy; otherwise both use the VALUE_MAIN
' column. Format and filtering both defer to the RndvAu navigation property.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvEqHs)), _
 HistoryDetails(GetType(RndvEqAuHsDetails))>
Partial Public Class RndvEqAu
    Inherits BaseEntity
    Implements IHasAttributeEntity(Of RndvAu)
    Implements IEventRules, IFilterableEntity, IHasLocalizableValue, IAttributeEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Seeds the cache from VALUE_COMPUTED, turns history recording on by default and starts with
    ''' an empty language collection so that AttachLanguageEntity can add to it.
    ''' </summary>
    Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvEqAuLang = New HashSet(Of RndvEqAuLang)
    End Sub



    ''' <summary>
    ''' The linked attribute acts as the parent for filtering, and this is Nothing when RndvAu is
    ''' not loaded.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property

    ''' <summary>
    ''' Holds what VALUE returns while a delegate is set, and is written both by the VALUE setter
    ''' and by the VALUE_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP As String

    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate set, the setter never writes VALUE_MAIN, so the cache is the only
            ' place that holds the latest value.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing; for example, "  " becomes
            ' Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the localizable-property cache holds exactly one entry
                ' named VALUE for RndvEqAu.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEqAu)).Single(Function(x) x.Name = NameOf(RndvEqAu.VALUE)), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' The value is cached in both branches so that the next read in delegate mode returns
            ' exactly what was just set.
            VALUE_COMPUTED_TEMP = value

        End Set
    End Property

    Private ReadOnly Property IEntityWithFormat_FORMAT As String Implements IEntityWithFormat.Format
        Get
            If Me.RndvAu IsNot Nothing Then
                Return Me.RndvAu.FORMAT
            End If
            ' With no RndvAu loaded, the format is the empty string rather than Nothing.
            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Each call returns a new list, so changes made to it do not reach RndvEqAuLang.
            Return Me.RndvEqAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If Not aLangEntity Is Nothing Then
            Me.RndvEqAuLang.Add(aLangEntity)
        End If
    End Sub

#Region "IEntity"

    Public Property EQ As Decimal
    <EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            ' ROOT_PARENT_ID has no field of its own; it reads and writes the backing field of EQ,
            ' so the two always hold the same value.
            Return _EQ
        End Get
        Set(value As Decimal)
            _EQ = value
        End Set
    End Property

    <EntityKey(2)>
    Public Property VERSION As Decimal

#End Region

    Public Property AU As Decimal Implements IAttributeEntity.AU

    Public Property AU_VERSION As Decimal Implements IAttributeEntity.AU_VERSION

    Public Property AUSEQ As Decimal Implements IAttributeEntity.AUSEQ

    Private _VALUE_COMPUTED As String
    <Obsolete("Should not be used. The property is used for db access only")>
    <IgnoreTrack>
    Public Property VALUE_COMPUTED As String
        Protected Set(ByVal value As String)
            _VALUE_COMPUTED = value
            ' Loading this column also refreshes the cache, so VALUE in delegate mode shows the
            ' loaded text.
            VALUE_COMPUTED_TEMP = value
        End Set
        Get
            Return _VALUE_COMPUTED
        End Get
    End Property

    Private _VALUE_MAIN As String
    <Obsolete("Should not be used. The property is used for db access only")>
    <IgnoreTrack>
    Public Property VALUE_MAIN As String
        Protected Set(ByVal value As String)
            _VALUE_MAIN = value
        End Set
        Get
            Return _VALUE_MAIN
        End Get
    End Property

    Private Property mWHAT As String

    <IgnoreSerialization>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT holds the description of What.M_ALB_NA, it is frozen and later assignments
            ' are silently dropped.
            If Me.mWHAT = RnD.Common.Enums.What.M_ALB_NA.GetDescription() Then Return
            Me.mWHAT = value
        End Set
    End Property

    <IgnoreSerialization>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    <IgnoreSerialization>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    <IgnoreSerialization>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <IgnoreTrack, IgnoreSerialization>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    <IgnoreTrack, IgnoreSerialization>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Referencing Navigation Properties"
    Public Overridable Property RndvEq As RndvEq

    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    Public Overridable Property RndvEqAuLang As ICollection(Of RndvEqAuLang)

#End Region


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
