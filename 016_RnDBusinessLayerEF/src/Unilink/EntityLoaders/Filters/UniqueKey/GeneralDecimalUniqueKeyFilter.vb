Namespace Unilink.EntityLoaders.Filters.UniqueKey

    ''' <summary>
    ''' general class for filtering entites with a decimal unique key 
    ''' </summary>
    ''' <typeparam name="T">entity type</typeparam>
    Friend MustInherit Class GeneralDecimalUniqueKeyFilter(Of T As {Class, Global.RnD.Common.IEntity})
        Inherits UniqueKeyFilterBase(Of T)

        ''' <summary>
        ''' name of property of unique key in the dto
        ''' </summary>
        Protected MustOverride ReadOnly Property UniqueKeyPropertyName As String

        ''' <summary>
        ''' name of the column of unique key in the entity
        ''' </summary>
        Protected MustOverride ReadOnly Property UniqueKeyColumnName As String

        ''' <summary>
        ''' name of the object e.g. Sample/Method etc.
        ''' </summary>
        Protected MustOverride ReadOnly Property ObjectName As String

        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
        End Sub

        ''' <summary>
        ''' Adds a single string condition. The value is passed unparsed, so no parse exception can
        ''' arise here. A missing entry gives e.g. "Sample unique key X cannot be applied because it
        ''' is not specified."
        ''' </summary>
        Friend Overrides Sub Apply(aEntityLoader As EntityLoaderBase(Of T))
            If IsAvailable Then
                Dim lUniqueKey = PropertyFilters(UniqueKeyPropertyName)
                aEntityLoader.HandleStringParameter(UniqueKeyColumnName, lUniqueKey)
            Else
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format("{0} unique key {1} cannot be applied because it is not specified.", ObjectName, UniqueKeyPropertyName))
            End If
        End Sub

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' False for a Nothing dictionary. An entry whose value is empty or Nothing still
                ' counts as available.
                Return PropertyFilters IsNot Nothing AndAlso PropertyFilters.ContainsKey(UniqueKeyPropertyName)
            End Get
        End Property

    End Class

End Namespace
