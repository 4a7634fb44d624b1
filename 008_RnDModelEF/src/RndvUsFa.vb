Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' One favourite flag per user, version, application, feature and topic. All five together form
''' the key.
''' </summary>
Public Class RndvUsFa
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary> User ID. </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary> Version of the topic. </summary>
  <EntityKey(2)>
  Public Property VERSION() As Decimal

  ''' <summary> Name of the application that uses the favorite. </summary>
  <EntityKey(3)>
  Public Property APPLIC() As String

  ''' <summary> Type of favorite. </summary>
  <EntityKey(4)>
  Public Property FEATURE() As String

  ''' <summary> Topic ID. </summary>
  <EntityKey(5)>
  Public Property TOPIC() As String

  ''' <summary> Defines whether the topic is a Favorite or not </summary>
  <Obsolete>
  Protected Property FA_STR() As String

  ''' <summary>
  ''' Defines whether the topic is a Favorite or not
  ''' </summary>
  ''' <value>Is favorite</value>
  Public Property FA() As Common.Enums.NullableBool
    Get
      ' FA has no storage of its own. Reads convert the FA_STR text and writes store the enum's
      ' description, so both sides must use the same text.
      Return EdmFunctions.ConvertNullableBool(FA_STR)
    End Get
    Set(value As Common.Enums.NullableBool)
      FA_STR = value.GetDescription
    End Set
  End Property

  Public Overridable Property RndvUs As RndvUs

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
