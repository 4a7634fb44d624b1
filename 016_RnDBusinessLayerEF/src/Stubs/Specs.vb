' Plain ISpecValues implementation that stores each value as given, with no checks between limits,
' specs, deviations and target. The numeric bounds are nullable Double, so any of them can be
' absent. The relative deviations are strings, and SpecificationId, SpecificationVersion, InfoCard
' and InfoField are non-nullable Decimal that default to 0.
Imports RnD.Common.Interfaces

Namespace Stubs
    ''' <summary>
    ''' Implements the ISpecValues interface.
    ''' </summary>
    Public Class Specs
        Implements ISpecValues

        ''' <summary>
        ''' Backing fields for the two relative deviation properties, whose accessors pass values
        ''' through unchanged, so Nothing or any text is stored as is.
        ''' </summary>
        Private _RelativeLowDev As String
        Private _RelativeHighDev As String

        ''' <summary>
        ''' Nothing here checks that a low value stays below its high counterpart, for limits, specs
        ''' or deviations.
        ''' </summary>
        Public Property LowLimit As Double? Implements ISpecValues.LowLimit

        Public Property HighLimit As Double? Implements ISpecValues.HighLimit

        Public Property LowSpec As Double? Implements ISpecValues.LowSpec

        Public Property HighSpec As Double? Implements ISpecValues.HighSpec

        Public Property LowDev As Double? Implements ISpecValues.LowDev

        Public Property HighDev As Double? Implements ISpecValues.HighDev

        ''' <summary>
        ''' Unlike LowDev and HighDev, this is a String, so any parsing of it is up to the code that
        ''' reads it.
        ''' </summary>
        Public Property RelativeLowDeviation As String Implements ISpecValues.RelativeLowDeviation
            Get
                Return _RelativeLowDev
            End Get
            Set(value As String)
                _RelativeLowDev = value
            End Set
        End Property

        Public Property RelativeHighDeviation As String Implements ISpecValues.RelativeHighDeviation
            Get
                Return _RelativeHighDev
            End Get
            Set(value As String)
                _RelativeHighDev = value
            End Set
        End Property

        Public Property Target As Double? Implements ISpecValues.Target

        Public Property SpecificationId As Decimal Implements ISpecValues.SpecificationId

        Public Property SpecificationVersion As Decimal Implements ISpecValues.SpecificationVersion

        Public Property InfoCard As Decimal Implements ISpecValues.InfoCard

        Public Property InfoField As Decimal Implements ISpecValues.InfoField

    End Class

End Namespace
