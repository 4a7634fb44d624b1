' Holds one language's texts for an RndvPlIi row, keyed by PL, IC, ICNODE, II, IINODE and LANG_ID.
' Only IIVALUE is exposed through ILanguageEntityHasValue.Value; II_SHORT_DESC and DSP_TITLE are
' plain columns that the interface does not reach. ParentEntity hands the RndvPlIi navigation
' property to both audit and language code.
Imports RnD.Common.Interfaces
Imports RnD.Common.History

Public Class RndvPlIiLang
    Inherits BaseEntity
    Implements Common.Interfaces.IHasAuditableEntity
    Implements ILanguageEntityHasValue

    Public Sub New()

    End Sub

#Region "Property() Overrides"

    Public Property LanguageId() As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(ByVal value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity, ILanguageEntity.ParentEntity
        Get
            Return RndvPlIi
        End Get
    End Property

    ''' <summary>
    ''' No property here is named VALUE, so the interface member can keep the name Value and map to
    ''' IIVALUE.
    ''' </summary>
    Public Property Value As String Implements ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

#End Region

#Region "Properties"

    ''' <summary>
    ''' The EntityKey numbers 1 to 6 fix the composite key order, with LANG_ID last.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property PL As Decimal
    <Attributes.EntityKey(2)>
    Public Property IC As Decimal
    <Attributes.EntityKey(3)>
    Public Property ICNODE As Decimal
    <Attributes.EntityKey(4)>
    Public Property II As Decimal
    <Attributes.EntityKey(5)>
    Public Property IINODE As Decimal
    <Attributes.EntityKey(6)>
    Public Property LANG_ID As Decimal
    Public Property II_SHORT_DESC As String
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String

#End Region

#Region "Navigation Properties"

    Public Overridable Property RndvPlIi As RndvPlIi

#End Region

#Region "Methods"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
