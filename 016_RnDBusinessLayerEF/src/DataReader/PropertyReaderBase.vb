Imports System.Data.Common
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.DataReader.Attributes
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.DataReader.EntityQueryFilters
Imports RnD.Common
Imports RnD.BusinessLayer.EF.DataReader.Extensions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports System.Runtime.CompilerServices

Namespace DataReader
    ''' <summary>
    ''' General version
    ''' </summary>
    ''' <typeparam name="TKeys">Business Objects' Keys e.g. CompanyKeys</typeparam>
    ''' <typeparam name="TData">Business Objects' Data e.g. CompanyData</typeparam>
    ''' <typeparam name="TEntity">BO-related Entity e.g. Company</typeparam>
    Partial Friend MustInherit Class PropertyReaderBase(Of TKeys, TData As DataPropertiesBase(Of TKeys), TEntity As {Class, IEntity})
        Inherits SessionObject


        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
            ' The entity set name is the name of the context property picked by
            ' MainEntitySelectorExpression. It is computed once, during construction.
            mEntitySetName = Utils.GetPropertyName(Of RnDConnection, DbSet(Of TEntity))(
                MainEntitySelectorExpression)
        End Sub


        ''' <summary>
        ''' Entity Set name of main Entity.
        ''' </summary>
        Friend ReadOnly Property EntitySetName() As String
            Get
                Return mEntitySetName
            End Get
        End Property

        ''' <summary>
        ''' Returns specified properties for each objects with given keys.
        ''' </summary>
        ''' <param name="aIdSets">Central data keys</param>
        ''' <param name="aEntityProperties">List of properties</param>
        Friend Overridable Function ReadProperties(ByVal aIdSets As IEnumerable(Of TKeys), ByVal aEntityProperties As List(Of String)) _
            As List(Of TData)
            Dim lEntityQueryBuilder As EntityQueryBuilder = PrepareQueryBuilder(aIdSets, aEntityProperties)
            CustomizeEntityQuerySettings(lEntityQueryBuilder)

            Return ReadProperties(lEntityQueryBuilder)
        End Function

        ''' <summary>
        ''' Returns specified properties for each objects with given keys.
        ''' </summary>
        ''' <param name="aIdSets">Central data keys</param>
        ''' <param name="aEntityProperties">Filtered list of properties per bo name</param>
        Friend Overridable Function ReadProperties(ByVal aIdSets As IEnumerable(Of TKeys), ByVal aEntityProperties As Dictionary(Of String, List(Of String)),
            Optional ByVal aAdditionalFilterValues As Dictionary(Of String, IEnumerable(Of Decimal)) = Nothing) As List(Of TData)
            Dim lEntityQueryBuilder As EntityQueryBuilder = PrepareQueryBuilder(aIdSets, aEntityProperties)
            ' Settings are applied before ExtendQueryBuilder, so an override there sees the filter
            ' that was already built.
            CustomizeEntityQuerySettings(lEntityQueryBuilder, aAdditionalFilterValues)
            ExtendQueryBuilder(lEntityQueryBuilder)
            Return ReadProperties(lEntityQueryBuilder)
        End Function

        Protected Overridable Sub ExtendQueryBuilder(ByVal lEntityQueryBuilder As EntityQueryBuilder)
        End Sub

        ''' <summary>
        ''' The keys of the business object a data record belongs to, in a new TData.
        ''' </summary>
        Protected MustOverride Function ExtractEntityKeys(ByVal aDbDataRecord As DbDataRecord) As TData

        ''' <summary>
        ''' Puts the values of one key set into the dictionary, by key property name.
        ''' </summary>
        Protected MustOverride Sub SetKeyValuesInDictionary(ByVal aKeySet As Dictionary(Of String, Decimal), ByVal aIdSet As TKeys)

        ''' <summary>
        ''' The key properties of the main entity; they are the first columns of every record.
        ''' </summary>
        Protected MustOverride ReadOnly Property KeyProperties As String()

        ''' <summary>
        ''' The main entity set of the context.
        ''' </summary>
        Protected MustOverride ReadOnly Property MainEntitySelectorExpression As Linq.Expressions.Expression(Of Func(Of RnDConnection, DbSet(Of TEntity)))

        ''' <summary>
        ''' A query builder for the key sets that selects the given properties of the main entity.
        ''' </summary>
        Private Function PrepareQueryBuilder(ByVal aIdSets As IEnumerable(Of TKeys), ByVal aEntityProperties As List(Of String)) As EntityQueryBuilder
            Dim lEntityQueryBuilder As EntityQueryBuilder = CreateQueryBuilder(aIdSets)
            lEntityQueryBuilder.SelectProperties(aEntityProperties)
            Return lEntityQueryBuilder
        End Function

        ''' <summary>
        ''' A query builder for the key sets that selects the given properties of each entity set
        ''' (the dictionary's key).
        ''' </summary>
        Private Function PrepareQueryBuilder(ByVal aIdSets As IEnumerable(Of TKeys), ByVal aEntityProperties As Dictionary(Of String, List(Of String))) As EntityQueryBuilder
            Dim lEntityQueryBuilder As EntityQueryBuilder = CreateQueryBuilder(aIdSets)
            For Each lEntitySetProperties In aEntityProperties
                lEntityQueryBuilder.SelectProperties(lEntitySetProperties.Value, lEntitySetProperties.Key)
            Next
            Return lEntityQueryBuilder
        End Function

        ''' <summary>
        ''' Returns specified properties for each objects with given keys.
        ''' </summary>
        Private Function ReadProperties(ByVal aEntityQueryBuilder As EntityQueryBuilder) As List(Of TData)
            ' The parameter array is empty, so the query string has to carry every value itself.
            ' ToList runs the query here, within this call.
            Dim lResult As List(Of DbDataRecord) = CType(Session.Context, IObjectContextAdapter).ObjectContext.CreateQuery(Of DbDataRecord) _
                                                    (aEntityQueryBuilder.GetQueryString(), New ObjectParameter(-1) {}).ToList()
            Return ExtractResults(lResult)
        End Function

        ''' <summary>
        ''' Creates an EntityQueryBuilder instance and sets necessary settings.
        ''' </summary>
        ''' <param name="aIdSets">Business Object key values.</param>
        Private Function CreateQueryBuilder(ByVal aIdSets As IEnumerable(Of TKeys)) As EntityQueryBuilder
            Dim lEntityQueryBuilder As New EntityQueryBuilder(mEntitySetName, KeyProperties)

            Dim lKeyNameValues As New Dictionary(Of String, Decimal)
            ' The same dictionary instance is filled and passed for every key set.
            For Each aIdSet As TKeys In aIdSets
                SetKeyValuesInDictionary(lKeyNameValues, aIdSet)
                lEntityQueryBuilder.SelectByKeySet(lKeyNameValues)
            Next

            AddAdditionalEntitySets(lEntityQueryBuilder)

            Return lEntityQueryBuilder
        End Function

        Private Sub CustomizeEntityQuerySettings(ByVal aEntityQueryBuilder As EntityQueryBuilder,
            Optional ByVal aFilterValues As Dictionary(Of String, IEnumerable(Of Decimal)) = Nothing)

            Dim lCustomFilter As IEntityQueryFilter = GetCustomFilter()
            ' This is lazy, so aFilterValues is enumerated only in the branches that first check
            ' it is not Nothing. Each entry becomes an OR over its values on that property, and
            ' the entries are ANDed. For example, {"A": [1, 2], "B": [3]} gives (A = 1 OR A = 2)
            ' AND B = 3.
            Dim lAdditionalFilters As Func(Of IEnumerable(Of IEntityQueryFilter)) =
                Function() From xFilterValueSet In aFilterValues
                           Select CType(New OrCompositeFilter((From xFilterValue In xFilterValueSet.Value
                                                               Select New DecimalEqualityFilter(mEntitySetName, xFilterValueSet.Key, xFilterValue)).ToArray()),
                                        IEntityQueryFilter)
            ' With both filters present, the custom filter is ANDed with the per-property filters.
            ' Any Filter already set on the builder is replaced in every branch.
            If lCustomFilter IsNot Nothing AndAlso aFilterValues IsNot Nothing AndAlso aFilterValues.Any Then
                Dim lOtherFilters As List(Of IEntityQueryFilter) = lAdditionalFilters().ToList()
                lOtherFilters.Add(lCustomFilter)

                aEntityQueryBuilder.Filter = New AndCompositeFilter(lOtherFilters.ToArray())

            ElseIf lCustomFilter IsNot Nothing Then
                aEntityQueryBuilder.Filter = lCustomFilter

            ElseIf aFilterValues IsNot Nothing AndAlso aFilterValues.Any Then
                aEntityQueryBuilder.Filter = New AndCompositeFilter(lAdditionalFilters().ToArray())
            End If
        End Sub

        Protected Overridable Sub AddAdditionalEntitySets(ByVal aEntityQueryBuilder As EntityQueryBuilder)
        End Sub

        ''' <summary>
        ''' Derived class can override this to customize the entity query's data sources.
        ''' </summary>
        Protected Overridable Sub CustomizeEntityQuerySettings(ByVal aEntityQueryBuilder As EntityQueryBuilder)

        End Sub

        ''' <summary>
        ''' Nothing means no custom filter, and the query is then narrowed only by the filter
        ''' values.
        ''' </summary>
        Protected Overridable Function GetCustomFilter() As IEntityQueryFilter
            Return Nothing
        End Function

        Protected Overridable Function ExtractResults(ByVal aDbDataRecords As List(Of DbDataRecord)) As List(Of TData)
            Dim lKeyCount = KeyProperties.Count()
            Return aDbDataRecords.Select(Function(lDbDataRecord)
                                             Dim lData = ExtractEntityKeys(lDbDataRecord)

                                             ' Items is created only when ExtractEntityKeys leaves
                                             ' it as Nothing, so the Add calls below never hit a
                                             ' null dictionary.
                                             If lData.Items Is Nothing Then lData.Items = New Dictionary(Of String, Object)()

                                             ' The loop starts at the key count because the first
                                             ' KeyProperties.Count columns of each record are
                                             ' treated as the key columns read by
                                             ' ExtractEntityKeys; only the remaining columns
                                             ' become Items. Items.Add throws if a column name is
                                             ' already in Items.
                                             For i = lKeyCount To lDbDataRecord.FieldCount - 1
                                                 lData.Items.Add(lDbDataRecord.GetName(i), lDbDataRecord(i))
                                             Next
                                             Return lData
                                         End Function).ToList()
        End Function

        Protected Function GetId(ByVal aDbDataRecord As DbDataRecord, ByVal aName As String) As Decimal
            ' InvariantCulture makes the conversion independent of the current thread culture.
            Return Convert.ToDecimal(aDbDataRecord(aName), Globalization.CultureInfo.InvariantCulture)
        End Function

#Region "Fields"

        ' Main Entity Set name of current query
        Private ReadOnly mEntitySetName As String

        ''' <summary>
        ''' The key properties, set by the derived class on first use of KeyProperties.
        ''' </summary>
        Protected mKeyProperties As String()

#End Region
    End Class
End Namespace
