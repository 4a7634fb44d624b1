' Holds one context record, keyed by CONTEXT, together with the fifteen child collections it owns.
' DESCRIPTION is localizable. While a language delegate is attached, writes go through that
' delegate and reads return the computed copy. Otherwise writes and reads use the main copy.
' ACTIVE and AR keep their values as strings in ACTIVE_STR and AR_STR, and EdmFunctions converts
' them on every read. The access-right members expose AR and the RndvContextAc rows, and the
' language members expose the RndvContextLang rows.
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Attributes

Public Class RndvContext
    Inherits BaseEntity
    Implements IEntityWithAccessRights, IHasLanguageEntity, IEntity, IDeactivatableEntity, IHasSequence

    ''' <summary>
    ''' Every navigation collection starts as an empty HashSet, so on a new instance
    ''' AttachLanguageEntity, the Cast calls in AccessRights and LanguageView, and callers adding
    ''' children never meet Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvCy = New HashSet(Of RndvCy)
        Me.RndvContextDetails = New HashSet(Of RndvContextDetails)
        Me.RndvPrCy = New HashSet(Of RndvPrCy)
        Me.RndvContextLang = New HashSet(Of RndvContextLang)
        Me.RndvContextAc = New HashSet(Of RndvContextAc)
        Me.RndvPp = New HashSet(Of RndvPp)
        Me.RndvPpPr = New HashSet(Of RndvPpPr)
        Me.RndvStPp = New HashSet(Of RndvStPp)
        Me.RndvScPg = New HashSet(Of RndvScPg)
        Me.RndvSc = New HashSet(Of RndvSc)
        Me.RndvRq = New HashSet(Of RndvRq)
        Me.RndvFr = New HashSet(Of RndvFr)
        Me.RndvFrIp = New HashSet(Of RndvFrIp)
        Me.RndvSpContext = New HashSet(Of RndvSpContext)
        Me.RndvPc = New HashSet(Of RndvPc)
    End Sub

    ''' <summary>
    ''' This explicit interface member forwards to AR, so reads and writes pass through the AR_STR
    ''' string conversion.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list on each read, so adding to or removing from the result does not change
    ''' RndvContextAc.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvContextAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    <Filterable>
    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            ' The computed copy is only returned while a delegate is attached; without one the
            ' stored main column is the source.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing, so "  " and "" both end up as
            ' Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the "RndvContext" metadata holds exactly one localizable
                ' property named "DESCRIPTION". The delegate receives that metadata, the
                ' normalized value and this entity.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvContext").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Runs in both branches, so a read right after a set returns the value just written
            ' while a delegate is attached.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; whether it is Nothing decides which
    ''' DESCRIPTION copy the getter and setter use.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a snapshot list built from RndvContextLang each time it is read.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvContextLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any other type than RndvContextLang makes DirectCast throw
    ''' InvalidCastException. Because the collection starts as a HashSet, adding the same instance
    ''' twice keeps a single entry.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvContextLang.Add(DirectCast(aLangEntity, RndvContextLang))
        End If
    End Sub

    ''' <summary>
    ''' Key of the record, marked with EntityKey(1).
    ''' </summary>
    <EntityKey(1)>
    Public Property CONTEXT As Decimal

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property FILTER_TYPE As String

    Public Property CF As String

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts ACTIVE_STR on every read; the setter stores the enum's description string rather
    ''' than the enum itself.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts AR_STR through ConvertAccessRight on every read. Writing stores the description
    ''' string, which is also what the AccessRight interface member writes.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Public Overridable Property RndvCy As ICollection(Of RndvCy)

    Public Overridable Property RndvContextDetails As ICollection(Of RndvContextDetails)

    Public Overridable Property RndvPrCy As ICollection(Of RndvPrCy)

    Public Overridable Property RndvContextLang As ICollection(Of RndvContextLang)

    ''' <summary>
    ''' These attributes mark the collection that AccessRights returns.
    ''' </summary>
    <AccessRightObject>
    <ConfigurationalAccessRightObject>
    Public Overridable Property RndvContextAc As ICollection(Of RndvContextAc)

    Public Overridable Property RndvPp As ICollection(Of RndvPp)

    Public Overridable Property RndvPpPr As ICollection(Of RndvPpPr)

    Public Overridable Property RndvStPp As ICollection(Of RndvStPp)

    Public Overridable Property RndvScPg As ICollection(Of RndvScPg)

    Public Overridable Property RndvSc As ICollection(Of RndvSc)

    Public Overridable Property RndvRq As ICollection(Of RndvRq)

    Public Overridable Property RndvFr As ICollection(Of RndvFr)

    Public Overridable Property RndvFrIp As ICollection(Of RndvFrIp)

    Public Overridable Property RndvSpContext As ICollection(Of RndvSpContext)

    Public Overridable Property RndvPc As ICollection(Of RndvPc)

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction applied to this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
