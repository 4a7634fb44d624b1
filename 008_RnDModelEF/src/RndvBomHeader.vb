' Adds behaviour to RndvBomHeader: attributes name its object type and history types, and the
' class links into access-right and language handling. A new instance turns history on and starts
' with empty collections. DESCRIPTION goes through the language delegate when one is set and to
' DESCRIPTION_MAIN otherwise. In both cases it also copies the value to DESCRIPTION_COMPUTED.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Common
Imports RnD.Model.EF.Attributes

<ObjectType(ObjectType.BillOfMaterialHeader, 3)> _
<HistoryTable(GetType(RndvBomHeaderHs))> _
<HistoryDetails(GetType(RndvBomHeaderHsDetails))> _
Partial Public Class RndvBomHeader
    Inherits BaseEntity
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IAuditable


    Public Sub New()

        ' History is on by default; callers that do not want it must set EnableHistory to False
        ' after construction.
        EnableHistory = True
        Me.RndvBomHeaderLang = New HashSet(Of RndvBomHeaderLang)()
        Me.RndvBomHeaderAc = New HashSet(Of RndvBomHeaderAc)()
        Me.RndvBomItem = New HashSet(Of RndvBomItem)()
    End Sub

    'Implementation of  IEntityWithAccessRights
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(ByVal value As AccessRight)
            AR = value
        End Set
    End Property

    'Implementation of  IEntityWithAccessRights
    Private ReadOnly Property AccessRights As System.Collections.Generic.IEnumerable(Of RnD.Common.Interfaces.IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on each read, so adding to or removing from the result leaves
            ' RndvBomHeaderAc unchanged.
            Return RndvBomHeaderAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            ' The delegate decides the source: without it the DESCRIPTION_MAIN value is returned,
            ' and with it the value held in DESCRIPTION_COMPUTED.
            Return If(UpdateLanguageInstanceDelegate Is Nothing, DESCRIPTION_MAIN, DESCRIPTION_COMPUTED)
        End Get
        Set(value As String)
            ' Blank input is normalised, so "  " is passed on and stored as Nothing, not as
            ' spaces.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cache for "RndvBomHeader" has no DESCRIPTION entry or more
                ' than one.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvBomHeader").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Written in both branches, so a read with a delegate set returns the value just
            ' assigned.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Assigning or clearing this delegate switches where DESCRIPTION reads and writes.
    ''' </summary>
    <IgnoreSerialization()> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list each time; changes to it do not reach RndvBomHeaderLang.
            Return Me.RndvBomHeaderLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored, and an entity of another ILanguageEntity type makes DirectCast
            ' throw InvalidCastException.
            Me.RndvBomHeaderLang.Add(DirectCast(aLangEntity, RndvBomHeaderLang))
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
