' Holds the short and long descriptions of a WT version in one language, keyed by WT, VERSION and
' LANG_ID. The language interface reads LanguageId from LANG_ID and gets its parent from the
' RndvWt navigation property. The row is its own auditable entity, and the constructor enables
' history. That history goes to RndvWtHs with RndvWtHsDetails as the detail type.
Imports Common = RnD.Common

<Attributes.HistoryTable(GetType(RndvWtHs))>
<Attributes.HistoryDetails(GetType(RndvWtHsDetails))>
Public Class RndvWtLang
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity
    Implements Common.Interfaces.ILanguageEntity

    Public Sub New()
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' Excluded from XML because LANG_ID already carries the value.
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
            ' Returns Nothing while RndvWt is neither set nor loaded.
            Return RndvWt
        End Get
    End Property

    ''' <summary>
    ''' Composite key in ordinal order: WT, VERSION, LANG_ID.
    ''' </summary>
    <Attributes.EntityKey(1)> Public Property WT As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property LANG_ID As Decimal
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Private Property mWHAT As String = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_WT_LANG)

    <System.Xml.Serialization.XmlIgnore()> Public Property WHAT As String
        Get
            Return mWHAT
        End Get

        Set(value As String)
            ' The set applies only when mWHAT is not the RNDV_WT_LANG description, which is also
            ' the value it starts with.
            If Not mWHAT = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_WT_LANG) Then mWHAT = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> <DependentVariable("What")> Public Property WHAT_DESCRIPTION As String

    ''' <summary>
    ''' The sequence fields are left out of XML serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property TR_SEQ As Decimal
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property EV_SEQ As Decimal

    <System.Xml.Serialization.XmlIgnore()> Public Property EnableHistory() As Boolean

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Private _RndvWt As RndvWt
    ''' <summary>
    ''' Overridable for Entity Framework lazy loading.
    ''' </summary>
    Public Overridable Property RndvWt As RndvWt
        Get
            Return _RndvWt
        End Get
        Set
            _RndvWt = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' The text comes from RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
