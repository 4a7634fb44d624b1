' Finds single authorisation rows and supplies equality comparers for the thread-safe cache. Each
' Find function takes an untyped entity sequence and a set of attribute ids. It casts the sequence
' to one concrete view type, compiles the predicate that GetDynamicWhereExpression builds from the
' ids, and returns the single match or Nothing. The comparers let hashed collections treat two
' identifiers whose key fields match as one entry.
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Common.Interfaces
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Common
Partial Public NotInheritable Class ThreadSafeCache

    ''' <summary>
    ''' The CType succeeds only if the sequence passed in really is a sequence of RndvRqAu, and
    ''' otherwise it throws InvalidCastException. SingleOrDefault returns Nothing when no row
    ''' matches and throws InvalidOperationException when two or more match, so the ids must pick
    ''' out at most one row.
    ''' </summary>
    Private Function FindRequestAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvRqAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvRqAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, but for RndvRqIcAu rows. The caller must pass a sequence of
    ''' that type.
    ''' </summary>
    Private Function FindRequestIcAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvRqIcAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvRqIcAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, for RndvWsAu rows.
    ''' </summary>
    Private Function FindWorkspaceAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvWsAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvWsAu)(aAttributeIds).Compile())
    End Function

    Private Function FindWorkspaceIcAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvWsIcAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvWsIcAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, for RndvPlAu rows.
    ''' </summary>
    Private Function FindPlanAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvPlAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvPlAu)(aAttributeIds).Compile())
    End Function

    Private Function FindPlanIcAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvPlIcAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvPlIcAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, for RndvScAu rows. The expression is built and compiled again
    ''' on every call, so the cost grows with how often the lookup runs.
    ''' </summary>
    Private Function FindScenarioAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvScAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvScAu)(aAttributeIds).Compile())
    End Function

    Private Function FindScenarioPageAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvScPgAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvScPgAu)(aAttributeIds).Compile())
    End Function

    Private Function FindScenarioPartAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvScPaAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvScPaAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, for RndvScMeAu rows.
    ''' </summary>
    Private Function FindScenarioMeasureAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvScMeAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvScMeAu)(aAttributeIds).Compile())
    End Function

    Private Function FindScenarioIcAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvScIcAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvScIcAu)(aAttributeIds).Compile())
    End Function

    Private Function FindWorkPackageAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvWpAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvWpAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Works like the request lookup, for RndvPcAu rows.
    ''' </summary>
    Private Function FindPackageCellAuthorisation(aEntities As IEnumerable(Of IAttributeEntity), aAttributeIds As Decimal()) As IAttributeEntity
        Return CType(aEntities, IEnumerable(Of RndvPcAu)).SingleOrDefault(GetDynamicWhereExpression(Of RndvPcAu)(aAttributeIds).Compile())
    End Function

    ''' <summary>
    ''' Key that pairs an object id with a version, for use with
    ''' ConfigurationalObjectIdentifierComparer.
    ''' </summary>
    Private Class ConfigurationalObjectIdentifier

        Public Property Id As Decimal

        Public Property Version As Decimal

        ''' <summary>
        ''' Sets only the id, so Version keeps the Decimal default of zero and this key matches a
        ''' key built with an explicit version of 0.
        ''' </summary>
        Public Sub New(aId As Decimal)
            Id = aId
        End Sub

        Public Sub New(aId As Decimal, aVersion As Decimal)
            Id = aId
            Version = aVersion
        End Sub

    End Class

    Partial Private Class ConfigurationalObjectIdentifierComparer
        Implements IEqualityComparer(Of ConfigurationalObjectIdentifier)

    End Class

    ''' <summary>
    ''' Treats two lifecycle transition identifiers as equal when lifecycle, status and lifecycle
    ''' version all match.
    ''' </summary>
    Private Class CustomisationObjectWithLifecycleComparer
        Implements IEqualityComparer(Of LifecycleTransitionsIdentifier)

        ''' <summary>
        ''' Each field is read through .Value, so every one of the three must hold a value, or the
        ''' comparison throws.
        ''' </summary>
        Public Overloads Function Equals(x As LifecycleTransitionsIdentifier, y As LifecycleTransitionsIdentifier) As Boolean Implements IEqualityComparer(Of LifecycleTransitionsIdentifier).Equals
            Return x.Lifecycle.Value = y.Lifecycle.Value AndAlso x.Status.Value = y.Status.Value AndAlso x.LifecycleVersion.Value = y.LifecycleVersion.Value
        End Function

        ''' <summary>
        ''' Formats the same three fields into one string and hashes it, so equal identifiers always
        ''' give equal hashes. For lifecycle 3, version 1 and status 7 the string is "3, 1, 7". The
        ''' field order differs from Equals, but that has no effect on whether the two agree.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As LifecycleTransitionsIdentifier) As Integer Implements IEqualityComparer(Of LifecycleTransitionsIdentifier).GetHashCode
            Return String.Format(Constants.CustomConstants.Culture, "{0}, {1}, {2}", obj.Lifecycle, obj.LifecycleVersion, obj.Status).GetHashCode()
        End Function

    End Class

    ''' <summary>
    ''' Matches method cell stubs on method definition, definition version and cell.
    ''' </summary>
    Private Class MethodCellStubComparer
        Implements IEqualityComparer(Of MethodCellStub)

        ''' <summary>
        ''' Reads all three fields through .Value, so none of them may be empty when two stubs are
        ''' compared.
        ''' </summary>
        Public Overloads Function Equals(x As MethodCellStub, y As MethodCellStub) As Boolean Implements IEqualityComparer(Of MethodCellStub).Equals
            Return x.MethodDefinition.Value = y.MethodDefinition.Value AndAlso x.MethodDefinitionVersion.Value = y.MethodDefinitionVersion.Value AndAlso x.Cell.Value = y.Cell.Value
        End Function

        ''' <summary>
        ''' Builds the hash from a culture-formatted string of the same three fields, which keeps it
        ''' consistent with Equals.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As MethodCellStub) As Integer Implements IEqualityComparer(Of MethodCellStub).GetHashCode
            Return String.Format(Constants.CustomConstants.Culture, "{0}, {1}, {2}", obj.MethodDefinition, obj.MethodDefinitionVersion, obj.Cell).GetHashCode()
        End Function

    End Class

End Class
End Namespace
