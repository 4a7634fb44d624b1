' Holds the access right on a record keyed by seven parts, and it is auditable. The HistoryTable
' attribute names RndvScMeHs as its history type. New instances start with history enabled. AR and
' AccessRight map to and from the AR_STR text in the same way as the other access entities. WHAT
' holds the kind of change, and once it reaches the Delete description no later value can replace
' it. AuditableEntity returns the entity itself, so the entity supplies its own audit fields.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvScMeHs))>
Public Class RndvScMeAc
   Inherits BaseEntity
   Implements IEntity, IAuditable
   Implements IHasAuditableEntity
   Implements IAccessRightEntity

   Private _AR_STR As String

   Public Sub New()
      ' History is on by default, and a caller has to clear EnableHistory to turn it off.
      Me.EnableHistory = True
   End Sub

   <EntityKey(1)> Public Property SC As Decimal
   <EntityKey(2)> Public Property PG As Decimal
   <EntityKey(3)> Public Property PGNODE As Decimal
   <EntityKey(4)> Public Property PA As Decimal
   <EntityKey(5)> Public Property PANODE As Decimal
   <EntityKey(6)> Public Property [ME] As Decimal
   <EntityKey(7)> Public Property MENODE As Decimal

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
   Public Property AccessRight As RnD.Common.Enums.AccessRight _
             Implements IAccessRightEntity.AccessRight
      Get
         Return EdmFunctions.ConvertAccessRight(AR_STR)
      End Get
      Set(value As RnD.Common.Enums.AccessRight)
         AR_STR = value.GetDescription()
      End Set
   End Property

   Private Property mWHAT As String

   Public Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set
         ' The check is made against the stored value, so the first set to Delete goes through.
         ' For example, if WHAT is set to the Delete description and then to another value, the
         ' getter still returns the Delete description.
         If mWHAT = RnD.Common.Enums.What.Delete.GetDescription() Then Return

         mWHAT = Value
      End Set
   End Property

   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
   Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
   ''' <summary>
   ''' Returns Me, so IHasAuditableEntity and IAuditable lead to the same object.
   ''' </summary>
   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         Return Me
      End Get
   End Property

   Public Overridable Property RndvScMe As RndvScMe

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class
