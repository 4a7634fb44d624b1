' Connects the parameter header DTO's filterable properties to the RndvScPa entity columns they
' query. For each DTO property name, the static dictionary stores an action that forwards the
' incoming string to the loader. ShortDescription and Description are forwarded as string
' parameters. ParameterNode and Version are first parsed to Decimal and forwarded as decimal
' parameters. The FilterExpressions override is how the base handler reaches this table.
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
    Friend Class ParameterPropertyFilter
        Inherits GeneralFilterHandlerBase(Of RndvScPa)

        ''' <summary>
        ''' The entries are resolved by name once, when the type is first used. Version filters
        ''' target PR_VERSION and ParameterNode filters target PANODE. A value such as "3" parses to
        ''' 3. Text that Decimal.Parse rejects, including an empty string, raises an exception from
        ''' the action.
        ''' </summary>
        Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))() from {
                {Utils.GetLocalizedPropertyName(Of ParameterHeaderDTO, String)(Function(aValue As ParameterHeaderDTO) aValue.ShortDescription), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, String)(Function(aInnerValue As RndvScPa) aInnerValue.PA_SHORT_DESC), aValue)},
                {Utils.GetLocalizedPropertyName(Of ParameterHeaderDTO, Decimal?)(Function(aValue As ParameterHeaderDTO) aValue.ParameterNode), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal)(Function(aInnerValue As RndvScPa) aInnerValue.PANODE), Decimal.Parse(aValue))},
                {Utils.GetLocalizedPropertyName(Of ParameterHeaderDTO, String)(Function(aValue As ParameterHeaderDTO) aValue.Description), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, String)(Function(aInnerValue As RndvScPa) aInnerValue.DESCRIPTION), aValue)},
                {Utils.GetLocalizedPropertyName(Of ParameterHeaderDTO, Decimal?)(Function(aValue As ParameterHeaderDTO) aValue.Version), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPa, Decimal?)(Function(aInnerValue As RndvScPa) aInnerValue.PR_VERSION), Decimal.Parse(aValue))}
                }

        ''' <summary>
        ''' Mapping только для свойств сущности, которые не добавляются автоматически в список разрешённых,
        ''' остальные свойства вычисляются автоматически
        ''' </summary>
        Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            Get
                ' The same dictionary object is returned on each read, so nothing here rebuilds or
                ' copies the mapping.
                Return _sFilterExpressions
            End Get
        End Property
    End Class
End Namespace
