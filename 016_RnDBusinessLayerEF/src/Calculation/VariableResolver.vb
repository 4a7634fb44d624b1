' Resolves variable references in a parsed formula against an evaluator store, using two tree
' visitors. GetVariableValueVisitor follows the whole chain of property, string-property and index
' accessors from the named variable and returns the final evaluator. GetBaseObjectVisitor walks
' the same chain but ignores every accessor and returns the evaluator of the root name.
' RangeExpander uses that root evaluator to decide whether a variable has ranged properties.
Imports Antlr4.Runtime.Misc

Namespace Calculation
    Public Class VariableResolver
        Implements IVariableResolver

        Private VarVisitor As GetVariableValueVisitor
        Private BaseObjectVisitor As GetBaseObjectVisitor

        Sub New(aCells As IVariableEvaluatorStore)
            VarVisitor = New GetVariableValueVisitor(aCells)
            BaseObjectVisitor = New GetBaseObjectVisitor(aCells)
        End Sub

        ''' <summary>
        ''' Evaluates the full accessor chain and returns the value of its last step.
        ''' </summary>
        Public Function ResolveVariableExpression(lVariableContext As CalculationParser.VariableContext) As IValueType Implements IVariableResolver.ResolveVariableExpression
            Return VarVisitor.VisitVariable(lVariableContext).GetValue()
        End Function

        Public Function GetBaseObject(lVariableContext As CalculationParser.VariableContext) As IVariableEvaluator Implements IVariableResolver.GetBaseObject
            Return BaseObjectVisitor.VisitVariable(lVariableContext)
        End Function

        Private Class GetBaseObjectVisitor
            Inherits CalculationBaseVisitor(Of IVariableEvaluator)

            Private mEvaluatorStore As IVariableEvaluatorStore

            Public Sub New(aEvaluatorStore As IVariableEvaluatorStore)
                MyBase.New()
                mEvaluatorStore = aEvaluatorStore
            End Sub

            ''' <summary>
            ''' Each accessor only descends into its base object, so A.B[2] yields the evaluator for
            ''' A.
            ''' </summary>
            Public Overrides Function VisitStringproperty(<NotNull> context As CalculationParser.StringpropertyContext) As IVariableEvaluator
                Return Visit(context.baseobj)
            End Function

            Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As IVariableEvaluator
                Return Visit(context.baseobj)
            End Function

            Public Overrides Function VisitArrayaccessor(<NotNull> context As CalculationParser.ArrayaccessorContext) As IVariableEvaluator
                Return Visit(context.baseobj)
            End Function

            Public Overrides Function VisitSimplevar(<NotNull> context As CalculationParser.SimplevarContext) As IVariableEvaluator
                ' The text of the root identifier is the key looked up in the store.
                Return mEvaluatorStore.GetEvaluatorFor(context.ID().GetText())
            End Function

        End Class


        Private Class GetVariableValueVisitor
            Inherits CalculationBaseVisitor(Of IVariableEvaluator)

            Private mEvaluatorStore As IVariableEvaluatorStore

            Public Sub New(aEvaluatorStore As IVariableEvaluatorStore)
                MyBase.New()
                mEvaluatorStore = aEvaluatorStore
            End Sub

            Public Overrides Function VisitStringproperty(<NotNull> context As CalculationParser.StringpropertyContext) As IVariableEvaluator
                Dim lBaseObj = Visit(context.baseobj)
                Dim lString = context.STR().GetText()
                ' The first and last characters of the string literal are dropped as its
                ' delimiters, and the remainder is the property name.
                Return lBaseObj.GetStringProperty(lString.Substring(1, lString.Length - 2))
            End Function

            Public Overrides Function VisitPropertyaccessor(<NotNull> context As CalculationParser.PropertyaccessorContext) As IVariableEvaluator
                Return Visit(context.baseobj).GetProperty(context.[property].Text)
            End Function

            Public Overrides Function VisitArrayaccessor(<NotNull> context As CalculationParser.ArrayaccessorContext) As IVariableEvaluator
                ' Integer.Parse throws if the literal does not fit in an Int32. For A.B[2], the
                ' base A.B is visited first, giving A then GetProperty("B"), and AtIndex(2) is
                ' applied to that result.
                Dim lArrayIndex = Integer.Parse(context.arrayindex().INT().GetText())

                Return Visit(context.baseobj).AtIndex(lArrayIndex)
            End Function

            Public Overrides Function VisitSimplevar(<NotNull> context As CalculationParser.SimplevarContext) As IVariableEvaluator
                Return mEvaluatorStore.GetEvaluatorFor(context.ID().GetText())
            End Function

        End Class

    End Class
End Namespace
