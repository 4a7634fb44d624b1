Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

Public Class RndvUsLp
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
  End Sub

  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary>
  ''' Key is US then LP. LP_TP is outside the key, so one user cannot hold the same LP twice under
  ''' different types.
  ''' </summary>
  <EntityKey(2)>
  Public Property LP As Decimal

  ''' <summary> The 'Last page type' identifies the object type of the lp statement - usually a Topic A=20(Alias for TK), D=3(Alias for TK), X=6(Wall topic), P=32(Process Broadcaster), a Widget, or a Marker within the Marker Tool. These topic types correspond to the object types in the RV_OBJECTS table</summary>
  Public Property LP_TP() As Decimal

  Public Overridable Property RndvUs As RndvUs

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
