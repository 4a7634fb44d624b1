Imports RnD.Model.EF.Attributes

''' <summary>
''' Represents the <see cref="RndvContactIcLang"/> entity in the database.
''' </summary>
Public Class RndvContactIcLang
    Inherits BaseEntity
    Implements RnD.Common.Interfaces.ILanguageEntity
    Implements RnD.Common.IEntity


    Public Property LanguageId As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
        Get
            Return Me.LANG_ID
        End Get
        Set(value As Decimal)
            Me.LANG_ID = value
        End Set
    End Property

    ''' <summary>
    ''' TryCast yields Nothing instead of throwing when RndvContactIc is Nothing or not IAuditable;
    ''' this class itself takes no part in auditing.
    ''' </summary>
    Public ReadOnly Property ParentEntity As Common.History.IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return TryCast(Me.[RndvContactIc], RnD.Common.History.IAuditable)
        End Get
    End Property


    ''' <summary>
    ''' Key order is CONTACT, IC, ICNODE, LANG_ID, so each language holds one short description and
    ''' one description per parent node.
    ''' </summary>
    <EntityKey(1)>
    Public Property CONTACT As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal
    Public Property IC_SHORT_DESC As String
    Public Property DESCRIPTION As String


    ''' <summary>
    ''' Navigation property for the related <see cref="RndvContactIc"/> entity.
    ''' </summary>
    Public Overridable Property [RndvContactIc] As RndvContactIc

    ''' <summary>
    ''' Retruns strings that represents current object.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
