' Wraps a measurement-range DTO in a read-only object, and each property returns the matching DTO
' field unchanged, with no conversion or checks. The constructor hands the DTO and API to
' BaseCustomisationObject, which exposes the DTO as InternalDTO for the getters to read.
Imports RnD.API
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Model
    Public Class MeasurementRanges
        Inherits BaseCustomisationObject(Of MeasurementRangesDTO)
        Implements IMeasurementRanges

        Public Sub New(aMeasurementRanges As MeasurementRangesDTO, aApi As IAPI)
            MyBase.New(aMeasurementRanges, aApi)
        End Sub

        Public ReadOnly Property ComponentName As String Implements IMeasurementRanges.ComponentName
            Get
                Return Me.InternalDTO.ComponentName
            End Get
        End Property

        ''' <summary>
        ''' The high and low limits come in two kinds, detection (HDtct, LDtct) and determination
        ''' (HDtrm, LDtrm). All four are Double?, so callers must handle Nothing rather than assume
        ''' a zero limit.
        ''' </summary>
        Public ReadOnly Property HighDetectionLimit As Double? Implements IMeasurementRanges.HighDetectionLimit
            Get
                Return Me.InternalDTO.HDtct
            End Get
        End Property

        Public ReadOnly Property HighDeterminationLimit As Double? Implements IMeasurementRanges.HighDeterminationLimit
            Get
                Return Me.InternalDTO.HDtrm
            End Get
        End Property

        ''' <summary>
        ''' Id number of the Component Measurement Range is attached to.
        ''' </summary>
        Public ReadOnly Property ID As Decimal? Implements IMeasurementRanges.ID
            Get
                Return Me.InternalDTO.ID
            End Get
        End Property

        Public ReadOnly Property LowDetectionLimit As Double? Implements IMeasurementRanges.LowDetectionLimit
            Get
                Return Me.InternalDTO.LDtct
            End Get
        End Property

        Public ReadOnly Property LowDeterminationLimit As Double? Implements IMeasurementRanges.LowDeterminationLimit
            Get
                Return Me.InternalDTO.LDtrm
            End Get
        End Property

        ''' <summary>
        ''' ParentId and ParentVersion are plain Decimal, unlike the nullable ID, so callers need no
        ''' Nothing check on them.
        ''' </summary>
        Public ReadOnly Property ParentId As Decimal Implements IMeasurementRanges.ParentId
            Get
                Return Me.InternalDTO.ParentId
            End Get
        End Property

        Public ReadOnly Property ParentVersion As Decimal Implements IMeasurementRanges.ParentVersion
            Get
                Return Me.InternalDTO.ParentVersion
            End Get
        End Property

        Public ReadOnly Property Unit As String Implements IMeasurementRanges.Unit
            Get
                Return Me.InternalDTO.Unit
            End Get
        End Property

        ''' <summary>
        ''' Left empty, because every property of this wrapper is read-only and it holds no edits of
        ''' its own to write back.
        ''' </summary>
        Friend Overrides Sub CommitChanges()
        End Sub
    End Class
End Namespace
