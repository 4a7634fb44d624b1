Imports RnD.Common
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.Interfaces
''' <summary>
''' RNDVWTIPLANGs class
''' </summary>
Public Class RndvWtIpLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity

#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
    End Sub

#End Region

    ''' <summary>
    ''' Unlike the other language classes here, this one has no history attributes or IAuditable
    ''' members. This is an alias for LANG_ID, with no storage of its own.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns RndvWtIp as IAuditable. This is Nothing while that relation is not set or
            ' not loaded.
            Return RndvWtIp
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the WT
    ''' </summary>
    <EntityKey(1)>
    Public Property WT() As Decimal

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

#Region "Relation Properties"

    ''' <summary>
    ''' Overridable so Entity Framework can create a lazy-loading proxy for it.
    ''' </summary>
    Public Overridable Property RndvWtIp() As RndvWtIp

#End Region

    ''' <summary>
    ''' Presents the current data row in a string.
    ''' </summary>
    ''' <returns>Returns a string presentation of the current data row.</returns>
    Public Overrides Function ToString() As String

        Return RnDConnection.GetStringFunction(Me)

    End Function

End Class
