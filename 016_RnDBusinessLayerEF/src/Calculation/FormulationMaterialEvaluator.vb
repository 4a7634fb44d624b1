' Exposes one formulation material to the calculator as a variable cell whose values are reached
' only through property names, never by index or as a terminal value. Construction registers this
' material's calculated-parameter evaluators into a dictionary shared with the caller. That
' dictionary is keyed first by parameter id and then by material unique id. GetProperty turns
' scalar DTO fields into primitive evaluators and hands collections, attributes and prices to
' dedicated evaluators. The calculated-parameters evaluator receives the shared dictionary, so it
' sees only the materials constructed before it is queried.
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Enums

Namespace Calculation
    Public Class FormulationMaterialEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO
        ''' <summary>
        ''' Built lazily by GetCalculatedCellsForMaterial and then kept, so the instances placed in
        ''' the shared dictionary are the same ones that method returns later.
        ''' </summary>
        Private mCalculatedParameterEvaluators As List(Of FormulationCalculatedParameterEvaluator)
        ''' <summary>
        ''' May be Nothing; GetProperty then prices with location -1.
        ''' </summary>
        Private ReadOnly mFormulationBomHeader As Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO

        Public Sub New(ByVal aMaterial As Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationMaterialDTO,
                       ByVal aFormulationBomHeader As Global.RnD.BusinessLayer.Interfaces.FWB.Model.FormulationBomHeaderDTO,
                       ByVal aAllCalcParamEvaluators As Dictionary(Of Decimal, Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator))
                       )
            mMaterialDTO = aMaterial
            mFormulationBomHeader = aFormulationBomHeader
            ' For a material whose unique id is 42, the id becomes Material_42.
            _Id = $"Material_{mMaterialDTO.MaterialUniqueID}"

            ' The caller's dictionary is held by reference, so entries added below are visible to
            ' every other evaluator given the same instance.
            AllCalculatedCellsInFormulation = aAllCalcParamEvaluators
            ' Now we enhance the calculated cells with this formulation if not there already
            For Each calcCell As FormulationCalculatedParameterEvaluator In If(GetCalculatedCellsForMaterial(), New List(Of FormulationCalculatedParameterEvaluator))
                Dim lParameterId As Decimal = calcCell.ParameterId
                If (AllCalculatedCellsInFormulation.ContainsKey(lParameterId)) Then
                    ' We can have be duplicates because the source of calculated cells
                    ' is materials and can repeat amongst each other.
                    AllCalculatedCellsInFormulation(lParameterId).Add(calcCell.MaterialUniqueId, calcCell)
                Else
                    ' This is the first material carrying this parameter, so the inner map keyed
                    ' by material unique id is created here.
                    Dim lFirstMaterial As New Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator)
                    lFirstMaterial.Add(calcCell.MaterialUniqueId, calcCell)
                    AllCalculatedCellsInFormulation.Add(lParameterId, lFirstMaterial)
                End If
            Next
        End Sub

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.FormulationMaterial
            End Get
        End Property

        Public ReadOnly Property Id As String Implements IVariableCell.Id

        ' you cannot have new properties for the Formulation Material
        Public Function GetCellDTO() As RnD.Common.Interfaces.BaseDTO Implements IHasDTO.GetCellDTO
            Return mMaterialDTO
        End Function

        ''' <summary>
        ''' A material is neither indexable, string-addressable nor a terminal value; expressions
        ''' must select a named property first.
        ''' </summary>
        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException
        End Function

        ''' <summary>
        ''' Each call builds a fresh evaluator, so scalar results reflect the DTO fields at the
        ''' moment of the call; an unknown name raises NoSpecificPropertyException.
        ''' </summary>
        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Select Case aProperty
                Case NameOf(FormulationMaterialDTO.Quantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mMaterialDTO.Quantity))
                Case NameOf(FormulationMaterialDTO.RescaledQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mMaterialDTO.RescaledQuantity))
                Case NameOf(FormulationMaterialDTO.RelativeQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mMaterialDTO.RelativeQuantity))
                Case NameOf(FormulationMaterialDTO.RolledupQuantity)
                    Return New PrimitiveCellEvaluator(New NumericValue(mMaterialDTO.RolledupQuantity))
                Case NameOf(FormulationMaterialDTO.Description)
                    Return New PrimitiveCellEvaluator(New StringValue(mMaterialDTO.Description))
                Case NameOf(FormulationMaterialDTO.MaterialValue)
                    Return New PrimitiveCellEvaluator(New StringValue(mMaterialDTO.MaterialValue))
                Case NameOf(FormulationMaterialDTO.Specification)
                    ' Specification and its version are wrapped as DecimalValue, unlike the
                    ' quantities, which use NumericValue.
                    Return New PrimitiveCellEvaluator(New DecimalValue(mMaterialDTO.Specification))
                Case NameOf(FormulationMaterialDTO.SpecificationVersion)
                    Return New PrimitiveCellEvaluator(New DecimalValue(mMaterialDTO.SpecificationVersion))
                Case NameOf(FormulationMaterialDTO.SpecificationStatus)
                    Return New PrimitiveCellEvaluator(New StringValue(mMaterialDTO.SpecificationStatus))
                Case NameOf(FormulationMaterialDTO.Unit)
                    Return New PrimitiveCellEvaluator(New StringValue(mMaterialDTO.Unit))
                Case NameOf(FormulationMaterialDTO.Parameters)
                    Return New FormulationParametersEvaluator(mMaterialDTO)
                Case NameOf(FormulationMaterialDTO.CalculatedParameters)
                    ' Receives the whole shared dictionary, not only this material's evaluators,
                    ' along with a False flag.
                    Return New FormulationCalculatedParametersEvaluator(mMaterialDTO, AllCalculatedCellsInFormulation, False)

                Case NameOf(FormulationMaterialDTO.Attributes)
                    Return New FormulationAttributesEvaluator(mMaterialDTO, FormulationAttributeType.Specification)
                ' Matched by a constant rather than a DTO member name; it reads the
                ' bill-of-material attributes instead of the specification attributes.
                Case CalcConsts.FormulationMaterial.BoMAttributes
                    Return New FormulationAttributesEvaluator(mMaterialDTO, FormulationAttributeType.BillOfMaterial)
                Case NameOf(FormulationMaterialDTO.Prices)
                    ' Without a BOM header, the price evaluator gets -1 as its location.
                    Dim lLocation As Decimal = If(mFormulationBomHeader Is Nothing, -1, mFormulationBomHeader.Location)
                    Return New FormulationPriceEvaluator(mMaterialDTO, lLocation)
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoStringPropertyOperatorException
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException
        End Function

        Public ReadOnly Property AllCalculatedCellsInFormulation As Dictionary(Of Decimal, Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator))

        ''' <summary>
        ''' The list is created on the first call when the DTO has calculated parameters and is
        ''' cached afterwards. If the DTO has none, Nothing is returned and nothing is cached, so a
        ''' later call checks the DTO again.
        ''' </summary>
        Public Function GetCalculatedCellsForMaterial() As List(Of FormulationCalculatedParameterEvaluator)
            If mCalculatedParameterEvaluators Is Nothing AndAlso mMaterialDTO.CalculatedParameters IsNot Nothing Then
                mCalculatedParameterEvaluators = mMaterialDTO.CalculatedParameters.Select(Function(aCalcParam) New FormulationCalculatedParameterEvaluator(mMaterialDTO, aCalcParam)).ToList
            End If
            Return mCalculatedParameterEvaluators
        End Function

    End Class
End Namespace
