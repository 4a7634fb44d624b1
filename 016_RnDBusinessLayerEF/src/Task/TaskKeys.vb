' Builds the task key data a task screen needs: it reads a task's keys from the database as DTOs,
' attaches value-list SQL metadata, resolves default values, links keys whose SQL refers to other
' keys, and fills short descriptions and display titles. GetAll and GetAllForConfigurational run
' the same steps in a fixed order: date pairing, short description, PopulateSqlData,
' SetCustomDefValue, then default value resolution. That last step depends on the SqlMetaData and
' DefaultValueFunction set by the earlier ones. Value-list SQL comes either from a stored
' multicolumn statement or from a join filter in mJoinStatementsForTakKey, which GetSqlStatement
' turns into Entity SQL. Helper objects are created lazily and share the session.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.MultiColumn
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.BusinessLayer.Interfaces.MultiLanguage
Imports RnD.BusinessLayer.Interfaces.Sql
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.CustomFunctionTypes
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.Properties
Imports RnD.Common.Resources
Imports RnD.Common.SubstitutionSyntax.Conversion
Imports RnD.Common.SubstitutionSyntax.Interfaces
Imports RnD.Messages.Contracts
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.MetaData

Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.EntityFilter
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators.PropertyEvaluators
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators


Namespace Task
    Public Class TaskKeys
        Inherits SessionObject
        Implements ITaskKeys

#Region "Private Members"

        ''' <summary>
        ''' One logger shared by all instances; the Log property returns the same object.
        ''' </summary>
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(TaskKeys))
        ''' <summary>
        ''' Join filters, tried in list order. The first whose FilterProperties contains a key's
        ''' ColumnID decides the join table, join property and selected columns for that key. A
        ''' column matched by none gets no task-filter SQL.
        ''' </summary>
        Private ReadOnly mJoinStatementsForTakKey As List(Of IJoinStatementForTaskKey)
        ''' <summary>
        ''' Backing fields for the lazily created helpers below; each is built on first use with
        ''' this instance's session and reused afterwards.
        ''' </summary>
        Private mSubstitutionSyntax As EF.SubstitutionSyntax.SubstitutionSyntax
        Private mUser As EF.UserManagement.User
        Private mMultiLanguage As EF.MultiLanguage.MultiLanguage
        Private mMultiColumnValueList As EF.MultiColumn.MultiColumnValueList
        Private mTaskKey As TaskKey
        ''' <summary>
        ''' The default-value custom function ({CF:...}) that gives the current user; a CREATED_BY key
        ''' with it is filled with the user's contact.
        ''' </summary>
        Private Const CurrentUserNameCustomFunction As String = "CurrentUserName.vb"
#End Region


#Region "Constructor"


        ''' <summary>
        ''' Friend, so instances are created inside this assembly with a session. The filter list is
        ''' fixed here and not changed elsewhere in this class.
        ''' </summary>
        Friend Sub New(ByVal aSession As EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
            mJoinStatementsForTakKey = New List(Of IJoinStatementForTaskKey) From {
                    New UserQueryTaskKeyFilter(),
                    New StatusQueryTaskKeyFilter(),
                    New SpecTypeQueryTaskKeyFilter(),
                    New BomItemsSpecQueryTaskKeyFilter()
                }
        End Sub

#End Region

#Region "Public Functions"

        Public Function GetTaskKeyConfiguration(ByVal aTaskType As String, Optional ByVal aTemplate As String = "") As TaskKeyConfigurationDTO Implements ITaskKeys.GetTaskKeyConfiguration
            ' The user's language preference becomes the culture for resource lookups; a culture
            ' name the CultureInfo constructor does not know makes it throw.
            Dim lUserLanguage As String = Session.UserAppLanguagePref
            Dim lCultureInfo As New CultureInfo(lUserLanguage)

            Dim lPropertyMapper As New TaskKeyPropertyDisplayValueMapper(GetResource("AuditProperties"), lCultureInfo)
            Dim lTranslator As New TaskKeyConfigurationTranslator(GetResource("Resource"), lCultureInfo)
            Dim lLocalizablePropertyGetter As New LocalizablePropertyGetter()

            Dim lTaskKeyCongiguration As TaskKeyConfiguration

            ' Only the select dialog configuration is template-specific. Every other task type is
            ' loaded with an empty template, so aTemplate is ignored for them.
            If Not aTaskType = "selectDialog" Then
                lTaskKeyCongiguration = TaskKeyConfigurationFactory.GetTaskKeyConfiguration(aTaskType, lPropertyMapper, lTranslator, lLocalizablePropertyGetter, "")
            Else
                lTaskKeyCongiguration = TaskKeyConfigurationFactory.GetTaskKeyConfiguration(aTaskType, lPropertyMapper, lTranslator, lLocalizablePropertyGetter, aTemplate)
            End If

            Dim lTaskKeyConfigurationDto = lTaskKeyCongiguration.LoadFullConfiguration()
            ' Sorted by display name with String.CompareTo, which compares in the current culture,
            ' so the client gets the entities in alphabetical order.
            lTaskKeyConfigurationDto.SupportedEntities.Sort(Function(x, y) x.EntityDisplayName.CompareTo(y.EntityDisplayName))
            Return lTaskKeyConfigurationDto
        End Function

        Public Function GetAll(ByVal aTaskType As String, ByVal aTaskID As Decimal, ByVal aVersion As Decimal) As List(Of TaskKeyDTO) Implements ITaskKeys.GetAll
            Dim lResultList As List(Of TaskKeyDTO)

            ' The query stays deferred until ToList below. Sorting by ORDER_NR makes list
            ' positions follow the configured key order, which SetTaskKeyTypesForDateIntervals
            ' relies on.
            Dim lQueryResult = From lTaskKey In Session.Context.RndvMyTkList
                               Where lTaskKey.TK_TP = aTaskType AndAlso
                                 lTaskKey.TK = aTaskID AndAlso
                                 lTaskKey.VERSION = aVersion

            lResultList = (From lTaskKey In lQueryResult
                           Order By lTaskKey.ORDER_NR).Select(CustomMapper.RndvTkList_Dto).ToList()
            ' Date range keys are paired before the per-key steps, using their positions in this
            ' ordered list.
            SetTaskKeyTypesForDateIntervals(lResultList)


            For Each lTaskKeyDto As TaskKeyDTO In lResultList
                SetShortDescription(lTaskKeyDto)
            Next


            For Each lTaskKeyDto As TaskKeyDTO In lResultList
                Try
                    ' A fresh substitution context, holding the full current user, is built for
                    ' each key. PopulateSqlData must run first: it sets SqlMetaData, which the
                    ' default value steps need. For multicolumn keys it also sets SqlStatement,
                    ' which AddTaskKeyDependencies needs.
                    PopulateSqlData(lTaskKeyDto, CreateSubstitutionContext())

                    ' Must run before the CREATED_BY check, since it sets DefaultValueFunction and
                    ' replaces a {CF:...} default with the function result.
                    SetCustomDefValue(lTaskKeyDto)
                    ' Dependencies are matched against the whole list, including keys later in the
                    ' loop that are not processed yet.
                    AddTaskKeyDependencies(lTaskKeyDto, lResultList)

                    'Clear sql statement so it does not get to client side
                    lTaskKeyDto.SqlStatement = String.Empty

                    ' Only a CREATED_BY key whose default came from the current-user function is
                    ' resolved to a contact. Every other key goes through the join-filter lookup,
                    ' which does nothing unless the key is a task filter.
                    If lTaskKeyDto.ColumnID = "CREATED_BY" AndAlso lTaskKeyDto.DefaultValueFunction = CurrentUserNameCustomFunction Then
                        SetDefaultValueForContact(lTaskKeyDto)
                    Else
                        SetDefaultValueString(lTaskKeyDto)
                    End If
                Catch aBusinessException As BusinessException
                    ' The first failing key stops the whole load. The detail goes to the log, and
                    ' the caller gets a translated message naming the task ID.
                    sLogger.InfoFormat(aBusinessException.Message, aBusinessException)
                    Throw New BusinessException(String.Format(GetTranslatedException("TaskKeysFailingReturn"), aTaskID))
                End Try
            Next

            ' An empty result is returned as is. Otherwise display titles are filled, and the
            ' result is Nothing if any key has an unknown ColumnType.
            If Not lResultList.Any() Then
                Return lResultList
            End If
            Return GetDisplayTitleOfKeys(lResultList)
        End Function

        ''' <summary>
        ''' Loads a task's keys from the RndvTkDetails view with the same SQL and default value
        ''' steps as GetAll. It also adds translations, but keeps SqlStatement and computes no
        ''' dependencies or display titles.
        ''' </summary>
        Public Function GetAllForConfigurational(ByVal aTaskID As Decimal, ByVal aVersion As Decimal) As List(Of TaskKeyDTO) Implements ITaskKeys.GetAllForConfigurational
            Dim lResultList As List(Of TaskKeyDTO)
            ' The task header is read only for its type.
            Dim lTask = Session.Context.RndvTk.FirstOrDefault(Function(x) x.TK = aTaskID AndAlso x.VERSION = aVersion)
            Dim lQueryResult = From lTaskKey In Session.Context.RndvTkDetails
                               Where lTaskKey.TK = aTaskID AndAlso
                                 lTaskKey.VERSION = aVersion


            lResultList = (From lTaskKey In lQueryResult
                           Order By lTaskKey.ORDER_NR).Select(CustomMapper.RndvTkDetails_Dto).ToList()

            'Defalut TimeStamp supposed to be showen as Interval in Task creation screen
            If lTask.TK_TP <> "schevlist" Then
                ' Skipped for 'schevlist' tasks, so their date keys are not paired as from/to
                ' intervals.
                SetTaskKeyTypesForDateIntervals(lResultList)
            End If

            For Each lTaskKeyDto As TaskKeyDTO In lResultList
                SetShortDescription(lTaskKeyDto)
            Next

            For Each lTaskKeyDto As TaskKeyDTO In lResultList
                Try
                    PopulateSqlData(lTaskKeyDto, CreateSubstitutionContext())
                    SetCustomDefValue(lTaskKeyDto)

                    If lTaskKeyDto.ColumnID = "CREATED_BY" AndAlso lTaskKeyDto.DefaultValueFunction = CurrentUserNameCustomFunction Then
                        SetDefaultValueForContact(lTaskKeyDto)
                    Else
                        SetDefaultValueString(lTaskKeyDto)
                    End If
                Catch aBusinessException As BusinessException
                    ' Unlike GetAll, a failing key is only logged and loading continues. The key
                    ' keeps whatever was set before the failure, for example an empty DefaultValue
                    ' when its custom function threw.
                    sLogger.InfoFormat(aBusinessException.Message, aBusinessException)
                End Try

                ' Translations and localizable properties are attached to every key, including one
                ' whose earlier steps failed.
                lTaskKeyDto.Translations = MultiLanguage.GetTranslations(lTaskKeyDto)
                lTaskKeyDto.LocalizableProperties = MultiLanguage.GetProperties(lTaskKeyDto)

                Dim lColumnMetaData = ReflectionHelper.GetEntityMetaData(lTaskKeyDto.ColumnType)

                If lColumnMetaData IsNot Nothing Then
                    ' Multilanguage is turned off only when the column's entity carries attributes
                    ' and the column ID refers to a .MAIN column. The suffix is then stripped, so
                    ' 'X.MAIN' becomes 'X'.
                    lTaskKeyDto.UseMultilanguage = If(GetType(IHasAttributeEntity(Of RndvAu)).IsAssignableFrom(lColumnMetaData.Type) And lTaskKeyDto.ColumnID.Contains(".MAIN"), False, True)
                    If lTaskKeyDto.UseMultilanguage = False Then
                        lTaskKeyDto.ColumnID = lTaskKeyDto.ColumnID.Replace(".MAIN", "")
                    End If

                End If

            Next

            If Not lResultList.Any() Then
                Return lResultList
            End If

            Return lResultList
        End Function

        ''' <summary>
        ''' A blank key for creating a new one. Its translations are the defaults of a new
        ''' RndvTkDetails row, so they have the shape saved key details carry.
        ''' </summary>
        Public Function GetEmptyTaskKey() As TaskKeyDTO Implements ITaskKeys.GetEmptyTaskKey
            Dim lEmptyTaskKey As New TaskKeyDTO()
            lEmptyTaskKey.LocalizableProperties = MultiLanguage.GetProperties(GetType(RndvTkDetails))
            lEmptyTaskKey.Translations = MultiLanguage.GetDefaultTranslations(New RndvTkDetails())
            Return lEmptyTaskKey
        End Function

        ''' <summary>
        ''' Resolves the named ITaskKeyDefaultValueFunction through the session and runs it. A
        ''' missing function becomes a translated BusinessException. Any exception from the function
        ''' is logged first and then also becomes a translated BusinessException.
        ''' </summary>
        Public Function ExecuteDefaultValueCustomFunction(ByVal lCustomFunctionName As String) As String Implements ITaskKeys.ExecuteDefaultValueCustomFunction

            Dim lResult As String = Nothing

            Dim lCustomFunction As ITaskKeyDefaultValueFunction = Session.CustomFunctionResolver.GetCustomFunction(Of ITaskKeyDefaultValueFunction)(lCustomFunctionName)
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), lCustomFunctionName))
            End If
            Try
                ' Timing scope around the custom code; it is disposed even when Execute throws.
                Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                    lResult = lCustomFunction.Execute()
                End Using
            Catch lException As Exception
                Dim lErrorMessage As String = $"Custom function invocation '{lCustomFunctionName}' of type '{GetType(ITaskKeyDefaultValueFunction).Name}' failed!"
                sLogger.[Error](lErrorMessage, lException)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), lCustomFunctionName, GetType(ITaskKeyDefaultValueFunction).Name))
            End Try

            Return lResult
        End Function

        ''' <summary>
        ''' Metadata of the join-filter value list for a column. GetSqlStatement returns Nothing for
        ''' an unknown entity or an unfiltered column, and that Nothing is passed on.
        ''' </summary>
        Public Function GetFilteredValueListMetadata(ByVal aColumnType As String, ByVal aColumnID As String) As MultiColumnValueListDTO Implements ITaskKeys.GetFilteredValueListMetadata
            Dim lSqlStatement = GetSqlStatement(aColumnType, aColumnID)
            Return MultiColumnValueList.GetFilteredExistingValueListMetadata(lSqlStatement)
        End Function

        Public Function GetFilteredValueList(ByVal aPostData As MultiColumnHelperDTO) As MultiColumnValueListDTO Implements ITaskKeys.GetFilteredValueList
            ' The client-sent sql is overwritten with SQL built on the server from the column type
            ' and ID, so only join-filter statements run here.
            aPostData.sql = GetSqlStatement(aPostData.columnType, aPostData.columnID)
            Return MultiColumnValueList.GetFilteredExistingValueList(aPostData)
        End Function

        ''' <summary>
        ''' Records which keys this key's SQL refers to through task substitution templates, storing
        ''' their Sequence numbers in aTaskKey.TaskKeyDependencies.
        ''' </summary>
        Public Sub AddTaskKeyDependencies(ByVal aTaskKey As TaskKeyDTO, ByVal aTaskKeysList As List(Of TaskKeyDTO)) Implements ITaskKeys.AddTaskKeyDependencies

            Dim lTaskKeyDependenciesList As New List(Of Decimal)

            ' A key with no SQL gets an empty array, never Nothing.
            If aTaskKey.SqlStatement Is Nothing Then
                aTaskKey.TaskKeyDependencies = lTaskKeyDependenciesList.ToArray()
                Return
            End If

            Dim lContext = New SubstitutionEvaluationContext(Session.CustomizationObjectFactory)
            Dim lSubstitutions As List(Of SubstitutionExpression) = SubstitutionSyntax.GetTaskKeySubstitutions(aTaskKey.SqlStatement)

            For Each lSubstitution As SubstitutionExpression In lSubstitutions

                Dim lTemplateInfo As TaskSubstitutionSyntaxTemplateInfo
                Dim lMatchingTaskKeys As List(Of TaskKeyDTO)

                Dim lPropertyEvaluator = New TaskPropertyEvaluator

                ' A new evaluator per substitution parses the template into info whose Index
                ' chooses among the keys that match it.
                lTemplateInfo = lPropertyEvaluator.GetTemplateInfo(lSubstitution.Template)
                lMatchingTaskKeys = lPropertyEvaluator.GetMatchingTaskKeys(lTemplateInfo, aTaskKeysList)

                If lMatchingTaskKeys IsNot Nothing AndAlso lMatchingTaskKeys.Count > 0 Then
                    ' Takes the match whose position in lMatchingTaskKeys equals the template's
                    ' Index. For Index 1 and matches with sequences 4 and 7, sequence 7 is added.
                    ' There is one entry per substitution, so a key referenced twice appears
                    ' twice.
                    lTaskKeyDependenciesList.Add((From lMatchingTaskKey In lMatchingTaskKeys
                                                  Where lMatchingTaskKeys.IndexOf(lMatchingTaskKey) = lTemplateInfo.Index).FirstOrDefault().Sequence)
                End If

            Next

            aTaskKey.TaskKeyDependencies = lTaskKeyDependenciesList.ToArray()

        End Sub
#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Fills SqlMetaData, the value list's columns, for multicolumn and task-filter keys. Other
        ''' value list types return with nothing set.
        ''' </summary>
        Friend Sub PopulateSqlData(ByVal aTaskKeyDto As TaskKeyDTO, ByVal lContext As SubstitutionEvaluationContext)
            Dim lSqlStatement As String = Nothing

            ' The stored key detail row, located by task, version, column ID and sequence; the
            ' multicolumn SQL is read from it.
            Dim lTaskKeyModel = FindFast(Session.Context.RndvTkDetails, Session.Context, aTaskKeyDto.Task, aTaskKeyDto.Version, aTaskKeyDto.ColumnID, aTaskKeyDto.Sequence)

            If aTaskKeyDto.ValueListType = ValueListType.Multicolumn Then
                lSqlStatement = MultiColumnValueList.GetSqlStatement(Of RndvTkDetailsSql, RndvTkDetails)(lTaskKeyModel)
            ElseIf aTaskKeyDto.ValueListType = ValueListType.TaskFilter Then
                lSqlStatement = GetSqlStatement(aTaskKeyDto.ColumnType, aTaskKeyDto.ColumnID)
            End If

            If lSqlStatement Is Nothing Then
                Exit Sub
            End If

            ' Only multicolumn keys keep the SQL on the DTO, and they keep it before substitution,
            ' so AddTaskKeyDependencies can still see the templates.
            If aTaskKeyDto.ValueListType = ValueListType.Multicolumn Then
                aTaskKeyDto.SqlStatement = lSqlStatement
            End If

            ' Templates in the SQL are replaced using the context, which holds the current user
            ' and the conversion evaluator.
            Dim lDoSubstitution = SubstitutionSyntax.Substitute(lSqlStatement, lContext)

            ' A task filter that reaches this point always has a matching join filter, since
            ' GetSqlStatement returns Nothing otherwise. The Else branch therefore serves
            ' multicolumn keys.
            If mJoinStatementsForTakKey.Any(Function(x) x.FilterProperties.Contains(aTaskKeyDto.ColumnID)) AndAlso aTaskKeyDto.ValueListType = ValueListType.TaskFilter Then
                aTaskKeyDto.SqlMetaData = MultiColumnValueList.GetFilteredExistingValueListMetadata(lDoSubstitution).Columns
            Else
                aTaskKeyDto.SqlMetaData = MultiColumnValueList.GetFilteredValueListMetadata(lDoSubstitution).Columns
            End If

        End Sub

        ''' <summary>
        ''' Turns a task-filter key's stored numeric default into its display text by looking it up
        ''' in the join filter's table. Any missing precondition, or a non-numeric default, leaves
        ''' DefaultValueString unchanged.
        ''' </summary>
        Private Sub SetDefaultValueString(ByVal aTaskKeyDto As TaskKeyDTO)
            If aTaskKeyDto.ValueListType = ValueListType.TaskFilter AndAlso
                Not String.IsNullOrEmpty(aTaskKeyDto.DefaultValue) AndAlso
                aTaskKeyDto.SqlMetaData IsNot Nothing Then

                Dim lJoinStatement As IJoinStatementForTaskKey = mJoinStatementsForTakKey.FirstOrDefault(Function(x) x.FilterProperties.Contains(aTaskKeyDto.ColumnID))
                If lJoinStatement Is Nothing Then
                    Exit Sub
                End If

                Dim lDefaultValue As Decimal
                ' Parsed with the invariant culture, so '12.5' works under any user culture; 'abc'
                ' ends the method here.
                If Not Decimal.TryParse(aTaskKeyDto.DefaultValue, NumberStyles.Float, CultureInfo.InvariantCulture, lDefaultValue) Then
                    Exit Sub
                End If

                Dim lSelectStatement = lJoinStatement.SelectProperties.First()

                ' Entity SQL: SELECT VALUE of the filter's first select expression FROM its join
                ' table WHERE the join property = @DefaultValue. The value is passed as a
                ' parameter, not as text.
                Dim lSqlStatementBuilder As New StringBuilder("SELECT VALUE " & lSelectStatement.Value)
                Dim lJoinStatementBuilder As New StringBuilder(" FROM RnDConnection." & lJoinStatement.JoinTable)
                Dim lWhereCondition As New StringBuilder(" WHERE " & lJoinStatement.JoinTable & "." & lJoinStatement.JoinProperty & " = @DefaultValue")
                Dim lSqlStatement = lSqlStatementBuilder.Append(lJoinStatementBuilder).Append(lWhereCondition).ToString()
                Dim lQueryResult = Session.Context.ObjectContext.CreateQuery(Of String)(lSqlStatement, New ObjectParameter("DefaultValue", lDefaultValue)).ToObjectList()

                ' Only the first row counts; no row leaves DefaultValueString as it was.
                Dim lFirstValue = lQueryResult.FirstOrDefault()
                If lFirstValue IsNot Nothing Then
                    aTaskKeyDto.DefaultValueString = lFirstValue.ToString()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces a comma-separated name default with a contact ID. The name text moves to
        ''' DefaultValueString, and DefaultValue becomes the matching RndvContact.CONTACT.
        ''' </summary>
        Private Sub SetDefaultValueForContact(ByVal aTaskKeyDto As TaskKeyDTO)
            If Not String.IsNullOrEmpty(aTaskKeyDto.DefaultValue) AndAlso
                aTaskKeyDto.SqlMetaData IsNot Nothing Then

                'Remove Spaces from default Value 
                aTaskKeyDto.DefaultValue = aTaskKeyDto.DefaultValue.Replace(" ", "")
                ' After spaces are removed, 'A, B' becomes 'A,B' and splits into LAST_NAME 'A' and
                ' FIRST_NAME 'B'. A third part adds MIDDLE_NAME; with four or more parts the
                ' middle name is left out.
                Dim lUserNameAddressArray As String() = aTaskKeyDto.DefaultValue.Split(",")
                Dim lParameters As New List(Of ObjectParameter)
                Dim lWhereCondition As String = If(lUserNameAddressArray.Length > 0 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(0)), String.Format(" {0}.{1} = @{1}", "RndvContact", "LAST_NAME"), String.Empty) &
                                        If(lUserNameAddressArray.Length >= 2 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(1)), String.Format(" AND {0}.{1} = @{1}", "RndvContact", "FIRST_NAME"), String.Empty) &
                                        If(lUserNameAddressArray.Length = 3 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(2)), String.Format(" AND {0}.{1} = @{1}", "RndvContact", "MIDDLE_NAME"), String.Empty)
                ' Parameters are added under the same conditions as their WHERE clauses, so each
                ' @name in the condition has its value.
                If lUserNameAddressArray.Length > 0 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(0)) Then
                    lParameters.Add(New ObjectParameter("LAST_NAME", lUserNameAddressArray(0)))
                End If
                If lUserNameAddressArray.Length >= 2 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(1)) Then
                    lParameters.Add(New ObjectParameter("FIRST_NAME", lUserNameAddressArray(1)))
                End If
                If lUserNameAddressArray.Length = 3 AndAlso Not String.IsNullOrEmpty(lUserNameAddressArray(2)) Then
                    lParameters.Add(New ObjectParameter("MIDDLE_NAME", lUserNameAddressArray(2)))
                End If
                Dim lSqlStatementBuilder As New StringBuilder(String.Format("SELECT VALUE {0}.{1}", "RndvContact", "CONTACT"))
                Dim lJoinStatementBuilder As New StringBuilder(" FROM RnDConnection.RndvContact")
                Dim lWhereConditionSb As New StringBuilder(" WHERE " & lWhereCondition)
                Dim lSqlStatement = lSqlStatementBuilder.Append(lJoinStatementBuilder).Append(lWhereConditionSb).ToString()
                ' The first matching contact ID; when several contacts share the name, the first
                ' row returned wins.
                Dim lQueryResult As Object = Session.Context.ObjectContext.CreateQuery(Of Decimal)(lSqlStatement, lParameters.ToArray()).ToObjectList().FirstOrDefault()
                aTaskKeyDto.DefaultValueString = aTaskKeyDto.DefaultValue
                aTaskKeyDto.DefaultValue = lQueryResult.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Builds the Entity SQL that lists the values for a task-filter column. Returns Nothing
        ''' when the column type is not a known entity or no join filter covers the column ID.
        ''' </summary>
        Private Function GetSqlStatement(ByVal aColumnType As String, ByVal aColumnID As String) As String
            Dim lSqlStatement As String
            Dim lJoinStatement As IJoinStatementForTaskKey

            Dim lEntityType = ReflectionHelper.GetEntityMetaData(aColumnType)
            If lEntityType Is Nothing Then
                Log.ErrorFormat("Bad configuration of Task Key. ColumnType '{0}' is not a valid entity.", aColumnType)
                Return Nothing
            End If

            lJoinStatement = mJoinStatementsForTakKey.FirstOrDefault(Function(x) x.FilterProperties.Contains(aColumnID))

            If lJoinStatement Is Nothing Then
                Return Nothing
            End If

            'Example: SELECT Au.AU FROM RnDConnection.RndvAu AS AU INNER JOIN RnDConnection.RndvAuStatus AS AuStatus on AuStatus.STATUS=USED_AS ORDER BY AU.AU ASC
            Dim lSqlStatementBuilder As New StringBuilder("SELECT DISTINCT " & String.Join(", ", lJoinStatement.SelectProperties.Select(Function(x) x.Value & " AS " & x.Key)))
            Dim lJoinStatementBuilder As New StringBuilder(String.Format(" FROM RnDConnection.{0} AS {0}", lEntityType.Name))

            ' For entity E, column C, join table J and property P the result reads: SELECT
            ' DISTINCT ... FROM RnDConnection.E AS E INNER JOIN RnDConnection.J AS J ON J.P = E.C,
            ' then an optional WHERE, then ORDER BY the first select key ASC.
            Dim lFromStatementBuilder As New StringBuilder(String.Format(" INNER JOIN RnDConnection.{0} AS {0} ON {0}.{1} = {2}.{3}", lJoinStatement.JoinTable, lJoinStatement.JoinProperty, lEntityType.Name, aColumnID))
            Dim lOrderByStatementBuilder As New StringBuilder(" ORDER BY " & lJoinStatement.SelectProperties.FirstOrDefault().Key & " ASC")
            Dim lWhereStatementBuilder As New StringBuilder()
            Dim lMultiColumnItem As New TaskKeyValueListDTO()

            ' Versioned configurational entities are limited to active rows, so inactive versions
            ' add no values.
            If GetType(IConfigurationalEntityWithVersioning).IsAssignableFrom(lEntityType.Type) Then
                lWhereStatementBuilder.AppendFormat(" WHERE {0}.{1} = 1", lEntityType.Name, "ACTIVE")
            End If

            lSqlStatement = lSqlStatementBuilder.Append(lJoinStatementBuilder).Append(lFromStatementBuilder).Append(lWhereStatementBuilder).Append(lOrderByStatementBuilder).ToString()

            Return lSqlStatement
        End Function

        ''' <summary>
        ''' A new context per call, holding the full record of the session's user and a Conversion
        ''' evaluator; callers build one for each key.
        ''' </summary>
        Private Function CreateSubstitutionContext() As SubstitutionEvaluationContext
            Dim lContext = New SubstitutionEvaluationContext(Session.CustomizationObjectFactory) With {.User = User.GetFull(Session.User.UserId)}

            lContext.Add(New Conversion())
            Return lContext
        End Function

        ''' <summary>
        ''' Sets ShortDescription for keys whose lowercased ColumnType ends with the description of
        ''' the Attribute, InfoFieldDefinition or LocationType object type. The exact names RndvAu,
        ''' RndvIe and RndvLo are excluded. ColumnID must then be the numeric ID of the referenced
        ''' object.
        ''' </summary>
        Friend Sub SetShortDescription(ByVal aTaskKeyDTO As TaskKeyDTO)
            If {ObjectType.Attribute, ObjectType.InfoFieldDefinition, ObjectType.LocationType}.Any(
                                        Function(x) aTaskKeyDTO.ColumnType.ToLowerInvariant().EndsWith(x.GetDescription)) AndAlso
                                            aTaskKeyDTO.ColumnType <> "RndvAu" AndAlso
                                            aTaskKeyDTO.ColumnType <> "RndvIe" AndAlso
                                            aTaskKeyDTO.ColumnType <> "RndvLo" Then
                Dim lKey As Decimal
                ' A non-numeric ColumnID leaves ShortDescription unset; this parse uses the
                ' current culture.
                If Decimal.TryParse(aTaskKeyDTO.ColumnID, lKey) Then
                    If aTaskKeyDTO.ColumnType.ToLowerInvariant().EndsWith(ObjectType.Attribute.GetDescription()) Then

                        ' Only an active attribute counts. The rows are materialized before the
                        ' first is taken, and its main-language short description is used.
                        Dim lAu = (From Au As RndvAu In Session.Context.RndvAu
                                   Where Au.AU = lKey And Au.ACTIVE = NullableBool.True
                                   Order By Au.SHORT_DESC
                                   Select Au).ToList().FirstOrDefault()

                        If Not lAu Is Nothing Then
                            aTaskKeyDTO.ShortDescription = lAu.SHORT_DESC_MAIN
                        End If
                    End If

                    If aTaskKeyDTO.ColumnType.ToLowerInvariant().EndsWith(ObjectType.InfoFieldDefinition.GetDescription()) Then

                        ' Same lookup for an active info field, again using its main-language
                        ' short description.
                        Dim lIe = (From Ie As RndvIe In Session.Context.RndvIe
                                   Where Ie.IE = lKey And Ie.ACTIVE = NullableBool.True
                                   Order By Ie.SHORT_DESC
                                   Select Ie).ToList().FirstOrDefault()
                        If Not lIe Is Nothing Then
                            aTaskKeyDTO.ShortDescription = lIe.SHORT_DESC_MAIN
                        End If
                    End If

                    If aTaskKeyDTO.ColumnType.ToLowerInvariant().EndsWith(ObjectType.LocationType.GetDescription()) Then

                        ' For location types the plain DESCRIPTION of the active row is used.
                        Dim lLoType = (From LoType As RndvLoType In Session.Context.RndvLoType
                                       Where LoType.LO_TYPE = lKey And LoType.ACTIVE = NullableBool.True
                                       Order By LoType.DESCRIPTION
                                       Select LoType).ToList.FirstOrDefault()
                        If Not lLoType Is Nothing Then
                            aTaskKeyDTO.ShortDescription = lLoType.DESCRIPTION
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Executes a {CF:name} default: '{CF:CurrentUserName.vb}' stores 'CurrentUserName.vb' in
        ''' DefaultValueFunction and replaces DefaultValue with the function's output. Any other
        ''' default, including Nothing, is left alone.
        ''' </summary>
        Friend Sub SetCustomDefValue(ByVal aTaskKeyDto As TaskKeyDTO)

            Dim lRegex As New Regex("^\{CF:(.+)\}$")
            If aTaskKeyDto.DefaultValue Is Nothing OrElse Not lRegex.IsMatch(aTaskKeyDto.DefaultValue) Then
                Return
            End If

            Dim lCustomFunctionName As String = lRegex.Replace(aTaskKeyDto.DefaultValue, "$1")
            aTaskKeyDto.DefaultValueFunction = lCustomFunctionName
            Try
                aTaskKeyDto.DefaultValue = ExecuteDefaultValueCustomFunction(lCustomFunctionName)
            Catch ex As Exception
                ' On failure DefaultValue is blanked rather than left as {CF:...} text, and the
                ' exception goes on to the caller. DefaultValueFunction stays set.
                aTaskKeyDto.DefaultValue = ""
                Throw
            End Try
        End Sub


        ''' <summary>
        ''' Set Task key types for DateInterval items 
        ''' </summary>
        ''' <param name="aTaskKeyDtos"></param>
        ''' <remarks></remarks>
        Friend Sub SetTaskKeyTypesForDateIntervals(ByVal aTaskKeyDtos As IEnumerable(Of TaskKeyDTO))

            ' aTaskKeyDtos.Count - 1 because last element cannnot be TimeStamp type so no need to check
            '                             also last element cannot be TimeStamp To, so this is first check
            For lTaskKeyDtoIndex = 1 To aTaskKeyDtos.OrderBy(Function(x) x.OrderNumber).ToArray().Length - 1
                ' The OrderBy only supplies the count; indexing follows the sequence's own order,
                ' so callers pass lists sorted by ORDER_NR. A date-time or version date range key
                ' followed by a key with the same ColumnType and ColumnID forms a from/to pair.
                ' For positions 2 and 3, key 2 gets KeyPairedWithKeyOFSeq = 3, a list position,
                ' and key 3 becomes secondary. Lists of zero or one key skip the loop.
                If (aTaskKeyDtos(lTaskKeyDtoIndex - 1).DisplayType = DisplayType.DateTimeControl OrElse aTaskKeyDtos(lTaskKeyDtoIndex - 1).DisplayType = DisplayType.VersionDateRangeColumn) AndAlso
                    (aTaskKeyDtos(lTaskKeyDtoIndex - 1).ColumnType) = (aTaskKeyDtos(lTaskKeyDtoIndex).ColumnType) AndAlso
                    (aTaskKeyDtos(lTaskKeyDtoIndex - 1).ColumnID) = (aTaskKeyDtos(lTaskKeyDtoIndex).ColumnID) Then

                    aTaskKeyDtos(lTaskKeyDtoIndex - 1).KeyPairedWithKeyOFSeq = lTaskKeyDtoIndex
                    aTaskKeyDtos(lTaskKeyDtoIndex).IsSecondaryKey = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills empty display titles from the referenced configurational entity and returns the
        ''' keys in a new list of the same objects. A single key with an unknown ColumnType makes
        ''' the whole result Nothing.
        ''' </summary>
        Friend Function GetDisplayTitleOfKeys(ByVal aTaskKeys As List(Of TaskKeyDTO)) As List(Of TaskKeyDTO)

            If Not aTaskKeys.Any() Then
                Return aTaskKeys
            End If

            'Get Translated task key column id
            Dim lTranslatedTaskKeys As New List(Of TaskKeyDTO)
            For Each lTaskKey In aTaskKeys

                ' 'selectDialog' keys are not checked against entities and pass through unchanged.
                If lTaskKey.ColumnType <> "selectDialog" Then
                    Dim lMetaData = ReflectionHelper.GetEntityMetaData(lTaskKey.ColumnType)
                    If lMetaData Is Nothing Then
                        Log.ErrorFormat("Bad configuration of Task Key '{0}'. ColumnType '{1}' is not a valid entity.", lTaskKey.DisplayTitle, lTaskKey.ColumnType)
                        Return Nothing
                    End If

                    If String.IsNullOrEmpty(lTaskKey.DisplayTitle) AndAlso
                        GetType(IFilterableEntity).IsAssignableFrom(lMetaData.Type) Then

                        ' ColumnID must be numeric here; Decimal.Parse throws otherwise.
                        Dim lId As Decimal = Decimal.Parse(lTaskKey.ColumnID)
                        ' Iterates the whole entity set and stops at the first active item with
                        ' the same ID; if none is found, the title stays empty.
                        Dim lSource = Session.Context.Set(lMetaData.Type)
                        For Each lItem As IFilterableEntity In lSource
                            If Decimal.Equals(lItem.ConfigurationalEntity.ID, lId) AndAlso
                                lItem.ConfigurationalEntity.ACTIVE = NullableBool.True Then
                                lTaskKey.DisplayTitle = lItem.ConfigurationalEntity.DisplayTitle
                                Exit For
                            End If
                        Next
                    End If

                End If
                lTranslatedTaskKeys.Add(lTaskKey)
            Next


            Return lTranslatedTaskKeys
        End Function

        ''' <summary>
        ''' Lazily created helpers, each built once per TaskKeys instance on this session; this one
        ''' supplies the full user record for substitution contexts.
        ''' </summary>
        Private ReadOnly Property User As EF.UserManagement.User
            Get
                If mUser Is Nothing Then
                    mUser = New EF.UserManagement.User(Session)
                End If
                Return mUser
            End Get
        End Property

        ''' <summary>
        ''' Extracts task-key substitutions from value-list SQL and substitutes their templates.
        ''' </summary>
        Private ReadOnly Property SubstitutionSyntax As EF.SubstitutionSyntax.SubstitutionSyntax
            Get
                If mSubstitutionSyntax Is Nothing Then
                    mSubstitutionSyntax = New EF.SubstitutionSyntax.SubstitutionSyntax(Session)
                End If
                Return mSubstitutionSyntax
            End Get
        End Property

        ''' <summary>
        ''' Supplies translations and localizable properties for the key DTOs.
        ''' </summary>
        Private ReadOnly Property MultiLanguage As EF.MultiLanguage.MultiLanguage
            Get
                If mMultiLanguage Is Nothing Then
                    mMultiLanguage = New EF.MultiLanguage.MultiLanguage(Session)
                End If
                Return mMultiLanguage
            End Get
        End Property

        ''' <summary>
        ''' Reads stored multicolumn SQL and produces value-list metadata and rows.
        ''' </summary>
        Private ReadOnly Property MultiColumnValueList As EF.MultiColumn.MultiColumnValueList
            Get
                If mMultiColumnValueList Is Nothing Then
                    mMultiColumnValueList = New EF.MultiColumn.MultiColumnValueList(Session)
                End If
                Return mMultiColumnValueList
            End Get
        End Property

        Private ReadOnly Property TaskKey As TaskKey
            Get
                If mTaskKey Is Nothing Then
                    mTaskKey = New TaskKey(Session)
                End If
                Return mTaskKey
            End Get
        End Property

        ''' <summary>
        ''' Instance access to the shared logger.
        ''' </summary>
        Private ReadOnly Property Log As ILog
            Get
                Return sLogger
            End Get
        End Property

#End Region
    End Class
End Namespace
