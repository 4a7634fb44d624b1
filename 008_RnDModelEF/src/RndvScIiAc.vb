' Holds the access right that a user or group has on one record, keyed by the five parts SC, IC,
' ICNODE, II and IINODE, with UP and US beside it. The right is stored as text in AR_STR.
' AccessRight turns that text into the enum through EdmFunctions.ConvertAccessRight, and writes it
' back as the enum's description, so AR and AccessRight always show the same value.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvScIiAc
   Inherits BaseEntity
   Implements IEntity, IAccessRightEntity

   ''' <summary>
   ''' Backing field for AR_STR. It holds the description text of the access right, not the enum.
   ''' </summary>
   Private _AR_STR As String

   <EntityKey(1)>
   Public Property SC As Decimal
   <EntityKey(2)>
   Public Property IC As Decimal
   <EntityKey(3)>
   Public Property ICNODE As Decimal
   <EntityKey(4)>
   Public Property II As Decimal
   <EntityKey(5)>
   Public Property IINODE As Decimal
   Public Property UP As Decimal Implements IAccessRightEntity.UP
   Public Property US As Decimal Implements IAccessRightEntity.US
   <Obsolete>
   Public Property AR_STR As String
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
   ''' <summary>
   ''' Every read and write of the right passes through here. Setting a value and reading it back
   ''' gives the right that ConvertAccessRight maps its description to.
   ''' </summary>
   Public Property AccessRight As RnD.Common.Enums.AccessRight _
             Implements IAccessRightEntity.AccessRight
      Get
         Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
      End Get
      Set(value As RnD.Common.Enums.AccessRight)
         AR_STR = value.GetDescription()
      End Set
   End Property

   Public Overridable Property RndvScIi As RndvScIi

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
