' Entity class whose EntityKey properties are APPLIC, FEATURE and TOPIC. Its flag is kept as text
' and exposed as a NullableBool through FA, while the obsolete FA_STR reads and writes the same
' backing field.
Imports RnD.Common
Imports RnD.Common.ExtensionMethods
Imports RnD.Common.Extenstions
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvFa
    Inherits BaseEntity
    Implements IEntity

    ''' <summary>
    ''' This field is the sole storage for the flag. FA and FA_STR are two views of it, so setting
    ''' one changes what the other returns.
    ''' </summary>
    Private _FA_STR As String

    ''' <summary>
    ''' EntityKey numbers 1, 4 and 6 match each key property's position in declaration order, not a
    ''' running count of keys.
    ''' </summary>
    <EntityKey(1)>
    Public Property APPLIC As String
    Public Property DESCRIPTION As String
    Public Property SEQ As Decimal
    <EntityKey(4)>
    Public Property FEATURE As String
    Public Property FEATURE_DESCRIPTION As String
    <EntityKey(6)>
    Public Property TOPIC As String
    Public Property TOPIC_DESCRIPTION As String
    ''' <summary>
    ''' The setter is Protected, so code outside the class and its subclasses changes the stored
    ''' text only through FA.
    ''' </summary>
    <Obsolete()>
    Public Property FA_STR() As String
        Get
            Return _FA_STR
        End Get
        Protected Set(value As String)
            _FA_STR = value
        End Set
    End Property
    Public Property FA As NullableBool
        Get
            ' The stored text is converted on every read and nothing is cached, so a change made
            ' through FA_STR shows up at once.
            Return EdmFunctions.ConvertNullableBool(_FA_STR)
        End Get
        Set(value As NullableBool)
            ' This stores the enum member's description text. For FA to return the same value
            ' later, ConvertNullableBool has to map this text back to that member.
            _FA_STR = value.GetDescription
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
