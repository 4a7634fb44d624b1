' Defines an entity whose key is IP, VERSION, IE and SEQ, and which stores layout, display and
' validation settings for that association. Wrapper properties sit in front of stored string
' columns and convert values in both directions. IEVALUE and DSP_TITLE turn blank input into
' Nothing. DSP_TITLE either goes through a language delegate or writes its main column directly.
' The enum properties store the description text of each enum value. The constructor turns on
' history and creates the child collections, and WHAT keeps an Insert marker once it has been set.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.MetaData
Imports RnD.Model.EF.WorkFlow
Imports RnD.Common.History


<HistoryTable(GetType(RndvIpHs))>
<HistoryDetails(GetType(RndvIpIeHsDetails))> 
Public Class RndvIpIe
    Inherits BaseEntity
    Implements IHasLanguageEntity, RnD.Common.IEntity, IAuditable, IHasAuditableEntity
    Implements IConfigurationalAssociationEntityWithVersioning, IHasSpreadSheet(Of RndvSpreadSheetCo, RndvIpIeSpreadSheet)

    ''' <summary>
    ''' Each navigation collection starts as an empty HashSet, so a new instance can accept Add
    ''' calls, such as those from AttachLanguageEntity, without a null check.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        Me.RndvIpIeAu = New HashSet(Of RndvIpIeAu)
        Me.RndvIpIeLang = New HashSet(Of RndvIpIeLang)
        Me.RndvIpIePs = New HashSet(Of RndvIpIePs)
        SpreadSheet = New HashSet(Of RndvIpIeSpreadSheet)
        Me.RndvIpIeDc = New HashSet(Of RndvIpIeDc)
    End Sub

#Region " IEVALUE Support "

    <IgnoreTrack()>
    Public Property IEVALUE As String
        Get
            Return Me.IEVALUE_MAIN
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "  " and "" both end up as Nothing in
            ' IEVALUE_MAIN.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            Me.IEVALUE_MAIN = value
        End Set
    End Property

#End Region

#Region " DSP_TITLE Support for Column and ComputedColumn with Language only"

    <IgnoreTrack()>
    Public Property DSP_TITLE As String
        <System.Diagnostics.DebuggerStepThrough()> Get
            ' The delegate decides the source: when it is set, reads come from DSP_TITLE_COMPUTED,
            ' and when it is Nothing, reads come from DSP_TITLE_MAIN.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The value goes to the delegate along with the single DSP_TITLE entry from the
                ' localizable metadata for "RndvIpIe". Single throws if that list has no such
                ' entry or more than one. DSP_TITLE_MAIN is not written in this branch.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvIpIe").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If

            ' DSP_TITLE_COMPUTED is written in both branches. This lets the getter return the
            ' value just set while a delegate is attached.
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

#Region " IHasLanguageEntity business "

    ''' <summary>
    ''' This is private in the class but reachable through IHasLanguageEntity, which is how outside
    ''' code attaches or clears it. Nothing means titles go straight to DSP_TITLE_MAIN.
    ''' </summary>
    <IgnoreSerialization()> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new list each time. Adding to it does not change RndvIpIeLang, so
            ' use AttachLanguageEntity to add a language row.
            Return Me.RndvIpIeLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then Return
        ' The argument is converted to RndvIpIeLang when it is added, so it must be that type. A
        ' Nothing argument is ignored by the line above.
        Me.RndvIpIeLang.Add(aLangEntity)
    End Sub
#End Region

#End Region

#Region " Columns "

    ''' <summary>
    ''' The EntityKey ordinals set the key order as IP, VERSION, IE, then SEQ. IE_VERSION has no key
    ''' attribute and may be Nothing.
    ''' </summary>
    <EntityKey(1)>
    Public Property IP As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION

    <EntityKey(3)>
    Public Property IE As Decimal

    Public Property IE_VERSION As Decimal?

    <EntityKey(5)>
    Public Property SEQ As Decimal

    Public Property POS_X As Decimal

    Public Property POS_Y As Decimal

#End Region

#Region "Newly Added"

    Public Property DEF_AU_LEVEL As String

    Private _IEVALUE_COMPUTED As String
    ''' <summary>
    ''' The setter is Protected, so code outside this class and its subclasses can only read this
    ''' value.
    ''' </summary>
    <Obsolete()>
    Public Property IEVALUE_COMPUTED As String
        Get
            Return _IEVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IEVALUE_COMPUTED = value
        End Set
    End Property

#End Region

#Region " Stored Columns "

    ''' <summary>
    ''' This is the stored column behind IEVALUE. Public writes go through IEVALUE, which turns
    ''' blank input into Nothing first.
    ''' </summary>
    Private _IEVALUE_MAIN As String
    ''' <remarks>original caption storage data base column name</remarks>
    <Obsolete()>
    Public Property IEVALUE_MAIN As String
        Get
            Return _IEVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IEVALUE_MAIN = value
        End Set
    End Property

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete()>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal?

    Public Property DSP_ROWS As Decimal?

    Public Property DSP_TITLE_USE_IE As String

    Public Property CALC_FORMULA As String

    Public Property IDENTIFIER As String

    Public Property RADIO_BUTTON_GROUP As String

    Public Property POSITION As Decimal

#End Region

#Region " Enum Columns "

    ''' <summary>
    ''' This holds the description text of a ThreeState value. IS_PROTECTED is the typed view of it.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    <Obsolete()>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    Public Property IS_PROTECTED As ThreeState
        Get
            ' The stored text is converted back to ThreeState by EdmFunctions.ConvertThreeState. A
            ' round trip works only if that converter recognises every text that GetDescription
            ' produces.
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete()>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    Public Property MANDATORY As ThreeState
        Get
            ' Works the same way as IS_PROTECTED, but reads and writes MANDATORY_STR.
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete()>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState
        Get
            ' Works the same way as IS_PROTECTED, but reads and writes HIDDEN_STR.
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _DEF_VAL_TP_STR As String
    <Obsolete()>
    Public Property DEF_VAL_TP_STR As String
        Get
            Return _DEF_VAL_TP_STR
        End Get
        Protected Set(value As String)
            _DEF_VAL_TP_STR = value
        End Set
    End Property

    Public Property DEF_VAL_TP As DefaultValueType
        Get
            ' The stored description text is converted to DefaultValueType by
            ' EdmFunctions.ConvertDefaultValueType. The setter stores value.GetDescription() in
            ' DEF_VAL_TP_STR.
            Return EdmFunctions.ConvertDefaultValueType(DEF_VAL_TP_STR)
        End Get
        Set(value As DefaultValueType)
            DEF_VAL_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _DSP_TP_STR As String
    <Obsolete()>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    Public Property DSP_TP As DisplayType
        Get
            ' The stored description text is converted to DisplayType by
            ' EdmFunctions.ConvertDisplayType. The setter stores value.GetDescription() in
            ' DSP_TP_STR.
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

#End Region

#Region " IAuditable Support "

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the Insert description, later assignments are ignored. For
            ' example, setting Insert and then any other value leaves WHAT as Insert. VB string
            ' comparison treats Nothing as "", so the first assignment to a new entity always goes
            ' through.
            If mWHAT <> RnD.Common.Enums.What.Insert.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' The constructor sets this to True, so history is on unless a caller switches it off.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' Returns the entity itself, so the audit fields above are read and written on this
            ' object directly.
            Return Me
        End Get
    End Property

#End Region

#Region " IPartAuditable Support "
    Public Overridable Property RndvIpIeAu As ICollection(Of RndvIpIeAu)
#End Region

#Region "Language support "
    Public Overridable Property RndvIpIeLang As ICollection(Of RndvIpIeLang)
#End Region

#Region "Properties Support "
    Public Overridable Property RndvIpIePs As ICollection(Of RndvIpIePs)
#End Region

#Region "SpreadSheet Support "

    ''' <summary>
    ''' This collection is exposed to IHasSpreadSheet users and is started empty by the constructor.
    ''' </summary>
    Public Overridable Property SpreadSheet As ICollection(Of RndvIpIeSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetCo, RndvIpIeSpreadSheet).SpreadSheet

#End Region

#Region "Details Connection "
    Public Overridable Property RndvIpIeDc As ICollection(Of RndvIpIeDc)
#End Region

#Region "Overridings"
    Public Overrides Function ToString() As String
        ' The text for this entity comes from RnDConnection.GetStringFunction, not from anything
        ' built in this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
