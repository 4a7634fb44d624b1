' Maps the assignment of a versioned RndvDc to an RndvMt version. Unlike its siblings, it carries
' no history attributes and no audit fields. It keeps only the last comment and the optional
' assignment details.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvMtDc
  Inherits BaseEntity
  Implements IEntity
  Implements IEntityWithLastComment

  Public Sub New()
  End Sub

  ''' <summary>
  ''' The four-part key includes DC_VERSION, so several versions of one DC can be linked to the same
  ''' MT version.
  ''' </summary>
  <EntityKey(1)>
  Public Property MT As Decimal
  <EntityKey(2)>
  Public Property VERSION As Decimal
  <EntityKey(3)>
  Public Property DC As Decimal
  <EntityKey(4)>
  Public Property DC_VERSION As Decimal
  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
  ''' <summary>
  ''' Both assignment fields are nullable, so a row may exist without assignment data.
  ''' </summary>
  Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
  Public Property ASSIGN_BY As Nullable(Of Decimal)

  Public Overridable Property RndvMt As RndvMt
  Public Overridable Property RndvDc As RndvDc

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
