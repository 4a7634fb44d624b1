' Entity whose composite key is RQ, PP, the CONTEXT fields and SEQ, with history enabled and a
' language-aware short description. Enum-typed properties such as FREQ_TP and DELAY_UNIT sit on
' top of obsolete string properties: getters convert the stored text through EdmFunctions, and
' setters store the enum's GetDescription text. PP_SHORT_DESC is routed through the language
' delegate when one is set and to the MAIN column otherwise. Localized rows live in RndvRqPpLang
' and are exposed as ILanguageEntity through LanguageView and AttachLanguageEntity.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvRqHs)),
 HistoryDetails(GetType(RndvRqPpHsDetails))>
Public Partial Class RndvRqPp : Inherits BaseEntity : Implements IHasLanguageEntity, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' Starts with history on and an empty language collection, so AttachLanguageEntity can add to
    ''' it before anything is loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        Me.EnableHistory = True
        Me.RndvRqPpLang = New HashSet(Of RndvRqPpLang)()

    End Sub
    ''' <summary>
    ''' When a language delegate is set, the getter returns COMPUTED, the last value written through
    ''' this property; otherwise it reads the MAIN column directly.
    ''' </summary>
    <IgnoreTrack> _
    Public Property PP_SHORT_DESC() As String
        Get
            If Not CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate Is Nothing Then
                Return Me.PP_SHORT_DESC_COMPUTED
            Else
                Return Me.PP_SHORT_DESC_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank input is stored as Nothing, so "   " and "" both clear the description.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Not CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate Is Nothing Then
                ' Single throws if the cache for "RndvRqPp" has no property named PP_SHORT_DESC,
                ' or has more than one.
                Dim lProp = LanguageMetadataCache.LocalizableProperties("RndvRqPp").Single(Function(x) x.Name = "PP_SHORT_DESC")
                CType(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(lProp, value, Me)
            Else
                Me.PP_SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is written in both branches, so the getter returns the value just set
            ' whichever path stored it.
            Me.PP_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' When this is Nothing, PP_SHORT_DESC reads and writes the MAIN column without localization.
    ''' </summary>
    <IgnoreSerialization> _
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to the result does not change RndvRqPpLang;
    ''' use AttachLanguageEntity instead.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvRqPpLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored, and an ILanguageEntity of any other type than RndvRqPpLang
    ''' fails the CType cast.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        If aLangEntity IsNot Nothing Then
            Me.RndvRqPpLang.Add(CType(aLangEntity, RndvRqPpLang))
        End If
    End Sub
    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub
#Region "Constructors"


#End Region
#Region "Primitive Properties"
    ''' <summary>
    ''' The EntityKey numbers give each column's position in the composite key.
    ''' </summary>
    <EntityKey(1)> _
    Public Property RQ As Decimal

    <EntityKey(2)> _
    Public Property PP As Decimal

    Public Property PP_VERSION As Nullable(Of Decimal)

    ''' <summary>
    ''' The CONTEXT columns are still key parts, even though they are left out of serialization.
    ''' </summary>
    <IgnoreSerialization> <EntityKey(4)> _
    Public Property CONTEXT As Decimal

    <IgnoreSerialization> <EntityKey(5)> _
    Public Property CONTEXT_KEY1 As String

    <IgnoreSerialization> <EntityKey(6)> _
    Public Property CONTEXT_KEY2 As String

    <IgnoreSerialization> <EntityKey(7)> _
    Public Property CONTEXT_KEY3 As String

    <IgnoreSerialization> <EntityKey(8)> _
    Public Property CONTEXT_KEY4 As String

    <IgnoreSerialization> <EntityKey(9)> _
    Public Property CONTEXT_KEY5 As String

    <EntityKey(10)> _
    Public Property SEQ As Decimal

    Public Property DELAY As Decimal

    ''' <summary>
    ''' The raw column text is publicly readable but can only be set from here or derived classes,
    ''' so callers normally go through FREQ_TP.
    ''' </summary>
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
    ''' Reading converts the stored text with ConvertFrequencyType, and writing stores the enum's
    ''' description text, not its name.
    ''' </summary>
    Public Property FREQ_TP() As RnD.Common.Enums.FrequencyType
        Get
            Return EdmFunctions.ConvertFrequencyType(Me.FREQ_TP_STR)
        End Get
        Set(ByVal value As RnD.Common.Enums.FrequencyType)
            Me.FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL As Decimal

    Public Property FREQ_UNIT As String

    Private _INVERT_FREQ_STR As String
    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    Public Property INVERT_FREQ() As RnD.Common.Enums.NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.INVERT_FREQ_STR)
        End Get
        Set(ByVal value As RnD.Common.Enums.NullableBool)
            Me.INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    Public Property LAST_SCHED As Nullable(Of DateTimeOffset)

    Public Property LAST_CNT As Decimal

    Public Property LAST_VAL As String

    Private _INHERIT_AU_STR As String
    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Like PP_SHORT_DESC, this property is excluded from tracking, while its string column is not
    ''' marked that way.
    ''' </summary>
    <IgnoreTrack>
    Public Property INHERIT_AU() As RnD.Common.Enums.ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(Me.INHERIT_AU_STR)
        End Get
        Set(ByVal value As RnD.Common.Enums.ThreeState)
            Me.INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Holds the description as last set through PP_SHORT_DESC, whether the value went to the
    ''' delegate or to MAIN.
    ''' </summary>
    Private _PP_SHORT_DESC_COMPUTED As String
    <Obsolete> _
    Public Property PP_SHORT_DESC_COMPUTED As String
        Get
            Return _PP_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _PP_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _PP_SHORT_DESC_MAIN As String
    <Obsolete> _
    Public Property PP_SHORT_DESC_MAIN As String
        Get
            Return _PP_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _PP_SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DELAY_UNIT_STR As String
    <Obsolete>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    Public Property DELAY_UNIT() As RnD.Common.Enums.DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(Me.DELAY_UNIT_STR)
        End Get
        Set(ByVal value As RnD.Common.Enums.DelayUnit)
            Me.DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' The check uses the old value, so assigning FE_PRODUCT's description is accepted
            ' once, and every later assignment is then ignored.
            If mWHAT <> Common.Enums.What.FE_PRODUCT.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String

    Public Property TR_SEQ As Decimal

    Public Property EV_SEQ As Decimal

#End Region

    ''' <summary>
    ''' Set to True in the constructor, and works together with the HistoryTable and HistoryDetails
    ''' attributes on the class.
    ''' </summary>
    Public Property EnableHistory As Boolean

    ''' <summary>
    ''' Returns the entity itself as the auditable object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#Region "Navigation Properties"

    Public Overridable Property RndvRqPpLang As ICollection(Of RndvRqPpLang)

#End Region
    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
