' Requires every non-blank child condition to hold by joining the children with " AND " through
' the shared composite base.
Namespace DataReader.EntityQueryFilters
    Friend Class AndCompositeFilter
        Inherits CompositeFilterBase

        Friend Sub New(ParamArray aFilters As IEntityQueryFilter())
            MyBase.New(aFilters)
        End Sub

        Protected Overrides ReadOnly Property OperatorBetween As String
            Get
                Return " AND "
            End Get
        End Property
    End Class
End Namespace
