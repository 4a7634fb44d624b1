' Describes the measurement ranges for one named component under a parent ID and version. It holds
' four nullable limits, low and high for detection and for determination, which share one unit
' string.
Imports RnD.Common

Namespace Model

    Public Interface IMeasurementRanges
        Inherits IStandardCustomizationObject


        ReadOnly Property ParentId As Decimal
        ReadOnly Property ParentVersion As Decimal

        ReadOnly Property ID As Nullable(Of Decimal)

        ReadOnly Property ComponentName As String


        ''' <summary>
        ''' The four limits are independent nullable values, and the interface does not enforce any
        ''' order between them.
        ''' </summary>
        ReadOnly Property LowDetectionLimit As Nullable(Of Double)
        ReadOnly Property LowDeterminationLimit As Nullable(Of Double)
        ReadOnly Property HighDeterminationLimit As Nullable(Of Double)
        ReadOnly Property HighDetectionLimit As Nullable(Of Double)

        ReadOnly Property Unit As String

    End Interface

End Namespace
