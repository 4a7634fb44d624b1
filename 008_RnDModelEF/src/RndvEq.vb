Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The history table and history detail types named here are RndvEqHs and RndvEqHsDetails.
''' </summary>
<ObjectType(ObjectType.Equipment, 15)>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqHsDetails))>
Public Class RndvEq

    Inherits RnD.Model.EF.BaseEntity
    Implements IEventRules
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IConfigurationalEntityWithVersioning
    Implements IDeactivatableEntity
    Implements ITransferableEntityWithoutVersioning
    Implements IHasSequence
    Implements IEntityWithEffectiveDates
    Implements IStatusChangingEntity
    Implements IAssignableToWorkspace
    Implements IEntityWithLastComment

    ''' <summary>
    ''' Reachable only through IEntityWithAccessRights. It reads and writes AR, which in turn
    ''' stores its text form in AR_STR.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' ToList returns a copy, so adding to or removing from the result does not change
            ' RndvEqAc.
            Return Me.RndvEqAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Every navigation collection starts empty, not Nothing, so AccessRights, LanguageView and
    ''' AttachLanguageEntity can be used on a new, unsaved entity. RndvEqEq and RndvEqEqChild
    ''' are separate sets of the same type.
    ''' </summary>
    Public Sub New()
        Me.RndvEqAc = New HashSet(Of RndvEqAc)()
        Me.RndvEqAu = New HashSet(Of RndvEqAu)()
        Me.RndvEqEqTp = New HashSet(Of RndvEqEqTp)()
        Me.RndvEqDetails = New HashSet(Of RndvEqDetails)()
        Me.RndvEqCt = New HashSet(Of RndvEqCt)()
        Me.RndvEqEq = New HashSet(Of RndvEqEq)()
        Me.RndvEqInt = New HashSet(Of RndvEqInt)()
        Me.RndvEqLang = New HashSet(Of RndvEqLang)()
        Me.RndvEqEqChild = New HashSet(Of RndvEqEq)()
        Me.RndvEqMr = New HashSet(Of RndvEqMr)()
        Me.RndvEqDc = New HashSet(Of RndvEqDc)()
        Me.RndvScMe = New HashSet(Of RndvScMe)()
    End Sub

#Region "Language dependent"
    ''' <summary>
    ''' Gets or sets short description of text item.
    ''' </summary>  
    ''' <remarks>Part of language dependent order data.
    ''' RnDIT197 Catch a null to string so the database will not provide a null/nothing value.
    ''' </remarks>
    Public Overloads Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' Which field is read depends only on whether a language delegate is attached.
            ' Without one the main, non-localized field is returned.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            Else
                Return SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty and whitespace-only input is stored as Nothing, so "" and "   " are never
            ' persisted as descriptions.
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' With a language delegate attached, the text goes to the language entity
                ' through the delegate and SHORT_DESC_MAIN stays unchanged. Single throws if
                ' the metadata cache for RndvEq lists no localizable property named
                ' SHORT_DESC, or more than one.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEq)).Single(Function(x) x.Name = NameOf(SHORT_DESC)), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Set in both branches, so the getter returns the value just written while a
            ' delegate is attached.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets description of text item.
    ''' </summary>
    ''' <remarks>Part of language dependent order data.
    ''' RnDIT197 Catch a null to string so the database will not provide a null/nothing value.
    ''' </remarks>
    Public Overloads Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' As with SHORT_DESC, blank input becomes Nothing before it is stored.
            If String.IsNullOrWhiteSpace(value) = True Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Same rule as SHORT_DESC: Single throws unless exactly one localizable
                ' property named DESCRIPTION is registered for RndvEq.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEq)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Kept current in both branches so the delegate-mode getter returns the latest
            ' value.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the delegate behind UpdateLanguageInstanceDelegate. While it is Nothing,
    ''' SHORT_DESC and DESCRIPTION read and write their _MAIN fields.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Gets or sets the method for update language entities if any language 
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

    ''' <summary>
    ''' Provides read-only access to IEnumerable of language entities.
    ''' </summary>
    Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of ILanguageEntity) _
        Implements IHasLanguageEntity.LanguageView
        Get
            ' The result is a new list. Changes to it do not reach RndvEqLang; use
            ' AttachLanguageEntity to add one.
            Return Me.RndvEqLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Attach a language entity to this object.
    ''' </summary>
    ''' <param name="aLangEntity"></param>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored.
        If aLangEntity IsNot Nothing Then
            ' The cast throws InvalidCastException for any ILanguageEntity that is not a
            ' RndvEqLang.
            Me.RndvEqLang.Add(CType(aLangEntity, RndvEqLang))
        End If
    End Sub


#End Region

    ''' <summary>
    ''' EQ is the first component of the entity key.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal

    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    Private _SHORT_DESC_COMPUTED As String

    ''' <summary>
    ''' Gets or sets short description of text item.
    ''' </summary>  
    ''' <remarks>This is a computed property depending on languages UI.
    ''' </remarks>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String

    ''' <summary>
    ''' Gets or sets short description of text item.
    ''' </summary>  
    ''' <remarks>This is the default value of property.</remarks>
    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' Gets or sets description of text item.
    ''' </summary>  
    ''' <remarks>This is a computed property depending on languages UI.
    ''' </remarks>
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

    ''' <summary>
    ''' Gets or sets description of text item.
    ''' </summary>  
    ''' <remarks>This is the default value of property.</remarks>
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Filterable>
    Public Property SERIAL_NO As String

    <Filterable>
    Public Property SUPPLIER As String

    Public Property LO As Decimal?

    Public Property INVEST_COST As Double?

    Public Property INVEST_UNIT As String

    <Filterable>
    Public Property USAGE_COST As Double?

    <Filterable>
    Public Property USAGE_UNIT As String

    ''' <summary>
    ''' Gets or sets the date when the equipment becomes installed. 
    ''' </summary>
    Public Property INSTALL_DATE As DateTimeOffset?

    <Filterable>
    Public Property IN_SERVICE_DATE As DateTimeOffset?

    <Filterable>
    Public Property ACCESSORIES As String

    Public Property OPERATION As String

    Public Property OPERATION_DOC As String

    Public Property OPERATION_DOC_VERSION As Decimal?

    Public Property USAGE As String

    Public Property USAGE_DOC As String

    Public Property USAGE_DOC_VERSION As Decimal?

    Public Property EQ_CLASS As String

    Public Property EQ_COMPONENT As String

    Public Property KEEP_CTOLD As Double?

    Public Property KEEP_CTOLD_UNIT As String

    Private _IS_TEMPLATE_STR As String

    ''' <summary>
    ''' The setter is protected, so outside code changes the flag through IS_TEMPLATE, which
    ''' writes a form ConvertNullableBool can read back.
    ''' </summary>
    <Obsolete()>
    Public Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' IS_TEMPLATE has no field of its own. It converts IS_TEMPLATE_STR on every read and
    ''' writes the enum description back, so both always agree.
    ''' </summary>
    Public Property IS_TEMPLATE As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.IS_TEMPLATE_STR)
        End Get
        Set(value As NullableBool)
            Me.IS_TEMPLATE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Returns the last comment that has been added via 'AddComment(...)-method.
    ''' </summary>
    Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Private _LOG_HS_STR As String

    ''' <summary>
    ''' Gets or sets the logical string attribute for history table
    ''' </summary>
    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the logical attribute for history table
    ''' </summary>
    Public Overloads Property LOG_HS As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    ''' <summary>
    ''' Gets or sets the AllowModify attribute string 
    ''' </summary>
    ''' <remarks>AllowModify string is calculatedin the application, denormalized and stored.</remarks>
    <Obsolete()>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the AllowModify attribute 
    ''' </summary>
    ''' <remarks>AllowModify is calculated and denormalized in the application.</remarks>
    Public Overloads Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String

    ''' <summary>
    ''' Gets or sets the active flag attribute string
    ''' </summary>
    <Obsolete()>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the active flag attribute 
    ''' </summary>
    Public Overloads Property [ACTIVE] As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    <Filterable>
    Public Property WARN_LEVEL As Decimal?

    ''' <summary>
    ''' Gets or sets the status of current revision of this entity. 
    ''' </summary>
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    ''' <summary>
    ''' Gets or sets the change level of current revision of this entity. 
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    ''' <summary>
    ''' Gets or sets the version of change level of current revision of this entity. 
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    Private _AR_STR As String

    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The value is kept only as text in AR_STR: reads convert it with ConvertAccessRight,
    ''' writes store GetDescription of the enum value.
    ''' </summary>
    Public Overloads Property AR As AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private _TRANSFERRED_STR As String

    <Obsolete()>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text in TRANSFERRED_STR, converted on each read and written back as the enum
    ''' description.
    ''' </summary>
    Public Overloads Property TRANSFERRED As NullableBool Implements ITransferableEntityWithoutVersioning.TRANSFERRED
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(Me.TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            Me.TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    <Filterable>
    Public Property CATEGORY As String

    Private Property mWHAT As String

    <Obsolete()>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read, so this property never returns Nothing.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    <Obsolete()>
    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the IntegratedView description, every later assignment is
            ' ignored, so that value cannot be overwritten through this setter. The comparison
            ' runs against the current value, so the assignment that first sets IntegratedView
            ' still goes through.
            If mWHAT <> Global.RnD.Common.Enums.What.IntegratedView.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    <Obsolete()>
    Public Overloads Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' Gets or Sets the Transfer Sequence
    ''' </summary>
    ''' <remarks>Complies with IHasSequence</remarks>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History logging is on by default for every new instance and has to be switched off
    ''' explicitly.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so history is recorded against this instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    <AccessRightObject>
    Public Overridable Property RndvEqAc As ICollection(Of RndvEqAc)

    Public Overridable Property RndvEqAu As ICollection(Of RndvEqAu)

    Public Overridable Property RndvEqEqTp As ICollection(Of RndvEqEqTp)

    Public Overridable Property RndvEqDetails As ICollection(Of RndvEqDetails)

    Public Overridable Property RndvEqCt As ICollection(Of RndvEqCt)

    Public Overridable Property RndvEqEq As ICollection(Of RndvEqEq)

    <ChildAssociationsObject>
    Public Overridable Property RndvEqInt As ICollection(Of RndvEqInt)


    ''' <summary>
    '''Gets or sets the Lifecyle Object related to the Entity
    ''' </summary>
    Public Overridable Property RndvLo As RndvLo

    ''' <summary>
    ''' References the equipment category
    ''' </summary>
    Public Overridable Property RndvEqCat As RndvEqCat


    ''' <summary>
    ''' Gets or sets the Livingobject Language Entities in different languages
    ''' </summary><remarks>Part of multilingual objects</remarks>
    Public Overridable Property RndvEqLang As ICollection(Of RndvEqLang)

    Public Overridable Property RndvEqEqChild As ICollection(Of RndvEqEq)

    Public Overridable Property RndvEqMr As ICollection(Of RndvEqMr)

    Public Overridable Property RndvEqDc As ICollection(Of RndvEqDc)

    Public Overridable Property RndvScMe As ICollection(Of RndvScMe)

    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, not from the fields of this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
