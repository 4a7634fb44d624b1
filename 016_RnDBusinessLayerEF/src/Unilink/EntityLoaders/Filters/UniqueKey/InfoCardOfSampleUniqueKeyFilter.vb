' Gives the shared string-plus-decimal base the names it needs to restrict an RndvScIc load to one
' info card of a sample. The InfoCardHeaderDTO property names act as keys into the property
' filters, and the RndvScIc names are the columns handed to the entity loader. Each name is
' recomputed through Utils.GetLocalizedPropertyName on every access, since nothing is cached.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvScIc"></see>
    ''' </summary>
    Friend Class InfoCardOfSampleUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvScIc)

        Public Sub New(aPropertyField As Dictionary(Of String, String))
            MyBase.New(aPropertyField)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoCardHeaderDTO, String)(Function(x) x.ShortDescription)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodePropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of InfoCardHeaderDTO, Decimal?)(Function(x) x.InfoCardNodeNumber)
            End Get
        End Property

        Protected Overrides ReadOnly Property NodeColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvScIc, Decimal)(Function(x) x.ICNODE)
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RndvScIc, String)(Function(x) x.IC_SHORT_DESC)
            End Get
        End Property

        ''' <summary>
        ''' Used only in the BusinessException message the base throws when either key is missing
        ''' from the property filters.
        ''' </summary>
        Protected Overrides ReadOnly Property ObjectName As String
            Get
                Return "InfoCard"
            End Get
        End Property

    End Class

End Namespace
