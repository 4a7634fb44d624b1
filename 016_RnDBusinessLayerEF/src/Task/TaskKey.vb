Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ExtensionMethods

Imports LogManager = LorriVio.Logger.LogManager
Imports ILog = LorriVio.Logger.ILog
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Core.Objects
Imports System.Linq.Expressions
Imports System.Text
Imports System.Reflection
Imports Antlr4.Runtime.Misc
Imports System.Data.Entity.Core.EntityClient

Namespace Task
Partial Public Class TaskKey

    Inherits SessionObject
    Implements ITaskKey

    ''' <summary>
    ''' Shared logger for the class; the nested ESQLValueListProvider writes to it when a column
    ''' type does not resolve to an entity.
    ''' </summary>
    Private Shared Log As ILog = LogManager.GetLogger(GetType(TaskKey))

    ''' <summary>
    ''' The constructor is Friend, so instances are built only inside this assembly; the session
    ''' passed here supplies the Context that every value list provider queries.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Builds the value list for one column of an entity type by generating an Entity SQL query
    ''' from the type's metadata, then hands the result to ApplyFilter for filtering and paging.
    ''' </summary>
    Public Function GetValueListForColumn(aColumnType As String, aColumnId As String, aFilter As String, aSkip As Integer, aTake As Integer) As RnD.BusinessLayer.Interfaces.Model.TaskKeyValueListDTO Implements RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskKey.GetValueListForColumn
        Dim lValueListProvider As IValueListProvider = New ESQLValueListProvider(Session, aColumnType, aColumnId)
        Return ApplyFilter(lValueListProvider, aFilter, aSkip, aTake)
    End Function

    ''' <summary>
    ''' Runs the given SQL text directly on the store connection through
    ''' SqlValueListProviderFromSql. Each row contributes the string form of its first column, and
    ''' ApplyFilter then filters and pages the list.
    ''' </summary>
    Public Function GetSqlValueList(aSqlQuery As String, aFilter As String, aSkip As Integer, aTake As Integer) As RnD.BusinessLayer.Interfaces.Model.TaskKeyValueListDTO Implements RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskKey.GetSqlValueList
        Dim lValueListProvider As IValueListProvider = New SqlValueListProviderFromSql(Session.Context, aSqlQuery)
        Return ApplyFilter(lValueListProvider, aFilter, aSkip, aTake)
    End Function

    ''' <summary>
    ''' The provider is chosen from aValueListType. SqlWithSubstitution builds an Entity SQL query
    ''' from the column's entity metadata. Sql loads the task key's stored SQL text by task id,
    ''' version, column id and sequence. Any other type raises an InconsistencyException.
    ''' aTaskVersion is read through .Value only on the Sql branch.
    ''' </summary>
    Public Function GetValueList(aTaskType As String, aTaskID As String, aTaskVersion As Decimal?, aColumnType As String, aColumnId As String, aSequence As Decimal, aValueListType As ValueListType, aFilter As String, aSkip As Integer, aTake As Integer) As RnD.BusinessLayer.Interfaces.Model.TaskKeyValueListDTO Implements RnD.BusinessLayer.Interfaces.TaskDefinition.ITaskKey.GetValueList
        Dim lValueListProvider As IValueListProvider
        If aValueListType = ValueListType.SqlWithSubstitution Then
            lValueListProvider = New ESQLValueListProvider(Session, aColumnType, aColumnId)
        ElseIf aValueListType = ValueListType.Sql Then
            lValueListProvider = New SqlQueryValueListProvider(Session.Context, aTaskType, aTaskID, aTaskVersion.Value, aColumnType, aColumnId, aSequence)
        Else
            ' When the enum value has no description, the message shows 'Nothing' instead of an
            ' empty string.
            Throw New Exceptions.InconsistencyException(String.Format(GetTranslatedException("ValueListType"), If(String.IsNullOrEmpty(aValueListType.GetDescription()), "'Nothing'", aValueListType.GetDescription())))
        End If
        Return ApplyFilter(lValueListProvider, aFilter, aSkip, aTake)
    End Function

    ''' <summary>
    ''' Returns the substitution expressions found in aSql, with their values evaluated against a
    ''' task definition built only from aTaskKeyContext. An empty list is returned when the context
    ''' has no entries or the SQL contains no substitutions.
    ''' </summary>
    Public Function GetSubstitutions(aSql As String, aTaskKeyContext As List(Of TaskKeyContextDTO)) As List(Of RnD.SubstitutionSyntax.SubstitutionEvaluators.SubstitutionExpression)
        Dim lResult As New List(Of RnD.SubstitutionSyntax.SubstitutionEvaluators.SubstitutionExpression)
        Dim lSubstitutionSyntax As New SubstitutionSyntax.SubstitutionSyntax(Session)
        Dim lTask As New TaskDefinitionFullDTO
        Dim lTaskKeys As New List(Of TaskKeyDTO)
        ' The condition uses And, not AndAlso, so both operands are evaluated and aSql is parsed
        ' for substitutions even when the context is empty.
        If aTaskKeyContext.Count >= 1 And lSubstitutionSyntax.GetSubstitutions(aSql).Count > 0 Then
            For Each lTaskKeyContext As TaskKeyContextDTO In aTaskKeyContext
                ' Each context entry becomes one TaskKeyDTO. The sequence is converted with CDec,
                ' and a missing short description becomes an empty string.
                Dim lTaskKey As New TaskKeyDTO With {.Sequence = CDec(lTaskKeyContext.TaskKeySequence),
                                                     .ColumnID = lTaskKeyContext.TaskKeyColumnId,
                                                     .ColumnType = lTaskKeyContext.TaskKeyColumnType,
                                                     .ColumnValue = lTaskKeyContext.TaskKeyValue,
                                                     .ShortDescription = If(lTaskKeyContext.TaskKeyShortDescription Is Nothing, "", lTaskKeyContext.TaskKeyShortDescription)}
                lTaskKeys.Add(lTaskKey)
            Next
            lTask.TaskKeys = lTaskKeys
            ' The evaluation context holds only the task definition built above plus a Conversion
            ' helper, so substitution expressions can see nothing beyond these task keys.
            Dim lEvaluationContext As New RnD.SubstitutionSyntax.SubstitutionEvaluationContext(Session.CustomizationObjectFactory)
            lEvaluationContext.TaskDefinition = lTask
            lEvaluationContext.Add(New RnD.Common.SubstitutionSyntax.Conversion.Conversion())
            lResult = lSubstitutionSyntax.GetSubstitutionsWithValues(aSql, lEvaluationContext)
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' Value list provider that builds an Entity SQL query over the entity named by the column
    ''' type. It selects the column itself or, for filterable entities, the value property of
    ''' matching rows.
    ''' </summary>
    Private Class ESQLValueListProvider
        Implements IValueListProvider

        Private mSession As Interfaces.ISession(Of RnDConnection)
        Private mContext As RnDConnection
        Private mColumnType As String
        Private mColumnID As String

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection),
                       aColumnType As String, aColumnID As String)
            mSession = aSession
            mContext = aSession.Context
            mColumnType = aColumnType

            ' For entities implementing IHasAttributeEntity(Of RndvAu), a dotted column id keeps
            ' only its first segment, e.g. "ATTR.NAME" becomes "ATTR". Ids without a dot, and ids
            ' of other entity types, are kept unchanged.
            Dim lEntityMetaData = Common.ReflectionHelper.GetEntityMetaData(aColumnType)
            If Not lEntityMetaData Is Nothing AndAlso GetType(IHasAttributeEntity(Of RndvAu)).IsAssignableFrom(lEntityMetaData.Type) Then
                Dim lColumnId As String() = aColumnID.Split(New Char() {"."c})
                If lColumnId.Length > 1 Then
                    aColumnID = lColumnId.First()
                End If
            End If

            mColumnID = aColumnID

        End Sub

        ''' <summary>
        ''' Resolves the entity metadata again from mColumnType. An unknown type is logged and
        ''' yields Nothing, which ApplyFilter then returns unchanged. Filterable entities are
        ''' delegated to GetResultForFilterableEntity. Otherwise the column is looked up in the
        ''' property dictionary by the upper-cased id.
        ''' </summary>
        Public Function GetValueList() As RnD.BusinessLayer.Interfaces.Model.TaskKeyValueListDTO Implements IValueListProvider.GetValueList
            Dim lQuery As String
            Dim lEntityMetaData = Common.ReflectionHelper.GetEntityMetaData(mColumnType)
            If lEntityMetaData Is Nothing Then
                Log.ErrorFormat("Bad configuration of Task Key. ColumnType '{0}' is not a valid entity.", mColumnType)
                Return Nothing
            End If

            Dim selectBuilder = New StringBuilder()
            ' The entity name serves as both the entity set and its alias, e.g. " FROM
            ' RnDConnection.RndvX AS RndvX".
            Dim valueFromBuilder = New StringBuilder(String.Format(" FROM RnDConnection.{0} AS {0}", lEntityMetaData.Name))
            Dim valueWhereBuilder = New StringBuilder()
            Dim lDto As New TaskKeyValueListDTO
            If GetType(IFilterableEntity).IsAssignableFrom(lEntityMetaData.Type) Then
                Return GetResultForFilterableEntity(valueFromBuilder, lEntityMetaData)
            Else
                Dim lColumn As PropertyMetaData = Nothing
                'Do not run any queries for RndvSpIiPpsgCell.VALUE and RndvRqIiPpsgCell.VALUE columns.
                If Not IsValueListSupported(lEntityMetaData) OrElse
                    Not lEntityMetaData.PropertyDictionary.TryGetValue(mColumnID.ToUpper, lColumn) Then
                    ' Unsupported columns, and column ids absent from the property dictionary,
                    ' give an empty DTO rather than an error.
                    Return New TaskKeyValueListDTO
                Else
                    Dim PropName As String = GetLocalizedPropertyName(lEntityMetaData)
                    ' The selected property is the localized name from GetLocalizedPropertyName,
                    ' which can differ from mColumnID.
                    selectBuilder.AppendFormat("SELECT VALUE {0}.{1}", lEntityMetaData.Name, PropName)

                    If GetType(IConfigurationalEntityWithVersioning).IsAssignableFrom(lEntityMetaData.Type) Then
                        ' Versioned configuration entities are limited to rows whose ACTIVE_STR
                        ' equals '1'.
                        valueWhereBuilder.AppendWhereClause(lEntityMetaData.Name, "ACTIVE_STR", "=", "'1'")
                    End If

                    lQuery = selectBuilder.Append(valueFromBuilder).Append(valueWhereBuilder).ToString()

                    ' The CLR type of the column picks the element type of the ObjectQuery; nulls
                    ' are removed in that query.
                    Dim lResult As List(Of Object) = GetFilteredObjectsByType(lColumn.Type, lQuery)

                    'Remove duplicates
                    lResult = lResult.Distinct().ToList()

                    ' Values is assigned a deferred Where over the distinct list. Distinct
                    ' compares the boxed values with Equals, so 1.0 and 1.00 as Decimal count as
                    ' one value.
                    lDto.Values = lResult.Where(Function(result) (Not result Is Nothing))

                    Return lDto
                End If
            End If

        End Function

        ''' <summary>
        ''' For IFilterableEntity types, DynamicQueryHelper supplies the id and value property
        ''' names. The query selects distinct non-null values of the value property for rows whose
        ''' id property equals mColumnID. mColumnID is placed into the query text as is.
        ''' </summary>
        Private Function GetResultForFilterableEntity(aFrom As StringBuilder, aEntityMetaData As RnD.Model.EF.MetaData.EntityMetaData) As TaskKeyValueListDTO
            Dim lProperties As DynamicQueryHelper.PropertyNamesForFiltering = DynamicQueryHelper.GetChildObjectPropertyNames(aEntityMetaData.Name)

            Dim selectBuilder = New StringBuilder(String.Format("SELECT VALUE DISTINCT {0}.{1}", aEntityMetaData.Name, lProperties.GetEntityValueName(mSession)))
            Dim whereBuilder = New StringBuilder(String.Format(" WHERE {0}.{1} = {2} AND {0}.{3} IS NOT NULL", aEntityMetaData.Name, lProperties.EntityIdName, mColumnID, lProperties.GetEntityValueName(mSession)))

            Dim lQuery As String = selectBuilder.Append(aFrom).Append(whereBuilder).ToString()

            Dim lDto As New TaskKeyValueListDTO
            ' The results are read as strings, whatever the type of the value property.
            lDto.Values = mContext.ObjectContext.CreateQuery(Of String)(lQuery).ToObjectList()
            Return lDto

        End Function

        ''' <summary>
        ''' Returns False only for the VALUE column of RndvSpIiPpsgCell and RndvRqIiPpsgCell. The
        ''' comparisons are case-sensitive, and the metadata parameter is not read.
        ''' </summary>
        Private Function IsValueListSupported(aEntityMetaData As RnD.Model.EF.MetaData.EntityMetaData) As Boolean
            If (mColumnType = "RndvSpIiPpsgCell" AndAlso mColumnID = "VALUE") OrElse
               (mColumnType = "RndvRqIiPpsgCell" AndAlso mColumnID = "VALUE") Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Maps mColumnID to the entity's localized property name, upper-cased. For SHORT_DESC,
        ''' DESCRIPTION and LY_DSP_TITLE on types ending in IiPpsgRow or IiPpsgCell, the _COMPUTED
        ''' column is used instead, e.g. SHORT_DESC becomes SHORT_DESC_COMPUTED.
        ''' </summary>
        Private Function GetLocalizedPropertyName(aEntityMetaData As RnD.Model.EF.MetaData.EntityMetaData) As String
            Dim lPropName As String = RnD.Common.Utils.GetLocalizedPropertyName(aEntityMetaData.Type.Name, mColumnID).ToUpper()

            If (mColumnID = "SHORT_DESC" OrElse mColumnID = "DESCRIPTION" OrElse mColumnID = "LY_DSP_TITLE") AndAlso (mColumnType.EndsWith("IiPpsgRow") OrElse mColumnType.EndsWith("IiPpsgCell")) Then
                lPropName = mColumnID & "_COMPUTED"
            End If
            Return lPropName
        End Function

        Private Function GetFilteredObjectsByType(lFilterColumnType As Type, lQuery As String) As List(Of Object)
            ' Runs the query as an ObjectQuery of the column's type (String, Decimal, Double or DateTime)
            ' and returns its non-null values as a list of objects; other types are not supported.

            Select Case lFilterColumnType
                Case GetType(String)
                    Dim lFilterableResult As ObjectQuery(Of String) = mContext.ObjectContext.CreateQuery(Of String)(lQuery)

                    Dim filteredQuery = lFilterableResult.Where(Function(queryResult) queryResult IsNot Nothing)

                    Return filteredQuery.ToObjectList()

                ' Decimal and nullable Decimal columns are both read as Decimal?, so nulls can be
                ' tested in the query before the values are boxed.
                Case GetType(Decimal), GetType(Decimal?)
                    Dim lFilterableResult As ObjectQuery(Of Decimal?) = mContext.ObjectContext.CreateQuery(Of Decimal?)(lQuery)

                    Dim filteredQuery = lFilterableResult.Where(Function(queryResult) queryResult IsNot Nothing)

                    Return filteredQuery.ToObjectList()

                Case GetType(Double), GetType(Double?)
                    Dim lFilterableResult As ObjectQuery(Of Double?) = mContext.ObjectContext.CreateQuery(Of Double?)(lQuery)

                    Dim filteredQuery = lFilterableResult.Where(Function(queryResult) queryResult IsNot Nothing)

                    Return filteredQuery.ToObjectList()

                Case GetType(DateTime), GetType(DateTime?)
                    Dim lFilterableResult As ObjectQuery(Of DateTime?) = mContext.ObjectContext.CreateQuery(Of DateTime?)(lQuery)

                    Dim filteredQuery = lFilterableResult.Where(Function(queryResult) queryResult IsNot Nothing)

                    Return filteredQuery.ToObjectList()

                Case Else
                    ' Column types other than the four handled ones, e.g. Integer or Boolean, fail
                    ' here rather than returning an empty list.
                    Throw New NotSupportedException(String.Format("The following type is not handled: '{0}'", lFilterColumnType.ToString))
            End Select

        End Function

    End Class

    ''' <summary>
    ''' Provider whose SQL text is stored in RndvTkDetailsSql for a task key, possibly split over
    ''' several rows, and run natively against the store.
    ''' </summary>
    Private Class SqlQueryValueListProvider
        Implements IValueListProvider
        Private mContext As RnDConnection
        Private mTaskType As String
        Private mTaskID As String
        Private mTaskVersion As Decimal
        Private mColumnType As String
        Private mColumnId As String
        Private mSequence As Decimal

        Public Sub New(aContext As RnDConnection, aTaskType As String, aTaskID As String, aTaskVersion As Decimal, aColumnType As String, aColumnId As String, aSequence As Decimal)
            mContext = aContext
            mTaskType = aTaskType
            mTaskID = aTaskID
            mTaskVersion = aTaskVersion
            mColumnType = aColumnType
            mColumnId = aColumnId
            mSequence = aSequence
        End Sub

        ''' <summary>
        ''' This constructor is used by SqlValueListProviderFromSql, which supplies its own SQL and
        ''' never reads the task fields.
        ''' </summary>
        Public Sub New(aContext As RnDConnection)
            mContext = aContext
        End Sub

        Public Overridable Function GetValueList() As TaskKeyValueListDTO Implements IValueListProvider.GetValueList
            Dim lValueListDTO As New TaskKeyValueListDTO
            ' mTaskID must be a decimal number in text form; Decimal.Parse throws for anything
            ' else.
            Dim lTaskID As Decimal = Decimal.Parse(mTaskID)
            ' All rows matching task, version, column id and sequence are fetched. Their SQLTEXT
            ' values are joined in the order returned, with no separator between them.
            Dim lSQLLines As List(Of String) = (From tksql In mContext.RndvTkDetailsSql _
                                               Where tksql.TK = lTaskID AndAlso tksql.VERSION = mTaskVersion _
                                                   AndAlso tksql.COL_ID = mColumnId AndAlso tksql.SEQ = mSequence Select tksql.SQLTEXT).ToList()
            ' A missing stored statement is treated as an inconsistency rather than an empty list.
            If lSQLLines.Count = 0 Then
                Throw New Exceptions.InconsistencyException("Cannot find custom SQL statement assigned to the current task key. The SQL statement should provide the value list of the task key.")
            End If
            Dim lSQLQuery As New StringBuilder
            For Each lSQLLine As String In lSQLLines
                lSQLQuery.Append(lSQLLine)
            Next
            lValueListDTO.Values = ExecuteNativeSQL(lSQLQuery.ToString())
            Return lValueListDTO
        End Function

        ''' <summary>
        ''' Runs aSQLQuery on the EntityConnection's underlying store connection, outside Entity
        ''' Framework mapping. Each row contributes the string form of its first column, so a DBNull
        ''' becomes an empty string.
        ''' </summary>
        Protected Function ExecuteNativeSQL(aSQLQuery As String) As IEnumerable(Of Object)

            ' The context is cast to IObjectContextAdapter to reach the ObjectContext. Only an
            ' EntityConnection exposes the StoreConnection used below.
            Dim lEntityConnection As EntityConnection = TryCast(DirectCast(mContext, IObjectContextAdapter).ObjectContext.Connection, EntityConnection)
            If lEntityConnection Is Nothing Then
                Throw New Exceptions.InconsistencyException("The connection used by the ObjectContext is not an instance of EntityConnection type.")
            End If

            Try
                Dim lList = New List(Of Object)()

                Using lCommand As Data.Common.DbCommand = lEntityConnection.StoreConnection.CreateCommand()
                    With lCommand
                        .CommandType = Data.CommandType.Text
                        .Connection = lEntityConnection.StoreConnection
                        .CommandText = aSQLQuery
                        Using dr As Data.Common.DbDataReader = .ExecuteReader()
                            Do While dr.Read()
                                lList.Add(dr.GetValue(0).ToString())
                            Loop
                        End Using
                    End With
                End Using

                Return lList
            Catch ex As Exception
                ' Any failure while creating the command or reading rows is wrapped with the SQL
                ' text in the message and the original exception as inner exception.
                Throw New Exceptions.InconsistencyException(String.Format("An error occurred during the execution of the following SQL statement: '{0}'", aSQLQuery), ex)

            End Try

        End Function
    End Class

    ''' <summary>
    ''' Variant of SqlQueryValueListProvider that runs SQL given by the caller instead of loading it
    ''' from RndvTkDetailsSql, reusing ExecuteNativeSQL.
    ''' </summary>
    Private Class SqlValueListProviderFromSql
        Inherits SqlQueryValueListProvider

        Private Property mSqlQuery As String

        Public Sub New(aContext As RnDConnection, sqlQuery As String)
            MyBase.New(aContext)
            mSqlQuery = sqlQuery
        End Sub

        Public Overrides Function GetValueList() As TaskKeyValueListDTO
            Return New TaskKeyValueListDTO With {.Values = ExecuteNativeSQL(mSqlQuery.ToString())}
        End Function

    End Class


    ''' <summary>
    ''' Gets the full list from the provider, then filters and pages it only when aFilter is not
    ''' Nothing; otherwise the provider's DTO is returned as is, unpaged. Values are kept when their
    ''' string form contains aFilter, ignoring case, then sorted, skipped and taken. Example:
    ''' {"Gamma","alpha","Beta"} with filter "a", skip 1, take 1 gives Total 3 and ["Beta"]. An
    ''' empty filter matches every value.
    ''' </summary>
    Private Function ApplyFilter(aValueListProvider As IValueListProvider, aFilter As String, aSkip As Integer, aTake As Integer) As TaskKeyValueListDTO
        Dim lFilter As String = aFilter
        Dim lDto As TaskKeyValueListDTO = aValueListProvider.GetValueList()
        If Not lFilter Is Nothing AndAlso Not lDto Is Nothing Then
            ' A page size of 0 is replaced by the Total the provider reported, read back through
            ' ToString and Integer.Parse.
            If aTake = 0 Then
                aTake = Integer.Parse(lDto.Total.ToString())
            End If
            If Not lDto.Values Is Nothing Then
                'All values are filtered before the page is taken, so the filter holds while scrolling
                Dim lFulltFilterData As List(Of Object) = lDto.Values.Where(Function(s) s.ToString().IndexOf(lFilter, 0, StringComparison.InvariantCultureIgnoreCase) >= 0).ToList()
                ' Total is the filtered count before paging, so callers can compute the number of
                ' pages.
                lDto.Total = lFulltFilterData.Count
                lDto.Values = lFulltFilterData.OrderBy(Function(x) x).Skip(aSkip).Take(aTake)
            Else
                lDto.Total = 0
                lDto.Values = New List(Of Object)
            End If
        End If
        Return lDto
    End Function

End Class
End Namespace
