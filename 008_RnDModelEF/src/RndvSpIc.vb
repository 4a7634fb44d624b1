' Maps one specification info-card row as an entity keyed by SP, SP_VERSION, IC and ICNODE, and
' exposes it through the interfaces listed on the class, mostly by forwarding to its own public
' properties. Four text properties share one pattern: each setter turns blank input into Nothing
' and, when a language delegate is attached, passes the value to that delegate instead of the
' _MAIN field, while the _COMPUTED field always receives it. Enum-valued flags are stored as
' strings in _STR fields and converted on every read and write. Related rows are reached through
' navigation collections that the constructor creates empty.
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports System.Reflection
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History

''' <summary>
''' The constructor sets EnableHistory to True, so every new instance starts with history enabled
''' alongside the history types named in these attributes.
''' </summary>
<ObjectType(ObjectType.SpecificationInfoCard,64)>
<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIcHsDetails))>
Public Class RndvSpIc
    Inherits BaseEntity
    Implements IInfoCardEntity
    Implements IUiSynchronizable
    Implements IUseConfigurationOnTranslation
    Implements IEntityWithAccessRights

    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IHasOverridableLanguageEntity
    Implements IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IAssignableToWorkspace
    Implements IEventRules
    Implements IHasNodeNumber

    ''' <summary>
    ''' The collections are created here so that they are never Nothing on a new instance.
    ''' AttachLanguageEntity adds straight to RndvSpIcLang and would throw a NullReferenceException
    ''' otherwise. mLifeCycleEvaluationPath is left as Nothing so LifeCycleEvaluationPath builds it
    ''' on first read.
    ''' </summary>
    Public Sub New()
        Me.UseConfigurationalLanguageData = True
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        Me.RndvSpIis = New HashSet(Of RndvSpIi)()
        Me.RndvSpIcAc = New HashSet(Of RndvSpIcAc)()
        Me.RndvSpIcAus = New HashSet(Of RndvSpIcAu)()
        Me.RndvSpIcLang = New HashSet(Of RndvSpIcLang)
    End Sub

    ''' <summary>
    ''' These private members implement IInfoCardEntity explicitly. Most of them forward to the
    ''' public property of the same name, so reads and writes through the interface behave exactly
    ''' like direct ones, including the blank-to-Nothing rule and the language delegate routing.
    ''' </summary>
    Private Property IInfoCardEntity_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
        Get
            Return Me.DESCRIPTION
        End Get
        Set(value As String)
            Me.DESCRIPTION = value
        End Set
    End Property

    Private Property IInfoCardEntity_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
        Get
            Return Me.DSP_TITLE
        End Get
        Set(value As String)
            Me.DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
        Get
            Return Me.IC_SHORT_DESC
        End Get
        Set(value As String)
            Me.IC_SHORT_DESC = value
        End Set
    End Property
    Private Property IInfoCardEntity_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
        Get
            Return Me.LOG_HS
        End Get
        Set(value As NullableBool)
            Me.LOG_HS = value
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing, the default of NullableBool, and the setter discards its
    ''' value, so a value set through the interface cannot be read back.
    ''' </summary>
    Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
        Get
            Return Nothing
        End Get
        Set(value As NullableBool)

        End Set
    End Property

    Private Property IInfoCardEntity_HIDDEN As ThreeState Implements IInfoCardEntity.HIDDEN
        Get
            Return Me.HIDDEN
        End Get
        Set(value As ThreeState)
            Me.HIDDEN = value
        End Set
    End Property

    Private Property IInfoCardEntity_IS_PROTECTED As ThreeState Implements IInfoCardEntity.IS_PROTECTED
        Get
            Return Me.IS_PROTECTED
        End Get
        Set(value As ThreeState)
            Me.IS_PROTECTED = value
        End Set
    End Property
    Private Property IInfoCardEntity_WINSIZE_Y As Decimal Implements IInfoCardEntity.WINSIZE_Y
        Get
            Return Me.WINSIZE_Y
        End Get
        Set(value As Decimal)
            Me.WINSIZE_Y = value
        End Set
    End Property
    Private Property IInfoCardEntity_WINSIZE_X As Decimal Implements IInfoCardEntity.WINSIZE_X
        Get
            Return Me.WINSIZE_X
        End Get
        Set(value As Decimal)
            Me.WINSIZE_X = value
        End Set
    End Property

    ''' <summary>
    ''' The getter is fixed to "SP" and the setter discards its value, so every instance reports the
    ''' same class through the interface.
    ''' </summary>
    Private Property IInfoCardEntity_IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
        Get
            Return "SP"
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Both execution dates always read as Nothing and ignore writes.
    ''' </summary>
    Private Property IInfoCardEntity_EXEC_START_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
        Get
            Return Nothing
        End Get
        Set(value As DateTimeOffset?)

        End Set
    End Property

    Private Property IInfoCardEntity_EXEC_END_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
        Get
            Return Nothing
        End Get
        Set(value As DateTimeOffset?)

        End Set
    End Property

    ''' <summary>
    ''' The constructor sets this to True.
    ''' </summary>
    Friend Property UseConfigurationalLanguageData As Boolean Implements IUseConfigurationOnTranslation.UseConfigurationalLanguageData

    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As AccessRight)
            Me.AR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new list on each call, so adding to or removing from the result leaves
    ''' RndvSpIcAc unchanged.
    ''' </summary>
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return Me.RndvSpIcAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' The getter returns Nothing whenever the RndvIp navigation is not set.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvIp
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The New expression is evaluated before GetOrAdd runs, so a fresh dictionary is built
            ' on every read even though only the first one stored for this type name is kept.
            ' Renaming any of these properties makes GetProperty return Nothing, and adding a
            ' Nothing key makes the initializer throw.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo)() From
               {
                   {GetType(RndvSpIcLang).GetProperty("IC_SHORT_DESC"), GetType(RndvIpLang).GetProperty("SHORT_DESC")},
                   {GetType(RndvSpIcLang).GetProperty("DESCRIPTION"), GetType(RndvIpLang).GetProperty("DESCRIPTION")},
                   {GetType(RndvSpIcLang).GetProperty("DSP_TITLE"), GetType(RndvIpLang).GetProperty("DSP_TITLE")}
               })
        End Get

    End Property
    ''' <summary>
    ''' The localization metadata is looked up under the literal "RndvSpIc". The mapping above uses
    ''' GetType().Name instead.
    ''' </summary>
    <IgnoreTrack>
    Public Property IC_SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get

            ' With a language delegate attached, reads come from the COMPUTED copy, which the
            ' setter keeps equal to the last assigned value. Without one, reads come from the MAIN
            ' field.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return IC_SHORT_DESC_COMPUTED
            End If
            Return IC_SHORT_DESC_MAIN
        End Get

        Set(ByVal value As String)

            ' Blank or whitespace-only input such as "   " is stored as Nothing, so empty text
            ' never reaches either field or the delegate.
            If String.IsNullOrWhiteSpace(value) = True Then

                value = Nothing

            End If

            ' Single throws if LocalizableProperties("RndvSpIc") holds no IC_SHORT_DESC entry or
            ' more than one. In this branch MAIN is left untouched and the delegate receives the
            ' value instead.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Dim lLanguagePropertyName = LanguageMetadataCache.LocalizableProperties("RndvSpIc"). _
                      Single(Function(x) x.Name = "IC_SHORT_DESC")

                Me.UpdateLanguageInstanceDelegate.Invoke(lLanguagePropertyName, value, Me)

            Else

                IC_SHORT_DESC_MAIN = value

            End If

            ' COMPUTED is written in both branches so that the delegate-mode getter returns what
            ' was just set.
            IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' This follows the same delegate, MAIN and COMPUTED pattern as IC_SHORT_DESC. Unlike the other
    ''' three text properties, it has no IgnoreTrack attribute.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If
            Return DESCRIPTION_MAIN
        End Get
        Set(ByVal value As String)

            If String.IsNullOrWhiteSpace(value) = True Then

                value = Nothing

            End If

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Dim lLanguagePropertyName = LanguageMetadataCache.LocalizableProperties("RndvSpIc"). _
                     Single(Function(x) x.Name = "DESCRIPTION")

                Me.UpdateLanguageInstanceDelegate.Invoke(lLanguagePropertyName, value, Me)

            Else

                DESCRIPTION_MAIN = value

            End If

            DESCRIPTION_COMPUTED = value

        End Set
    End Property

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' This uses the IC_SHORT_DESC pattern, writing to DSP_TITLE_MAIN or to the delegate. The
    ''' CanBeOverriden marker sits only on this property.
    ''' </summary>
    <IgnoreTrack>
    <CanBeOverriden("DSP_TITLE")>
    Public Property DSP_TITLE As String
        Get


            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            End If
            Return DSP_TITLE_MAIN

        End Get

        Set(ByVal value As String)

            If String.IsNullOrWhiteSpace(value) = True Then

                value = Nothing

            End If


            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Dim lLanguagePropertyName = LanguageMetadataCache.LocalizableProperties("RndvSpIc"). _
                      Single(Function(x) x.Name = "DSP_TITLE")

                Me.UpdateLanguageInstanceDelegate.Invoke(lLanguagePropertyName, value, Me)

            Else

                DSP_TITLE_MAIN = value

            End If

            DSP_TITLE_COMPUTED = value

        End Set
    End Property
    ''' <summary>
    ''' This uses the same pattern. Its MAIN and COMPUTED properties are auto-properties with public
    ''' setters, unlike the other three pairs.
    ''' </summary>
    <IgnoreTrack>
    Public Property LAST_COMMENT As String
        Get


            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return LAST_COMMENT_COMPUTED
            End If
            Return LAST_COMMENT_MAIN

        End Get

        Set(ByVal value As String)

            If String.IsNullOrWhiteSpace(value) = True Then

                value = Nothing

            End If

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Dim lLanguagePropertyName = LanguageMetadataCache.LocalizableProperties("RndvSpIc"). _
                      Single(Function(x) x.Name = "LAST_COMMENT")

                Me.UpdateLanguageInstanceDelegate.Invoke(lLanguagePropertyName, value, Me)

            Else

                LAST_COMMENT_MAIN = value

            End If

            LAST_COMMENT_COMPUTED = value

        End Set
    End Property

    ''' <summary>
    ''' This field holds the delegate exposed as UpdateLanguageInstanceDelegate. Whether it is
    ''' Nothing switches all four localizable properties between MAIN mode and delegate mode.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance _
    Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns a new list, so items added to it are not attached. Use
    ''' AttachLanguageEntity to add one.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvSpIcLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. The argument is converted to RndvSpIcLang on Add, so any
    ''' other ILanguageEntity implementation fails with an InvalidCastException. While the
    ''' collection is still the constructor's HashSet, adding the same instance twice has no effect.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then

            Me.RndvSpIcLang.Add(aLangEntity)

        End If
    End Sub

    ''' <summary>
    ''' The key parts carry orders 1, 3, 4 and 7, and SP_VALUE between them is not part of the key.
    ''' </summary>
    <EntityKey(1)>
    Public Property SP As Decimal

    Public Property SP_VALUE As String

    <EntityKey(3)>
    Public Property SP_VERSION As Decimal

    <EntityKey(4)>
    Public Property IC As Decimal

    ''' <summary>
    ''' Protected setters mean only this class or a subclass can write the backing copies. Outside
    ''' code goes through IC_SHORT_DESC.
    ''' </summary>
    Private _IC_SHORT_DESC_COMPUTED As String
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
    <Obsolete>
    Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property

    <EntityKey(7)>
    Public Property ICNODE As Decimal
    ''' <summary>
    ''' Aliases ICNODE, the last key part, so setting NodeNumber changes the entity's key.
    ''' </summary>
    Public Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            Return ICNODE
        End Get
        Set(value As Decimal)
            ICNODE = value
        End Set
    End Property

    Public Property IP_VERSION As Decimal?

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

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    ''' <summary>
    ''' This holds the text form of IS_PROTECTED.
    ''' </summary>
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
    ''' Each read parses the stored text with ConvertThreeState, and each write stores the enum's
    ''' description text. A round trip therefore relies on the converter accepting what
    ''' GetDescription produces.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = EnumExtensions.GetDescription(value)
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
    ''' This uses the same string-backed conversion as IS_PROTECTED, here for HIDDEN_STR.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete>
    Public Property LAST_COMMENT_COMPUTED As String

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
    ''' This string-backed flag is exposed through IInfoCardEntity.LOG_HS.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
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
    ''' This string-backed value satisfies IStatusChangingEntity together with SS.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IStatusChangingEntity.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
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
    ''' This string-backed flag is what IDeactivatableEntity reads and writes.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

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
    ''' The explicit IEntityWithAccessRights.AccessRight member reads and writes through this
    ''' property, so the stored value is AR_STR's text.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    <Obsolete>
    Public Property LAST_COMMENT_MAIN As String

    Public Property IMG_LINK As String

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Private _FREQ_TP_STR As String
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' This is string-backed like the other enum properties, parsed with ConvertFrequencyType.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' This stays Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?)

    ''' <summary>
    ''' The list is created lazily and the same instance is returned each time, so entries callers
    ''' add stay on the entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    ''' <summary>
    ''' Once mWHAT holds the description of What.ObjectCreated, every later assignment is ignored.
    ''' For example, setting the created marker and then another value leaves the created marker in
    ''' place.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.ObjectCreated) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own audit target, so audit fields are read from and written to this
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvSpIis As ICollection(Of RndvSpIi)

    Public Overridable Property RndvSp As RndvSp

    ''' <summary>
    ''' This collection backs the AccessRights list returned through IEntityWithAccessRights.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvSpIcAc As ICollection(Of RndvSpIcAc)

    Public Overridable Property RndvSpIcAus As ICollection(Of RndvSpIcAu)

    ''' <summary>
    ''' This is the parent returned as ParentView for language lookups.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIp As RndvIp

    Public Overridable Property RndvSpIcLang As ICollection(Of RndvSpIcLang)

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' The text form comes entirely from RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
