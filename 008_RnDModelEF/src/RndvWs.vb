' Defines an Entity Framework entity for a worksheet record, with history tracking enabled and a
' set of related collections initialized at construction. Several columns are stored as strings
' behind Obsolete members and exposed as typed NullableBool, AllowModify or AccessRight
' properties, converted through EdmFunctions on every read and through GetDescription on every
' write. WT_SHORT_DESC and DESCRIPTION are localizable. While no language delegate is set, they
' read and write the main-language columns. Once a delegate is set, writes go through the delegate
' and reads return the computed copy. WS and UNIQUE_ID share one backing field, and so do WS_VALUE
' and SHORT_DESC, so writing either name of a pair changes both.
Imports System.ComponentModel.DataAnnotations.Schema

Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' These attributes tag the class with its object type and name the entity types that hold its
''' history rows and history details, which are used because the constructor switches EnableHistory
''' on.
''' </summary>
<ObjectType(ObjectType.Worksheet, 79)>
<HistoryTable(GetType(RndvWsHs))>
<HistoryDetails(GetType(RndvWsHsDetails))>
Public Class RndvWs
        Inherits BaseEntity
        Implements IEventRules, IUiSynchronizable, IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IHasParentLanguageEntity, IEntityWithLifecycle, Common.History.IAuditable, IHasAuditableEntity, IEntityWithExecDates, IDeactivatableEntity, IHasSequence, IStatusChangingEntity, IAssignableToWorkspace, IEntityWithLastComment

        ''' <summary>
        ''' Every instance starts with history enabled and with empty HashSets for each collection
        ''' reference, so Add calls such as the one in AttachLanguageEntity work without a null
        ''' check; the single-valued references (RndvWt, RndvLc, RndvSs, RndvUs) stay Nothing until
        ''' assigned or loaded.
        ''' </summary>
        Sub New()
            EnableHistory = True
            Me.RndvWsAc = New HashSet(Of RndvWsAc)
            Me.RndvWsSc = New HashSet(Of RndvWsSc)
            Me.RndvWsScMe = New HashSet(Of RndvWsScMe)
            Me.RndvWsScIi = New HashSet(Of RndvWsScIi)
            Me.RndvWsIc = New HashSet(Of RndvWsIc)
            Me.RndvWsAu = New HashSet(Of RndvWsAu)
            Me.RndvWsLang = New HashSet(Of RndvWsLang)
            Me.RndvWsIi = New HashSet(Of RndvWsIi)
        End Sub

#Region "IEntityWithAccessRights Implementation"

        ''' <summary>
        ''' The interface member is a private alias for AR, so reads and writes through
        ''' IEntityWithAccessRights go through the AR_STR string conversion just like direct use of
        ''' AR.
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
        ''' ToList builds a new list on each call, so adding to or removing from the returned
        ''' sequence does not change RndvWsAc.
        ''' </summary>
        Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
            Get
                Return RndvWsAc.Cast(Of IAccessRightEntity).ToList
            End Get
        End Property

#End Region

#Region "IHasLanguageEntity Implementation"

        ''' <summary>
        ''' The language parent is whatever RndvWt currently holds, so this is Nothing when the
        ''' workspace type reference is unset or not loaded.
        ''' </summary>
        Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
            Get
                Return RndvWt
            End Get
        End Property

        ''' <summary>
        ''' Otherwise the WT_SHORT_DESC and DESCRIPTION variables are used. 
        ''' </summary>
        ''' <value></value>
        Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
            Get
                ' The mapping is cached per runtime type name, so a derived runtime type gets its
                ' own entry. The dictionary argument is built on every call, but GetOrAdd keeps
                ' the first one stored for a name and returns it afterwards. It pairs
                ' RndvWsLang.WT_SHORT_DESC with RndvWtLang.SHORT_DESC and RndvWsLang.DESCRIPTION
                ' with RndvWtLang.DESCRIPTION.
                Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name,
                                                     New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                       {GetType(RndvWsLang).GetProperty(NameOf(Global.RnD.Model.EF.RndvWsLang.WT_SHORT_DESC)), GetType(RndvWtLang).GetProperty(NameOf(RndvWtLang.SHORT_DESC))},
                       {GetType(RndvWsLang).GetProperty(NameOf(Global.RnD.Model.EF.RndvWsLang.DESCRIPTION)), GetType(RndvWtLang).GetProperty(NameOf(RndvWtLang.DESCRIPTION))}
                       })
            End Get
        End Property

        <Filterable>
        <IgnoreTrack>
        Public Property WT_SHORT_DESC As String
            Get
                ' The read source depends only on whether a language delegate is set: without one
                ' it reads the main-language column, and with one it reads the computed copy that
                ' the setter keeps current.
                If UpdateLanguageInstanceDelegate Is Nothing Then
                    Return WT_SHORT_DESC_MAIN
                Else
                    Return WT_SHORT_DESC_COMPUTED
                End If
            End Get
            Set(value As String)
                ' Blank input is normalized, so "   " is stored and passed on as Nothing rather
                ' than as whitespace.
                If String.IsNullOrWhiteSpace(value) Then
                    value = Nothing
                End If
                If UpdateLanguageInstanceDelegate Is Nothing Then
                    WT_SHORT_DESC_MAIN = value
                Else
                    ' With a delegate set, the main-language column is left untouched and the
                    ' value goes to the delegate together with the PropertyInfo registered under
                    ' this class name. Single throws unless exactly one registered property is
                    ' named WT_SHORT_DESC.
                    UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvWs)).Single(Function(x) x.Name = NameOf(WT_SHORT_DESC)), value, Me)
                End If
                ' The computed copy is written in both branches, so a read right after a write
                ' returns the normalized value whichever source the getter uses.
                WT_SHORT_DESC_COMPUTED = value
            End Set
        End Property

        ''' <summary>
        ''' DESCRIPTION follows the same pattern as WT_SHORT_DESC: blank becomes Nothing, the main
        ''' column is written only without a delegate, the delegate receives the DESCRIPTION
        ''' PropertyInfo otherwise, and DESCRIPTION_COMPUTED always takes the value.
        ''' </summary>
        <IgnoreTrack>
        Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
            Get
                If UpdateLanguageInstanceDelegate Is Nothing Then
                    Return DESCRIPTION_MAIN
                Else
                    Return DESCRIPTION_COMPUTED
                End If
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then
                    value = Nothing
                End If
                If UpdateLanguageInstanceDelegate Is Nothing Then
                    DESCRIPTION_MAIN = value
                Else
                    UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvWs)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
                End If
                DESCRIPTION_COMPUTED = value
            End Set
        End Property

        ''' <summary>
        ''' This field backs UpdateLanguageInstanceDelegate even though its name differs. Its null
        ''' state is what switches the localizable properties between main-language and
        ''' delegate-driven behaviour.
        ''' </summary>
        Private _AddLanguageInstanceDelegate As AddLanguageInstance

        ''' <summary>
        ''' The property is private and implements the interface member, so code can set it only
        ''' through IHasLanguageEntity. It carries IgnoreSerialization.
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
        ''' This returns a new list on each call, so adding to the result does not attach a
        ''' translation; use AttachLanguageEntity to add one to RndvWsLang.
        ''' </summary>
        Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
            Get
                Return RndvWsLang.Cast(Of ILanguageEntity).ToList
            End Get
        End Property

        ''' <summary>
        ''' A Nothing argument is silently ignored. Any other argument is converted to the
        ''' collection's RndvWsLang element type, so it must be an RndvWsLang instance or the
        ''' conversion fails at run time.
        ''' </summary>
        Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
            If Not aLangEntity Is Nothing Then
                RndvWsLang.Add(aLangEntity)
            End If
        End Sub

#End Region

#Region "Properties"

        Private _WS As Decimal
        ''' <summary>
        ''' WS and UNIQUE_ID read and write the same _WS field, so setting WS to 5 makes UNIQUE_ID
        ''' return 5 as well.
        ''' </summary>
        Public Property WS As Decimal
            Get
                Return _WS
            End Get
            Set(value As Decimal)
                _WS = value
            End Set
        End Property

        ''' <summary>
        ''' UNIQUE_ID is the entity key declared for this type and is an alias of WS rather than a
        ''' separate value.
        ''' </summary>
        <EntityKey(1)>
        Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
            Get
                Return _WS
            End Get
            Set(value As Decimal)
                _WS = value
            End Set
        End Property

        Public Property WT As Decimal?

        Public Property WT_VERSION As Decimal?

        ''' <summary>
        ''' The computed description has a protected setter. Outside derived types, it is written
        ''' only through the DESCRIPTION setter.
        ''' </summary>
        Private _DESCRIPTION_COMPUTED As String

        ''' <summary>
        '''  pre-computed string on lang for this user
        ''' </summary>
        ''' <value>The DESCRIPTION_COMPUTED.</value>
        <Obsolete>
        Public Property DESCRIPTION_COMPUTED As String
            Get
                Return _DESCRIPTION_COMPUTED
            End Get
            Protected Set(value As String)
                _DESCRIPTION_COMPUTED = value
            End Set
        End Property

        ''' <summary>
        ''' The main-language description is written only when no language delegate is set, and it
        ''' is what DESCRIPTION returns in that state.
        ''' </summary>
        Private _DESCRIPTION_MAIN As String

        ''' <summary>
        ''' Content in the main language
        ''' </summary>
        ''' <value>The DESCRIPTION.</value>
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
        Public Property CREATION_DATE As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property CREATED_BY As Nullable(Of Decimal)


        Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

        Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

        <Filterable>
        Public Property PRIORITY As Nullable(Of Decimal)

        <Filterable>
        Public Property DUE_DATE As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property RESPONSIBLE As Nullable(Of Decimal)

        Public Property SC_COUNTER As Decimal

        Public Property MIN_ROWS As Decimal

        Public Property MAX_ROWS As Decimal

        ''' <summary>
        ''' The stored text behind COMPLETE. It is filled only through the COMPLETE setter or by
        ''' derived code.
        ''' </summary>
        Private _COMPLETE_STR As String

        <Obsolete>
        Public Property COMPLETE_STR As String
            Get
                Return _COMPLETE_STR
            End Get
            Protected Set(value As String)
                _COMPLETE_STR = value
            End Set
        End Property

        ''' <summary>
        ''' Each read converts COMPLETE_STR with ConvertNullableBool and each write stores
        ''' value.GetDescription. A round trip returns the same value only as long as those two
        ''' conversions agree on the text.
        ''' </summary>
        <Filterable>
        Public Property COMPLETE As NullableBool
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(COMPLETE_STR)
            End Get
            Set(value As NullableBool)
                COMPLETE_STR = value.GetDescription
            End Set
        End Property

        Public Property VALID_CF As String

        ''' <summary>
        ''' Document with the description of respective workspace (=document template)
        ''' </summary>
        ''' <value>The descr_DOC.</value>
        Public Property DESCR_DOC As String

        Public Property DESCR_DOC_VERSION As Nullable(Of Decimal)

        <Filterable>
        Public Property DATE1 As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property DATE2 As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property DATE3 As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property DATE4 As Nullable(Of DateTimeOffset)

        <Filterable>
        Public Property DATE5 As Nullable(Of DateTimeOffset)


        Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

        Public Property WS_CLASS As String

        Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC

        Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION

        Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

        Private _WS_VALUE As String
        ''' <summary>
        ''' WS_VALUE shares _WS_VALUE with SHORT_DESC, so the two names always hold the same string.
        ''' </summary>
        Public Property WS_VALUE As String
            Get
                Return _WS_VALUE
            End Get
            Set(value As String)
                _WS_VALUE = value
            End Set
        End Property

        ''' <summary>
        ''' SHORT_DESC is the IHasDescriptions short description and is simply another name for
        ''' WS_VALUE, with no whitespace normalization, unlike WT_SHORT_DESC.
        ''' </summary>
        <Filterable>
        Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
            Get
                Return _WS_VALUE
            End Get
            Set(value As String)
                _WS_VALUE = value
            End Set
        End Property

        Private _WT_TP_STR As String

        <Obsolete>
        Public Property WT_TP_STR As String
            Get
                Return _WT_TP_STR
            End Get
            Protected Set(value As String)
                _WT_TP_STR = value
            End Set
        End Property

        ''' <summary>
        ''' WT_TP is stored as text in WT_TP_STR and converted both ways with the same NullableBool
        ''' pair used by COMPLETE.
        ''' </summary>
        <Filterable>
        Public Property WT_TP As NullableBool
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(WT_TP_STR)
            End Get
            Set(value As NullableBool)
                WT_TP_STR = value.GetDescription
            End Set
        End Property

        Private _WT_SHORT_DESC_COMPUTED As String

        ''' <summary>
        ''' The computed workspace type short description is set by every WT_SHORT_DESC write and is
        ''' returned by WT_SHORT_DESC only while a language delegate is set.
        ''' </summary>
        <Obsolete>
        Public Property WT_SHORT_DESC_COMPUTED As String
            Get
                Return _WT_SHORT_DESC_COMPUTED
            End Get
            Protected Set(value As String)
                _WT_SHORT_DESC_COMPUTED = value
            End Set
        End Property

        Private _WT_SHORT_DESC_MAIN As String

        ''' <summary>
        ''' The main-language workspace type short description is written only when no language
        ''' delegate is set.
        ''' </summary>
        <Obsolete>
        Public Property WT_SHORT_DESC_MAIN As String
            Get
                Return _WT_SHORT_DESC_MAIN
            End Get
            Protected Set(value As String)
                _WT_SHORT_DESC_MAIN = value
            End Set
        End Property

#Region "Behaviour"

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
        ''' LOG_HS is stored as text in LOG_HS_STR and converted on every access, like the other
        ''' NullableBool flags.
        ''' </summary>
        Public Property LOG_HS As NullableBool
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
            End Get
            Set(value As NullableBool)
                LOG_HS_STR = value.GetDescription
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
        ''' ALLOW_MODIFY uses the AllowModify converter instead of the NullableBool one, and it
        ''' serves as the IEntityWithLifecycle modification setting.
        ''' </summary>
        Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
            Get
                Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
            End Get
            Set(value As AllowModify)
                ALLOW_MODIFY_STR = value.GetDescription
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
        ''' ACTIVE is the IDeactivatableEntity flag, held as text in ACTIVE_STR.
        ''' </summary>
        Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
            End Get
            Set(value As NullableBool)
                ACTIVE_STR = value.GetDescription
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
        ''' AR is the typed access right behind both its own name and the private
        ''' IEntityWithAccessRights.AccessRight alias, with AR_STR as the only storage.
        ''' </summary>
        Public Property AR As AccessRight
            Get
                Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
            End Get
            Set(value As AccessRight)
                AR_STR = value.GetDescription
            End Set
        End Property

        Private _ALLOW_ANY_IP_STR As String

        <Obsolete>
        Public Property ALLOW_ANY_IP_STR As String
            Get
                Return _ALLOW_ANY_IP_STR
            End Get
            Protected Set(value As String)
                _ALLOW_ANY_IP_STR = value
            End Set
        End Property

        ''' <summary>
        ''' ALLOW_ANY_IP is held as text in ALLOW_ANY_IP_STR and converted like the other
        ''' NullableBool flags.
        ''' </summary>
        Public Property ALLOW_ANY_IP As NullableBool
            Get
                Return Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
            End Get
            Set(value As NullableBool)
                ALLOW_ANY_IP_STR = value.GetDescription
            End Set
        End Property

        ''' <summary>
        ''' The list is created lazily on first read and the same instance is returned afterwards,
        ''' so this never returns Nothing and callers change the path in place. NotMapped keeps it
        ''' out of the database mapping.
        ''' </summary>
        <NotMapped>
        Friend ReadOnly Property LifeCycleEvaluationPath As System.Collections.Generic.List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
            Get
                If mLifeCycleEvaluationPath Is Nothing Then
                    mLifeCycleEvaluationPath = New System.Collections.Generic.List(Of System.Nullable(Of Decimal))
                End If
                Return mLifeCycleEvaluationPath
            End Get
        End Property
        ''' <summary>
        '''  Has to reflect full path stored within DB. No partial paths here since it would be misleading even for disabled
        ''' </summary>
        ''' <remarks></remarks>
        Private mLifeCycleEvaluationPath As System.Collections.Generic.List(Of Decimal?) = Nothing

        ''' <summary>
        ''' Private storage for WHAT, which is NotMapped and so kept only in memory.
        ''' </summary>
        Private Property mWHAT As String

        <NotMapped>
        Public Property WHAT As String Implements Common.History.IAuditable.WHAT
            Get
                Return mWHAT
            End Get
            Set(value As String)
                ' Once WHAT holds the ApprovalObject description, it stays that way. For example,
                ' assigning that description and then any other value leaves it unchanged, because
                ' every later assignment is skipped.
                If mWHAT <> Common.Enums.What.ApprovalObject.GetDescription Then
                    mWHAT = value
                End If
            End Set
        End Property

        Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

        Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
        Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

#Region "History"

        ''' <summary>
        ''' Shall the history table be used for this entity?
        ''' </summary>
        Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

        ''' <summary>
        ''' The entity is its own auditable object, so history and audit code that asks for
        ''' AuditableEntity receives this same instance with its WHAT, TR_SEQ and EV_SEQ values.
        ''' </summary>
        Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
            Get
                Return Me
            End Get
        End Property
#End Region

#End Region

#End Region


#Region "References"

        ''' <summary>
        ''' Access rights to workspace
        ''' </summary>
        <AccessRightObject>
        Public Overridable Property RndvWsAc As ICollection(Of RndvWsAc)

        Public Overridable Property RndvLc As RndvLc

        Public Overridable Property RndvSs As RndvSs

        ''' <summary>
        ''' General information about workspace
        ''' 
        ''' Workspace type
        ''' </summary>
        ''' <value>The rndv WT.</value>
        <ConfigurationalObject>
        Public Overridable Property RndvWt As RndvWt

        ''' <summary>
        ''' Assignment of workspace to (implicitly) visible curve in appropriate plot
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsSc As ICollection(Of RndvWsSc)

        ''' <summary>
        ''' Assignment of workspace to concerned meas point
        ''' 
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsScMe As ICollection(Of RndvWsScMe)

        ''' <summary>
        ''' Assignment of workspace to concerned info item
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsScIi As ICollection(Of RndvWsScIi)

        ''' <summary>
        ''' References to external International Codes
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsIc As ICollection(Of RndvWsIc)

        ''' <summary>
        ''' All users which were assigned to this workspace by using "appropriate rights"
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsAu As ICollection(Of RndvWsAu)

        ''' <summary>
        ''' Translation rows for this entity. LanguageView copies them and AttachLanguageEntity adds
        ''' to them.
        ''' </summary>
        Public Overridable Property RndvWsLang As ICollection(Of RndvWsLang)

        Public Overridable Property RndvUs As RndvUs

        ''' <summary>
        ''' All Details corresponding to this workspace
        ''' </summary>
        ''' <value></value>
        Public Overridable Property RndvWsIi As ICollection(Of RndvWsIi)
#End Region

        ''' <summary>
        ''' The text form is produced entirely by RnDConnection.GetStringFunction for this instance.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return RnDConnection.GetStringFunction(Me)
        End Function
    End Class
