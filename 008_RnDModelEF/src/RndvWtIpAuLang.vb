' Stores one language's value for an AU entry under an IP and SEQ of a WT version, with a
' seven-part key of WT, VERSION, IP, SEQ, AU, AUSEQ and LANG_ID. Callers that work on any language
' row use ILanguageEntityHasValue, whose LanguageId and Value forward to LANG_ID and VALUE.
' ParentEntity returns RndvWtIpAu, and AuditableEntity returns the row itself. History starts
' switched on and is recorded against RndvWtHs with RndvWtIpAuHsDetails as the detail type.
Imports Common = RnD.Common

<Attributes.HistoryTable(GetType(RndvWtHs))>
<Attributes.HistoryDetails(GetType(RndvWtIpAuHsDetails))>
Public Class RndvWtIpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity

    Public Sub New()
        ' Every new instance starts with history recording on, and a caller may switch it off
        ' afterwards.
        Me.EnableHistory = True
    End Sub


    ''' <summary>
    ''' XmlIgnore avoids writing the language id twice, since LANG_ID is already serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get

        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Nothing until the parent navigation property is set or loaded.
            Return RndvWtIpAu
        End Get
    End Property


    ''' <summary>
    ''' Private interface implementation, so Value is visible only when the row is used as
    ''' ILanguageEntityHasValue.
    ''' </summary>
    Private Property LanguageValue As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return Me.VALUE
        End Get

        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' The EntityKey ordinals fix the key order from WT (1) to LANG_ID (7).
    ''' </summary>
    <Attributes.EntityKey(1)> Public Property WT As Decimal
    <Attributes.EntityKey(2)> Public Property VERSION As Decimal
    <Attributes.EntityKey(3)> Public Property IP As Decimal
    <Attributes.EntityKey(4)> Public Property SEQ As Decimal
    <Attributes.EntityKey(5)> Public Property AU As Decimal
    <Attributes.EntityKey(6)> Public Property AUSEQ As Decimal
    <Attributes.EntityKey(7)> Public Property LANG_ID As Decimal
    Public Property VALUE As String
    Private Property mWHAT As String = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_WT_IP_AU_LANG)

    <System.Xml.Serialization.XmlIgnore()> Public Property WHAT As String
        Get
            Return mWHAT
        End Get

        Set(value As String)
            ' Applies the value only when mWHAT differs from the RNDV_WT_IP_AU_LANG description,
            ' and mWHAT is initialised to exactly that description.
            If Not mWHAT = Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.RNDV_WT_IP_AU_LANG) Then mWHAT = value
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> <DependentVariable("What")> Public Property WHAT_DESCRIPTION As String

    ''' <summary>
    ''' TR_SEQ and EV_SEQ are kept out of XML output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property TR_SEQ As Decimal
    <System.Xml.Serialization.XmlIgnore()> <Attributes.AggregateAttribute> Public Property EV_SEQ As Decimal
    <System.Xml.Serialization.XmlIgnore()> Public Property EnableHistory() As Boolean
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Private _RndvWtIpAu As RndvWtIpAu
    ''' <summary>
    ''' Overridable so Entity Framework can substitute a lazy-loading override.
    ''' </summary>
    Public Overridable Property RndvWtIpAu As RndvWtIpAu
        Get
            Return _RndvWtIpAu
        End Get
        Set
            _RndvWtIpAu = Value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
