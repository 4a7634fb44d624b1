' Language row for an RndvStIp record, keyed by ST, VERSION, IP, SEQ and LANG_ID and holding the
' translated DSP_TITLE. It implements only ILanguageEntity, not the value-bearing interface, so it
' exposes no Value. History is recorded through RndvStIpHsDetails into the RndvStHs table and is
' on for every new instance. ParentEntity returns the RndvStIp navigation property.
#Region " Imports "

Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

#End Region

<HistoryDetails(GetType(RndvStIpHsDetails)), _
HistoryTable(GetType(RndvStHs))> _
Public Class RndvStIpLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity, Common.IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' New rows start with history enabled, and a caller must set EnableHistory to False afterwards
    ''' to turn it off.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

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
            Return RndvStIp
        End Get
    End Property
    <EntityKey(1)>
    Public Property ST As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal
    Public Property DSP_TITLE As String
    Private Property mWHAT As String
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
    ''' <summary>
    ''' AuditableEntity returns the row itself, so the audit fields reached through
    ''' IHasAuditableEntity are the ones declared on this class.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    <CreateHistory(True)>
    Public Overridable Property RndvStIp As RndvStIp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
