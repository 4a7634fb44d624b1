' Restricts an RndvRqIi load to one info field of a request for the shared string-plus-decimal
' base. It maps InfoFieldFullDTO property names, used as keys into the property filters, to
' RndvRqIi column names. Apply in the base goes ahead only when both keys are present.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvRqIi"></see>
    ''' </summary>
    Friend Class InfoFieldOfRequestUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvRqIi)

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoFieldFullDTO, String)(Function(x) x.ShortDescription)
            End Get
        End Property

        ''' <summary>
        ''' The value is text in the filter dictionary, and the base turns it into a decimal with
        ''' Decimal.Parse under the current culture before passing it for the IINODE column. So "2"
        ''' yields 2, and an empty or non-numeric string throws.
        ''' </summary>
        Protected Overrides ReadOnly Property NodePropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoFieldFullDTO, Decimal?)(Function(x) x.InfoFieldNodeNumber)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodeColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(x) x.IINODE)
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvRqIi, String)(Function(x) x.II_SHORT_DESC)
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                Return "InfoField"
            End Get
        End Property

    End Class
End Namespace
