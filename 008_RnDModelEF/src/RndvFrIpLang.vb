Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.Interfaces
''' <summary>
''' RNDVFRIPLANGs class
''' </summary>
<HistoryTable(GetType(RndvFrHs))>
<HistoryDetails(GetType(RndvFrIpHsDetails))>
Public Class RndvFrIpLang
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
        ' History is on by default for every new instance. A caller must clear EnableHistory to
        ' skip it.
        EnableHistory = True
    End Sub

#End Region

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            ' LanguageId has no storage of its own. Setting it rewrites LANG_ID, the last entity
            ' key part, so it moves the row to another language.
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Typed as IAuditable. This is Nothing while the RndvFrIp relation is not set or not
            ' loaded.
            Return RndvFrIp
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the FR
    ''' </summary>
    <EntityKey(1)>
    Public Property FR() As Decimal

    ''' <summary>
    ''' Gets or sets the FR_VERSION
    ''' </summary>
    <EntityKey(2)>
    Public Property FR_VERSION() As Decimal

    ''' <summary>
    ''' Gets or sets the CONTEXT
    ''' </summary>
    <EntityKey(3)>
    Public Property CONTEXT() As Decimal

    ''' <summary>
    ''' Gets or sets the IP
    ''' </summary>
    <EntityKey(4)>
    Public Property IP() As Decimal

    ''' <summary>
    ''' Gets or sets the SEQ
    ''' </summary>
    <EntityKey(5)>
    Public Property SEQ() As Decimal

    ''' <summary>
    ''' Gets or sets the LANG_ID
    ''' </summary>
    <EntityKey(6)>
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
            ' Once WHAT holds the Delete description, later assignments are dropped. That marker
            ' stays for the life of this instance.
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
            ' The language row is its own auditable entity rather than passing auditing to its
            ' parent.
            Return Me
        End Get
    End Property

#Region "Relation Properties"

    ''' <summary>
    ''' Overridable so Entity Framework can put a proxy over it for lazy loading.
    ''' </summary>
    Public Overridable Property RndvFrIp() As RndvFrIp

#End Region

    ''' <summary>
    ''' Presents the current data row in a string.
    ''' </summary>
    ''' <returns>Returns a string presentation of the current data row.</returns>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
