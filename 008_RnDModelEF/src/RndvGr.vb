Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.MetaData

''' <summary>
''' Registers the entity as reference data with its history table and history details types. The
''' number is part of the object type registration.
''' </summary>
<ObjectType(ObjectType.ComponentGroup, 21)>
<HistoryTable(GetType(RndvGrHs))>
<HistoryDetails(GetType(RndvGrHsDetails))>
Public Class RndvGr : Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, ITransferableEntityWithoutVersioning,
                IHasSequence, IEntityWithEffectiveDates, IStatusChangingEntity, IAssignableToWorkspace

#Region "Construction and Disposal"
    ' Note that any additional constructor overloads of partial classes may introduce new dependencies that will
    ' be injected by DI.

    Public Sub New()
        ' The collections are created here so AttachLanguageEntity and other callers can add
        ' to them without checking for Nothing first.
        Me.RndvGrLang = New HashSet(Of RndvGrLang)
        Me.RndvCompGr = New HashSet(Of RndvCompGr)
    End Sub

#End Region

#Region "Entity Management"
    ' Code in this part of the partial class is executed by the Entity Framework; hence this code should not be
    ' executed explicitly.

#Region "Language Interface"

    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Excluded from serialization because a delegate cannot be carried across a serialization
    ''' boundary.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' This returns a new list on each call. Adding to or removing from it does not
            ' change RndvGrLang.
            Return RndvGrLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. Any other type than RndvGrLang makes DirectCast throw an
        ' InvalidCastException.
        If aLangEntity IsNot Nothing Then
            RndvGrLang.Add(DirectCast(aLangEntity, RndvGrLang))
        End If
    End Sub

    Private _SHORT_DESC_MAIN As String

    ''' <summary>
    ''' Holds the short description of the parent entity in the main language. A non-editable copy in the
    ''' current language will be stored as a computed value in the [SHORT_DESC_COMPUTED] column. This is needed
    ''' because SQL views cannot dynamically compute values based on the selected language. Code-wise, the
    ''' showing of the current language and different languages is done in a transparent manner via the
    ''' [SHORT_DESC] generic partial property.
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("This is an internal property needed to implement an interface. Always use the 'SHORT_DESC' property instead.")>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _SHORT_DESC_COMPUTED As String

    ''' <summary>
    ''' Holds the short description of the parent entity in the current language. It is updated each time
    ''' the parent entity is retrieved from the database by means of the <see cref="IHasLanguageEntity.UpdateLanguageInstance"/>
    ''' method which in turn is triggered when a method of the <see cref="IHasLanguageEntity"/> interface is invoked.
    ''' </summary>
    ''' <remarks>This property cannot be updated as it will be recomputed the next time the parent entity is retrieved from the database.</remarks>
    <Obsolete("This is an internal property needed to implement an interface. Always use the 'SHORT_DESC' property instead.")>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String

    ''' <summary>
    ''' Holds the description of the parent entity in the main language. A non-editable copy in the
    ''' current language will be stored as a computed value in the [DESCRIPTION_COMPUTED] column. This is needed
    ''' because SQL views cannot dynamically compute values based on the selected language. Code-wise, the
    ''' showing of the current language and different languages is done in a transparent manner via the
    ''' [DESCRIPTION] generic partial property.
    ''' </summary>
    ''' <remarks></remarks>
    <Obsolete("This is an internal property needed to implement an interface. Always use the 'SHORT_DESC' property instead.")>
    Public Property DESCRIPTION_MAIN As String 'NCLOB
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' Holds the description of the parent entity in the current language. It is updated each time
    ''' the parent entity is retrieved from the database by means of the <see cref="IHasLanguageEntity.UpdateLanguageInstance"/>
    ''' method which in turn is triggered when a method of the <see cref="IHasLanguageEntity"/> interface is invoked.
    ''' </summary>
    ''' <remarks>This property cannot be updated as it will be recomputed the next time the parent entity is retrieved from the database.</remarks>
    <Obsolete("This is an internal property needed to implement an interface. Always use the 'SHORT_DESC' property instead.")>
    Public Property DESCRIPTION_COMPUTED As String 'NCLOB
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

#End Region

#End Region

#Region "Model Properties"

#Region "generated"

    ''' <summary>
    ''' GR is the first part of the natural key. Changing it gives the record a different
    ''' identity.
    ''' </summary>
    <EntityKey(1)>
    Public Property GR As Decimal

    <IgnoreSerialization>
    Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

    <IgnoreSerialization>
    Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

    <IgnoreSerialization>
    Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    Private _ACTIVE_STR As String

    <Obsolete("This is an internal property needed to implement an interface. Always use the 'ACTIVE' property instead.")>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    <IgnoreSerialization>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' The flag is persisted only as text in ACTIVE_STR. The getter converts the stored
            ' string and the setter writes the enum description, so both properties always
            ' describe the same value.
            Return ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    <Obsolete("This is an internal property needed to implement an interface. Always use the 'ALLOW_MODIFY' property instead.")>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    <IgnoreSerialization>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' Stored as text in ALLOW_MODIFY_STR and converted on every read, so only values
            ' produced by GetDescription round-trip reliably.
            Return ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    <IgnoreSerialization>
    Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    <IgnoreSerialization>
    Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    <IgnoreSerialization>
    Public Property LAST_MODIFIED As Nullable(Of DateTimeOffset) Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    Private _TRANSFERRED_STR As String

    <Obsolete("This is an internal property needed to implement an interface. Always use the 'TRANSFERRED' property instead.")>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    <IgnoreSerialization>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            ' Backed by TRANSFERRED_STR in the same way as ACTIVE.
            Return ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    ' FK for LogByte streaming functionality
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _LOG_HS_STR As String

    <Obsolete("This is an internal property needed to implement an interface. Always use the 'LOG_HS' property instead.")>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool
        Get
            ' Backed by LOG_HS_STR in the same way as ACTIVE. Unlike the other flags, this one
            ' is not excluded from serialization.
            Return ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing

    Friend ReadOnly Property LifeCycleEvaluationPath() As List(Of Nullable(Of Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access, so callers never receive Nothing. Entries
            ' added to it stay on this instance for later reads.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
            End If

            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Propose description the value is locked: later assignments,
            ' including clearing it, are silently ignored. Any other value can still be
            ' overwritten freely.
            If mWHAT <> RnD.Common.Enums.What.Propose.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' In case the entity is about to be updated and the lifecycle is used, value of the TR_SEQ column of the entity in the database at the moment of updating.
    ''' When the lifecycle is not used, then it is set to the current value of the CHG_SEQ collumn.
    ''' </summary>
    <IgnoreSerialization>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    ''' <summary>
    ''' In case the entity is about to be updated and the lifecycle is used, value of the EV_SEQ column of the entity in the database at the moment of updating.
    ''' When the lifecycle is not used, then it is set to the current value of the MOD_SEQ collumn.
    ''' </summary>
    <IgnoreSerialization>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is recorded by default. It must be set to False explicitly to suppress it for an
    ''' instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable entity, so history settings are read from this
            ' instance.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvGrLang As ICollection(Of RndvGrLang)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvCompGr As ICollection(Of RndvCompGr)

#End Region

#Region "not generated"

#End Region
#End Region

#Region "standard methods"

    Public Overrides Function ToString() As String
        ' Text formatting is delegated to the connection, so the output is not defined in this
        ' class.
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

#Region "Custom Properties"

    ' begin same as in RndvGrLang
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The delegate decides which backing value is current. When it is set, the
            ' computed copy holds the text in the current language; otherwise the
            ' main-language column is read directly.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so an empty string and a
            ' missing description are never kept as two different states.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the localizable metadata for RndvGr has no entry named
                ' SHORT_DESC or more than one, so the name here must match the metadata
                ' exactly.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvGr)).Single(
                    Function(x) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If

            ' The computed copy is written in both branches so the getter returns the new
            ' value at once, before the entity is reloaded and the value is recomputed.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Same rule as SHORT_DESC: the delegate decides whether the current-language copy
            ' or the main-language column is returned.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only input is normalised to Nothing, as for SHORT_DESC.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata has exactly one localizable property named
                ' DESCRIPTION.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvGr)).Single(
                    Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If

            ' Kept in step in both branches so the getter reflects the assignment immediately.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property
    ' end same as in RndvGrLang

#End Region


End Class
