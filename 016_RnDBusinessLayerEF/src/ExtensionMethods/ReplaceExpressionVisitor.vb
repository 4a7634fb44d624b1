Imports System.Linq.Expressions

Namespace ExtensionMethods

    ''' <summary>
    ''' Rewrites an expression tree with every occurrence of one expression (a lambda's parameter) replaced by
    ''' another, so the bodies of two lambdas can be combined over one parameter.
    ''' </summary>
    Friend Class ReplaceExpressionVisitor
        Inherits ExpressionVisitor

        Private ReadOnly mOldValue As Expression
        Private ReadOnly mNewValue As Expression

        Public Sub New(aOldValue As Expression, aNewValue As Expression)
            mOldValue = aOldValue
            mNewValue = aNewValue
        End Sub

        Public Overrides Function Visit(aNode As Expression) As Expression
            If aNode Is mOldValue Then Return mNewValue
            Return MyBase.Visit(aNode)
        End Function
    End Class

End Namespace
