' Maps the filterable properties of the method cell header DTO onto columns of the RndvScMeCell
' entity. A shared dictionary pairs each DTO property name with an action. That action passes the
' raw filter text to the loader's string or decimal handler for the matching entity column. The
' FilterExpressions override hands this dictionary to the base handler.
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
    Friend Class MethodCellPropertyFilter
        Inherits GeneralFilterHandlerBase(Of RndvScMeCell)

        ''' <summary>
        ''' The dictionary is built once, in the type's shared initializer. A duplicate key would
        ''' make it throw and leave the type unusable. Only the CellNode entry converts its text:
        ''' Decimal.Parse turns "12" into 12 and throws FormatException on text such as "abc" before
        ''' the loader is called.
        ''' </summary>
        Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))() from {
                {Utils.GetLocalizedPropertyName(Of MethodCellHeaderDTO, String)(Function(aValue As MethodCellHeaderDTO) aValue.Cell), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(aInnerValue As RndvScMeCell) aInnerValue.CELL_SHORT_DESC), aValue)},
                {Utils.GetLocalizedPropertyName(Of MethodCellHeaderDTO, Decimal?)(Function(aValue As MethodCellHeaderDTO) aValue.CellNode), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(aInnerValue As RndvScMeCell) aInnerValue.CELLNODE), Decimal.Parse(aValue))},
                {Utils.GetLocalizedPropertyName(Of MethodCellHeaderDTO, String)(Function(aValue As MethodCellHeaderDTO) aValue.DisplayTitle), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(aInnerValue As RndvScMeCell) aInnerValue.DSP_TITLE), aValue)}
                }

        ''' <summary>
        ''' Mapping только для свойств сущности, которые не добавляются автоматически в список разрешённых,
        ''' остальные свойства вычисляются автоматически
        ''' </summary>
        Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            Get
                ' Every call returns the same shared instance, so a change to its contents reaches
                ' every instance of this filter.
                Return _sFilterExpressions
            End Get
        End Property
    End Class
End Namespace
