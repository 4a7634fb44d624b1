' Does the same as the request filter, but for RndvScIi info-field columns. Each localized
' InfoFieldDTO property name maps to an action that forwards the string criterion to the entity
' loader. Short description and display title are passed on as text. Node number and version are
' parsed to decimals first. The shared table is exposed through the FilterExpressions override.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF
Namespace Unilink.EntityLoaders.Filters.Property
Friend Class InfoFieldOfSamplePropertyFilter
    Inherits GeneralFilterHandlerBase(Of RndvScIi)

    ''' <summary>
    ''' Same keys as the request filter. The columns belong to RndvScIi.
    ''' </summary>
    Private Shared ReadOnly _sFilterExpressions As New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) From {
         {
            Global.RnD.Common.Utils.GetLocalizedPropertyName(Of InfoFieldDTO, String)(Function(aValue As InfoFieldDTO) aValue.ShortDescription),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
                ' Keys come from InfoFieldDTO rather than RndvScIi, so callers can use one set of
                ' criterion names for both sample and request filters.
                aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, String)(Function(y) y.II_SHORT_DESC), aValue)
            End Sub
         },
         {
            Global.RnD.Common.Utils.GetLocalizedPropertyName(Of InfoFieldDTO, Decimal?)(Function(aValue As InfoFieldDTO) aValue.InfoFieldNodeNumber),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
                ' The key reads the node number as Decimal? while the column selector uses
                ' Decimal. Only the resolved name reaches HandleDecimalParameter, so the two types
                ' need not agree.
                aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal)(Function(y) y.IINODE), Decimal.Parse(aValue))
            End Sub
         },
         {
            Utils.GetLocalizedPropertyName(Of InfoFieldDTO, String)(Function(aValue As InfoFieldDTO) aValue.DisplayTitle),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
               aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, String)(Function(y) y.DSP_TITLE), aValue)
            End Sub
         },
         {
            Utils.GetLocalizedPropertyName(Of InfoFieldDTO, Decimal?)(Function(aValue As InfoFieldDTO) aValue.ObjectVersion),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
               ' The version arrives as text and is parsed with the current culture, so "1.5"
               ' depends on the decimal separator in effect, and an empty string throws.
               aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvScIi, Decimal?)(Function(y) y.IE_VERSION), Decimal.Parse(aValue))
            End Sub
         }
            }

    ''' <summary>
    ''' Each call returns the same shared instance, so a change made through it affects every filter
    ''' of this type.
    ''' </summary>
    Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
        Get
            Return _sFilterExpressions
        End Get
    End Property

End Class
End Namespace
