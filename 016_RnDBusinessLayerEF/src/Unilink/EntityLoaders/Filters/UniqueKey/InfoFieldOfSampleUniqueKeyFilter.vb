' Names the InfoFieldFullDTO keys and RndvScIi columns that the shared string-plus-decimal base
' uses to restrict a load to one info field of a sample. Both the short description and the node
' number must be present in the property filters, or Apply throws a BusinessException naming
' InfoField and both keys.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvScIi"></see>
    ''' </summary>
    Friend Class InfoFieldOfSampleUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvScIi)

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
        End Sub

        ''' <summary>
        ''' Looked up directly in the filter dictionary, so a filter key must match what
        ''' Utils.GetLocalizedPropertyName returns here under the dictionary's comparer. Any other
        ''' spelling leaves IsAvailable False.
        ''' </summary>
        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoFieldFullDTO, String)(Function(x) x.ShortDescription)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodePropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoFieldFullDTO, Decimal?)(Function(x) x.InfoFieldNodeNumber)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodeColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(x) x.IINODE)
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvScIi, String)(Function(x) x.II_SHORT_DESC)
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                Return "InfoField"
            End Get
        End Property

    End Class

End Namespace
