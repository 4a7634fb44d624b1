' Maps one contact row keyed by CONTACT, IC and ICNODE. Each enumerated flag is stored as a string
' in a protected-set `…_STR` property. Its typed companion converts that string on every read
' through an `EdmFunctions` converter and writes back the enum's `GetDescription()` text.
' `IC_SHORT_DESC` and `DESCRIPTION` are localizable: while `UpdateLanguageInstanceDelegate` is
' unset they read and write the `_MAIN` values. Once the delegate is set, writes go through it
' with the property's metadata and reads return the `_COMPUTED` values. Per-language rows live in
' `RndvContactIcLang`, reached through `LanguageView` and `AttachLanguageEntity`.
Imports RnD.Common.Enums

Public Class RndvContactIc
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.IHasLanguageEntity
    Implements RnD.Common.Interfaces.IEntityWithLifecycle
    Implements RnD.Common.Interfaces.IDeactivatableEntity
    Implements RnD.Common.Interfaces.IEntityWithLastComment

    <Model.EF.Attributes.IgnoreTrack()>
    Public Property IC_SHORT_DESC As String
        Get
            'We use a Property override for the Get-method
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' A delegate is present, so the value comes from the `_COMPUTED` copy, which every
                ' set refreshes; without one, the stored main text is the value.
                Return IC_SHORT_DESC_COMPUTED
            Else
                Return IC_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input such as "" or "   " is stored as Nothing, so blank
            ' and missing text look the same to every reader.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' `Single` throws `InvalidOperationException` unless the metadata cache lists
                ' exactly one property for `RndvContactIc` named `IC_SHORT_DESC`. The delegate
                ' receives that metadata, the normalized value and this entity.
                UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvContactIc").Single(Function(x) x.Name = NameOf(IC_SHORT_DESC)), value, Me)
            Else
                ' No delegate is attached, so the value is written straight to the main-language
                ' column.
                IC_SHORT_DESC_MAIN = value
            End If
            'Setting IC_SHORT_DESC_COMPUTED directly is needed as otherwise the main language will never be updated
            IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    <Model.EF.Attributes.IgnoreTrack()>
    Public Property DESCRIPTION As String
        Get
            'We use a Property override for the Get-method
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Same rule as `IC_SHORT_DESC`: a delegate switches reads to the `_COMPUTED` copy.
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input becomes Nothing, as for `IC_SHORT_DESC`.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Needs exactly one cached metadata entry named `DESCRIPTION` for `RndvContactIc`,
                ' otherwise `Single` throws before any value is stored.
                UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvContactIc").Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            'Setting DESCRIPTION_COMPUTED directly is needed as otherwise the main language will never be updated
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned through the interface. Whether it is set decides the read and write
    ''' path of both localizable properties.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance

    ''' <summary>
    ''' Private, so only code holding the entity as `IHasLanguageEntity` can read or assign the
    ''' delegate.
    ''' </summary>
    <Model.EF.Attributes.IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As Common.Interfaces.AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements RnD.Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            ' Builds a new list on each call. Adding to or removing from the returned list leaves
            ' `RndvContactIcLang` unchanged; use `AttachLanguageEntity` to add rows.
            Return RndvContactIcLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. The argument is converted to `RndvContactIcLang` when added, so
        ' another `ILanguageEntity` type fails with a cast error. With the default `HashSet`,
        ' adding the same instance twice has no effect.
        If aLangEntity IsNot Nothing Then RndvContactIcLang.Add(aLangEntity)
    End Sub

    ''' <summary>
    ''' `CONTACT`, `IC` and `ICNODE` together form the key, ordered by the attribute argument.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property CONTACT As Decimal

    <Model.EF.Attributes.EntityKey(2)>
    Public Property IC As Decimal

    Private _IC_SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The setter is protected, so outside code changes this copy only through `IC_SHORT_DESC`,
    ''' which refreshes it on every write.
    ''' </summary>
    <Obsolete>
    Public Property IC_SHORT_DESC_COMPUTED As String
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _IC_SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Written only when no language delegate is attached.
    ''' </summary>
    <Obsolete>
    Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property

    <Model.EF.Attributes.EntityKey(5)>
    Public Property ICNODE As Decimal

    Public Property IP_VERSION As Decimal?

    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' Refreshed by every `DESCRIPTION` set, with or without a delegate.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property DESCRIPTION_MAIN As String

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    Private _IS_PROTECTED_STR As String
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The string column is the only storage. Reads convert `IS_PROTECTED_STR` on each access, and
    ''' writes replace it with the enum's description text.
    ''' </summary>
    Public Property IS_PROTECTED As Common.Enums.ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same string-backed conversion as `IS_PROTECTED`, using `HIDDEN_STR`.
    ''' </summary>
    Public Property HIDDEN As Common.Enums.ThreeState
        Get
            Return Enums.EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Reads convert `LOG_HS_STR` through `ConvertNullableBool`; writes store the description text.
    ''' </summary>
    Public Property LOG_HS As Common.Enums.NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Serves the lifecycle interface and is backed only by `ALLOW_MODIFY_STR`.
    ''' </summary>
    Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements RnD.Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As Common.Enums.AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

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
    ''' Serves the deactivation interface; reads convert `ACTIVE_STR` and writes store the
    ''' description text.
    ''' </summary>
    Public Property ACTIVE As Common.Enums.NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Public Property LC As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.SS

    Public Property UNIQUE_ID As Decimal

    Public Property IMG_LINK As String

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
    ''' Reads convert `AR_STR` through `ConvertAccessRight`; writes store the enum's description.
    ''' </summary>
    Public Property AR As Common.Enums.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first access, so callers never get Nothing. The same list instance is
            ' then returned each time and filled in place.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property


    ''' <summary>
    ''' Collections start as empty `HashSet`s, so a newly constructed entity can be iterated or
    ''' added to without a null check.
    ''' </summary>
    Public Overridable Property RndvContactIcAc As ICollection(Of RndvContactIcAc) = New HashSet(Of RndvContactIcAc)
    Public Overridable Property RndvContact As RndvContact
    Public Overridable Property RndvContactIcLang As ICollection(Of RndvContactIcLang) = New HashSet(Of RndvContactIcLang)
    Public Overridable Property RndvContactIi As ICollection(Of RndvContactIi) = New HashSet(Of RndvContactIi)

    Public Overrides Function ToString() As String
        ' The text form is built by `RnDConnection.GetStringFunction` from this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
