Namespace Unilink.EntityLoaders.Filters.UniqueKey

    ''' <summary>
    ''' general class for filtering entites with a string unique key and decimal node
    ''' </summary>
    ''' <typeparam name="T">entity type</typeparam>
    Friend MustInherit Class GeneralStringDecimalUniqueKeyFilterBase(Of T As {Class, Global.RnD.Common.IEntity})
        Inherits UniqueKeyFilterBase(Of T)

        ''' <summary>
        ''' name of property of unique key in the dto
        ''' </summary>
        Protected MustOverride ReadOnly Property UniqueKeyPropertyName As String

        ''' <summary>
        ''' name of property of node in the dto
        ''' </summary>
        Protected MustOverride ReadOnly Property NodePropertyName As String

        ''' <summary>
        ''' name of the column of node in the entity
        ''' </summary>
        Protected MustOverride ReadOnly Property NodeColumnName As String

        ''' <summary>
        ''' name of the column of unique key in the entity
        ''' </summary>
        Protected MustOverride ReadOnly Property UniqueKeyColumnName As String

        ''' <summary>
        ''' name of the object e.g. Sample/Method etc.
        ''' </summary>
        Protected MustOverride ReadOnly Property ObjectName As String

        ''' <summary>
        ''' Subclasses that cache their names set them only after this call returns, so nothing here
        ''' may read the name properties.
        ''' </summary>
        Public Sub New(aPropertyFilters As Dictionary(Of String, String))
            MyBase.New(aPropertyFilters)
        End Sub

        ''' <summary>
        ''' Adds two conditions to the load: the short description as a string and the node as a
        ''' decimal. A missing entry throws BusinessException, e.g. "Method unique key A,B cannot be
        ''' applied because it is not specified." when A and B are the property names.
        ''' </summary>
        Friend Overrides Sub Apply(aEntityLoader As EntityLoaderBase(Of T))
            If IsAvailable Then
                Dim lUniqueKey = PropertyFilters(UniqueKeyPropertyName)
                aEntityLoader.HandleStringParameter(UniqueKeyColumnName, lUniqueKey)

                Dim lNode = PropertyFilters(NodePropertyName)
                ' Decimal.Parse uses the current culture. Nothing throws ArgumentNullException,
                ' empty or non-numeric text throws FormatException, and too large a value throws
                ' OverflowException, not BusinessException. By then the string condition has
                ' already been handed to the loader.
                aEntityLoader.HandleDecimalParameter(NodeColumnName, Decimal.Parse(lNode))
            Else
                Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format("{0} unique key {1},{2} cannot be applied because it is not specified.", ObjectName, UniqueKeyPropertyName, NodePropertyName))
            End If
        End Sub

        Public Overrides ReadOnly Property IsAvailable As Boolean
            Get
                ' False when no dictionary was given. Both entries must be present, but their
                ' values are not checked here.
                Return PropertyFilters IsNot Nothing AndAlso PropertyFilters.ContainsKey(UniqueKeyPropertyName) AndAlso PropertyFilters.ContainsKey(NodePropertyName)
            End Get
        End Property

    End Class

End Namespace
