' Exposes a bill-of-material info field to the calculation engine: indexing returns a per-row
' evaluator and the "Header" property returns a header evaluator, both created on first use and
' then cached. The formulas attached to the info field are parsed with the variable parser, and
' three shared visitors pull the column name and row index out of their identifiers. Each formula
' is then registered as a calculated cell on the matching row evaluator. The row count is computed
' once and cached, and a trailing item flagged as a new entity is left out of it, so that item
' never gets an evaluator or cells. GetRangeAndTemplate tells the engine which "Columns"
' references span every row and how to build the identifier for each row.
Imports Antlr4.Runtime.Misc
Imports System.Reflection
Imports PostSharp.Aspects

Namespace Calculation
Public Class BomInfoFieldEvaluator
    Implements IVariableEvaluator, IVariableCell, IHasRangedProperties

    Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(BomInfoFieldEvaluator))

    Private mBomItemEvaluators As Dictionary(Of Integer, BomGridRowEvaluator)
    Private mCellValueTypeGetter As ICellValueTypeGetter
    Private Shared bomColumnPropVisitor As New GetBomColumnPropVisitor
    Private Shared mColumnFormulaIdentifierVisitor As New ColumnFormulaIdentifierVisitor
    Private Shared mGetIndexVisitor As New GetIndexVisitor
    Private InfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO
    Private BillOfMaterial As Global.RnD.BusinessLayer.Interfaces.Model.BillOfMaterialFullDTO
    Private mVariableParser As New VariableParser()
    ''' <summary>
    ''' Cache for BomItemCount, filled on its first read and never reset.
    ''' </summary>
    Private mBomItemCount As Integer?

    ''' <summary>
    ''' Returns the column name only for a reference shaped like ...Columns.Name, that is, a
    ''' property accessor whose base is itself an accessor reading "Columns". Any other shape gives
    ''' Nothing, which GetRangeAndTemplate treats as not ranged.
    ''' </summary>
    Public Class GetBomColumnPropVisitor
        Inherits CalculationBaseVisitor(Of String)

        Public Overrides Function VisitVariable(<NotNull> context As CalculationParser.VariableContext) As String
            Return MyBase.Visit(context.variableexpr())
        End Function

        Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As String
            Dim baseobj = TryCast(context.baseobj, CalculationParser.PropertyaccessorContext)

            If baseobj IsNot Nothing AndAlso baseobj.property.Text = "Columns" Then
                Return context.property.Text
            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Returns the name of the outermost property accessor whatever its base, so an identifier
    ''' ending in ".Price" yields "Price".
    ''' </summary>
    Private Class ColumnFormulaIdentifierVisitor
        Inherits CalculationBaseVisitor(Of String)

        Public Overrides Function VisitVariable(<NotNull> context As CalculationParser.VariableContext) As String
            Return Visit(context.variableexpr())
        End Function

        Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As String
            Return context.property.Text
        End Function
    End Class

    ''' <summary>
    ''' Walks down through property accessors via their base object to the array accessor and parses
    ''' its integer literal, so "X[3].Price" yields 3.
    ''' </summary>
    Private Class GetIndexVisitor
        Inherits CalculationBaseVisitor(Of Integer)
        Public Overrides Function VisitVariable(<NotNull> context As CalculationParser.VariableContext) As Integer
            Return Visit(context.variableexpr())
        End Function

        Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As Integer
            Return Visit(context.baseobj)
        End Function

        Public Overrides Function VisitArrayaccessor(<NotNull> context As CalculationParser.ArrayaccessorContext) As Integer
            Return Integer.Parse(context.arrayindex().INT().GetText())
        End Function
    End Class

    Sub New(aInfoField As Global.RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO, aCellValueTypeGetter As ICellValueTypeGetter)
        Me.InfoField = aInfoField
        BillOfMaterial = aInfoField.BillOfMaterial
        ' This is the first read of BomItemCount, so the row count is fixed here for the life of
        ' the instance; items added to BomItems later are not seen.
        mBomItemEvaluators = New Dictionary(Of Integer, BomGridRowEvaluator)(BomItemCount)
        mCellValueTypeGetter = aCellValueTypeGetter
    End Sub

    Private ReadOnly Property BomItemCount As Integer
        Get
            If Not mBomItemCount.HasValue Then
                If BillOfMaterial Is Nothing Then
                    mBomItemCount = 0
                Else
                    If BillOfMaterial.BomItems Is Nothing Then
                        mBomItemCount = 0
                    Else
                        ' Only the last item is checked for IsNewEntity. With 5 items and the last
                        ' one new, the count is 4 and row 4 is never evaluated.
                        Dim lastBomItem = BillOfMaterial.BomItems.LastOrDefault()

                        If lastBomItem Is Nothing Then
                            mBomItemCount = 0
                        Else
                            If lastBomItem IsNot Nothing AndAlso lastBomItem.IsNewEntity Then
                                mBomItemCount = BillOfMaterial.BomItems.Count - 1
                            Else
                                mBomItemCount = BillOfMaterial.BomItems.Count
                            End If
                        End If
                    End If
                End If
            End If
            Return mBomItemCount.Value
        End Get
    End Property

    Private mHeaderEvaluator As BomHeaderEvaluator = Nothing

    ReadOnly Property BomHeaderEvaluatorInstance As BomHeaderEvaluator
        Get
            If mHeaderEvaluator Is Nothing Then
                mHeaderEvaluator = New BomHeaderEvaluator(BillOfMaterial)
            End If
            Return mHeaderEvaluator
        End Get
    End Property

    ''' <summary>
    ''' Creates the row evaluator on the first request and caches it. An index at or beyond
    ''' BomItemCount returns Nothing and nothing is cached, which GetCalculatedCell turns into an
    ''' InvalidCellIdentifierException.
    ''' </summary>
    Private ReadOnly Property BomItemEvaluators(aIndex As Integer) As BomGridRowEvaluator
        Get
            If Not mBomItemEvaluators.ContainsKey(aIndex) Then
                If BomItemCount > aIndex Then
                    mBomItemEvaluators.Add(aIndex, New BomGridRowEvaluator(BillOfMaterial.BomItems(aIndex), aIndex, mCellValueTypeGetter))
                Else
                    Return Nothing
                End If
            End If
            Return mBomItemEvaluators(aIndex)
        End Get
    End Property

    ReadOnly Property Id As String Implements IVariableCell.Id
        Get
            Return InfoField.Identifier
        End Get
    End Property

    ReadOnly Property ObjectType As CalculationObject Implements IVariableEvaluatorBase.ObjectType
        Get
            Return CalculationObject.BomInfoField
        End Get
    End Property

    ''' <summary>
    ''' For a Columns reference, returns True, an interval from 0 to BomItemCount and a format
    ''' template for the row identifiers. For example, with Id "B1", 3 rows and Columns.Price, the
    ''' result is (True, 0..3, "B1[{0}].Price"). Any other reference returns False with an empty
    ''' interval and no template.
    ''' </summary>
    Public Function GetRangeAndTemplate(context As CalculationParser.VariableContext) As Tuple(Of Boolean, Interval, String) Implements IHasRangedProperties.GetRangeAndTemplate
        Dim vPropName As String = bomColumnPropVisitor.VisitVariable(context)

        If vPropName Is Nothing Then
            Return New Tuple(Of Boolean, Interval, String)(False, New Interval(), Nothing)
        Else
            Return New Tuple(Of Boolean, Interval, String)(True, New Interval(0, BomItemCount), Id & "[{0}]." & vPropName)
        End If
    End Function

    ''' <summary>
    ''' Applies every formula to every row, so 2 formulas over 3 rows give 6 cells named "Id[0].Col"
    ''' through "Id[2].Col". With no formulas or zero rows, the list is empty.
    ''' </summary>
    Public Function GetCalculatedCells() As List(Of ICalculatedCell)
        Dim vCalculatedCells As New List(Of ICalculatedCell)

        Dim vInfoFieldFormulas = InfoField.CalculationFormulas

        If vInfoFieldFormulas IsNot Nothing AndAlso vInfoFieldFormulas.Count > 0 Then
            If Me.BomItemCount > 0 Then
                For Each calculationFormulaDTO In vInfoFieldFormulas
                    ' A syntax error skips only that formula. A duplicate cell, caught inside the
                    ' row loop, skips only that row.
                    Try
                        Dim vVariableParseTree = mVariableParser.GetVariableParseTree(calculationFormulaDTO.Identifier)
                        Dim vColumnIdentifier = mColumnFormulaIdentifierVisitor.Visit(vVariableParseTree)

                        ' An identifier with no property accessor has no column name, so the
                        ' formula is skipped.
                        If vColumnIdentifier Is Nothing Then
                            Log.Warn("Invalid formula identifier")
                            Continue For
                        End If

                        For index = 0 To BomItemCount - 1

                            Try
                                Dim vBomItemEvaluator As BomGridRowEvaluator = BomItemEvaluators(index)
                                Dim vIdentifier = Id & "[" & index.ToString() & "]." & vColumnIdentifier
                                Dim vCalculatedCell = vBomItemEvaluator.AddCalculatedProperty(column:=vColumnIdentifier, cellId:=vIdentifier, calculationFormula:=calculationFormulaDTO.CalculationFormula, aBomIfId:=Id, aInfoField:=InfoField)
                                vCalculatedCells.Add(vCalculatedCell)
                            Catch ex As DuplicateCellEvaluatorException
                                Log.Warn(ex.Message)
                            End Try
                        Next
                    Catch ex As SyntaxErrorException
                        Log.Warn(ex.ToString())
                    End Try

                Next
            End If
        End If

        Return vCalculatedCells
    End Function

    ''' <summary>
    ''' Registers one cell for a formula whose identifier names a specific row: "X[2].Price" gives
    ''' row 2 and column Price. Syntax and duplicate errors are logged and return Nothing.
    ''' InvalidCellIdentifierException is not matched by the filter, so it reaches the caller.
    ''' </summary>
    Friend Function GetCalculatedCell(calculationFormulaDTO As Global.RnD.BusinessLayer.Interfaces.Model.CalculationFormulaDTO) As ICalculatedCell
        Try
            Dim vVariableParseTree = mVariableParser.GetVariableParseTree(calculationFormulaDTO.Identifier)
            Dim vColumnIdentifier = mColumnFormulaIdentifierVisitor.Visit(vVariableParseTree)
            Dim vRowIndex = mGetIndexVisitor.VisitVariable(vVariableParseTree)
            Dim vBomItemEvaluator As BomGridRowEvaluator = BomItemEvaluators(vRowIndex)

            If vBomItemEvaluator Is Nothing OrElse vColumnIdentifier Is Nothing Then
                Throw New InvalidCellIdentifierException("Invalid cell identifier")
            End If

            ' The identifier is rebuilt from this field's Id, so whatever prefix the formula
            ' identifier had before the index is replaced.
            Dim vIdentifier = Id & "[" & vRowIndex & "]." & vColumnIdentifier

            Dim vCalculatedCell = vBomItemEvaluator.AddCalculatedProperty(column:=vColumnIdentifier, cellId:=vIdentifier, calculationFormula:=calculationFormulaDTO.CalculationFormula, aBomIfId:=Id, aInfoField:=InfoField)

            Return vCalculatedCell

        Catch ex As Exception When TypeOf ex Is SyntaxErrorException OrElse TypeOf ex Is DuplicateCellEvaluatorException
            Log.Warn(ex.ToString())
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' The row evaluator is created on demand and cached. An index at or beyond the cached count
    ''' throws instead of returning Nothing.
    ''' </summary>
    Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        If aIndex < BomItemCount Then
            Return BomItemEvaluators(aIndex)
        Else
            Throw New IndexNotFoundException(aIndex)
        End If
    End Function

    ''' <summary>
    ''' "Header" is the only named property; every other name throws.
    ''' </summary>
    Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        Select Case aProperty
            Case "Header"
                Return BomHeaderEvaluatorInstance
            Case Else
                Throw New NoSpecificPropertyException(aProperty)
        End Select
    End Function

    Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoSpecificPropertyException(aProperty)
    End Function

    ''' <summary>
    ''' The info field itself has no scalar value; values are reached only through a row or the
    ''' header.
    ''' </summary>
    Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        Throw New NoTerminalValueException
    End Function

    Function GetCellDTO() As Global.RnD.Common.Interfaces.BaseDTO Implements IHasDTO.GetCellDTO
        Return InfoField
    End Function
End Class

End Namespace
