Imports RnD.Common
Imports RnD.Model.EF.Attributes

''' <summary>
''' A named format is a list of ranges, one row per SEQ. RANGE_MIN and RANGE_MAX are nullable.
''' Boundaries choose inclusion: "[" with RANGE_MIN 0 and ")" with RANGE_MAX 1024 covers 0 up to,
''' but not including, 1024.
''' </summary>
Public Class RndvVFormat
  Inherits BaseEntity
  Implements IEntity

  Public Sub New()
  End Sub

  ''' <summary> Name of the range used in the format. </summary>
  <EntityKey(1)>
  Public Property RANGE_NAME() As String

  ''' <summary> Sequence ID of range definition. </summary>
  <EntityKey(2)>
  Public Property SEQ() As Decimal

  ''' <summary> Defines if the[RANGE_MIN] is included in the range (a point) or excluded (a parenthesis) Valid values: "(", "[" </summary>
  Public Property RANGE_MIN_BOUNDARY() As String

  ''' <summary> Minimum value. </summary>
  Public Property RANGE_MIN() As Double?

  ''' <summary> Maximum value. </summary>
  Public Property RANGE_MAX() As Double?

  ''' <summary> Defines if the[RANGE_MAX] is included in the range (a point) or excluded (a parenthesis) Valid values: ")", "]" </summary>
  Public Property RANGE_MAX_BOUNDARY() As String

  ''' <summary> Actual format in which the number would be represented . eg. 32.2 MB. All spaces inside a format must be separated by a non-breaking space.  Returns the formatted number as a string. </summary>
  Public Property FORMAT() As String

  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
