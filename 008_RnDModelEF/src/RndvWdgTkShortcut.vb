Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvWdgTkShortcut
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
  End Sub

  ''' <summary> Widget ID. </summary>
  <EntityKey(1)>
  Public Property WDG As Decimal

  ''' <summary> Component ID. </summary>
  <EntityKey(2)>
  Public Property TK As Decimal

  ''' <summary>
  ''' Key is WDG, TK, VERSION, SEQ, so one widget and component version can carry several
  ''' criteria, one per SEQ.
  ''' </summary>
  <EntityKey(3)>
  Public Property VERSION As Decimal

  ''' <summary>
  ''' Used in conjunction with the 'Linked to' Master/Detail widgets, it specifies the behavior of the 2 widgets when the current record is changed. This records specifies the type of enhanced filter to be applied on the detail widget. A 'relation'(r) type means that the current shortcut is to be shown on both the parent and the destination widget. The shortcut should select the widget ID of the source ("Master") widget that determines the state of the 'Linked To' Detail widget, and this is always set to 1. But, this can also be a 'Window Reference' variable returning the widget ID. If COL_ID has value 1, then the record with SEQ '6' gets the value of the column Discipline for the Master widget row. This value is then used as a selection criteria in the Detail widget that follows. A 'filter' (f) type criteria is replaced literally, with the value of the operand and operator.
  ''' </summary>
  <EntityKey(4)>
  Public Property SEQ As Decimal
  ''' <summary>
  ''' COL_ID, COL_TP, OPERAT and VALUE are all plain strings, so numeric column IDs and operands
  ''' reach consumers as text and are not checked here.
  ''' </summary>
  Public Property COL_ID As String
  Public Property COL_TP As String
  Public Property OPERAT As String
  Public Property VALUE As String

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
