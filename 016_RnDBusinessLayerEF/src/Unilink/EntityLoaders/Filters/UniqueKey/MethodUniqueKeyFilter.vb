' Restricts an RndvScMe load to one method by mapping MethodFullDTO property names, used as keys
' into the property filters, to RndvScMe column names for the shared string-plus-decimal base. The
' four names are resolved once in the constructor and cached in read-only fields. When both the
' ShortDescription and MethodNode keys are present, the base's Apply sends the short description
' as a string parameter for ME_SHORT_DESC and the parsed node as a decimal parameter for MENODE.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filtes <see cref="RndvScMe"></see>
    ''' </summary>
    Friend Class MethodUniqueKeyFilter
        Inherits GeneralStringDecimalUniqueKeyFilterBase(Of RndvScMe)

        Private ReadOnly _mUniqueKeyPropertyName As String
        Private ReadOnly _mNodePropertyName As String
        Private ReadOnly _mUniqueKeyColumnName As String
        Private ReadOnly _mNodeColumnName As String

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
            ' The fields are assigned only after the base constructor has stored the dictionary,
            ' and the base reads none of them during construction.
            _mUniqueKeyPropertyName = Utils.GetLocalizedPropertyName(Of MethodFullDTO, String)(Function(x) x.ShortDescription)
            _mNodePropertyName = Utils.GetLocalizedPropertyName(Of MethodFullDTO, Decimal?)(Function(x) x.MethodNode)
            _mUniqueKeyColumnName = Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.ME_SHORT_DESC)
            _mNodeColumnName = Utils.GetLocalizedPropertyName(Of RndvScMe, Decimal)(Function(x) x.MENODE)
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
                Return "Method"
            End Get
        End Property

    End Class

End Namespace
