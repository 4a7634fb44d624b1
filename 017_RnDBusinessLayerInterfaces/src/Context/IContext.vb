' Declares context lookups. IContext lists contexts and their key details, optionally per sample
' or with value lists loaded. IContextKey filters parameter-group rows by context key values,
' builds key lists from task filters, string dictionaries or entity rows, and checks mandatory
' keys.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Context
    Public Interface IContext
        ''' <summary>
        ''' Nullable contexts are excluded from the list unless aIsNullable is passed as True.
        ''' </summary>
        Function GetContextList(Optional aIsNullable As Boolean = False) As IQueryable(Of ContextDTO)

        Function GetContextDetailsForSample(aContextId As Decimal, aSampleId As Decimal?) As IQueryable(Of ContextKeyDTO)

        Function GetContextDetails(aContextId As Decimal, aShouldLoadValueListForContextDetails As Boolean) As IQueryable(Of ContextKeyDTO)
    End Interface

    Public Interface IContextKey
        ''' <summary>
        ''' Both overloads take the source ByRef and also return a list, so the implementation may
        ''' replace the caller's list as well as return one.
        ''' </summary>
        Function ApplyContextKeyFilters(ByRef aSource As List(Of RndvStPp), aRndvSt As RndvSt, aFilters As List(Of ContextKeyDTO)) As List(Of RndvStPp)
        Function ApplyContextKeyFilters(ByRef aSource As List(Of MixedParameterGroupDTO), aRndvSt As RndvSt, aFilters As List(Of ContextKeyDTO)) As List(Of MixedParameterGroupDTO)

        ''' <summary>
        ''' The context id is nullable in the task-filter and dictionary overloads, and the
        ''' dictionary overload also accepts an optional RndvSt row.
        ''' </summary>
        Function GetContextDetails(aSource As List(Of TaskFilterDTO), aContext As Decimal?, aRootEntity As IConfigurationalEntityWithVersioning) As List(Of ContextKeyDTO)
        Function GetContextDetails(aSource As Dictionary(Of String, String), aContext As Decimal?, Optional aRndvSt As RndvSt = Nothing) As List(Of ContextKeyDTO)
        Function GetContextDetails(aRndvSc As RndvSc) As List(Of ContextKeyDTO)
        Function GetContextDetails(aRndvRq As RndvRq) As List(Of ContextKeyDTO)
        ''' <summary>
        ''' Raises a BusinessException naming the context's mandatory keys that aDto leaves empty.
        ''' </summary>
        Function MandatoryContextKeyCheck(aContext As Decimal?, aDto As IHasContextKeys) As List(Of String)
    End Interface
End Namespace
