' PostActionDTO carries a post-action request: a value, a PostActionType flag set tested by its
' helper functions, the coordinates of the affected info field, info card, parameter, attribute or
' BOM item, and optional component, BOM and PPSG action groups. Each action group pairs a type
' with a list of change records. Every change record has the same shape: an identifier, a property
' name or attribute ID, a string or decimal value with a format, and a whole updated object.
Imports RnD.Common.Enums

Namespace Model
    Public Class PostActionDTO
        Public Id As Integer
        Public DecimalValue As Decimal?
        Public StringValue As String
        Public Format As String
        Public PostActionType As PostActionType
        Public CellIdentifier As CalculationFormulaDTO

        Public TargetCf As String
        Public InfoFieldID As Decimal?
        Public InfoFieldNodeNumber As Decimal?
        Public InfoCardId As Decimal?
        Public InfoCardNodeNumber As Decimal?
        Public ParameterSequence As Decimal?
        Public ParameterProperty As String
        Public AttributeID As Decimal?
        Public BomItemNumber As Decimal?
        Public BomProperty As String
        Public Formula As String

        ''' <summary>
        ''' These three properties are not initialised here, so they stay Nothing unless set, and
        ''' the same holds for the lists inside each action class.
        ''' </summary>
        Public Property ComponentListAction As ComponentListAction
        Public Property BomAction As BomAction
        Public Property PPSGAction As PPSGAction

        ''' <summary>
        ''' Returns True only when PostActionType equals Format exactly, while FormatNeeded is True
        ''' whenever the Format bit is set. For example, with Format combined with Validation, this
        ''' returns False and FormatNeeded returns True.
        ''' </summary>
        Public Overloads Function OnlyFormat() As Boolean
            Return PostActionType = PostActionType.Format
        End Function
        Public Overloads Function FormatNeeded() As Boolean
            Return (PostActionType And PostActionType.Format) = PostActionType.Format
        End Function
        ''' <summary>
        ''' Each remaining check masks one flag with And and compares the result to that flag, so
        ''' several checks can be True for the same PostActionType value.
        ''' </summary>
        Public Overloads Function SimpleCalculationNeeded() As Boolean
            Return (PostActionType And PostActionType.SimpleCalculation) = PostActionType.SimpleCalculation
        End Function
        Public Overloads Function CalculationNeeded() As Boolean
            Return (PostActionType And PostActionType.Calculation) = PostActionType.Calculation
        End Function
        Public Overloads Function ValidationNeeded() As Boolean
            Return (PostActionType And PostActionType.Validation) = PostActionType.Validation
        End Function
        Public Overloads Function PostActionNeeded() As Boolean
            Return (PostActionType And PostActionType.PostAction) = PostActionType.PostAction
        End Function
        Public Overloads Function QuantityCalcualtionNeeded() As Boolean
            Return (PostActionType And PostActionType.QuantityCalculation) = PostActionType.QuantityCalculation
        End Function

    End Class

    Public Class ComponentListAction
        Public Property Type As ComponentListActionType
        Public Property ModifiedComponents As List(Of ComponentChangeDTO)
    End Class

    Public Class BomAction
        Public Property Type As BomActionType
        Public Property ModifiedBomHeader As BomHeaderChangeDTO
        Public Property ModifiedBomItems As List(Of BomItemChangeDTO)
    End Class

    Public Class PPSGAction
        Public Property Type As PPSGActionType
        Public Property ModifiedPPSGs As List(Of PPSGChangeDTO)
    End Class

    ''' <summary>
    ''' ComponentChangeDTO is the only change record with an AllergenID field.
    ''' </summary>
    Public Class ComponentChangeDTO
        Public Identifier As Decimal?
        Public [Property] As String
        Public AttributeID As Decimal?
        Public AllergenID As Decimal?
        Public StringValue As String
        Public DecimalValue As Decimal?
        Public Format As String
        Public Property FullObject As Belmebex.Model.ComponentFullDTO
    End Class

    Public Class PPSGChangeDTO
        Public Identifier As Decimal?
        Public [Property] As String
        Public AttributeID As Decimal?
        Public StringValue As String
        Public DecimalValue As Decimal?
        Public Format As String
        Public Property FullObject As ParameterPPSGFullDTO
    End Class

    Public Class BomHeaderChangeDTO
        Public Identifier As Decimal?
        Public [Property] As String
        Public AttributeID As Decimal?
        Public StringValue As String
        Public DecimalValue As Decimal?
        Public Format As String
        Public Property FullObject As BillOfMaterialHeaderDTO
    End Class

    Public Class BomItemChangeDTO
        Public Identifier As Decimal?
        Public [Property] As String
        Public AttributeID As Decimal?
        Public StringValue As String
        Public DecimalValue As Decimal?
        Public Format As String
        Public Property FullObject As BillOfMaterialItemFullDTO
    End Class


    Public Class InfoFieldPostActionResults
        ''' <summary>
        ''' Results is created empty with each instance, so entries can be added without first
        ''' assigning the dictionary.
        ''' </summary>
        Public Results As New Dictionary(Of Integer, Global.RnD.Common.Model.PostActionResult)
    End Class

    Public Class BillOfMaterialFullDTO
        Inherits BillOfMaterialHeaderDTO
        ''' <summary>
        ''' None of these lists, including AddedBomItems and RemovedBomItems, is initialised in a
        ''' constructor, so they stay Nothing until assigned, unlike the Attributes list created in
        ''' BillOfMaterialItemFullDTO.
        ''' </summary>
        Public Property BomItems As List(Of BillOfMaterialItemFullDTO)
        Public Property BomHeaderLayout As List(Of BomHeaderLayoutDetailDTO)
        Public Property GridLayout As List(Of LayoutDetailDTO)
        ''' <summary>Item numbers of the BOM items added and removed since the list was loaded (018's SpecificationBillOfMaterial records them in its change set under these names).</summary>
        Public Property AddedBomItems As List(Of Decimal)
        Public Property RemovedBomItems As List(Of Decimal)
    End Class

End Namespace
