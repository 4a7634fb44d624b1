Imports RnD.Common
Imports RnD.Model.EF.Attributes

''' <summary>
''' DATE alone is the key, so two updates logged at the same instant cannot both be stored.
''' </summary>
Public Class RndvVersionInfo
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary> Date of the last update applied to the database. </summary>
  <EntityKey(1)>
  Public Property [DATE]() As DateTimeOffset

  ''' <summary> Optional description of the last update. </summary>
  Public Property MESSAGE() As String

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
