' Maps one language's description of a BOM header, identified by eight decimal key columns ending
' with the language id. The class exposes itself through two interfaces. LanguageId forwards to
' LANG_ID, ParentEntity hands back the RndvBomHeader navigation property, and AuditableEntity
' returns the row itself. The constructor switches history on, and the class attributes name
' RndvBomHeaderHs as the history table and RndvBomHeaderHsDetails as the detail type.
Imports Common = RnD.Common

<Attributes.HistoryTable(GetType(RndvBomHeaderHs))>
<Attributes.HistoryDetails(GetType(RndvBomHeaderHsDetails))>
Public Class RndvBomHeaderLang
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.ILanguageEntity

    ''' <summary>
    ''' XmlIgnore keeps this alias out of XML, so the language id is written once, through LANG_ID.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get

        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' Returns Nothing until the navigation property has been set or loaded.
            Return RndvBomHeader
        End Get
    End Property

    ''' <summary>
    ''' The EntityKey ordinals give the order of the composite key: SP is first and LANG_ID is
    ''' eighth.
    ''' </summary>
    <Attributes.EntityKey(1)> Public Property SP As Decimal
    <Attributes.EntityKey(2)> Public Property SP_VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property LO As Decimal
    <Attributes.EntityKey(4)> Public Property ALTERNATIVE As Decimal
    <Attributes.EntityKey(5)> Public Property BOM_USAGE As Decimal
    <Attributes.EntityKey(6)> Public Property IINODE As Decimal
    <Attributes.EntityKey(7)> Public Property ICNODE As Decimal
    <Attributes.EntityKey(8)> Public Property LANG_ID As Decimal
    Public Property DESCRIPTION As String
    ''' <summary>
    ''' Starts as the description of What.RNDV_BOM_HEADER_LANG, which tags the kind of record.
    ''' </summary>
    Private Property mWHAT As String = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_BOM_HEADER_LANG)

    <System.Xml.Serialization.XmlIgnore()> Public Property WHAT As String
        Get
            Return mWHAT
        End Get

        Set(value As String)
            ' The assignment runs only when mWHAT differs from that same description. A new
            ' instance is initialised to it, so a set on a fresh instance leaves WHAT unchanged.
            If Not mWHAT = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_BOM_HEADER_LANG) Then mWHAT = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> <DependentVariable("What")> Public Property WHAT_DESCRIPTION As String

    ''' <summary>
    ''' The sequence fields are excluded from XML serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property TR_SEQ As Decimal
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property EV_SEQ As Decimal
    <System.Xml.Serialization.XmlIgnore()> Public Property EnableHistory() As Boolean
    Public Sub New()
        EnableHistory = True
    End Sub

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Private _RndvBomHeader As RndvBomHeader
    ''' <summary>
    ''' Overridable, so Entity Framework can override it for lazy loading.
    ''' </summary>
    Public Overridable Property RndvBomHeader As RndvBomHeader
        Get
            Return _RndvBomHeader
        End Get
        Set
            _RndvBomHeader = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
