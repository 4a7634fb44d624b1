' Entity for RndvLp rows keyed by the decimal LP, with an OWNER, a LaunchpadType TYPE and three
' child collections. Its one text field, SHORT_DESC, uses a stored main value while no language
' delegate is attached. Once UpdateLanguageInstanceDelegate is set, writes go to that delegate and
' reads return the last value written. The constructor's empty sets let AttachLanguageEntity and
' LanguageView work before any rows are loaded.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Public Class RndvLp
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEntity, IHasSequence

    Public Sub New()
        Me.RndvLpWdg = New HashSet(Of RndvLpWdg)
        Me.RndvLpLang = New HashSet(Of RndvLpLang)
        Me.RndvUsLp = New HashSet(Of RndvUsLp)
    End Sub

#Region "Text Properties"

    <IgnoreTrack>
    Public Property SHORT_DESC As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace input becomes Nothing, so setting "  " stores Nothing in
            ' SHORT_DESC_MAIN or passes Nothing to the delegate.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The PropertyInfo is found by name among the localizable properties registered
                ' for "RndvLp"; Single throws if there is no match or more than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvLp").Single(Function(x As PropertyInfo) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' This is set on both paths, so once a delegate is attached the getter returns the
            ' value just written.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

#End Region

#Region "Language Instances"

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is returned, so adding to or removing from it leaves RndvLpLang
            ' unchanged.
            Return RndvLpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored, and with the HashSet from the constructor an instance already
        ' present is not added again.
        If aLangEntity IsNot Nothing Then
            RndvLpLang.Add(aLangEntity)
        End If
    End Sub

#End Region

#Region "Entity Key"

    <EntityKey(1)>
    Public Property LP As Decimal

#End Region

#Region "Text Properties Main"

#Disable Warning BC42304
    Private _SHORT_DESC_COMPUTED As String

    <Obsolete()>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String

    <Obsolete()>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property
#Enable Warning BC42304
#End Region

#Region "Element Properties"

    Public Property OWNER As Nullable(Of Decimal)

    Public Property TYPE As LaunchpadType

#End Region

#Region "Relationships"

    Public Overridable Property RndvLpWdg As ICollection(Of RndvLpWdg)

    Public Overridable Property RndvLpLang As ICollection(Of RndvLpLang)

    Public Overridable Property RndvUsLp As ICollection(Of RndvUsLp)

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
