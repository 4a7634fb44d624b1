' Narrows an RndvRqIc load to one info card of a request by naming the filter keys and entity
' columns for the shared string-plus-decimal base. The base's IsAvailable needs both keys in the
' property filters. Apply then passes the short description unchanged and the node through
' Decimal.Parse, or throws a BusinessException.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvRqIc"></see>
    ''' </summary>
    Friend Class InfoCardOfRequestUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvRqIc)

        Public Sub New(aPropertyField As Dictionary(Of String, String))
            MyBase.New(aPropertyField)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoCardHeaderDTO, String)(Function(x) x.ShortDescription)
            End Get
        End Property

        ''' <summary>
        ''' The filter value under this key must parse as a decimal. For example, "3" becomes 3 for
        ''' the ICNODE column, while a non-numeric value makes Decimal.Parse throw.
        ''' </summary>
        Protected Overrides ReadOnly Property NodePropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoCardHeaderDTO, Decimal?)(Function(x) x.InfoCardNodeNumber)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodeColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvRqIc, Decimal)(Function(x) x.ICNODE)
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvRqIc, String)(Function(x) x.IC_SHORT_DESC)
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                Return "InfoCard"
            End Get
        End Property

    End Class

End Namespace
