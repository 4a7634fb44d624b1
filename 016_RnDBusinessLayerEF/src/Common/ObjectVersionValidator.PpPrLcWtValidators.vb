' Supplies version validators nested in ObjectVersionValidator, all deriving from
' VersionValidatorBase, where most override the GenerateIdBasedSearchCriteria overloads to build
' equality predicates on an entity's id column. The overloads differ by the id form supplied: a
' decimal, a nullable decimal, a decimal with a context id, or a decimal with a context id plus
' five context keys. Validators that declare capability flags override base properties with fixed
' values. Constructors that take an ISession hand it straight to the base constructor.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces
Imports System.Linq.Expressions
Imports AutoMapper.Mappers
Imports RnD.Common
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.BusinessLayer.Interfaces
Namespace Common
Partial Public Class ObjectVersionValidator

    Partial Private Class RndvPpVersionValidator
        Inherits VersionValidatorBase(Of RndvPp)
        ''' <summary>
        ''' Matches a row only when the id and all six context fields equal the arguments; for
        ''' example aId 5, aContextId 2 and keys "A" to "E" select rows with PP 5, CONTEXT 2 and
        ''' exactly those five keys in order.
        ''' </summary>
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of RndvPp, Boolean))
            Return Function(x) x.PP = aId AndAlso
                               x.CONTEXT = aContextId AndAlso
                               x.CONTEXT_KEY1 = aContextKey1 AndAlso
                               x.CONTEXT_KEY2 = aContextKey2 AndAlso
                               x.CONTEXT_KEY3 = aContextKey3 AndAlso
                               x.CONTEXT_KEY4 = aContextKey4 AndAlso
                               x.CONTEXT_KEY5 = aContextKey5
        End Function
        ''' <summary>
        ''' Results are expression trees rather than delegates, so a LINQ provider can translate the
        ''' comparison into a query instead of running it in memory.
        ''' </summary>
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvPp, Boolean))
            Return Function(x) x.PP = aId
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As Expression(Of Func(Of RndvPp, Boolean))
            Throw New NotImplementedException
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of RndvPp, Boolean))
            Throw New NotImplementedException
        End Function
    End Class
    Private Class RndvPrVersionValidator
        Inherits VersionValidatorBase(Of RndvPr)
        ''' <summary>
        ''' The session is not stored here; it is forwarded unchanged to VersionValidatorBase.
        ''' </summary>
        Public Sub New(ByVal aMSession As ISession(Of RnDConnection))
            MyBase.New(aMSession)
        End Sub
        ''' <summary>
        ''' RndvPr reports only decimal support, which lines up with the decimal overload being the
        ''' only one here that builds a predicate.
        ''' </summary>
        Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
            Get
                Return True
            End Get
        End Property
        Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of RndvPr, Boolean))
            Throw New NotImplementedException
        End Function

        ''' <summary>
        ''' Plain id lookup with no context filter, so every row with that PR value matches.
        ''' </summary>
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvPr, Boolean))
            Return Function(x) x.PR = aId
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As Expression(Of Func(Of RndvPr, Boolean))
            Throw New NotImplementedException
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of RndvPr, Boolean))
            Throw New NotImplementedException
        End Function

    End Class
    Private Class RndvLcVersionValidator
        Inherits VersionValidatorBase(Of RndvLc)
        Public Sub New(ByVal aMSession As ISession(Of RnDConnection))
            MyBase.New(aMSession)
        End Sub
        ''' <summary>
        ''' RndvLc reports both string and decimal support but not context support.
        ''' </summary>
        Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
            Get
                Return True
            End Get
        End Property
        Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean
            Get
                Return True
            End Get
        End Property
        Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As Expression(Of Func(Of RndvLc, Boolean))
            Throw New NotImplementedException
        End Function

        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As Expression(Of Func(Of RndvLc, Boolean))
            Return Function(x) x.LC = aId
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As Expression(Of Func(Of RndvLc, Boolean))
            ' The comparison reads aId.Value, so callers must pass a nullable that holds a value;
            ' with Nothing, the Value read fails when the expression is evaluated.
            Return Function(x) x.LC = aId.Value
        End Function
        Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As Expression(Of Func(Of RndvLc, Boolean))
            Throw New NotImplementedException
        End Function

    End Class
    Partial Private Class RndvWtVersionValidator
        Inherits VersionValidatorBase(Of RndvWt)
        ''' <summary>
        ''' Same pattern as the other validators: the session goes directly to the base constructor.
        ''' </summary>
        Public Sub New(ByVal aMSession As ISession(Of RnDConnection))
            MyBase.New(aMSession)
        End Sub
        ''' <summary>
        ''' Only the string flag is overridden here, reporting no string-id support for RndvWt.
        ''' </summary>
        Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean
            Get
                Return False
            End Get
        End Property

    End Class

End Class
End Namespace
