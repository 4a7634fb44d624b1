' Turns an info field's calculation formulas into calculated cells, and lets formula evaluation
' move from the info field down to its parameter specs. Each formula identifier is parsed into a
' variable tree. GetSpecVisitor picks the matching specs from the field's spec set, and
' GetPropertyVisitor picks the property name. Each spec's ParameterSpecEvaluator then registers
' the calculated property. The Specs dictionary keeps one evaluator per spec Sequence and is
' shared by GetCalculatedCell, GetStringProperty and AtIndex, so a spec reached by several routes
' gets the same evaluator. The info field yields no value itself, so evaluation must go through a
' string property or an index to reach a spec.
Imports System.Collections.Generic
Imports System.Linq
Imports Antlr4.Runtime.Tree
Imports RnD.BusinessLayer.EF.ParameterCalculation
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Interfaces
Imports LorriVio.Logger
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Common

Namespace Calculation
    Public Class ParameterSpecInfoFieldEvaluator
        Implements IVariableCell

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(ParameterSpecInfoFieldEvaluator))
        Private mVariableParser As VariableParser = New VariableParser

        ''' <summary>
        ''' Maps a parsed variable to the specs it names. A string property selects Once specs by
        ''' ShortDescription, and an array index selects Always specs by Sequence. The result is a
        ''' deferred query over specSet, so it runs again on each enumeration.
        ''' </summary>
        Private Class GetSpecVisitor
            Inherits CalculationBaseVisitor(Of IEnumerable(Of ParameterPPSGFullDTO))

            Private specSet As List(Of ParameterPPSGFullDTO)

            Public Sub New(ByVal specSet As List(Of ParameterPPSGFullDTO))
                Me.specSet = specSet
            End Sub

            Overrides Function VisitStringproperty(ByVal context As CalculationParser.StringpropertyContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Dim lStr As String = (context.STR.GetText())
                ' The token text keeps its delimiting characters, and Substring(1, Length - 2)
                ' drops the first and the last, so a 5-character token yields its middle 3
                ' characters.
                Dim lValue As String = lStr.Substring(1, lStr.Length - 2)

                Return From x As ParameterPPSGFullDTO In specSet
                       Where x.ShortDescription = lValue AndAlso x.FrequencyType = FrequencyType.Once
            End Function

            Overrides Function VisitVariable(context As CalculationParser.VariableContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Me.Visit(context.variableexpr)
            End Function

            Overrides Function VisitPropertyaccessor(context As CalculationParser.PropertyaccessorContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Me.Visit(context.variableexpr)
            End Function

            Overrides Function VisitArrayaccessor(context As CalculationParser.ArrayaccessorContext) As IEnumerable(Of ParameterPPSGFullDTO)
                ' The index is parsed as Decimal to compare with Sequence, so an index token of 2
                ' gives 2D and matches only Always specs whose Sequence is 2.
                Dim lSeq = Decimal.Parse(context.arrayindex().INT.GetText)
                Return From x As ParameterPPSGFullDTO In specSet
                       Where x.Sequence = lSeq AndAlso x.FrequencyType = FrequencyType.Always
            End Function
        End Class

        ''' <summary>
        ''' Chosen when the info field has no spec grid. Every visit returns Nothing, which
        ''' GetCalculatedCell treats as an invalid cell identifier.
        ''' </summary>
        Private Class EmptyGetSpecVisitor
            Inherits GetSpecVisitor

            Public Sub New()
                MyBase.New(Nothing)
            End Sub

            Public Overrides Function VisitStringproperty(context As CalculationParser.StringpropertyContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Nothing
            End Function

            Overrides Function VisitVariable(context As CalculationParser.VariableContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Nothing
            End Function

            Overrides Function VisitPropertyaccessor(context As CalculationParser.PropertyaccessorContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Nothing
            End Function

            Overrides Function VisitArrayaccessor(context As CalculationParser.ArrayaccessorContext) As IEnumerable(Of ParameterPPSGFullDTO)
                Return Nothing
            End Function
        End Class

        ''' <summary>
        ''' Extracts the name used after the property accessor. It holds no state, so the one Shared
        ''' instance serves every evaluator.
        ''' </summary>
        Private Class GetPropertyVisitor
            Inherits CalculationBaseVisitor(Of String)

            Overrides Function VisitVariable(context As CalculationParser.VariableContext) As String
                Return Me.Visit(context.variableexpr)
            End Function

            Overrides Function VisitPropertyaccessor(context As CalculationParser.PropertyaccessorContext) As String
                Return context.property.Text
            End Function
        End Class

        ''' <summary>
        ''' Evaluator cache keyed by spec Sequence. Entries are added lazily and never removed, so
        ''' later lookups reuse the evaluator that already holds earlier calculated properties.
        ''' </summary>
        Private Specs As New Dictionary(Of Decimal, ParameterSpecEvaluator)
        Private InfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO
        Private mValueFormater As IValueFormatter
        Private mGetSpecVisitor As GetSpecVisitor
        Private mCellValueTypeGetter As ICellValueTypeGetter
        Private Shared mGetPropertyVisitor As New GetPropertyVisitor


        Public ReadOnly Property Id As String Implements IVariableCell.Id
            Get
                Return InfoField.Identifier
            End Get
        End Property

        Public Sub New(ByVal aInfoField As RnD.BusinessLayer.Interfaces.Model.InfoFieldFullDTO, aVAlueFormater As IValueFormatter, aCellValueTypeGetter As ICellValueTypeGetter)
            InfoField = aInfoField
            mValueFormater = aVAlueFormater
            ' SpecSet reads InfoField, so InfoField must be assigned before this check. A missing
            ' grid selects the visitor that finds nothing.
            If SpecSet Is Nothing Then
                mGetSpecVisitor = New EmptyGetSpecVisitor
            Else
                mGetSpecVisitor = New GetSpecVisitor(SpecSet)
            End If
            mCellValueTypeGetter = aCellValueTypeGetter
        End Sub

        Private mSpecSet As List(Of ParameterPPSGFullDTO)
        ''' <summary>
        ''' Copies the grid's spec set into a list on first use. When the field or grid is missing
        ''' it returns Nothing without caching, so that case is checked again on each access.
        ''' </summary>
        Private ReadOnly Property SpecSet As List(Of ParameterPPSGFullDTO)
            Get
                If mSpecSet Is Nothing Then
                    If InfoField Is Nothing OrElse InfoField.ParameterSpecSetGrid Is Nothing Then
                        Return Nothing
                    End If

                    mSpecSet = InfoField.ParameterSpecSetGrid.SpecSet.ToList()
                End If
                Return mSpecSet
            End Get
        End Property

        Private Function GetSpecs(ByVal aVarParseTree As CalculationParser.VariableContext) As IEnumerable(Of ParameterPPSGFullDTO)
            Return mGetSpecVisitor.VisitVariable(aVarParseTree)
        End Function

        Private Function GetPropertyName(ByVal aVarParseTree As CalculationParser.VariableContext) As String
            Return mGetPropertyVisitor.VisitVariable(aVarParseTree)
        End Function
        ''' <summary>
        ''' Builds cells for every formula. An InvalidCellIdentifierException is logged and only
        ''' that formula is skipped, so one bad identifier does not stop the rest.
        ''' </summary>
        Public Function GetCalculatedCells() As List(Of ICalculatedCell)
            Dim res As New List(Of ICalculatedCell)
            If InfoField.CalculationFormulas IsNot Nothing Then
                For Each lCalc As CalculationFormulaDTO In InfoField.CalculationFormulas
                    Try
                        Dim newCalculatedCell As List(Of ICalculatedCell) = GetCalculatedCell(lCalc)
                        res.AddRange(newCalculatedCell)
                    Catch ex As InvalidCellIdentifierException
                        Log.Warn(ex.ToString())
                    End Try
                Next
            End If
            Return res
        End Function

        ''' <summary>
        ''' Parses the identifier, resolves its specs and property name, then adds the property to
        ''' each spec's evaluator. A SyntaxErrorException is logged and the cells gathered so far
        ''' are returned. An InvalidCellIdentifierException passes to the caller.
        ''' </summary>
        Public Function GetCalculatedCell(ByVal calcDto As CalculationFormulaDTO) As List(Of ICalculatedCell)
            Dim res As New List(Of ICalculatedCell)
            Try
                Dim cellSyntax As String = calcDto.Identifier
                Dim lVarParseTree As CalculationParser.VariableContext = GetVariableParseTree(cellSyntax)
                ' This local shadows the Specs field, which the loop below reaches through
                ' Me.Specs.
                Dim Specs As IEnumerable(Of ParameterPPSGFullDTO) = GetSpecs(lVarParseTree)

                ' No matching spec, or the empty visitor's Nothing, makes the identifier invalid.
                ' Count runs the deferred query once, and the loop runs it again.
                If Specs Is Nothing OrElse Specs.Count = 0 Then
                    Throw New InvalidCellIdentifierException("Invalid cell identifier")
                End If
                Dim lProperty As String = GetPropertyName(lVarParseTree)

                For Each lSpec As ParameterPPSGFullDTO In Specs
                    Dim calcCell As ICalculatedCell
                    ' Reusing the cached evaluator lets a spec named by several formulas collect
                    ' all its calculated properties in one evaluator.
                    If Me.Specs.ContainsKey(lSpec.Sequence) Then
                        calcCell = Me.Specs(lSpec.Sequence).AddCalculatedProperty(lProperty, calcDto, InfoField)
                    Else
                        Dim specEval As New ParameterSpecEvaluator(lSpec, mValueFormater, mCellValueTypeGetter)
                        calcCell = specEval.AddCalculatedProperty(lProperty, calcDto, InfoField)
                        Me.Specs.Add(lSpec.Sequence, specEval)
                    End If
                    ' AddCalculatedProperty may return Nothing, and such results add no cell.
                    If calcCell IsNot Nothing Then
                        res.Add(calcCell)
                    End If
                Next
            Catch ex As SyntaxErrorException
                Log.Warn(ex.ToString())
            End Try
            Return res
        End Function

        Private Function GetVariableParseTree(varExpr As String) As CalculationParser.VariableContext
            Return mVariableParser.GetVariableParseTree(varExpr)
        End Function

        ''' <summary>
        ''' Plain property access is not offered on an info field; only GetStringProperty and
        ''' AtIndex lead to a spec.
        ''' </summary>
        Private Function IVariableEvaluator_GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty

            Throw New NoPropertyOperatorException

        End Function

        Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            ' Searches the grid directly rather than the cached SpecSet list. When several Once
            ' specs share the ShortDescription, the first one is used.
            Dim lSpec = InfoField.ParameterSpecSetGrid.SpecSet.FirstOrDefault(Function(x) x.ShortDescription = aProperty AndAlso x.FrequencyType = FrequencyType.Once)
            If lSpec IsNot Nothing Then
                If Specs.ContainsKey(lSpec.Sequence) Then
                    Return Specs(lSpec.Sequence)
                Else
                    Dim specEval As New ParameterSpecEvaluator(lSpec, mValueFormater, mCellValueTypeGetter)
                    Specs.Add(lSpec.Sequence, specEval)
                    Return specEval
                End If
            Else
                Throw New NoPropertyOperatorException
            End If
        End Function

        Private Function IVariableEvaluator_AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            ' aIndex widens to Decimal for the lookup. For index 3, key 3D is checked first;
            ' otherwise an Always spec with Sequence 3 is searched for and cached.
            If Specs.ContainsKey(aIndex) Then
                Return Specs(aIndex)
            Else
                Dim lSpec = InfoField.ParameterSpecSetGrid.SpecSet.FirstOrDefault(Function(x) x.Sequence = aIndex AndAlso x.FrequencyType = FrequencyType.Always)
                If lSpec IsNot Nothing Then
                    Dim specEval = New ParameterSpecEvaluator(lSpec, mValueFormater, mCellValueTypeGetter)
                    Specs.Add(lSpec.Sequence, specEval)
                    Return specEval
                Else
                    ' Raised when no Always spec has that Sequence.
                    Throw New IndexNotFoundException(aIndex)
                End If
            End If
        End Function

        ''' <summary>
        ''' The info field has no value of its own, so evaluation must descend to a spec first.
        ''' </summary>
        Private Function IVariableEvaluator_GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function

        Public Function GetCellDTO() As BaseDTO Implements IVariableCell.GetCellDTO
            Return InfoField
        End Function

        Public ReadOnly Property ObjectType() As CalculationObject Implements IVariableEvaluatorBase.ObjectType
            Get
                Return CalculationObject.ParameterSpecInfoField
            End Get
        End Property
    End Class
End Namespace
