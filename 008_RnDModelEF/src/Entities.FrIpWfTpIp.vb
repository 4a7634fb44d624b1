' Two entity classes describe an IP assigned to a parent record, either an FR (RndvFrIp) or a
' WF_TP (RndvWfTpIp), with assignment-frequency settings, versioned composite keys, a localizable
' display title and audit fields. Each enum-valued setting has an obsolete *_STR property holding
' its text, and a typed property converts that text through EdmFunctions on every read and through
' GetDescription on every write. DSP_TITLE sends each write either to an attached language
' delegate or to DSP_TITLE_MAIN, and always copies it into DSP_TITLE_COMPUTED. Once WHAT holds the
' REF_CREATE description, later writes to it are ignored. Both classes follow the same pattern and
' differ only in their key columns, a few columns and their navigation properties.
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The history attributes link this entity to its history table and detail types. The composite key
''' uses EntityKey ordinals 1, 3, 4, 5 and 7 for FR, VERSION, CONTEXT, IP and SEQ, and EV_SEQ
''' carries ordinal -1.
''' </summary>
<HistoryTable(GetType(RndvFrHs))>
<HistoryDetails(GetType(RndvFrIpHsDetails))>
Public Class RndvFrIp
    Inherits BaseEntity
    Implements IHasAssignmentFrequency
    Implements IHasLanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithAttributes
    Implements IConfigurationalAssociationEntityWithVersioning
    
    #Region "primary properties"
        <EntityKey(1)>
        Public Property [FR] As Decimal
        ''' <summary>
        ''' FR_VERSION has no EntityKey, so only VERSION takes part in the key; the same holds for
        ''' IP_VERSION.
        ''' </summary>
        Public Property FR_VERSION As Decimal
        Public Property [FR_VALUE] As String
        <EntityKey(3)>
        Public Property [VERSION] As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
        <EntityKey(4)>
        Public Property [CONTEXT] As Decimal
        <EntityKey(5)>
        Public Property [IP] As Decimal
        Public Property [IP_VERSION] As Decimal
        <EntityKey(7)>
        Public Property [SEQ] As Decimal
        ''' <summary>
        ''' The setter is Protected, so code outside the class hierarchy changes this value only
        ''' through the typed INHERIT_AU property.
        ''' </summary>
        <Obsolete()>
        Public Property [INHERIT_AU_STR] As String
            Get
                Return _INHERIT_AU_STR
            End Get
            Protected Set(value As String)
                _INHERIT_AU_STR = value
            End Set
        End Property
        Private _INHERIT_AU_STR As String
        ''' <summary>
        ''' Nothing is cached: each read converts the current text. A value written here is read
        ''' back through ConvertThreeState, so that function and GetDescription have to agree on the
        ''' text for a round trip to return the same ThreeState.
        ''' </summary>
        Public Property [INHERIT_AU] As ThreeState Implements IEntityWithAttributes.INHERIT_AU
            Get
                Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
            End Get
            Set(value As ThreeState)
                INHERIT_AU_STR = value.GetDescription()
            End Set
        End Property
        <Obsolete()>
        Public Property [IS_PROTECTED_STR] As String
            Get
                Return _IS_PROTECTED_STR
            End Get
            Protected Set(value As String)
                _IS_PROTECTED_STR = value
            End Set
        End Property
        Private _IS_PROTECTED_STR As String
        Public Property [IS_PROTECTED] As ThreeState
            Get
                Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
            End Get
            Set(value As ThreeState)
                IS_PROTECTED_STR = value.GetDescription()
            End Set
        End Property

        <Obsolete()>
        Public Property [FREQ_TP_STR] As String
            Get
                Return _FREQ_TP_STR
            End Get
            Protected Set(value As String)
                _FREQ_TP_STR = value
            End Set
        End Property
        Private _FREQ_TP_STR As String
        ''' <summary>
        ''' The frequency type uses the same text-backed pattern as INHERIT_AU and IS_PROTECTED, and
        ''' it is the only IHasAssignmentFrequency member that needs a conversion.
        ''' </summary>
        Public Property [FREQ_TP] As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
            Get
                Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
            End Get
            Set(value As FrequencyType)
                FREQ_TP_STR = value.GetDescription()
            End Set
        End Property
        ''' <summary>
        ''' These remaining IHasAssignmentFrequency members are plain auto-properties with no logic
        ''' in this class.
        ''' </summary>
        Public Property [FREQ_VAL] As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
        Public Property [FREQ_UNIT] As String Implements IHasAssignmentFrequency.FREQ_UNIT
        Public Property [LAST_SCHED] As Nullable(Of DateTimeOffset) Implements IHasAssignmentFrequency.LAST_SCHED
        Public Property [LAST_CNT] As Decimal Implements IHasAssignmentFrequency.LAST_CNT
        Public Property [LAST_VAL] As String Implements IHasAssignmentFrequency.LAST_VAL
        Public Property [INVERT_FREQ] As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Public Property [POSITION] As Decimal
        Public Property [IMG_LINK] As String
    #End Region

    <Obsolete()>
    Public Property [DSP_TITLE_COMPUTED] As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property [DSP_TITLE_MAIN] As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String
    ''' <summary>
    ''' The getter checks for a delegate: with one attached it returns DSP_TITLE_COMPUTED, and
    ''' without one it returns DSP_TITLE_MAIN.
    ''' </summary>
    <IgnoreTrack>
    Public Property [DSP_TITLE] As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalised first, so a value such as "   " reaches the delegate,
            ' DSP_TITLE_MAIN and DSP_TITLE_COMPUTED as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' check if there is delegate set up in entity rather than in ctx - meaning this is transient entity and can't process language at ctx level
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the cache holds exactly one DSP_TITLE entry under the
                ' literal key "RndvFrIp". The delegate receives that metadata, the normalised
                ' value and this entity.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvFrIp").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If

            ' Both branches also set DSP_TITLE_COMPUTED. In delegate mode this makes the getter
            ' return the value just written, even though DSP_TITLE_MAIN is left unchanged.
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' The delegate is excluded from serialization and is private, so it is set and read only
    ''' through the IHasLanguageEntity interface.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on every call, so adding to or removing from the result leaves
    ''' RndvFrIpLang unchanged; use AttachLanguageEntity to add.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvFrIpLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        ' Nothing is ignored. Any other argument is converted to RndvFrIpLang when it is added to
        ' the typed collection, so it must be one.
        RndvFrIpLang.Add(aLangEntity)
    End Sub

    ' hidden properties
    Private Property mWHAT As String
    Public Property [WHAT] As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The first REF_CREATE value sticks. For example, setting WHAT to the REF_CREATE
            ' description and then to any other text leaves REF_CREATE in place, while any value
            ' before REF_CREATE can be replaced freely.
            If mWHAT = RnD.Common.Enums.What.REF_CREATE.GetDescription() Then
                ' do not overwrite initial state        
            Else
                mWHAT = value
            End If
        End Set
    End Property
    Public Property [WHAT_DESCRIPTION] As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property [TR_SEQ] As Decimal Implements IAuditable.TR_SEQ

    ''' <summary>
    ''' EV_SEQ is marked with key ordinal -1, apart from the positive ordinals used for the business
    ''' key.
    ''' </summary>
    <EntityKey(-1)> Public Property [EV_SEQ] As Decimal Implements IAuditable.EV_SEQ

    ' History data 
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own auditable record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ' navigation properties
    Public Overridable Property [RndvFr] As RndvFr
    Public Overridable Property [RndvIp] As RndvIp
    ''' <summary>
    ''' The collections start as empty HashSets, so AttachLanguageEntity can add to a newly
    ''' constructed instance without first creating them.
    ''' </summary>
    Public Overridable Property [RndvFrIpAu] As ICollection(Of RndvFrIpAu) = New HashSet(Of RndvFrIpAu)
    Public Overridable Property [RndvContext] As RndvContext ' attribute context configuration
    Public Overridable Property [RndvFrIpLang] As ICollection(Of RndvFrIpLang) = New HashSet(Of RndvFrIpLang)

    ''' <summary>
    ''' Formatting is left to the shared RnDConnection.GetStringFunction, which receives this
    ''' entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Same pattern as RndvFrIp. The key is WF_TP, VERSION, IP and SEQ at ordinals 1, 2, 3 and 5, with
''' no CONTEXT column, no POSITION and no context navigation property.
''' </summary>
<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpIpHsDetails))>
Public Class RndvWfTpIp
    Inherits BaseEntity
    Implements IHasAssignmentFrequency
    Implements IHasLanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithAttributes
    Implements IConfigurationalAssociationEntityWithVersioning
    
    #Region "primary properties"
        <EntityKey(1)>
        Public Property [WF_TP] As Decimal
        <EntityKey(2)>
        Public Property [VERSION] As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
        <EntityKey(3)>
        Public Property [IP] As Decimal
        ''' <summary>
        ''' IP_VERSION has no EntityKey and is not part of the key.
        ''' </summary>
        Public Property [IP_VERSION] As Decimal
        <EntityKey(5)>
        Public Property [SEQ] As Decimal
        <Obsolete()>
        Public Property [INHERIT_AU_STR] As String
            Get
                Return _INHERIT_AU_STR
            End Get
            Protected Set(value As String)
                _INHERIT_AU_STR = value
            End Set
        End Property
        Private _INHERIT_AU_STR As String
        ''' <summary>
        ''' A value written here is read back through ConvertThreeState, so it and GetDescription
        ''' have to agree on the text for a round trip.
        ''' </summary>
        Public Property [INHERIT_AU] As ThreeState Implements IEntityWithAttributes.INHERIT_AU
            Get
                Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
            End Get
            Set(value As ThreeState)
                INHERIT_AU_STR = value.GetDescription()
            End Set
        End Property
        <Obsolete()>
        Public Property [IS_PROTECTED_STR] As String
            Get
                Return _IS_PROTECTED_STR
            End Get
            Protected Set(value As String)
                _IS_PROTECTED_STR = value
            End Set
        End Property
        Private _IS_PROTECTED_STR As String
        Public Property [IS_PROTECTED] As ThreeState
            Get
                Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
            End Get
            Set(value As ThreeState)
                IS_PROTECTED_STR = value.GetDescription()
            End Set
        End Property

        <Obsolete()>
        Public Property [FREQ_TP_STR] As String
            Get
                Return _FREQ_TP_STR
            End Get
            Protected Set(value As String)
                _FREQ_TP_STR = value
            End Set
        End Property
        Private _FREQ_TP_STR As String
        ''' <summary>
        ''' The frequency type is converted from FREQ_TP_STR on every read and stored as its
        ''' description text on every write.
        ''' </summary>
        Public Property [FREQ_TP] As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
            Get
                Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
            End Get
            Set(value As FrequencyType)
                FREQ_TP_STR = value.GetDescription()
            End Set
        End Property
        Public Property [FREQ_VAL] As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
        Public Property [FREQ_UNIT] As String Implements IHasAssignmentFrequency.FREQ_UNIT
        Public Property [LAST_SCHED] As Nullable(Of DateTimeOffset) Implements IHasAssignmentFrequency.LAST_SCHED
        Public Property [LAST_CNT] As Decimal Implements IHasAssignmentFrequency.LAST_CNT
        Public Property [LAST_VAL] As String Implements IHasAssignmentFrequency.LAST_VAL
        Public Property [INVERT_FREQ] As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        ''' <summary>
        ''' STEP_SS is nullable, and it is the only column here that RndvFrIp does not have.
        ''' </summary>
        Public Property [STEP_SS] As Nullable(Of Decimal)
        Public Property [IMG_LINK] As String
    #End Region

    <Obsolete()>
    Public Property [DSP_TITLE_COMPUTED] As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property
    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property [DSP_TITLE_MAIN] As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property
    Private _DSP_TITLE_MAIN As String
    <IgnoreTrack>
    Public Property [DSP_TITLE] As String
        Get
            ' Delegate mode returns DSP_TITLE_COMPUTED; otherwise DSP_TITLE_MAIN is returned.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only or empty titles become Nothing before they are routed anywhere.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' check if there is delegate set up in entity rather than in ctx - meaning this is transient entity and can't process language at ctx level
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup uses the literal key "RndvWfTpIp" and throws unless exactly
                ' one DSP_TITLE entry matches.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfTpIp").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If

            ' DSP_TITLE_COMPUTED is written in both modes, so in delegate mode the getter returns
            ' the value just written.
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' This returns a fresh list copy, so changes to it do not reach RndvWfTpIpLang.
            Return RndvWfTpIpLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        ' Nothing is ignored; any other argument must be a RndvWfTpIpLang to be added to the typed
        ' collection.
        RndvWfTpIpLang.Add(aLangEntity)
    End Sub

    ' hidden properties
    Private Property mWHAT As String
    Public Property [WHAT] As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the REF_CREATE description, every later write is discarded.
            If mWHAT = RnD.Common.Enums.What.REF_CREATE.GetDescription() Then
                ' do not overwrite initial state        
            Else
                mWHAT = value
            End If
        End Set
    End Property
    Public Property [WHAT_DESCRIPTION] As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property [TR_SEQ] As Decimal Implements IAuditable.TR_SEQ

    <EntityKey(-1)> Public Property [EV_SEQ] As Decimal Implements IAuditable.EV_SEQ

    ' History data 
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own auditable record.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ' navigation properties
    Public Overridable Property [RndvWfTp] As RndvWfTp
    Public Overridable Property [RndvIp] As RndvIp
    ''' <summary>
    ''' The collections start as empty HashSets, so attaching language rows works on new instances.
    ''' </summary>
    Public Overridable Property [RndvWfTpIpAu] As ICollection(Of RndvWfTpIpAu) = New HashSet(Of RndvWfTpIpAu)
    Public Overridable Property [RndvWfTpIpLang] As ICollection(Of RndvWfTpIpLang) = New HashSet(Of RndvWfTpIpLang)

    ''' <summary>
    ''' Formatting is left to the shared RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
