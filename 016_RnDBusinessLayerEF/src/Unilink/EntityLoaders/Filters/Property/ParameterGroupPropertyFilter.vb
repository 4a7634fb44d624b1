' Lets callers filter parameter groups by their header DTO property names by translating those
' names into RndvScPg column parameters on an entity loader. The shared mapping holds two text
' properties and two numeric ones. The text entries pass the filter value straight to
' HandleStringParameter. The numeric entries first convert it with Decimal.Parse and then call
' HandleDecimalParameter. FilterExpressions returns this mapping to GeneralFilterHandlerBase.
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
    Friend Class ParameterGroupPropertyFilter
        Inherits GeneralFilterHandlerBase(Of RndvScPg)

        ''' <summary>
        ''' The key and the target column are resolved separately. For instance, ParameterGroupNode
        ''' becomes a parameter on PGNODE, and ParameterProfileVersion becomes one on PP_VERSION. A
        ''' node or version value that is empty or non-numeric makes Decimal.Parse throw inside the
        ''' action, so no parameter is added for that filter.
        ''' </summary>
        Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))() from {
                {Utils.GetLocalizedPropertyName(Of ParameterGroupHeaderDTO, String)(Function(aValue As ParameterGroupHeaderDTO) aValue.ShortDescription), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScPg,String)(Function(aInnerValue As RndvScPg) aInnerValue.PG_SHORT_DESC), aValue)},
                {Utils.GetLocalizedPropertyName(Of ParameterGroupHeaderDTO, Decimal?)(Function(aValue As ParameterGroupHeaderDTO) aValue.ParameterGroupNode), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPg,Decimal)(Function(aInnerValue As RndvScPg) aInnerValue.PGNODE), Decimal.Parse(aValue))},
                {Utils.GetLocalizedPropertyName(Of ParameterGroupHeaderDTO, String)(Function(aValue As ParameterGroupHeaderDTO) aValue.Description), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScPg, String)(Function(aInnerValue As RndvScPg) aInnerValue.DESCRIPTION), aValue)},
                {Utils.GetLocalizedPropertyName(Of ParameterGroupHeaderDTO, Decimal?)(Function(aValue As ParameterGroupHeaderDTO) aValue.ParameterProfileVersion), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScPg, Decimal?)(Function(aInnerValue As RndvScPg) aInnerValue.PP_VERSION), Decimal.Parse(aValue))}
                }

        ''' <summary>
        ''' Mapping только для свойств сущности, которые не добавляются автоматически в список разрешённых,
        ''' остальные свойства вычисляются автоматически
        ''' </summary>
        Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            Get
                ' The override returns the static table rather than a copy, so all instances of
                ' this filter share the same entries.
                Return _sFilterExpressions
            End Get
        End Property
    End Class
End Namespace
