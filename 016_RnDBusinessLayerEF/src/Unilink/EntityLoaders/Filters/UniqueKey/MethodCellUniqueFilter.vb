' Restricts an RndvScMeCell load to one method cell by supplying the names the shared
' string-plus-decimal base needs. All four names are resolved once in the constructor and kept in
' read-only fields, so the overridden properties only return them. The base reads the Cell value
' as the short-description string and parses the CellNode value with Decimal.Parse before handing
' both to the entity loader.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="RndvScMeCell"></see>
    ''' </summary>
    Friend Class MethodCellUniqueFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvScMeCell)
        Private ReadOnly _mUniqueKeyPropertyName As String
        Private ReadOnly _mNodePropertyName As String
        Private ReadOnly _mUniqueKeyColumnName As String
        Private ReadOnly _mNodeColumnName As String

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
            ' These fields are filled after MyBase.New returns. The base constructor only stores
            ' the dictionary and reads none of the overridden properties.
            _mUniqueKeyPropertyName = Utils.GetLocalizedPropertyName(Of MethodCellHeaderDTO, String)(Function(x) x.Cell)
            _mNodePropertyName = Utils.GetLocalizedPropertyName(Of MethodCellHeaderDTO, Decimal?)(Function(x) x.CellNode)
            _mUniqueKeyColumnName = Utils.GetLocalizedPropertyName(Of RndvScMeCell, String)(Function(x) x.CELL_SHORT_DESC)
            ' The type argument is Decimal? to match CELLNODE, while the base still passes a plain
            ' Decimal from Decimal.Parse for this column.
            _mNodeColumnName = Utils.GetLocalizedPropertyName(Of RndvScMeCell, Decimal?)(Function(x) x.CELLNODE)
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
                Return "MethodCell"
            End Get
        End Property

    End Class

End Namespace
