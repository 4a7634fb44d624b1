' Maps an access-right entity keyed by IP and VERSION, plus a detail class for history rows with a
' four-part key. The access-right entity stores its right as text in AR_STR and exposes it as an
' AccessRight enum. It carries the same guarded WHAT field and self-returning AuditableEntity as
' the other auditable entities, and names RndvIpHs as its history table.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.ExtensionMethods
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports System.Data.Entity

<HistoryTable(GetType(RndvIpHs))>
Public Class RndvIpAc
   Inherits BaseEntity
   Implements IEntity
   Implements IAuditable
   Implements IHasAuditableEntity
   Implements IAccessRightEntity

   <EntityKey(1)> _
   Public Property IP As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal

   Public Property UP As Decimal Implements IAccessRightEntity.UP
   Public Property US As Decimal Implements IAccessRightEntity.US

   Private _AR_STR As String
   ''' <summary>
   ''' The Obsolete marking flags direct use at compile time. Because the setter is Protected,
   ''' outside code changes the stored text only through AccessRight.
   ''' </summary>
   <Obsolete()>
   Public Property AR_STR As String
      Get
         Return _AR_STR
      End Get
      Protected Set(value As String)
         _AR_STR = value
      End Set
   End Property

   Public Property AccessRight As Common.Enums.AccessRight Implements IAccessRightEntity.AccessRight
      Get
         ' The enum is converted from the stored text on every read, so it is never cached and
         ' always follows AR_STR.
         Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
      End Get
      Set(value As Common.Enums.AccessRight)
         ' Stores the enum's description text, so AR_STR holds that text rather than the numeric
         ' enum value.
         Me.AR_STR = value.GetDescription
      End Set
   End Property

   Private Property mWHAT As String
   Public Overloads Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' As in the other auditable entities, a WHAT equal to the VS_RNDINFOEX description blocks
         ' any later change.
         If mWHAT <> Common.Enums.What.VS_RNDINFOEX.GetDescription Then
            mWHAT = value
         End If
      End Set
   End Property
   ''' <summary>
   ''' These three audit fields carry the Ignore attribute here, unlike the matching fields of the
   ''' other entity classes.
   ''' </summary>
   <Common.Attributes.Ignore()> _
   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
   <Common.Attributes.Ignore()> _
   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
   <Common.Attributes.Ignore()> _
   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

   'property for reach easy auditable entity
   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         Return Me
      End Get
   End Property

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class

Public Class RndvIpAuHsDetails
   Inherits BaseEntity
   Implements IEntity
   Implements IExtendedAuditEntity

   ''' <summary>
   ''' The four EntityKey ordinals order the composite key as IP, VERSION, AU, AUSEQ, so each AU and
   ''' sequence under one IP version gets its own detail rows.
   ''' </summary>
   <EntityKey(1)> _
   Public Property IP As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal
   <EntityKey(3)> _
   Public Property AU As Decimal
   <EntityKey(4)> _
   Public Property AUSEQ As Decimal

   Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function
End Class
