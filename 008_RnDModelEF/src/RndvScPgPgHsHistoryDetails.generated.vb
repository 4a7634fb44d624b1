' Defines five entity classes. Four are history-detail rows and one is an access-right row. Each
' detail class has a composite key whose order is set by EntityKey attributes, plus the
' IExtendedAuditEntity fields: TR_SEQ and EV_SEQ, a property name, and old and new values as
' strings. RndvScPgAc is an auditable access-right entity marked with HistoryTable naming
' RndvScPgHs. Its AR and AccessRight properties both store through the AR_STR string, and its WHAT
' setter stops accepting values once a dummy marker is set. Every class formats ToString through
' RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums


''' <summary>
''' One change record keyed by SC, PG, PGNODE, PA and PANODE in EntityKey order 1 to 5. Each row
''' holds one changed property's old and new value.
''' </summary>
Public Class RndvScPaSpcHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity


  #Region " Persisted Properties "

  Private _SC As Decimal
  ''' <summary>
  ''' The EntityKey number gives this column's position in the composite key. Renumbering reorders
  ''' the key for anything that reads these attributes.
  ''' </summary>
  <EntityKey(1)>
  Public Property SC As Decimal
      Get
          Return _SC
      End Get
      Set(value As Decimal)
           _SC = value
      End Set
  End Property

  Private _PG As Decimal
  <EntityKey(2)>
  Public Property PG As Decimal
      Get
          Return _PG
      End Get
      Set(value As Decimal)
           _PG = value
      End Set
  End Property

  Private _PGNODE As Decimal
  <EntityKey(3)>
  Public Property PGNODE As Decimal
      Get
          Return _PGNODE
      End Get
      Set(value As Decimal)
           _PGNODE = value
      End Set
  End Property

  Private _PA As Decimal
  <EntityKey(4)>
  Public Property PA As Decimal
      Get
          Return _PA
      End Get
      Set(value As Decimal)
           _PA = value
      End Set
  End Property

  Private _PANODE As Decimal
  <EntityKey(5)>
  Public Property PANODE As Decimal
      Get
          Return _PANODE
      End Get
      Set(value As Decimal)
           _PANODE = value
      End Set
  End Property

  ''' <summary>
  ''' These five auto-properties are the audit payload required by IExtendedAuditEntity. OLD_VALUE
  ''' and NEW_VALUE are strings whatever the type of the audited property.
  ''' </summary>
  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  ''' <summary>
  ''' The name is bracketed because Property is a Visual Basic keyword. Callers also write it as
  ''' [PROPERTY].
  ''' </summary>
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Obsolete Fields "

#End Region


  ''' <summary>
  ''' Formatting is delegated to RnDConnection.GetStringFunction with the instance itself. Every
  ''' class here gets its text the same way.
  ''' </summary>
  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Has the same five-part key and audit fields as RndvScPaSpcHsDetails. It is a separate type, so a
''' change to one class does not touch the other.
''' </summary>
Public Class RndvScPaSqcHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity


  #Region " Persisted Properties "

  Private _SC As Decimal
  <EntityKey(1)>
  Public Property SC As Decimal
      Get
          Return _SC
      End Get
      Set(value As Decimal)
           _SC = value
      End Set
  End Property

  Private _PG As Decimal
  <EntityKey(2)>
  Public Property PG As Decimal
      Get
          Return _PG
      End Get
      Set(value As Decimal)
           _PG = value
      End Set
  End Property

  Private _PGNODE As Decimal
  <EntityKey(3)>
  Public Property PGNODE As Decimal
      Get
          Return _PGNODE
      End Get
      Set(value As Decimal)
           _PGNODE = value
      End Set
  End Property

  Private _PA As Decimal
  <EntityKey(4)>
  Public Property PA As Decimal
      Get
          Return _PA
      End Get
      Set(value As Decimal)
           _PA = value
      End Set
  End Property

  Private _PANODE As Decimal
  <EntityKey(5)>
  Public Property PANODE As Decimal
      Get
          Return _PANODE
      End Get
      Set(value As Decimal)
           _PANODE = value
      End Set
  End Property

  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Obsolete Fields "

#End Region


  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Has the same first five keys as the two classes above, plus REANALYSIS as a sixth.
''' </summary>
Public Class RndvScPaTdHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity


  #Region " Persisted Properties "

  Private _SC As Decimal
  <EntityKey(1)>
  Public Property SC As Decimal
      Get
          Return _SC
      End Get
      Set(value As Decimal)
           _SC = value
      End Set
  End Property

  Private _PG As Decimal
  <EntityKey(2)>
  Public Property PG As Decimal
      Get
          Return _PG
      End Get
      Set(value As Decimal)
           _PG = value
      End Set
  End Property

  Private _PGNODE As Decimal
  <EntityKey(3)>
  Public Property PGNODE As Decimal
      Get
          Return _PGNODE
      End Get
      Set(value As Decimal)
           _PGNODE = value
      End Set
  End Property

  Private _PA As Decimal
  <EntityKey(4)>
  Public Property PA As Decimal
      Get
          Return _PA
      End Get
      Set(value As Decimal)
           _PA = value
      End Set
  End Property

  Private _PANODE As Decimal
  <EntityKey(5)>
  Public Property PANODE As Decimal
      Get
          Return _PANODE
      End Get
      Set(value As Decimal)
           _PANODE = value
      End Set
  End Property

  Private _REANALYSIS As Decimal
  ''' <summary>
  ''' REANALYSIS is key position 6. For example, two rows with equal SC, PG, PGNODE, PA and PANODE
  ''' but REANALYSIS 0 and 1 are distinct records.
  ''' </summary>
  <EntityKey(6)>
  Public Property REANALYSIS As Decimal
      Get
          Return _REANALYSIS
      End Get
      Set(value As Decimal)
           _REANALYSIS = value
      End Set
  End Property

  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Obsolete Fields "

#End Region


  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Access-right row keyed by SC, PG and PGNODE, holding UP, US and an access right. It also
''' implements IAuditable, so it carries WHAT, TR_SEQ, EV_SEQ and an EnableHistory switch.
''' </summary>
<HistoryTable(GetType(RndvScPgHs))>
Public Class RndvScPgAc
  Inherits BaseEntity
  Implements IEntity, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IAccessRightEntity


  #Region " Persisted Properties "

  Private _SC As Decimal
  <EntityKey(1)>
  Public Property SC As Decimal
      Get
          Return _SC
      End Get
      Set(value As Decimal)
           _SC = value
      End Set
  End Property

  Private _PG As Decimal
  <EntityKey(2)>
  Public Property PG As Decimal
      Get
          Return _PG
      End Get
      Set(value As Decimal)
           _PG = value
      End Set
  End Property

  Private _PGNODE As Decimal
  <EntityKey(3)>
  Public Property PGNODE As Decimal
      Get
          Return _PGNODE
      End Get
      Set(value As Decimal)
           _PGNODE = value
      End Set
  End Property

  ''' <summary>
  ''' UP and US implement IAccessRightEntity and carry no EntityKey, so they are not part of the
  ''' key.
  ''' </summary>
  Public Property UP As Decimal Implements Common.Interfaces.IAccessRightEntity.UP
  Public Property US As Decimal Implements Common.Interfaces.IAccessRightEntity.US
  ''' <summary>
  ''' _AR_STR is the only storage for the access right. AR and AccessRight hold no value of their
  ''' own.
  ''' </summary>
  Private _AR_STR As String
  ''' <summary>
  ''' The setter is Protected, so outside code changes the value through AccessRight or AR, while
  ''' reading AR_STR stays public.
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

  ' The AR column as the access right; AccessRight reads and writes it.
  Public Property AR As AccessRight
      Get
          Return AccessRight
      End Get
      Set(value As AccessRight)
          AccessRight = value
      End Set
  End Property
  Public Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IAccessRightEntity.AccessRight
      Get
          ' The stored string is converted on every read, and no enum is cached. The getter
          ' therefore always reflects the current AR_STR.
          Return EdmFunctions.ConvertAccessRight(AR_STR)
      End Get
      Set(value As Common.Enums.AccessRight)
          ' The enum's description text is what gets stored. A round trip depends on
          ' ConvertAccessRight accepting that same description.
          AR_STR = value.GetDescription()
      End Set
  End Property

  Private _mWHAT As String
  ''' <summary>
  ''' Private backing property that lets the WHAT setter inspect the current value before
  ''' overwriting it.
  ''' </summary>
  Private Property mWHAT As String
      Get
          Return _mWHAT
      End Get
      Set(value As String)
           _mWHAT = value
      End Set
  End Property


  Public Property WHAT As String Implements Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' The check is on the current value, not the incoming one. Setting the dummy marker itself
      ' works, but after that, later assignments are ignored. For example, after WHAT is set to
      ' the SecondaryKeyUpdateDummy description and then to any other text, WHAT still returns the
      ' dummy description.
      If mWHAT = Common.Enums.What.SecondaryKeyUpdateDummy.GetDescription() Then Return
      mWHAT = value
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

  ''' <summary>
  ''' Defaults to True, so a new instance takes part in history unless a caller clears it.
  ''' </summary>
  Private _EnableHistory As Boolean = True
  Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
      Get
          Return _EnableHistory
      End Get
      Set(value As Boolean)
          _EnableHistory = value
      End Set
  End Property

  ''' <summary>
  ''' Returns the entity itself, which serves as its own auditable object for IHasAuditableEntity.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
      Get
          Return Me
      End Get
  End Property
#End Region

#Region " Obsolete Fields "


''' <summary>
''' primary owner parent is: RndvScPg 
''' </summary>
  Private _RndvScPg As RndvScPg
  ''' <summary>
  ''' Field-backed navigation to RndvScPg. Setting it does not change SC, PG or PGNODE, so the keys
  ''' and the parent must be kept consistent by the caller.
  ''' </summary>
  Public Overridable Property RndvScPg As RndvScPg
      Get
          Return _RndvScPg
      End Get
      Set(value As RndvScPg)
           _RndvScPg = value
      End Set
  End Property

#End Region

  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

''' <summary>
''' Change record keyed by SC, PG, PGNODE, AU and AUSEQ, with the same audit fields as the other
''' detail classes.
''' </summary>
Public Class RndvScPgAuHsDetails
  Inherits BaseEntity
  Implements IEntity, Common.History.IExtendedAuditEntity


  #Region " Persisted Properties "

  Private _SC As Decimal
  <EntityKey(1)>
  Public Property SC As Decimal
      Get
          Return _SC
      End Get
      Set(value As Decimal)
           _SC = value
      End Set
  End Property

  Private _PG As Decimal
  <EntityKey(2)>
  Public Property PG As Decimal
      Get
          Return _PG
      End Get
      Set(value As Decimal)
           _PG = value
      End Set
  End Property

  Private _PGNODE As Decimal
  <EntityKey(3)>
  Public Property PGNODE As Decimal
      Get
          Return _PGNODE
      End Get
      Set(value As Decimal)
           _PGNODE = value
      End Set
  End Property

  Private _AU As Decimal
  <EntityKey(4)>
  Public Property AU As Decimal
      Get
          Return _AU
      End Get
      Set(value As Decimal)
           _AU = value
      End Set
  End Property

  Private _AUSEQ As Decimal
  ''' <summary>
  ''' AUSEQ is the last key part. Several rows may share SC, PG, PGNODE and AU as long as AUSEQ
  ''' differs.
  ''' </summary>
  <EntityKey(5)>
  Public Property AUSEQ As Decimal
      Get
          Return _AUSEQ
      End Get
      Set(value As Decimal)
           _AUSEQ = value
      End Set
  End Property

  Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
  Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ
  Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
  Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
  Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE
#End Region

#Region " Obsolete Fields "

#End Region


  ''' <summary>
  ''' Uses the same shared formatter as the other classes, so output matches their style.
  ''' </summary>
  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
