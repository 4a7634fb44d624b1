Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.Interfaces
''' <summary>
''' RNDVRTIPLANGs class
''' </summary>
<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtIpHsDetails))>
Public Class RndvRtIpLang
    Inherits BaseEntity
    Implements ILanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' New instances start with history enabled unless a caller turns EnableHistory off.
        EnableHistory = True
    End Sub

#End Region

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            ' This is an alias for LANG_ID, the fifth and last key part. Changing it changes the
            ' row's key.
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns the RndvRtIp relation as IAuditable. This is Nothing when that relation is
            ' not set or not loaded.
            Return RndvRtIp
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the RT
    ''' </summary>
    <EntityKey(1)>
    Public Property RT() As Decimal

    ''' <summary>
    ''' Gets or sets the VERSION
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION() As Decimal

    ''' <summary>
    ''' Gets or sets the IP
    ''' </summary>
    <EntityKey(3)>
    Public Property IP() As Decimal

    ''' <summary>
    ''' Gets or sets the SEQ
    ''' </summary>
    <EntityKey(4)>
    Public Property SEQ() As Decimal

    ''' <summary>
    ''' Gets or sets the LANG_ID
    ''' </summary>
    <EntityKey(5)>
    Public Property LANG_ID() As Decimal

    ''' <summary>
    ''' Gets or sets the DSP_TITLE
    ''' </summary>
    Public Property DSP_TITLE() As String

    ''' <summary>
    ''' What property is added
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' The Delete marker is sticky, as in RndvRtAuLang. After WHAT equals its description,
            ' every later set is ignored.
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
            ' Auditing stays on this row itself and is not handed to RndvRtIp.
            Return Me
        End Get
    End Property

#Region "Relation Properties"

    ''' <summary>
    ''' Overridable lets Entity Framework create a lazy-loading proxy for the relation.
    ''' </summary>
    Public Overridable Property RndvRtIp() As RndvRtIp

#End Region

    ''' <summary>
    ''' Presents the current data row in a string.
    ''' </summary>
    ''' <returns>Returns a string presentation of the current data row.</returns>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
