' Maps two entities keyed by IE and VERSION. One holds an increment and paired low and high value
' fields, and the other holds SQL text. Each has a detail class whose rows record one property
' name with its old and new value. Both main classes name the same history table type but
' different detail types, so their changes share one history while keeping separate detail sets.
' Each exposes itself through AuditableEntity and carries guarded audit fields.
Option Strict On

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


<HistoryTable(GetType(RndvIeHs)), HistoryDetails(GetType(RndvIeSpinHsDetails))>
Public Class RndvIeSpin
   Inherits BaseEntity
   Implements IEntity
   Implements IAuditable
   Implements IHasAuditableEntity

   ''' <summary>
   ''' The EntityKey ordinals make IE the first part and VERSION the second part of the composite
   ''' key, so one IE can hold several versions.
   ''' </summary>
   <EntityKey(1)> _
   Public Property IE As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal

   Public Property CIRCULAR As String
   Public Property INCR As Decimal
   Public Property LOW_VAL_TP As String
   Public Property LOW_AU_LEVEL As String
   Public Property LOW_VAL As String
   Public Property HIGH_VAL_TP As String
   Public Property HIGH_AU_LEVEL As String
   Public Property HIGH_VAL As String

   Private Property mWHAT As String
   Public Overloads Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' Once WHAT holds the description of What.VS_RNDINFOEX, it becomes fixed, and later
         ' assignments are silently dropped. Any other current value is simply overwritten by the
         ' new one.
         If mWHAT <> Common.Enums.What.VS_RNDINFOEX.GetDescription Then
            mWHAT = value
         End If
      End Set
   End Property
   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

   ''' <summary>
   ''' History recording starts enabled for each new instance.
   ''' </summary>
   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         ' Returns the entity itself, since it carries its own audit fields.
         Return Me
      End Get
   End Property

   Public Overrides Function ToString() As String
      ' The text form comes from RnDConnection's shared string function, the same way as the other
      ' classes here.
      Return RnDConnection.GetStringFunction(Me)
   End Function
End Class

''' <summary>
''' Detail rows for RndvIeSpin history, keyed by IE and VERSION, each naming one changed property
''' with its old and new values as strings. TR_SEQ and EV_SEQ match the fields of the same names on
''' the auditable entity.
''' </summary>
Public Class RndvIeSpinHsDetails
   Inherits BaseEntity
   Implements IEntity
   Implements IExtendedAuditEntity

   <EntityKey(1)> _
   Public Property IE As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal
   Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   ''' <summary>
   ''' Brackets escape PROPERTY, which is a Visual Basic keyword.
   ''' </summary>
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function
End Class


<HistoryTable(GetType(RndvIeHs)), HistoryDetails(GetType(RndvIeSqlHsDetails))>
Public Class RndvIeSql
   Inherits BaseEntity
   Implements IEntity
   Implements IAuditable
   Implements IHasAuditableEntity
   Implements IEntityWithSQLValue

   <EntityKey(1)> _
   Public Property IE As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal

   ''' <summary>
   ''' Fulfils IEntityWithSQLValue, so code working through that interface reads and writes the
   ''' statement text here.
   ''' </summary>
   Public Property SQLTEXT As String Implements IEntityWithSQLValue.SQLTEXT

   Private Property mWHAT As String
   Public Overloads Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' Same rule as in RndvIeSpin: a VS_RNDINFOEX marker cannot be replaced.
         If mWHAT <> Common.Enums.What.VS_RNDINFOEX.GetDescription Then
            mWHAT = value
         End If
      End Set
   End Property
   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

   Public Overloads ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         Return Me
      End Get
   End Property

   ''' <summary>
   ''' Overridable so Entity Framework can substitute a proxy that lazily loads the related RndvIe.
   ''' </summary>
   Public Overridable Property RndvIe As RndvIe

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function

End Class

''' <summary>
''' Counterpart of RndvIeSpinHsDetails for RndvIeSql, with the same key and old and new value
''' columns.
''' </summary>
Public Class RndvIeSqlHsDetails
   Inherits BaseEntity
   Implements IEntity
   Implements IExtendedAuditEntity

   <EntityKey(1)> _
   Public Property IE As Decimal
   <EntityKey(2)> _
   Public Property VERSION As Decimal
   Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
   Public Property [PROPERTY] As String Implements IExtendedAuditEntity.PROPERTY
   Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
   Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function
End Class
