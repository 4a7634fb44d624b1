Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

''' <summary>
''' Key is US, PREF_NAME, SEQ. A preference with several values takes one row per SEQ under the
''' same name. PREF_VALUE and INHERIT_PREF are free text.
''' </summary>
Public Class RndvUsPref
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary> User ID. </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary> Name of a single global user preference </summary>
  <EntityKey(2)>
  Public Property PREF_NAME() As String

  ''' <summary> Sequence ID for a user preference that has multiple values. </summary>
  <EntityKey(3)>
  Public Property SEQ() As Decimal

  ''' <summary> Value of the user preference. </summary>
  Public Property PREF_VALUE() As String

  ''' <summary> Defines how an individual topic inherits preferences. The type of action depends upon the preference if the flag is set. It can Always, Never, or On Topic Change </summary>
  Public Property INHERIT_PREF() As String
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
