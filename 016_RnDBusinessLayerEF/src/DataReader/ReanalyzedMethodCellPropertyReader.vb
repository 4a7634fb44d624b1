' Reads rows of RndvRScMeCell and turns each one into a nine-part key. Seven parts are the columns
' this set shares with RndvScMe, and the other two are CELL and REANALYSIS. The overrides supply
' the main set, the nine key column names, conversion between a record and a key, and two extra
' sets to join onto the main one. ExtractEntityKeys, SetKeyValuesInDictionary and KeyProperties
' list the same nine columns in the same order, so change all three together. Every column name is
' taken from a lambda through Utils.GetPropertyName instead of a string literal, so renaming an
' entity property keeps the names in step.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.DataReader.Data
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Model.EF

Namespace DataReader

	Friend Class ReanalyzedMethodCellPropertyReader
		Inherits PropertyReaderBase(Of ReanalyzedMethodCellKeys, ReanalyzedMethodCellProperties, RndvRScMeCell)

		''' <summary>
		''' Instance field initializers below run only after MyBase.New returns, so every
		''' column-name field is still Nothing while the base constructor runs.
		''' </summary>
		Friend Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		<Log>
		Protected Overrides Function ExtractEntityKeys(aDbDataRecord As DbDataRecord) As ReanalyzedMethodCellProperties
			' Each key part is fetched from the record through GetId, using the name of the
			' matching RndvRScMeCell property as the column name.
			Return New ReanalyzedMethodCellProperties With {.Keys = New ReanalyzedMethodCellKeys With {
				.SampleId = GetId(aDbDataRecord, mRCellSampleIdProperty),
				.ParameterGroupId = GetId(aDbDataRecord, mRCellParameterGroupIdProperty),
				.ParameterGroupNode = GetId(aDbDataRecord, mRCellParameterGroupNodeProperty),
				.ParameterId = GetId(aDbDataRecord, mRCellParameterIdProperty),
				.ParameterNode = GetId(aDbDataRecord, mRCellParameterNodeProperty),
				.MethodId = GetId(aDbDataRecord, mRCellMethodIdProperty),
				.MethodNode = GetId(aDbDataRecord, mRCellMethodNodeProperty),
				.CellId = GetId(aDbDataRecord, mRCellCellIdProperty),
				.Reanalysis = GetId(aDbDataRecord, mRCellReanalysisProperty)
			}}
		End Function

		''' <summary>
		''' This is the reverse of ExtractEntityKeys and uses the same nine names. Indexer
		''' assignment adds a missing entry or overwrites an existing one, so filling the same
		''' dictionary twice still leaves nine entries.
		''' </summary>
		Protected Overrides Sub SetKeyValuesInDictionary(aKeySet As Dictionary(Of String, Decimal), aIdSet As ReanalyzedMethodCellKeys)
			aKeySet(mRCellSampleIdProperty) = aIdSet.SampleId
			aKeySet(mRCellParameterGroupIdProperty) = aIdSet.ParameterGroupId
			aKeySet(mRCellParameterGroupNodeProperty) = aIdSet.ParameterGroupNode
			aKeySet(mRCellParameterIdProperty) = aIdSet.ParameterId
			aKeySet(mRCellParameterNodeProperty) = aIdSet.ParameterNode
			aKeySet(mRCellMethodIdProperty) = aIdSet.MethodId
			aKeySet(mRCellMethodNodeProperty) = aIdSet.MethodNode
			aKeySet(mRCellCellIdProperty) = aIdSet.CellId
			aKeySet(mRCellReanalysisProperty) = aIdSet.Reanalysis
		End Sub

		Private mKeyProperties As String()

		Protected Overrides ReadOnly Property KeyProperties As String()
			Get
				' The array is built on first access and then reused for the life of the reader.
				' Its order matches ExtractEntityKeys and SetKeyValuesInDictionary.
				If mKeyProperties Is Nothing Then
					mKeyProperties = {
						mRCellSampleIdProperty,
						mRCellParameterGroupIdProperty,
						mRCellParameterGroupNodeProperty,
						mRCellParameterIdProperty,
						mRCellParameterNodeProperty,
						mRCellMethodIdProperty,
						mRCellMethodNodeProperty,
						mRCellCellIdProperty,
						mRCellReanalysisProperty
					}
				End If
				Return mKeyProperties
			End Get
		End Property

		Protected Overrides ReadOnly Property MainEntitySelectorExpression As Expression(Of Func(Of RnDConnection, DbSet(Of RndvRScMeCell)))
			Get
				' Makes RndvRScMeCell the main set that the key columns and joins refer to.
				Return Function(x) x.RndvRScMeCell
			End Get
		End Property

		''' <summary>
		''' Key column names of the main set. They are used for reading records, for filling key
		''' dictionaries and as the dictionary values in the second join.
		''' </summary>
		Private mRCellSampleIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.SC)
		Private mRCellParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PG)
		Private mRCellParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PGNODE)
		Private mRCellParameterIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PA)
		Private mRCellParameterNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PANODE)
		Private mRCellMethodIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.ME)
		Private mRCellMethodNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.MENODE)
		Private mRCellCellIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.CELL)
		Private mRCellReanalysisProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.REANALYSIS)

		''' <summary>
		''' These eight names come from the same RndvRScMeCell properties as the mRCell fields, so
		''' each string equals its mRCell counterpart. The joins below use them as dictionary keys.
		''' </summary>
		Private mCellSampleIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.SC)
		Private mCellParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PG)
		Private mCellParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PGNODE)
		Private mCellParameterIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PA)
		Private mCellParameterNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.PANODE)
		Private mCellMethodIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.ME)
		Private mCellMethodNodeProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.MENODE)
		Private mCellCellIdProperty As String = Utils.GetPropertyName(Of RndvRScMeCell, Decimal)(Function(x) x.CELL)

		''' <summary>
		''' Seven column names read from RndvScMe, used as the dictionary values in the first join.
		''' There is no CELL or REANALYSIS entry here.
		''' </summary>
		Private mMethodSampleIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.SC)
		Private mMethodParameterGroupIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PG)
		Private mMethodParameterGroupNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PGNODE)
		Private mMethodParameterIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PA)
		Private mMethodParameterNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.PANODE)
		Private mMethodMethodIdProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.ME)
		Private mMethodMethodNodeProperty As String = Utils.GetPropertyName(Of RndvScMe, Decimal)(Function(x) x.MENODE)

		''' <summary>
		''' Names of the RnDConnection properties for the two joined sets, passed to JoinEntitySet
		''' as set names.
		''' </summary>
		Private mCellEntitySet As String = Utils.GetPropertyName(Of RnDConnection, DbSet(Of RndvScMeCell))(Function(x) x.RndvScMeCell)
		Private mMethodEntitySet As String = Utils.GetPropertyName(Of RnDConnection, DbSet(Of RndvScMe))(Function(x) x.RndvScMe)

		<Log>
		Protected Overrides Sub AddAdditionalEntitySets(aEntityQueryBuilder As EntityQueryBuilder)
			' Joins RndvScMe on seven column pairs, from SC through MENODE.
			aEntityQueryBuilder.JoinEntitySet(mMethodEntitySet, EntitySetName, New Dictionary(Of String, String) From {
					{mCellSampleIdProperty, mMethodSampleIdProperty},
					{mCellParameterGroupIdProperty, mMethodParameterGroupIdProperty},
					{mCellParameterGroupNodeProperty, mMethodParameterGroupNodeProperty},
					{mCellParameterIdProperty, mMethodParameterIdProperty},
					{mCellParameterNodeProperty, mMethodParameterNodeProperty},
					{mCellMethodIdProperty, mMethodMethodIdProperty},
					{mCellMethodNodeProperty, mMethodMethodNodeProperty}
				})
			' Joins RndvScMeCell on the same seven pairs plus CELL. REANALYSIS is in neither
			' dictionary, so it plays no part in either join.
			aEntityQueryBuilder.JoinEntitySet(mCellEntitySet, EntitySetName, New Dictionary(Of String, String) From {
					{mCellSampleIdProperty, mRCellSampleIdProperty},
					{mCellParameterGroupIdProperty, mRCellParameterGroupIdProperty},
					{mCellParameterGroupNodeProperty, mRCellParameterGroupNodeProperty},
					{mCellParameterIdProperty, mRCellParameterIdProperty},
					{mCellParameterNodeProperty, mRCellParameterNodeProperty},
					{mCellMethodIdProperty, mRCellMethodIdProperty},
					{mCellMethodNodeProperty, mRCellMethodNodeProperty},
					{mCellCellIdProperty, mRCellCellIdProperty}
				})
		End Sub
	End Class

End Namespace
