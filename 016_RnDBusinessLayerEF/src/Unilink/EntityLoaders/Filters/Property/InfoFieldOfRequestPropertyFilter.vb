' Turns filter criteria named after InfoFieldDTO properties into filters on RndvRqIi columns. A
' shared table maps each localized DTO property name to an action. The action passes the raw
' string value to the entity loader as a string or decimal parameter on the matching column. The
' table is exposed through the FilterExpressions override of GeneralFilterHandlerBase.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF
Namespace Unilink.EntityLoaders.Filters.Property
Friend Class InfoFieldOfRequestPropertyFilter
    Inherits GeneralFilterHandlerBase(Of RndvRqIi)

    ''' <summary>
    ''' Built once, on first use of the type, and shared by every instance. A duplicate key would
    ''' make the From initializer throw during type initialization.
    ''' </summary>
    Private Shared ReadOnly _sFilterExpressions As New Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String)) From {
         {
            Global.RnD.Common.Utils.GetLocalizedPropertyName(Of InfoFieldDTO, String)(Function(aValue As InfoFieldDTO) aValue.ShortDescription),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
                ' The text is forwarded unchanged, and HandleStringParameter alone decides how it
                ' is matched.
                aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, String)(Function(y) y.II_SHORT_DESC), aValue)
            End Sub
         },
         {
            Global.RnD.Common.Utils.GetLocalizedPropertyName(Of InfoFieldDTO, Decimal?)(Function(aValue As InfoFieldDTO) aValue.InfoFieldNodeNumber),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
                ' Decimal.Parse uses the current culture and throws on null or non-numeric text,
                ' so "12" becomes 12D, while "abc" fails before the loader is reached.
                aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal)(Function(y) y.IINODE), Decimal.Parse(aValue))
            End Sub
         },
         {
            Utils.GetLocalizedPropertyName(Of InfoFieldDTO, String)(Function(aValue As InfoFieldDTO) aValue.DisplayTitle),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
               aEntityLoader.HandleStringParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, String)(Function(y) y.DSP_TITLE), aValue)
            End Sub
         },
         {
            Utils.GetLocalizedPropertyName(Of InfoFieldDTO, Decimal?)(Function(aValue As InfoFieldDTO) aValue.ObjectVersion),
            Sub(aEntityLoader As IEntityLoaderWithLoaders, aValue As String)
               aEntityLoader.HandleDecimalParameter(Utils.GetLocalizedPropertyName(Of RndvRqIi, Decimal?)(Function(y) y.IE_VERSION), Decimal.Parse(aValue))
            End Sub
         }
            }

    Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Action(Of IEntityLoaderWithLoaders, String))
        Get
            ' Every call returns the same shared dictionary instance.
            Return _sFilterExpressions
        End Get
    End Property

End Class
End Namespace
