' Maps a record keyed by five Decimal properties (WS, IC, ICNODE, II, IINODE) that holds UP, US
' and an access right. The right is stored as the string AR_STR and exposed as a typed value
' through AccessRight, which converts on every read and write. RndvWsIi points to the related
' entity.
Imports RnD.Common.History
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums
Imports System.Linq.Expressions
Imports RnD.Common.Utils

' RNDV_WS_II_AC
Public Class RndvWsIiAc
  Inherits BaseEntity
  Implements IEntity, IAccessRightEntity

  ''' <summary>
  ''' Backing field for AR_STR; only AR_STR's accessors touch it directly.
  ''' </summary>
  Private _AR_STR As String

  Public Sub New()


  End Sub
  ' Primary Key
  <EntityKey(1)>
  Public Property WS As Decimal


  ' Primary Key
  <EntityKey(2)>
  Public Property IC As Decimal


  ' Primary Key
  <EntityKey(3)>
  Public Property ICNODE As Decimal


  ' Primary Key
  <EntityKey(4)>
  Public Property II As Decimal


  ' Primary Key
  <EntityKey(5)>
  Public Property IINODE As Decimal

  Public Property UP As Decimal Implements IAccessRightEntity.UP

  Public Property US As Decimal Implements IAccessRightEntity.US


  ' DataBase Fields
  <Obsolete()>
  Public Property AR_STR As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property


  ''' <summary>
  ''' Has no storage of its own. Each read parses AR_STR through EdmFunctions.ConvertAccessRight,
  ''' and each write replaces AR_STR with the enum value's description text, so this property always
  ''' reflects the stored string.
  ''' </summary>
  Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
    Get
      Return EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      ' This assignment compiles despite AR_STR's Protected setter because it is made inside the
      ' same class.
      AR_STR = value.GetDescription
    End Set
  End Property


  ''' <summary>
  ''' Overridable so Entity Framework proxies can load the related RndvWsIi lazily.
  ''' </summary>
  Public Overridable Property RndvWsIi As RndvWsIi


  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
