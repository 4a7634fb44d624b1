' Enumerates the kinds of rows a formulation comparison can hold, each carrying a Description
' attribute with its text label. Each Description repeats the member name except Undefined, whose
' text is empty.
Imports System.ComponentModel


Namespace FWB.Model

    Public Enum ComparisonType
        ''' <summary>
        ''' Undefined is the first member, so it has the value 0 and is the default of an
        ''' uninitialized ComparisonType.
        ''' </summary>
        <Description("")>
        Undefined
        <Description("Material")>
        Material
        ''' <summary>
        ''' Brackets are needed because Parameter is a Visual Basic keyword; the Description text
        ''' stays "Parameter".
        ''' </summary>
        <Description("Parameter")>
        [Parameter]
        <Description("Attribute")>
        Attribute
        <Description("BoMAttribute")>
        BoMAttribute
        <Description("Component")>
        Component
        <Description("RolledupComponent")>
        RolledupComponent
        <Description("Favorite")>
        Favorite
        <Description("CalculatedParameter")>
        CalculatedParameter
        <Description("Price")>
        Price
        <Description("ContributedPrice")>
        ContributedPrice
        ''' <summary>
        ''' Comparison rows of the formulation compare (009) that no member above names.
        ''' </summary>
        <Description("ComponentQuantity")>
        ComponentQuantity
        <Description("ComponentAttributeValue")>
        ComponentAttributeValue
        <Description("CompositionMinDef")>
        CompositionMinDef
        <Description("Value")>
        Value
        <Description("GaugerType")>
        GaugerType
        <Description("ProcessStep")>
        ProcessStep
        <Description("CalculatedProcessStep")>
        CalculatedProcessStep
        <Description("SubrecipeAttribute")>
        SubrecipeAttribute
    End Enum
End Namespace
