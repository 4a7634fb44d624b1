' Restricts an RndvScPg load to one parameter group for the shared string-plus-decimal base. It
' names the ParameterGroupFullDTO keys to read from the property filters and the RndvScPg columns
' to filter on. The names are resolved once in the constructor, so repeated IsAvailable and Apply
' calls reuse the cached strings.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvScPg"></see>
    ''' </summary>
    Friend Class ParameterGroupUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvScPg)

        Private ReadOnly _mUniqueKeyPropertyName As String
        Private ReadOnly _mNodePropertyName As String
        Private ReadOnly _mUniqueKeyColumnName As String
        Private ReadOnly _mNodeColumnName As String

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
            _mUniqueKeyPropertyName = Utils.GetLocalizedPropertyName(Of ParameterGroupFullDTO, String)(Function(x) x.ShortDescription)
            ' For example, with filters holding "PG1" under the ShortDescription key and "4" under
            ' this key, Apply sends "PG1" for PG_SHORT_DESC and 4 for PGNODE. Removing either
            ' entry makes IsAvailable False and makes Apply throw.
            _mNodePropertyName = Utils.GetLocalizedPropertyName(Of ParameterGroupFullDTO, Decimal?)(Function(x) x.ParameterGroupNode)
            _mUniqueKeyColumnName = Utils.GetLocalizedPropertyName(Of RndvScPg, String)(Function(x) x.PG_SHORT_DESC)
            _mNodeColumnName = Utils.GetLocalizedPropertyName(Of RndvScPg, Decimal)(Function(x) x.PGNODE)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return _mUniqueKeyPropertyName
            End Get
        End Property

        Protected Overrides ReadOnly Property NodePropertyName As String
            Get
                Return _mNodePropertyName
            End Get
        End Property

        Protected Overrides ReadOnly Property NodeColumnName As String
            Get
                Return _mNodeColumnName
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return _mUniqueKeyColumnName
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                ' Appears only in the BusinessException text.
                Return "ParameterGroup"
            End Get
        End Property

    End Class

End Namespace
