' Restricts a RequestRecord load to one request through the single-key base. The value stored
' under the RequestFullDTO ShortDescription name is passed, unparsed, as a string parameter for
' the RQ_VALUE column. Both names are recomputed on each access.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RequestRecord"></see>
    ''' </summary>
    Friend Class RequestUniqueKeyFilter
        Inherits GeneralDecimalUniqueKeyFilter(Of RequestRecord)

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RequestFullDTO, String)(Function(x) x.ShortDescription)
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return Utils.GetLocalizedPropertyName(Of RequestRecord, String)(Function(x) x.RQ_VALUE)
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                ' Appears only in the BusinessException the base throws when the key is absent or
                ' the dictionary is Nothing.
                Return "Request"
            End Get
        End Property

    End Class

End Namespace
