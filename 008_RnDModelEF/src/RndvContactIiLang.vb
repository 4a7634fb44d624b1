' Maps one language-specific row of a contact II record and passes auditing to its parent instead
' of tracking changes itself. LanguageId and Value are interface views over LANG_ID and IIVALUE.
' AuditableEntity returns the same object as ParentEntity, which is the RndvContactIi reached
' through navigation.
Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents the <see cref="RndvContactIiLang"/> entity in the database.
''' </summary>
Public Class RndvContactIiLang
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.ILanguageEntityHasValue
    Implements RnD.Common.Interfaces.IHasAuditableEntity
    Implements RnD.Common.IEntity

    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property

    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            ' TryCast yields Nothing when the navigation property is not loaded or the parent does
            ' not implement IAuditable, so ParentEntity and AuditableEntity can both be Nothing.
            Return TryCast(Me.[RndvContactIi], RnD.Common.History.IAuditable)
        End Get
    End Property


    Public Property Value As String Implements Common.Interfaces.ILanguageEntityHasValue.Value
        Get
            Return IIVALUE
        End Get
        Set(value As String)
            IIVALUE = value
        End Set
    End Property

    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me.ParentEntity
        End Get
    End Property

    ''' <summary>
    ''' Key order numbers run 1, 3, 4, 5, 6 over CONTACT, IC, ICNODE, IINODE and LANG_ID;
    ''' II_SHORT_DESC sits among them but carries no EntityKey.
    ''' </summary>
    <EntityKey(1)>
    Public Property CONTACT As Decimal
    Public Property II_SHORT_DESC As String
    <EntityKey(3)>
    Public Property IC As Decimal
    <EntityKey(4)>
    Public Property ICNODE As Decimal
    <EntityKey(5)>
    Public Property IINODE As Decimal
    <EntityKey(6)>
    Public Property LANG_ID As Decimal
    Public Property IIVALUE As String
    Public Property DSP_TITLE As String


    ''' <summary>
    ''' Navigation property for the related <see cref="RndvContactIi"/> entity.
    ''' </summary>
    Public Overridable Property [RndvContactIi] As RndvContactIi

    ''' <summary>
    ''' Retruns strings that represents current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
