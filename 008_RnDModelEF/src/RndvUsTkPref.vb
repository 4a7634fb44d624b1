Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

''' <summary>
''' Per-topic counterpart of RndvUsPref with a six-part key, so the same PREF_NAME and SEQ can
''' hold separate values per topic and version.
''' </summary>
Public Class RndvUsTkPref
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary> User ID. </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary> Version for this topic. </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal

  ''' <summary> Topic ID. </summary>
  <EntityKey(3)>
  Public Property TK As Decimal

  ''' <summary>
  ''' TK_VERSION is keyed apart from VERSION, so both must be set to find a row.
  ''' </summary>
  <EntityKey(4)>
  Public Property TK_VERSION As Decimal

  ''' <summary> Name of a single global user preference. </summary>
  <EntityKey(5)>
  Public Property PREF_NAME() As String

  ''' <summary> Sequence ID for a user preference that has multiple values. </summary>
  <EntityKey(6)>
  Public Property SEQ As Decimal

  ''' <summary> Value of the user preference. </summary>
  Public Property PREF_VALUE() As String

  ''' <summary> Defines how an individual topic inherits preferences. The type of action depends upon the preference if the flag is set. It can Always, Never, or On Topic Change. </summary>
  Public Property INHERIT_PREF() As String

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
