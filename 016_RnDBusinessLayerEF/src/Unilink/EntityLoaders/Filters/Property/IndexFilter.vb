Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports RnD.Common

Namespace Unilink.EntityLoaders.Filters.Property
    ''' <summary>
    ''' Accepts any reference-type entity that implements IEntity.
    ''' </summary>
    Public Class IndexFilter(Of T As {Class, IEntity})
        Implements IFilter(Of T)

    End Class
End Namespace
