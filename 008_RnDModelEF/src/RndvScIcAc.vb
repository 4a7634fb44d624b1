Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

''' <summary>
''' Access right of a user profile on a card node. The key is SC, IC and ICNODE, so UP and US are
''' not key columns.
''' </summary>
Public Class RndvScIcAc
  Inherits BaseEntity
  Implements IEntity, IAccessRightEntity

  Private _AR_STR As String

  <EntityKey(1)>
  Public Property SC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(2)>
  Public Property IC As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  <EntityKey(3)>
  Public Property ICNODE As Decimal ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property UP As Decimal Implements IAccessRightEntity.UP ''' <remarks><summary>Mandatorio: Si</summary></remarks>
  Public Property US As Decimal Implements IAccessRightEntity.US ''' <remarks><summary>Mandatorio: Si</summary></remarks>

  '''<remarks>
  '''<summary>Deprecated. Use AccessRight instead.</summary>
  ''' <para><code>Must be set private to avoid partial parts from using it!. Should only be used by EntityFramework</code></para>
  '''</remarks>
  <Obsolete>
  Public Property AR_STR As String _
 ''' <remarks><summary>Longitud máxima: 50. Mandatorio: Si</summary></remarks>
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property

  ' The AR column as the access right; AccessRight reads and writes it.
  Public Property AR As AccessRight
      Get
          Return AccessRight
      End Get
      Set(value As AccessRight)
          AccessRight = value
      End Set
  End Property
  Public Property AccessRight As AccessRight _
    Implements IAccessRightEntity.AccessRight  ''' <value>List value: AccessRight code ( RIC, RICUD, RICUDSV )</value>
    Get
      Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      ' Stores the enum's description text, which must fit the 50-character limit of AR_STR.
      AR_STR = EnumExtensions.GetDescription(value)
    End Set
  End Property

  ''' <summary>
  ''' Overridable so Entity Framework can lazy-load it through a proxy.
  ''' </summary>
  Public Overridable Property RndvScIc As RndvScIc

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
