' Language row for an RndvIpAu record, holding one translated VALUE per IP, VERSION, AU, AUSEQ and
' LANG_ID combination. It links back to its parent through the RndvIpAu navigation property. The
' class attributes send history to RndvIpAuHsDetails and the RndvIpHs table, and the constructor
' switches history on. The row serves both as a language entity (LanguageId, ParentEntity, Value)
' and as its own auditable entity, so WHAT, TR_SEQ and EV_SEQ live on the row itself.
#Region " Imports "

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

#End Region

<HistoryDetails(GetType(RndvIpAuHsDetails)), _
HistoryTable(GetType(RndvIpHs))> _
Public Class RndvIpAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue, Common.Interfaces.IHasAuditableEntity, Common.IEntity, Common.History.IAuditable

    Public Sub New()
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' LanguageId is an alias over LANG_ID, so reading or writing either name touches the same
    ''' value.
    ''' </summary>
    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    Public ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return RndvIpAu
        End Get
    End Property

    <EntityKey(1)>
    Public Property IP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Private Property mWHAT As String
    ''' <summary>
    ''' Once mWHAT holds the description of What.IpAu, later assignments are dropped. For example,
    ''' set WHAT to that description and then to any other text, and it still returns the IpAu
    ''' description.
    ''' </summary>
    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.IpAu) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    <CreateHistory(True)>
    Public Overridable Property RndvIpAu As RndvIpAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
