Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.Interfaces
''' <summary>
''' RNDVLCLANGs class
''' </summary>
<HistoryTable(GetType(RndvLcHs))>
<HistoryDetails(GetType(RndvLcHsDetails))>
Public Class RndvLcLang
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
        ' Every new instance starts with history enabled. A caller must clear EnableHistory to
        ' skip it.
        EnableHistory = True
    End Sub

#End Region

    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            ' LanguageId is only a view of LANG_ID, the third and last key part. The key is LC,
            ' VERSION, LANG_ID, so there is one row per language for each LC version.
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns RndvLc as IAuditable. This is Nothing while that relation is not set or not
            ' loaded.
            Return RndvLc
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the LC
    ''' </summary>
    <EntityKey(1)>
    Public Property LC() As Decimal

    ''' <summary>
    ''' Gets or sets the VERSION
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION() As Decimal

    ''' <summary>
    ''' Gets or sets the LANG_ID
    ''' </summary>
    <EntityKey(3)>
    Public Property LANG_ID() As Decimal

    ''' <summary>
    ''' Gets or sets the NAME
    ''' </summary>
    Public Property NAME() As String

    ''' <summary>
    ''' Gets or sets the DESCRIPTION
    ''' </summary>
    Public Property DESCRIPTION() As String

    ''' <summary>
    ''' What property is added
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT equals the Delete description, further sets are dropped, so the marker
            ' cannot be overwritten.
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
            ' This row is its own auditable entity, not its parent RndvLc.
            Return Me
        End Get
    End Property

#Region "Relation Properties"

    ''' <summary>
    ''' Overridable so Entity Framework can create a lazy-loading proxy.
    ''' </summary>
    Public Overridable Property RndvLc() As RndvLc

#End Region

    ''' <summary>
    ''' Presents the current data row in a string.
    ''' </summary>
    ''' <returns>Returns a string presentation of the current data row.</returns>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
