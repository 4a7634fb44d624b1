' Translates a property name of a formulation DTO into a fixed uppercase name string, with one
' shared function for each of four entity kinds: materials, calculated parameters, material prices
' and parameters. Every function follows the same contract. A null property name throws, and a
' null entity yields an empty string. Otherwise the function matches the name against the DTO's
' properties and returns the mapped string. The entity's own values are never read, and the
' functions share no state, so they can be called in any order.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.FWB.Model


Namespace Common
Public Class CustomMapperForProperties

    ''' <summary>
    ''' Example: "RelativeQuantity" yields "RELATIVE_QTY", "Specification" yields "SP", and an
    ''' unknown name such as "Foo" comes back as "Foo". The entity argument only decides between an
    ''' empty result and a mapped one.
    ''' </summary>
    Public Shared Function ConvertMaterialProperty(ByVal aPropertyName As String, ByVal aObject As RndvFmMat) As String
        If aPropertyName Is Nothing Then
            Throw New ArgumentNullException("aPropertyName")
        End If
        ' A missing entity is checked after the name, so a null name throws even when the entity
        ' is also null.
        If aObject Is Nothing Then
            Return String.Empty
        End If

        ' This instance exists only so NameOf can name its properties. NameOf is resolved at
        ' compile time, so renaming a DTO property moves the case label with it.
        Dim vFormulationMaterial As New FormulationMaterialDTO

        ' Matching is against the exact property-name strings produced by NameOf.
        Select Case aPropertyName
            Case NameOf(vFormulationMaterial.Description)
                Return "DESCRIPTION"
            Case NameOf(vFormulationMaterial.MaterialValue)
                Return "MATERIAL_VALUE"
            Case NameOf(vFormulationMaterial.MaterialUniqueID)
                Return "UNIQUE_ID"
            Case NameOf(vFormulationMaterial.Level)
                Return "LEVEL"
            Case NameOf(vFormulationMaterial.Quantity)
                Return "QUANTITY"
            Case NameOf(vFormulationMaterial.RelativeQuantity)
                Return "RELATIVE_QTY"
            Case NameOf(vFormulationMaterial.RescaledQuantity)
                Return "RESCALED_QTY"
            Case NameOf(vFormulationMaterial.RolledupQuantity)
                Return "ROLLEDUP_QTY"
            Case NameOf(vFormulationMaterial.Specification)
                Return "SP"
            Case NameOf(vFormulationMaterial.SpecificationVersion)
                Return "SP_VERSION"
            Case NameOf(vFormulationMaterial.Unit)
                Return "UNIT"
            ' Names with no mapping pass through unchanged, so callers always get a non-empty
            ' string for a non-empty name.
            Case Else
                Return aPropertyName
        End Select
    End Function

    ''' <summary>
    ''' Same contract as ConvertMaterialProperty, applied to calculated parameters. For example,
    ''' "CalculationFormula" yields "FORMULA" and "ValueS" yields "VALUE_S".
    ''' </summary>
    Public Shared Function ConvertCalculatedParameterProperty(ByVal aPropertyName As String, ByVal aObject As RndvFmCPs) As String
        If aPropertyName Is Nothing Then
            Throw New ArgumentNullException("aPropertyName")
        End If
        If aObject Is Nothing Then
            Return String.Empty
        End If

        Dim vFormulationCalculatedParameter As New FormulationCalculatedParameterDTO

        Select Case aPropertyName
            Case NameOf(vFormulationCalculatedParameter.ShortDescription)
                Return "SHORT_DESCRIPTION"
            Case NameOf(vFormulationCalculatedParameter.Format)
                Return "FORMAT"
            Case NameOf(vFormulationCalculatedParameter.CalculationFormula)
                Return "FORMULA"
            Case NameOf(vFormulationCalculatedParameter.ValueS)
                Return "VALUE_S"
            Case NameOf(vFormulationCalculatedParameter.Quantity)
                Return "QUANTITY"
            Case NameOf(vFormulationCalculatedParameter.ContributedQuantity)
                Return "CONTRIBUTED_QUANTITY"
            Case NameOf(vFormulationCalculatedParameter.Unit)
                Return "UNIT"
            Case Else
                Return aPropertyName
        End Select
    End Function

    ''' <summary>
    ''' The mapped names here differ from the material mapping: MaterialUniqueID yields
    ''' "MAT_UNIQUE_ID" rather than "UNIQUE_ID", and PriceType yields "PC_TYPE_ID".
    ''' </summary>
    Public Shared Function ConvertMaterialPriceProperty(ByVal aPropertyName As String, ByVal aObject As RndvFmMatPrice) As String
        If aPropertyName Is Nothing Then
            Throw New ArgumentNullException("aPropertyName")
        End If
        If aObject Is Nothing Then
            Return String.Empty
        End If

        Dim vFormulationPrice As New FormulationPriceDTO

        Select Case aPropertyName
            Case NameOf(vFormulationPrice.MaterialUniqueID)
                Return "MAT_UNIQUE_ID"
            Case NameOf(vFormulationPrice.Price)
                Return "PRICE"
            Case NameOf(vFormulationPrice.PriceType)
                Return "PC_TYPE_ID"
            Case NameOf(vFormulationPrice.ContributedPrice)
                Return "CONTRIBUTED_PRICE"
            Case NameOf(vFormulationPrice.RolledupPrice)
                Return "ROLLEDUP_PRICE"
            Case Else
                Return aPropertyName
        End Select
    End Function

    ''' <summary>
    ''' Uses the same mapped names as the calculated-parameter version for the properties the two
    ''' share, but has no formula or value cases.
    ''' </summary>
    Public Shared Function ConvertParameterProperty(ByVal aPropertyName As String, ByVal aObject As RndvFmPs) As String
        If aPropertyName Is Nothing Then
            Throw New ArgumentNullException("aPropertyName")
        End If
        If aObject Is Nothing Then
            Return String.Empty
        End If

        Dim vFormulationParameter As New FormulationParameterDTO

        Select Case aPropertyName
            Case NameOf(vFormulationParameter.ShortDescription)
                Return "SHORT_DESCRIPTION"
            Case NameOf(vFormulationParameter.Format)
                Return "FORMAT"
            Case NameOf(vFormulationParameter.Quantity)
                Return "QUANTITY"
            Case NameOf(vFormulationParameter.ContributedQuantity)
                Return "CONTRIBUTED_QUANTITY"
            Case NameOf(vFormulationParameter.Unit)
                Return "UNIT"
            Case Else
                Return aPropertyName
        End Select
    End Function


End Class
End Namespace
