' Reads child id/value pairs, such as attribute values, for a set of parent keys and folds them
' into one data item per parent. Callers pass key sets to the single-argument ReadProperties,
' which asks the base reader for the fixed Properties list. GetCustomFilter narrows the query to
' ChildEntityIds when that list has entries. ExtractResults groups the returned records with the
' subclass's GetDataItemSelector and fills each item's Items map from the two columns after the
' keys. Subclasses supply the id and value property names, the grouping selector and key
' extraction.
Imports System.Data.Common
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.DataReader.EntityQueryFilters
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common
Imports RnD.Model.EF


Namespace DataReader
    Friend MustInherit Class ChildEntityReaderBase(Of TKeys, TData As DataPropertiesBase(Of TKeys), TEntity As {Class, IEntity})
        Inherits PropertyReaderBase(Of TKeys, TData, TEntity)

#Region "Members"
        ''' <summary>
        ''' Optional child ids to restrict the read to; Nothing or an empty list means every child
        ''' of the requested parents is read.
        ''' </summary>
        Private _ChildEntityIds As List(Of Decimal)
        ''' <summary>
        ''' The properties read, set on first use of Properties.
        ''' </summary>
        Protected mProperties As List(Of String)
#End Region

        ''' <summary>
        ''' The property holding the child's id (e.g. the attribute id); the column after the keys.
        ''' </summary>
        Protected MustOverride ReadOnly Property ChildEntityIdProperty As String

        ''' <summary>
        ''' The property holding the child's value; the column after the child's id.
        ''' </summary>
        Protected MustOverride ReadOnly Property ChildEntityValueProperty As String

        ''' <summary>
        ''' Finds the data item of the business object a data record belongs to.
        ''' </summary>
        Protected MustOverride Function GetDataItemSelector(aDbDataRecord As DbDataRecord) As Func(Of TData, Boolean)

#Region "Properties"

        ''' <summary>
        ''' Built once and cached in mProperties. The id comes before the value because
        ''' ExtractResults reads the id at index KeyProperties.Count and the value at the next
        ''' index; overrides that add columns keep this order.
        ''' </summary>
        Protected Overridable ReadOnly Property Properties() As List(Of String)
            Get
                If mProperties Is Nothing Then
                    mProperties = New List(Of String) From {ChildEntityIdProperty, ChildEntityValueProperty}
                End If

                Return mProperties
            End Get
        End Property

#End Region

#Region "Constructors"

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Business methods"

        Friend Property ChildEntityIds() As List(Of Decimal)
            Get
                Return _ChildEntityIds
            End Get
            Set(value As List(Of Decimal))
                _ChildEntityIds = value
            End Set
        End Property

        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Friend Overloads Function ReadProperties(aIdSets As IEnumerable(Of TKeys)) As List(Of TData)
            ' Calls through MyBase, so the base implementation runs rather than the throwing
            ' override below, and the caller cannot choose the columns.
            Return MyBase.ReadProperties(aIdSets, Properties)
        End Function

        ''' <summary>
        ''' Blocked so callers cannot request columns other than Properties, which ExtractResults
        ''' reads by position.
        ''' </summary>
        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Friend Overrides Function ReadProperties(aIdSets As IEnumerable(Of TKeys), aEntityProperties As List(Of String)) As List(Of TData)
            Throw New BusinessException("In case of reading Attribute values this overload should not be used. You cannot specify properties to be read.")
        End Function

        ''' <summary>
        ''' Blocked for the same reason as the list overload.
        ''' </summary>
        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Friend Overrides Function ReadProperties(aIdSets As IEnumerable(Of TKeys), aEntityProperties As Dictionary(Of String, List(Of String)), Optional aAdditionalFilterValues As Dictionary(Of String, IEnumerable(Of Decimal)) = Nothing) As List(Of TData)
            Throw New BusinessException("In case of reading Attribute values this overload should not be used. You cannot specify properties to be read.")
        End Function

        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Protected Overrides Function GetCustomFilter() As IEntityQueryFilter
            ' Builds one equality filter per child id and ORs them, e.g. ids 10 and 11 give id =
            ' 10 OR id = 11; returning Nothing adds no restriction.
            If ChildEntityIds IsNot Nothing AndAlso ChildEntityIds.Any Then
                Return New OrCompositeFilter(ChildEntityIds.Select(Function(x) New DecimalEqualityFilter(EntitySetName, ChildEntityIdProperty, x)).ToArray)
            Else
                Return Nothing
            End If
        End Function

        <MethodBoundaryAspect.Fody.Attributes.DebugLogger>
        Protected Overrides Function ExtractResults(aDbDataRecords As List(Of DbDataRecord)) As List(Of TData)
            Dim lResult As New List(Of TData)
            Dim lKeyPropertiesCount As Integer = KeyProperties.Count
            ' With three key properties, the child id sits at index 3 and the value at index 4.
            Dim lValueColumnIndex = lKeyPropertiesCount + 1

            For Each lDbDataRecord In aDbDataRecords
                ' Records for one parent may arrive apart, so each record searches the items built
                ' so far; the first matching record creates the item through ExtractEntityKeys and
                ' later ones reuse it.
                Dim lDataSelector = GetDataItemSelector(lDbDataRecord)
                Dim lDataItem As TData
                If lResult.Any(lDataSelector) Then
                    lDataItem = lResult.First(lDataSelector)
                Else
                    lDataItem = ExtractEntityKeys(lDbDataRecord)
                    lResult.Add(lDataItem)
                End If

                ' A fresh item can have Items as Nothing, so the map is created before the first
                ' add.
                If lDataItem.Items Is Nothing Then
                    lDataItem.Items = New Dictionary(Of String, Object)
                End If

                ' The column after the keys is read as Decimal, and its ToString text becomes the
                ' map key.
                Dim lParentId As Decimal = lDbDataRecord.GetDecimal(lKeyPropertiesCount)
                Dim lKey = lParentId.ToString
                ' When two records give the same id for one item, the first value is kept and
                ' later ones are dropped.
                If Not lDataItem.Items.ContainsKey(lKey) Then
                    lDataItem.Items.Add(lKey, lDbDataRecord(lValueColumnIndex))
                End If
            Next

            Return lResult
        End Function

#End Region
    End Class
End Namespace
