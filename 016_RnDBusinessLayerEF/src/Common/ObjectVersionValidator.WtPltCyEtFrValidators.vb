' Defines the entity-specific validators nested in ObjectVersionValidator, each deriving from
' VersionValidatorBase for one model type. Each validator tells its base, through three constant
' boolean overrides, which identifier forms it accepts. It also supplies
' GenerateIdBasedSearchCriteria overloads that return a filter expression for finding a record by
' its key. The working overloads compare one key column (WT, PT, CY or ET) with a decimal id, or,
' for RndvFr, compare FR and CONTEXT together. Constructors only hand the session to the base, so
' the validators share no state with each other.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Interfaces

Namespace Common

    Partial Public Class ObjectVersionValidator
        Partial Private Class RndvWtVersionValidator
            Inherits VersionValidatorBase(Of RndvWt)

            ''' <summary>
            ''' Read-only auto-properties with initializers give a fixed answer per type; a plain
            ''' decimal id is accepted here, while a context-based id is not.
            ''' </summary>
            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean = True
            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean = False
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As System.Linq.Expressions.Expression(Of Func(Of RndvWt, Boolean))
                Throw New NotImplementedException()
            End Function

            ''' <summary>
            ''' Builds the single-key lookup predicate. The lambda is converted to an expression
            ''' tree that captures aId, so a LINQ provider can translate the comparison into the
            ''' query rather than run it in memory. For example, aId = 42 gives a filter that
            ''' matches only entities whose WT is 42.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvWt, Boolean))
                Return Function(x) x.WT = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As System.Linq.Expressions.Expression(Of Func(Of RndvWt, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvWt, Boolean))
                Throw New NotImplementedException()
            End Function

        End Class

        ''' <summary>
        ''' Validator for RndvPlt, keyed by the PT column; this class is not partial and declares
        ''' its own constructor.
        ''' </summary>
        Private Class RndvPltVersionValidator
            Inherits VersionValidatorBase(Of RndvPlt)

            ''' <summary>
            ''' Hands the session to the base constructor; nothing else needs setting up, because
            ''' the flags below get their values from their initializers.
            ''' </summary>
            Public Sub New(aMSession As ISession(Of RnDConnection))
                MyBase.New(aMSession)
            End Sub

            ''' <summary>
            ''' All three flags are constant: string ids and context ids are turned off, and only a
            ''' decimal id is accepted.
            ''' </summary>
            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean = False
            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean = True
            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean = False
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As System.Linq.Expressions.Expression(Of Func(Of RndvPlt, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvPlt, Boolean))
                ' Same shape as the WT lookup but matched on PT, so aId = 5 selects entities whose
                ' PT is 5.
                Return Function(x) x.PT = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As System.Linq.Expressions.Expression(Of Func(Of RndvPlt, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvPlt, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        ''' <summary>
        ''' Validator for RndvCy, built like the Plt one but keyed by the CY column.
        ''' </summary>
        Private Class RndvCyVersionValidator
            Inherits VersionValidatorBase(Of RndvCy)

            Public Sub New(aMSession As ISession(Of RnDConnection))
                MyBase.New(aMSession)
            End Sub

            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean = False
            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean = True
            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean = False
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As System.Linq.Expressions.Expression(Of Func(Of RndvCy, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvCy, Boolean))
                ' Single-key filter on CY; aId = 12 yields a predicate that is true only where CY
                ' equals 12.
                Return Function(x) x.CY = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As System.Linq.Expressions.Expression(Of Func(Of RndvCy, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvCy, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        ''' <summary>
        ''' Validator for RndvEt, built like the others but keyed by the ET column.
        ''' </summary>
        Private Class RndvEtVersionValidator
            Inherits VersionValidatorBase(Of RndvEt)

            Public Sub New(aMSession As ISession(Of RnDConnection))
                MyBase.New(aMSession)
            End Sub

            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean = False
            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean = True
            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean = False
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal, aContextKey1 As String, aContextKey2 As String, aContextKey3 As String, aContextKey4 As String, aContextKey5 As String) As System.Linq.Expressions.Expression(Of Func(Of RndvEt, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvEt, Boolean))
                ' Single-key filter on ET; aId = 3 yields a predicate that is true only where ET
                ' equals 3.
                Return Function(x) x.ET = aId
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal?) As System.Linq.Expressions.Expression(Of Func(Of RndvEt, Boolean))
                Throw New NotImplementedException()
            End Function

            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvEt, Boolean))
                Throw New NotImplementedException()
            End Function
        End Class

        Partial Private Class RndvFrVersionValidator
            Inherits VersionValidatorBase(Of RndvFr)

            Public Sub New(aMSession As ISession(Of RnDConnection))
                MyBase.New(aMSession)
            End Sub

            Protected Overrides ReadOnly Property StringBasedIdIsSupported As Boolean = False
            Protected Overrides ReadOnly Property DecimalBasedIdIsSupported As Boolean = True

            ''' <summary>
            ''' Context-based ids are turned on for RndvFr, so an entity here is identified by its
            ''' FR key together with a CONTEXT value rather than by FR alone.
            ''' </summary>
            Protected Overrides ReadOnly Property ContextBasedIdIsSupported As Boolean = True

            ''' <summary>
            ''' Builds the two-part predicate, and both comparisons must hold. For example, aId = 7
            ''' with aContextId = 3 matches a row with FR 7 and CONTEXT 3, but not one with FR 7 and
            ''' CONTEXT 4. AndAlso becomes a single conditional-and node in the expression tree, so
            ''' the provider translates it as one combined condition.
            ''' </summary>
            Protected Overrides Function GenerateIdBasedSearchCriteria(aId As Decimal, aContextId As Decimal) As System.Linq.Expressions.Expression(Of Func(Of RndvFr, Boolean))
                Return Function(x) x.FR = aId AndAlso x.CONTEXT = aContextId
            End Function

        End Class
    End Class

End Namespace
