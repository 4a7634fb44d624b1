Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
''' <summary>
''' RNDVIPIEAULANGs class
''' </summary>
<HistoryTable(GetType(RndvIpHs))>
<HistoryDetails(GetType(RndvIpIeAuHsDetails))>
Public Class RndvIpIeAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Implements IEntity
    Implements IAuditable

#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' History is enabled for each new instance by default. Clear EnableHistory to skip it.
        EnableHistory = True
    End Sub

#End Region

    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            ' This is an alias for LANG_ID, the seventh and last key part. Changing it changes
            ' which language row this is.
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns the RndvIpIeAu relation as IAuditable. This is Nothing when that relation is
            ' not set or not loaded.
            Return RndvIpIeAu
        End Get
    End Property

    Public Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            ' The interface's Value maps onto the VALUE column. Neither side has storage of its
            ' own.
            Return Me.VALUE
        End Get
        Set(ByVal value As String)
            ' Me is required here. Visual Basic names are case-insensitive, so a bare VALUE would
            ' mean the parameter and assign it to itself.
            Me.VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the IP
    ''' </summary>
    <EntityKey(1)>
    Public Property IP() As Decimal

    ''' <summary>
    ''' Gets or sets the VERSION
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION() As Decimal

    ''' <summary>
    ''' Gets or sets the IE
    ''' </summary>
    <EntityKey(3)>
    Public Property IE() As Decimal

    ''' <summary>
    ''' Gets or sets the SEQ
    ''' </summary>
    <EntityKey(4)>
    Public Property SEQ() As Decimal

    ''' <summary>
    ''' Gets or sets the AU
    ''' </summary>
    <EntityKey(5)>
    Public Property AU() As Decimal

    ''' <summary>
    ''' Gets or sets the AUSEQ
    ''' </summary>
    <EntityKey(6)>
    Public Property AUSEQ() As Decimal

    ''' <summary>
    ''' Gets or sets the LANG_ID
    ''' </summary>
    <EntityKey(7)>
    Public Property LANG_ID() As Decimal

    ''' <summary>
    ''' Gets or sets the VALUE
    ''' </summary>
    Public Property VALUE() As String

    ''' <summary>
    ''' What property is added
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' After WHAT takes the Delete description, later assignments are ignored for this
            ' instance.
            If mWHAT <> RnD.Common.Enums.What.Delete.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The row audits itself rather than delegating to RndvIpIeAu.
            Return Me
        End Get
    End Property

#Region "Relation Properties"

    ''' <summary>
    ''' Overridable so Entity Framework can lazy-load through a proxy.
    ''' </summary>
    Public Overridable Property RndvIpIeAu() As RndvIpIeAu

#End Region

    ''' <summary>
    ''' Presents the current data row in a string.
    ''' </summary>
    ''' <returns>Returns a string presentation of the current data row.</returns>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
