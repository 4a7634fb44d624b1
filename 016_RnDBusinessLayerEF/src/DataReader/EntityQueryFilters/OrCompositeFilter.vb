' Requires at least one non-blank child condition to hold by joining the children with " OR "
' through the shared composite base.
Namespace DataReader.EntityQueryFilters
    Friend Class OrCompositeFilter
        Inherits CompositeFilterBase

        Friend Sub New(ParamArray aFilters As IEntityQueryFilter())
            MyBase.New(aFilters)
        End Sub

        Protected Overrides ReadOnly Property OperatorBetween As String
            Get
                Return " OR "
            End Get
        End Property
    End Class
End Namespace
