' Restricts a SampleSequenceRecord load to one sample through the single-key base. It uses the
' SampleFullDTO CodeMask name as the filter-dictionary key and SC_VALUE as the column. Both names
' are resolved once in the constructor, and Apply passes the matched value to
' HandleStringParameter as is, without numeric parsing.
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Unilink.EntityLoaders.Filters.UniqueKey
    ''' <summary>
    ''' Filters <see cref="SampleSequenceRecord"></see>
    ''' </summary>
    Friend Class SampleUniqueKeyFilter
        Inherits GeneralDecimalUniqueKeyFilter(Of SampleSequenceRecord)

        Private ReadOnly _mUniqueKeyPropertyName As String
        Private ReadOnly _mUniqueKeyColumnName As String

        Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
            ' The key is the CodeMask property name, so a filter supplied under the
            ' ShortDescription name that the other filters here use leaves IsAvailable False.
            _mUniqueKeyPropertyName = Utils.GetLocalizedPropertyName(Of SampleFullDTO, String)(Function(x) x.CodeMask)
            _mUniqueKeyColumnName = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.SC_VALUE)
        End Sub

        Protected Overrides ReadOnly Property UniqueKeyPropertyName As String
            Get
                Return _mUniqueKeyPropertyName
            End Get
        End Property

        Protected Overrides ReadOnly Property UniqueKeyColumnName As String
            Get
                Return _mUniqueKeyColumnName
            End Get
        End Property

        Protected Overrides ReadOnly Property ObjectName As String
            Get
                Return "Sample"
            End Get
        End Property

    End Class

End Namespace
