' Holds one attribute value of a formulation material, with field size limits set by validation
' attributes on the header class. The derived class gives the XML element name
' "FormulationAttribute" and two constructors: an empty one used for JSON deserialization and one
' that fills Request. Value sits beside OriginalValue, so both the current and the earlier text
' can be carried together.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Namespace FWB.Model
    <YAXLib.YAXSerializeAs("FormulationAttribute")>
    Public Class FormulationAttributeDTO
        Inherits FormulationAttributeHeaderDTO
        <JsonConstructor>
        Sub New()

        End Sub
        ''' <summary>
        ''' Only Request is filled here; every other field keeps its default until it is set
        ''' separately.
        ''' </summary>
        Public Sub New(aRQ As Decimal)
            Request = aRQ
        End Sub
    End Class
    Public Class FormulationAttributeHeaderDTO
        Inherits BaseDTO
        ''' <summary>
        ''' Request is tagged IgnoreCompare, unlike the other fields, so it is set apart for
        ''' whatever comparison reads that attribute.
        ''' </summary>
        <Global.RnD.Common.Attributes.IgnoreCompare()>
        <MaxRangeDecimal(12)>
        Public Property Request As Decimal
        <MaxRangeDecimal(38)>
        Public Property MaterialUniqueID As Decimal
        <MaxRangeDecimal(12)>
        Public Property AttributeId As Decimal
        <MaxRangeDecimal(12, 4)>
        Public Property AttributeVersion As Decimal
        <MaxRangeDecimal(5)>
        Public Property AttributeSequence As Decimal
        <MaxLength(2000)>
        Public Property Value As String
        <MaxLength(2000)>
        Public Property OriginalValue As String
        <MaxLength(2000)>
        Public Property Format As String
        Public Property LogHistory As NullableBool
        Public Property Type As Decimal
        Public Property ValueListType As ValueListType
        Public Property ValueList As RnD.BusinessLayer.Interfaces.Model.ValueList(Of RnD.BusinessLayer.Interfaces.Model.ValueListBaseDTO)
        Public Property AllowsNewValues As NullableBool
    End Class

End Namespace
