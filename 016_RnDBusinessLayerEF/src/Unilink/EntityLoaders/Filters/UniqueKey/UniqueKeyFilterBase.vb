Imports RnD.Common

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Base class for uniquekeyfilter classess
    ''' </summary>
    Public MustInherit Class UniqueKeyFilterBase(Of T As {Class, IEntity})

        ''' <summary>
        ''' key value fields
        ''' </summary>
        Protected PropertyFilters As Dictionary(Of String, String)

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            ' Stores the reference, not a copy, so entries changed later affect IsAvailable and
            ' Apply. Nothing is accepted here, and the shown subclasses report it as unavailable.
            Me.PropertyFilters = aPropertyFilters
        End Sub

        ''' <summary>
        ''' Applys the uniquekey to the load operation
        ''' </summary>
        Friend MustOverride Sub Apply(aEntityLoader As EntityLoaderBase(Of T))

        ''' <summary>
        ''' Indicates wether the condition can be applied
        ''' </summary>
        ''' <returns>
        ''' <c>True</c> if all unique key properties are specified
        ''' <c>False</c> otherwise
        ''' </returns>
        Public MustOverride ReadOnly Property IsAvailable As Boolean

    End Class

End Namespace
