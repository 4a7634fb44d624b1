' Resolves named properties of one bill-of-material row for the formula calculator, and writes
' calculated results back into that row. A name is looked up first among four fixed quantity
' fields, then among the row's attributes keyed by short description. Each resolved evaluator is
' cached per name, so repeated lookups return the same instance. Calculated cells registered
' through AddCalculatedProperty share that cache, so a column must be registered before any plain
' GetProperty call for it, or registration throws. Index, string-property and terminal-value
' access are not supported on a row and throw.
Namespace Calculation
    Public Class BomGridRowEvaluator
        Implements IVariableEvaluator, IBomColumnValidator, IBomGridRowEvaluator

        Private BomItem As Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO
        Private RowIndex As Integer
        ''' <summary>
        ''' Stays Nothing until AttributeMap is first read.
        ''' </summary>
        Private mAttributeMap As Dictionary(Of String, Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)
        ''' <summary>
        ''' Holds plain evaluators cached by GetProperty and CalculatedBomGridCell instances added
        ''' by AddCalculatedProperty, keyed by column or property name.
        ''' </summary>
        Private mPropertyEvaluators As New Dictionary(Of String, IVariableEvaluator)
        Private mCellValueTypeGetter As ICellValueTypeGetter
        Private mBomCellVariableExpander As BomCellVariableExpander
        Private ReadOnly Property AttributeMap As Dictionary(Of String, Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)
            Get
                ' Built once from the row's attributes. Later changes to BomItem.Attributes are
                ' not picked up.
                If mAttributeMap Is Nothing Then
                    mAttributeMap = New Dictionary(Of String, Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO)()
                    For Each Attribute As Global.RnD.BusinessLayer.Interfaces.Model.AttributeDTO In BomItem.Attributes
                        ' When two attributes share a short description, only the first one in the
                        ' list can be reached by name.
                        If Not mAttributeMap.ContainsKey(Attribute.ShortDescription) Then
                            mAttributeMap.Add(Attribute.ShortDescription, Attribute)
                        End If
                    Next
                End If
                Return mAttributeMap
            End Get
        End Property

        ''' <summary>
        ''' aRowIndex is only used in AddCalculatedProperty, where it is passed to the cell expander
        ''' along with each formula.
        ''' </summary>
        Public Sub New(aBomItem As Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialItemFullDTO, aRowIndex As Integer,
                       aCellValueTypeGetter As ICellValueTypeGetter)
            BomItem = aBomItem
            RowIndex = aRowIndex
            mCellValueTypeGetter = aCellValueTypeGetter
        End Sub


        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            ' A calculated cell registered for this name is returned here instead of a plain
            ' evaluator.
            If mPropertyEvaluators.ContainsKey(aProperty) Then
                Return mPropertyEvaluators.Item(aProperty)
            End If
            Dim PropertyEvaluator = GetPropertyEvaluator(aProperty)
            ' An unknown name is not cached, so a later call with the same name is looked up again
            ' and throws again.
            If PropertyEvaluator Is Nothing Then
                Throw New NoSpecificPropertyException(aProperty)
            End If
            mPropertyEvaluators.Add(aProperty, PropertyEvaluator)
            Return PropertyEvaluator
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator _
            Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function

        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.BomItem
            End Get
        End Property
        '*****************************************************************************************************************
        '******************** Returns the proper evaluator for the property
        '*****************************************************************************************************************
        Private Function GetPropertyEvaluator(aProperty As String) As IVariableEvaluator
            ' Standard fields take precedence, so an attribute whose short description is
            ' "Quantity" can never be read through this path.
            Dim VariableEvaluator As IVariableEvaluator = Nothing
            VariableEvaluator = GetStandardPropertyEvaluator(aProperty)
            If VariableEvaluator Is Nothing Then
                VariableEvaluator = GetAttributeEvaluator(aProperty)
            End If
            Return VariableEvaluator
        End Function
        '*****************************************************************************************************************
        '******************** Returns the proper evaluator for the property attribute
        '*****************************************************************************************************************
        Private Function GetAttributeEvaluator(aProperty As String) As IVariableEvaluator
            If (AttributeMap.ContainsKey(aProperty)) Then
                ' A new evaluator is built for the matching attribute, using the cell value type
                ' getter passed to the constructor.
                Return New BomGridAttributeCellEvaluator(AttributeMap(aProperty), mCellValueTypeGetter)
            End If
            Return Nothing
        End Function

        Private Function GetStandardPropertyEvaluator(aProperty As String) As IVariableEvaluator
            If IsStandardProperty(aProperty) Then
                Return New BomGridCellEvaluator(BomItem, aProperty)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same precedence as GetPropertyEvaluator but leaves the cache untouched, so
        ''' validation creates no evaluators.
        ''' </summary>
        Friend Function IsValidProperty(aProperty As String) As Boolean
            If IsStandardProperty(aProperty) Then
                Return True
            ElseIf AttributeMap.ContainsKey(aProperty) Then
                Return True
            End If
            Return False
        End Function
        Private Function IsValidColumn(aProperty As String) As Boolean Implements IBomColumnValidator.IsValidColumn
            Return IsValidProperty(aProperty)
        End Function
        Private Function IsStandardProperty(aProperty As String) As Boolean
            Select Case aProperty
                Case "Quantity",
                    "MaximumQuantity",
                    "MinimumQuantity",
                    "ConversionFactor"
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        '*****************************************************************************************************************
        '******************** Assigns the value to the property.
        '*****************************************************************************************************************
        Friend Sub SetPropertyValue(aProperty As String, aResult As IValueType)
            ' Amount stays Nothing for a missing or empty result, and for any result that is neither
            ' TwoValuedNumeric nor a number (NumericValue or DecimalValue).
            Dim Amount As Decimal?
            ' For example, a NumericValue or TwoValuedNumeric result of 2.5 gives Amount = 2.5,
            ' while a text result gives Nothing.
            If aResult Is Nothing OrElse aResult.IsEmpty Then
                Amount = Nothing
            ElseIf aResult.ValueType = ValueTypes.TwoValuedNumeric OrElse aResult.ValueType = ValueTypes.NumericValue OrElse aResult.ValueType = ValueTypes.DecimalValue Then
                Amount = Convert.ToDecimal(aResult.GetValue())
            Else
                Amount = Nothing
            End If

            ' Names outside the four standard fields fall through Case Else and leave BomItem
            ' unchanged.
            Select Case aProperty
                Case "Quantity"
                    BomItem.Quantity = Amount
                Case "MaximumQuantity"
                    BomItem.MaximumQuantity = Amount
                Case "MinimumQuantity"
                    BomItem.MinimumQuantity = Amount
                Case "ConversionFactor"
                    BomItem.ConversionFactor = Amount
                Case Else
            End Select

            ' This is checked separately from the Select above, so a name that is both a standard
            ' field and an attribute short description updates both.
            If AttributeMap.ContainsKey(aProperty) Then
                Dim value As String = Nothing
                If Amount.HasValue Then
                    Dim localAmount As Decimal = Amount.Value
                    ' Formatting with the invariant culture stores 1.5 as "1.5" whatever the
                    ' current culture, so it does not become "1,5".
                    value = localAmount.ToString(Globalization.CultureInfo.InvariantCulture)
                ElseIf aResult IsNot Nothing AndAlso Not aResult.IsEmpty Then
                    ' A non-numeric result, such as text, is stored as its own ToString output. An
                    ' empty or missing result leaves value as Nothing and clears the attribute.
                    value = aResult.GetValue().ToString()
                End If
                AttributeMap(aProperty).Value = value
            End If

        End Sub

        ''' <summary>
        ''' The interface call is forwarded to the Friend method so the assembly and interface
        ''' callers share one implementation.
        ''' </summary>
        Private Sub IBomGridRowEvaluator_SetPropertyValue(aProperty As String, aResult As IValueType) Implements IBomGridRowEvaluator.SetPropertyValue
            SetPropertyValue(aProperty, aResult)
        End Sub

        Private ReadOnly Property BomFormulaExpander As BomCellVariableExpander
            Get
                ' Created on first use, with this row evaluator as its context, and reused for
                ' every later formula.
                If mBomCellVariableExpander Is Nothing Then
                    mBomCellVariableExpander = New BomCellVariableExpander(Me)
                End If
                Return mBomCellVariableExpander
            End Get
        End Property
        '*****************************************************************************************************************
        '******************** Adds a calculated property.
        '******************** Creates an evaluator that will evaluate the formula of the cell
        '*****************************************************************************************************************
        Friend Function AddCalculatedProperty(column As String, cellId As String, calculationFormula As String,
                                              aBomIfId As String,
                                              aInfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO) As CalculatedBomGridCell
            ' The formula is expanded before the cell is built, so the cell receives the text with
            ' cell references already expanded for this row.
            If Not mPropertyEvaluators.ContainsKey(column) Then
                Dim BomFormulaWithEvaluatedVariables =
                        BomFormulaExpander.ExpandBomCells(calculationFormula, RowIndex, aBomIfId)
                ' Returns Nothing when the column is neither a standard field nor an attribute,
                ' and that Nothing is passed on to the cell as is.
                Dim formulaEvaluator As IVariableEvaluator = GetPropertyEvaluator(column)
                Dim Cell As New CalculatedBomGridCell(column, cellId, BomFormulaWithEvaluatedVariables, BomItem, Me,
                                                      formulaEvaluator, aInfoField)
                ' From now on GetProperty returns this cell for the column.
                mPropertyEvaluators.Add(column, Cell)
                Return Cell
            Else
                ' Also thrown when GetProperty already cached a plain evaluator for this column.
                Throw New DuplicateCellEvaluatorException("An Evaluator already exists for the cell")
            End If
        End Function

    End Class

End Namespace
