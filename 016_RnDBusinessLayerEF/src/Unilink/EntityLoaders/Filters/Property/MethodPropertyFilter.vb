' Translates filters on the method header DTO into parameters on the RndvScMe entity's columns. A
' static dictionary maps each of four DTO properties to an action on the loader: the short
' description, the node, the description and the version. The text properties go through
' HandleStringParameter unchanged, and the numeric ones are parsed and go through
' HandleDecimalParameter. The base filter handler reads the table through the FilterExpressions
' override.
Imports RnD.Common
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Unilink.EntityLoaders.Filters.Property
    Friend Class MethodPropertyFilter
        Inherits GeneralFilterHandlerBase(Of RndvScMe)

        ''' <summary>
        ''' Each key is the name GetLocalizedPropertyName returns for a DTO property, while the
        ''' action targets the entity column, so the two names can differ. For example, MethodNode
        ''' feeds MENODE and Version feeds MT_VERSION. Decimal.Parse uses the current culture, so
        ''' "1.5" reads as 1.5 only where the period is the decimal separator.
        ''' </summary>
        Private Shared ReadOnly _sFilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) = New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))() from {
                {Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, String)(Function(aValue As MethodHeaderDTO) aValue.ShortDescription), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(aInnerValue As RndvScMe) aInnerValue.ME_SHORT_DESC), aValue)},
                {Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, Decimal?)(Function(aValue As MethodHeaderDTO) aValue.MethodNode), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(aInnerValue As RndvScMe) aInnerValue.MENODE), Decimal.Parse(aValue))},
                {Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, String)(Function(aValue As MethodHeaderDTO) aValue.Description), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(aInnerValue As RndvScMe) aInnerValue.DESCRIPTION), aValue)},
                {Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, Decimal?)(Function(aValue As MethodHeaderDTO) aValue.Version), _
                Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String) _
                    aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal?)(Function(aInnerValue As RndvScMe) aInnerValue.MT_VERSION), Decimal.Parse(aValue))}
                }

        ''' <summary>
        ''' Mapping только для свойств сущности, которые не добавляются автоматически в список разрешённых,
        ''' остальные свойства вычисляются автоматически
        ''' </summary>
        Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
            Get
                ' The table is shared and read-only as a reference, so every caller sees one
                ' dictionary that is never rebuilt.
                Return _sFilterExpressions
            End Get
        End Property
    End Class
End Namespace
