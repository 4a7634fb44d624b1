' Reads method-cell rows, each identified by an eight-part composite key, through a shared
' property-reader base, and can narrow the result to chosen cell descriptions. The base drives the
' query, and this class supplies the key columns, the main entity set, two joined sets and a key
' exclusion through its overrides. Key column names come from member selectors on the entity
' types, so the same names connect the record reader, the key dictionary and the join maps.
' ExtractEntityKeys and SetKeyValuesInDictionary move the same eight keys in opposite directions
' and must stay in step.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Model.EF

Namespace DataReader
''' <summary>
''' The generic arguments bind the key type, the result type and the entity whose columns are read.
''' </summary>
Friend Class MethodCellPropertyReader
  Inherits PropertyReaderBase(Of MethodCellKeys, MethodCellProperties, RndvScMeCell)

  ''' <summary>
  ''' The session goes straight to the base, and this constructor sets no state of its own.
  ''' </summary>
  Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>
  ''' Builds a result that holds only the key part, reading each of the eight key members from the
  ''' record by column name through GetId.
  ''' </summary>
  Protected Overrides Function ExtractEntityKeys(aDbDataRecord As DbDataRecord) As MethodCellProperties
    Dim lProperties As New MethodCellProperties

    ' Keys must exist before the assignments below, because they write through lProperties.Keys.
    lProperties.Keys = New MethodCellKeys
    lProperties.Keys.SampleId = GetId(aDbDataRecord, mCellSampleIdProperty)
    lProperties.Keys.ParameterGroupId = GetId(aDbDataRecord, mCellParameterGroupIdProperty)
    lProperties.Keys.ParameterGroupNode = GetId(aDbDataRecord, mCellParameterGroupNodeProperty)
    lProperties.Keys.ParameterId = GetId(aDbDataRecord, mCellParameterIdProperty)
    lProperties.Keys.ParameterNode = GetId(aDbDataRecord, mCellParameterNodeProperty)
    lProperties.Keys.MethodId = GetId(aDbDataRecord, mCellMethodIdProperty)
    lProperties.Keys.MethodNode = GetId(aDbDataRecord, mCellMethodNodeProperty)
    lProperties.Keys.CellId = GetId(aDbDataRecord, mCellCellIdProperty)

    Return lProperties
  End Function

  ''' <summary>
  ''' Does the reverse of ExtractEntityKeys by writing each key under the same column name. The
  ''' indexer assigns rather than adds, so an existing entry is overwritten instead of raising a
  ''' duplicate-key error.
  ''' </summary>
  Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As MethodCellKeys)
    aKeySet(mCellSampleIdProperty) = aIdSet.SampleId
    aKeySet(mCellParameterGroupIdProperty) = aIdSet.ParameterGroupId
    aKeySet(mCellParameterGroupNodeProperty) = aIdSet.ParameterGroupNode
    aKeySet(mCellParameterIdProperty) = aIdSet.ParameterId
    aKeySet(mCellParameterNodeProperty) = aIdSet.ParameterNode
    aKeySet(mCellMethodIdProperty) = aIdSet.MethodId
    aKeySet(mCellMethodNodeProperty) = aIdSet.MethodNode
    aKeySet(mCellCellIdProperty) = aIdSet.CellId
  End Sub

  ''' <summary>
  ''' These instance initializers run after MyBase.New returns, so the names are not yet set while
  ''' the base constructor runs.
  ''' </summary>
  Private ReadOnly mCellSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.SC)
  Private ReadOnly mCellParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.PG)
  Private ReadOnly mCellParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.PGNODE)
  Private ReadOnly mCellParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.PA)
  Private ReadOnly mCellParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.PANODE)
  Private ReadOnly mCellMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.ME)
  Private ReadOnly mCellMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.MENODE)
  Private ReadOnly mCellCellIdProperty As String = Utils.GetPropertyName(Of RndvScMeCell, Decimal)(Function(x) x.CELL)

  ''' <summary>
  ''' Column names on the method entity serve only as join targets. No cell name is taken from it,
  ''' so the method join below matches on seven keys.
  ''' </summary>
  Private ReadOnly mMethodSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.SC)
  Private ReadOnly mMethodParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PG)
  Private ReadOnly mMethodParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PGNODE)
  Private ReadOnly mMethodParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PA)
  Private ReadOnly mMethodParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PANODE)
  Private ReadOnly mMethodMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.ME)
  Private ReadOnly mMethodMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.MENODE)
  ''' <summary>
  ''' The two joined entity set names come from properties of the connection type rather than
  ''' literal strings.
  ''' </summary>
  Private ReadOnly mMethodEntitySet As String = Utils.GetPropertyName(Of RnDConnection, DbSet(Of RndvScMe))(Function(x) x.RndvScMe)

  Private ReadOnly mMethodCellInputEntitySet As String = Utils.GetPropertyName(Of RnDConnection, DbSet(Of RndvScMeCellInput))(Function(x) x.RndvScMeCellInput)

    ''' <summary>
    ''' Cell-input column names cover all eight keys, so the cell-input join includes the cell.
    ''' </summary>
    Private ReadOnly mCellInputSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.SC)
    Private ReadOnly mCellInputParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.PG)
    Private ReadOnly mCellInputParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.PGNODE)
    Private ReadOnly mCellInputParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.PA)
    Private ReadOnly mCellInputParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.PANODE)
    Private ReadOnly mCellInputMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.ME)
    Private ReadOnly mCellInputMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.MENODE)
    Private ReadOnly mCellInputCellIdProperty As String = Utils.GetPropertyName(Of RndvScMeCellInput, Decimal)(Function(x) x.CELL)

  ''' <summary>
  ''' The key array is built once and cached in mKeyProperties, in the order sample, parameter
  ''' group, group node, parameter, parameter node, method, method node, cell.
  ''' </summary>
  Protected Overrides ReadOnly Property KeyProperties() As String()
    Get
      ' Because creation is lazy, every later read returns the same array instance.
      If mKeyProperties Is Nothing Then
        mKeyProperties = New String() {mCellSampleIdProperty, mCellParameterGroupIdProperty, mCellParameterGroupNodeProperty,
                                       mCellParameterIdProperty, mCellParameterNodeProperty, mCellMethodIdProperty, mCellMethodNodeProperty,
                                       mCellCellIdProperty}
      End If
      Return mKeyProperties
    End Get
  End Property
  ''' <summary>
  ''' Supplies the cell set as the main entity set that the base queries.
  ''' </summary>
  Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expression(Of Func(Of RnDConnection, DbSet(Of RndvScMeCell)))
    Get
      Return (Function(x) x.RndvScMeCell)
    End Get
  End Property

  ''' <summary>
  ''' Each map pairs a cell column with the matching column of the joined set, anchored on
  ''' EntitySetName from the base.
  ''' </summary>
  Protected Overrides Sub AddAdditionalEntitySets(aEntityQueryBuilder As EntityQueryBuilder)
    ' The method join leaves out the cell key, so all cells under one method match that same
    ' method row.
    aEntityQueryBuilder.JoinEntitySet(mMethodEntitySet, EntitySetName,
                                      New Dictionary(Of String, String) From {{mCellSampleIdProperty, mMethodSampleIdProperty},
                                                                              {mCellParameterGroupIdProperty, mMethodParameterGroupIdProperty},
                                                                              {mCellParameterGroupNodeProperty, mMethodParameterGroupNodeProperty},
                                                                              {mCellParameterIdProperty, mMethodParameterIdProperty},
                                                                              {mCellParameterNodeProperty, mMethodParameterNodeProperty},
                                                                              {mCellMethodIdProperty, mMethodMethodIdProperty},
                                                                              {mCellMethodNodeProperty, mMethodMethodNodeProperty}})

    ' The cell-input join adds the cell key, which pairs each cell with its own input row.
    aEntityQueryBuilder.JoinEntitySet(mMethodCellInputEntitySet, EntitySetName,
                                      New Dictionary(Of String, String) From {{mCellSampleIdProperty, mCellInputSampleIdProperty},
                                      {mCellParameterGroupIdProperty, mCellInputParameterGroupIdProperty},
                                      {mCellParameterGroupNodeProperty, mCellInputParameterGroupNodeProperty},
                                      {mCellParameterIdProperty, mCellInputParameterIdProperty},
                                      {mCellParameterNodeProperty, mCellInputParameterNodeProperty},
                                      {mCellMethodIdProperty, mCellInputMethodIdProperty},
                                      {mCellMethodNodeProperty, mCellInputMethodNodeProperty},
                                      {mCellCellIdProperty, mCellInputCellIdProperty}})


  End Sub

  ''' <summary>
  ''' Removes the CELL key from the query builder by its literal name rather than through
  ''' mCellCellIdProperty.
  ''' </summary>
  Protected Overrides Sub ExtendQueryBuilder(lEntityQueryBuilder As EntityQueryBuilder)
    lEntityQueryBuilder.ExcludeKey("CELL")
  End Sub

  ''' <summary>
  ''' Reads through the base overload, then keeps only the results whose CELL_SHORT_DESC text
  ''' appears in aCellDescriptions.
  ''' </summary>
  Friend Function ReadProperties(aCellDescriptions As List(Of String), aIdSets As IEnumerable(Of MethodCellKeys), aEntityProperties As Dictionary(Of String, List(Of String)), Optional aAdditionalFilterValues As Dictionary(Of String, IEnumerable(Of Decimal)) = Nothing) As List(Of MethodCellProperties)
    ' IndexOf does an ordinal, case-sensitive linear search. With descriptions {"A","B"}, a row
    ' described "B" gives 1 and is kept, while "C" gives -1 and is dropped. An empty list drops
    ' every row.
    Return MyBase.ReadProperties(aIdSets, aEntityProperties, aAdditionalFilterValues) _
           .Where(Function(x) aCellDescriptions.IndexOf(x.Items("CELL_SHORT_DESC").ToString()) > -1).ToList()
  End Function

End Class
End Namespace
