' Describes a material with a read-only value, base unit, source, conversion factor, target unit
' and import date. It also has a settable Description and read-only attributes.
Imports System.Collections.Generic
Imports RnD.Model.BaseTypes


Namespace Model

    Public Interface IMaterial
        Inherits IStandardCustomizationObject
        Inherits BaseTypes.IRootId
        Inherits BaseTypes.ISynchronizable
        Inherits BaseTypes.IHasAttributes

        ReadOnly Property MaterialValue As String
        Property Description As String
        ReadOnly Property BaseUom As String

        ReadOnly Property MaterialSource As String
        ''' <summary>
        ''' BaseConvFactor is nullable, so check it for Nothing before applying it with BaseToUnit.
        ''' </summary>
        ReadOnly Property BaseConvFactor As Nullable(Of Decimal)
        ReadOnly Property BaseToUnit As String
        ReadOnly Property DateImported As Nullable(Of DateTimeOffset)

        ReadOnly Property Attributes As IReadOnlyCollection(Of IAttribute)

    End Interface

End Namespace
