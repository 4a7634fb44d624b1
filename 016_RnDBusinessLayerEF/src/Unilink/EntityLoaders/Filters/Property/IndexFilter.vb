Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports RnD.Common

Namespace Unilink.EntityLoaders.Filters.Property
    ''' <summary>
    ''' Accepts any reference-type entity that implements IEntity.
    ''' </summary>
    Public Class IndexFilter(Of T As {Class, IEntity})
        Implements IFilter(Of T)

        ''' <summary>
        ''' The "Index" filter picks the entry at that zero-based position of the ordered result: the
        ''' query skips that many rows before it takes one.
        ''' </summary>
        Friend Function Apply(aEntityLoader As EntityLoaderBase(Of T), aFilterName As String, aFilterValue As String) As Boolean Implements IFilter(Of T).Apply
            If aFilterName <> EntityLoaderConstants.IndexFilterName Then
                Return False
            End If
            aEntityLoader.SkipClause = $"SKIP @{EntityLoaderConstants.SkipQueryParameterName}"
            aEntityLoader.ObjectParameters.Add(New Global.System.Data.Entity.Core.Objects.ObjectParameter(EntityLoaderConstants.SkipQueryParameterName, Long.Parse(aFilterValue)))
            Return True
        End Function

    End Class
End Namespace
