' Reads an audited object's history and turns the rows into HistoryDTO objects, and adds a history
' row for an entity. The public GetHistory and GetHistoryCount entry points take raw ids, a
' version and an ObjectType name. They treat a first id of 0 as having no history, and send
' RequestTemplateClass to its own view. For other types they build a key-only entity and choose
' the merged query across related history tables or the query on the single history table. Every
' row path ends in a GetHistoryList overload, and each count runs the same query unpaged and
' counts the rows.
Imports System.Data.Common
Imports System.Data.Entity
Imports System.Globalization
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.History
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.History

Namespace History
    Partial Public Class History
        Inherits BusinessObject
        Implements IHistory

        ''' <summary>
        ''' Shared logger; here it only records the warning raised while building a details row.
        ''' </summary>
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(History))

        ''' <summary>
        ''' The session's Context serves every query below, so its lifetime bounds this object's.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#Region "Interface Methods"
        ''' <summary>
        ''' The merged query selects rows from every related history table for the entity's key,
        ''' paged by aSkip and aTake; GetMergedHistoryCount builds the same statement with -1, -1
        ''' and False.
        ''' </summary>
        Public Function GetMergedHistory(aEntity As IAuditable, aSkip As Integer, aTake As Integer) As IEnumerable(Of HistoryDTO) Implements IHistory.GetMergedHistory
            'Get the table list
            Dim tableNames = GetRelatedHistoryEntityTables(aEntity).Select(Function(x) x.Name).ToList()

            'Select the primary keys for the current entity
            Dim primaryKeys = aEntity.GetPrimaryKey()

            'Build the merged sql statement
            Dim historyDynamicQueryBuilder = New HistoryDynamicQueryBuilder()
            ' Runs between reading the keys and building the statement, the same order as in
            ' GetMergedHistoryCount, so both statements start from the same key state.
            SetPrimaryKeys(aEntity, primaryKeys)
            Dim mergedStatement As String = historyDynamicQueryBuilder.BuildMergedDynamicQuery(primaryKeys, tableNames, aSkip, aTake, True)

            'Execute the sql statement
            Dim result = Session.Context.AsObjectContext().CreateQuery(Of DbDataRecord)(mergedStatement).ToList()

            ' The query yields DbDataRecord rows, so the record overload of GetHistoryList maps
            ' them by column name.
            Return GetHistoryList(result)
        End Function

        ''' <summary>
        ''' aObjectId must hold at least one element, since only its first value is read before
        ''' dispatch; a first id of 0 returns an empty list without querying.
        ''' </summary>
        Public Function GetHistory(aObjectId As List(Of Decimal), aObjectVersion As Decimal, aObjectType As String, aSkip As Integer, aTake As Integer, Optional aIsMerged As Boolean = False, Optional aContextKeys As List(Of String) = Nothing) As IEnumerable(Of HistoryDTO) Implements IHistory.GetHistory
            Dim result As IEnumerable(Of HistoryDTO)
            Dim historyObjectType As ObjectType
            Dim aAuditableEntity As IAuditable

            ' VB string comparison treats Nothing and "" as equal, so an empty type name is
            ' rejected here too.
            If aObjectType = Nothing Then
                Throw New BusinessException(GetTranslatedException("EntityHasNoObjectType"))
            End If

            If aObjectId(0) = 0 Then
                result = New List(Of HistoryDTO)
            Else
                ' Enum.Parse is case-sensitive and throws ArgumentException for an unknown name,
                ' while a numeric string parses even when no member has that value.
                historyObjectType = DirectCast([Enum].Parse(GetType(ObjectType), aObjectType), ObjectType)

                ' Request class history comes from one view for all objects, so ids, version and
                ' aIsMerged play no part in this branch.
                If (historyObjectType = ObjectType.RequestTemplateClass) Then
                    result = GetRequestClassHistory(aSkip, aTake).ToList()
                Else
                    ' Only the key is filled in, which is all both history queries read.
                    aAuditableEntity = GetAuditableEntity(aObjectId, aObjectVersion, historyObjectType, aContextKeys)
                    If aIsMerged Then
                        result = GetMergedHistory(aAuditableEntity, aSkip, aTake)
                    Else
                        result = GetHistory(aAuditableEntity, aSkip, aTake)
                    End If
                End If
            End If

            Return result
        End Function

        Public Function GetMergedHistoryCount(aEntity As IAuditable) As Integer
            'Get the table list
            Dim tableNames = GetRelatedHistoryEntityTables(aEntity).Select(Function(x) x.Name).ToList()

            'Select the primary keys for the current entity
            Dim primaryKeys = aEntity.GetPrimaryKey()

            'Build the merged sql statement
            SetPrimaryKeys(aEntity, primaryKeys)
            Dim mergedStatement As String = New HistoryDynamicQueryBuilder().BuildMergedDynamicQuery(primaryKeys, tableNames, -1, -1, False)

            'Execute the sql statement
            Return Session.Context.AsObjectContext().CreateQuery(Of DbDataRecord)(mergedStatement).ToList().Count
        End Function


        ''' <summary>
        ''' Single throws unless the entity type carries exactly one HistoryTableAttribute; its
        ''' TableType names the history table and is the EF set that materializes the rows.
        ''' </summary>
        Public Function GetHistory(aEntity As IAuditable, aSkip As Integer, aTake As Integer) As IEnumerable(Of HistoryDTO) Implements IHistory.GetHistory
            Dim entityType = aEntity.GetType.GetCustomAttributes().OfType(Of HistoryTableAttribute).Single().TableType

            Dim primaryKeys = aEntity.GetPrimaryKey()

            Dim selectStatement As String = GetSelectQuery(primaryKeys, entityType.Name, aSkip, aTake, True)

            ' The non-generic set returns a list of Object, which selects the IStandardAuditEntity
            ' overload of GetHistoryList; Wait blocks, and a query error surfaces wrapped in an
            ' AggregateException.
            Dim operation = Session.Context.Set(entityType).SqlQuery(selectStatement).AsNoTracking.ToListAsync()
            operation.Wait()
            Return GetHistoryList(operation.Result)
        End Function

        ''' <summary>
        ''' Mirrors GetHistory branch by branch so a count matches the rows that call would page
        ''' through; the Integer version widens to Decimal when passed to GetAuditableEntity.
        ''' </summary>
        Public Function GetHistoryCount(aObjectId As List(Of Decimal), aObjectVersion As Integer, aObjectType As String, aIsMerged As Boolean, Optional aContextKeys As List(Of String) = Nothing) As Integer Implements IHistory.GetHistoryCount
            Dim historyObjectType As ObjectType
            Dim aAuditableEntity As IAuditable
            Dim result As Integer

            If aObjectType = Nothing Then
                Throw New BusinessException(GetTranslatedException("EntityHasNoObjectType"))
            End If

            If aObjectId(0) = 0 Then
                result = 0
            Else
                historyObjectType = DirectCast([Enum].Parse(GetType(ObjectType), aObjectType), ObjectType)

                If (historyObjectType = ObjectType.RequestTemplateClass) Then
                    ' With the default take of -1 every row of the view is loaded and mapped, and
                    ' Count counts the resulting DTOs.
                    result = GetRequestClassHistory().Count()
                Else
                    aAuditableEntity = GetAuditableEntity(aObjectId, aObjectVersion, historyObjectType, aContextKeys)
                    If aIsMerged Then
                        result = GetMergedHistoryCount(aAuditableEntity)
                    Else
                        result = GetHistoryCount(aAuditableEntity)
                    End If
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Builds the key of the audited entity of aObjectType (the model's entity carrying that
        ''' ObjectType and a history table): key parts named VERSION or ending in _VERSION take
        ''' aObjectVersion, text parts take aContextKeys in order, the others aObjectId in order.
        ''' The history is read by these keys only, so the record itself is not loaded and the
        ''' history of a deleted object can still be shown.
        ''' </summary>
        Private Function GetAuditableEntity(aObjectId As List(Of Decimal), aObjectVersion As Decimal, aObjectType As ObjectType, aContextKeys As List(Of String)) As IAuditable
            ' Scans the model assembly; only a type's first ObjectTypeAttribute is checked, and
            ' ordering by its Id makes the lowest Id win when several types match.
            Dim lEntityType = (From lType In GetType(RnDConnection).Assembly.GetTypes()
                               Let lObjectType = lType.GetCustomAttributes(GetType(ObjectTypeAttribute), False).OfType(Of ObjectTypeAttribute).FirstOrDefault()
                               Where lObjectType IsNot Nothing AndAlso lObjectType.ObjectType = aObjectType AndAlso
                                     GetType(IAuditable).IsAssignableFrom(lType) AndAlso lType.GetCustomAttributes(GetType(HistoryTableAttribute), False).Any()
                               Order By lObjectType.Id
                               Select lType).FirstOrDefault()
            If lEntityType Is Nothing Then
                Throw New BusinessException(GetTranslatedException("EntityHasNoObjectType"))
            End If

            ' The matched type needs a public parameterless constructor, or Activator throws
            ' MissingMethodException.
            Dim lEntity = DirectCast(Activator.CreateInstance(lEntityType), IAuditable)
            Dim lIdIndex As Integer = 0
            Dim lContextKeyIndex As Integer = 0
            ' Key order from the metadata decides the mapping: with keys A (number), VERSION, B
            ' (text), C (number), ids {12, 7}, version 3 and context keys {"x"}, A gets 12,
            ' VERSION 3, B "x" and C 7.
            For Each lKey In Global.RnD.Model.EF.MetaData.EntityMetaData.GetMetadata(lEntityType).Keys
                If lKey.PropertyName = "VERSION" OrElse lKey.PropertyName.EndsWith("_VERSION") Then
                    lKey.SetValue(lEntity, aObjectVersion)
                ElseIf lKey.Type Is GetType(String) Then
                    ' A text key with no context key left keeps its default, but the index still
                    ' advances so later text keys keep their positions.
                    If aContextKeys IsNot Nothing AndAlso lContextKeyIndex < aContextKeys.Count Then
                        lKey.SetValue(lEntity, aContextKeys(lContextKeyIndex))
                    End If
                    lContextKeyIndex += 1
                ElseIf lIdIndex < aObjectId.Count Then
                    lKey.SetValue(lEntity, aObjectId(lIdIndex))
                    lIdIndex += 1
                End If
            Next
            Return lEntity
        End Function

        ''' <summary>
        ''' A take of -1 loads the whole view unordered; otherwise rows are sorted newest LOGDATE
        ''' first before skipping, and aSkip is read only on that path.
        ''' </summary>
        Public Function GetRequestClassHistory(Optional aSkip As Int32 = -1, Optional aTake As Int32 = -1) As IEnumerable(Of HistoryDTO) Implements IHistory.GetRequestClassHistory
            Dim list As IEnumerable(Of Object)
            If Not aTake = -1 Then
                list = (From x In Session.Context.RndvRtClHs Order By x.LOGDATE Descending).Skip(aSkip).Take(aTake).ToList
            Else
                list = (From x In Session.Context.RndvRtClHs).ToList
            End If

            Return GetHistoryList(list)
        End Function

        ''' <summary>
        ''' Same statement as GetHistory without paging, passing False, and counts the materialized
        ''' rows.
        ''' </summary>
        Public Function GetHistoryCount(aEntity As IAuditable) As Integer
            Dim entityType = aEntity.GetType.GetCustomAttributes().OfType(Of HistoryTableAttribute).Single().TableType
            Dim primaryKeys = aEntity.GetPrimaryKey()
            Dim selectStatement As String = GetSelectQuery(primaryKeys, entityType.Name, -1, -1, False)

            Dim operation = Session.Context.Set(entityType).SqlQuery(selectStatement).AsNoTracking.ToListAsync()
            operation.Wait()
            Return operation.Result.Count
        End Function

        ''' <summary>
        ''' Each row must implement IStandardAuditEntity, or Cast throws InvalidCastException once
        ''' the loop reaches it.
        ''' </summary>
        Public Function GetHistoryList(aList As IEnumerable(Of Object)) As IEnumerable(Of HistoryDTO)
            Dim list = aList.Cast(Of IStandardAuditEntity)
            Dim result As New List(Of HistoryDTO)
            For Each element In list
                Dim itemResult As New HistoryDTO
                BusinessLayer.EF.Common.CustomMapper.Map(element, itemResult)
                itemResult.WindowUser = GetWindowsUser(element.WHO)
                ' Language is resolved only when LANG_ID has a value; this overload also copies
                ' LanguageId itself, which the record overload does not.
                If element.LANG_ID.HasValue Then
                    itemResult.LanguageId = element.LANG_ID.Value
                    itemResult.Language = GetLanguage(element.LANG_ID)
                End If

                Dim result2 = GetHistoryDetailsResult(itemResult)
                ' A details lookup that returns Nothing counts as 0 rather than failing.
                itemResult.DetailsCount = If(result2 IsNot Nothing, result2.Count(), 0)
                result.Add(itemResult)
            Next

            Return result
        End Function

        ''' <summary>
        ''' Columns are read by name, so each record must have LANG_ID and WHO; a DBNull LANG_ID
        ''' leaves Language unset.
        ''' </summary>
        Public Function GetHistoryList(aList As IEnumerable(Of DbDataRecord)) As IEnumerable(Of HistoryDTO)
            Dim result As New List(Of HistoryDTO)
            For Each record In aList
                Dim itemResult As New HistoryDTO
                BusinessLayer.EF.Common.CustomMapper.Map(record, itemResult)
                If Not DBNull.Value.Equals(record("LANG_ID")) Then
                    itemResult.Language = GetLanguage(Convert.ToDecimal(record("LANG_ID"), CultureInfo.InvariantCulture))
                End If
                ' WHO has no DBNull check, and Convert.ToDecimal throws InvalidCastException on
                ' DBNull, so every row needs a value here.
                itemResult.WindowUser = GetWindowsUser(Convert.ToDecimal(record("WHO"), CultureInfo.InvariantCulture))
                Dim result2 = GetHistoryDetailsResult(itemResult)
                itemResult.DetailsCount = If(result2 IsNot Nothing, result2.Count(), 0)
                result.Add(itemResult)
            Next

            Return result
        End Function

        Public Function GetHistoryDetails(aJsonDTO As String) As IEnumerable(Of HistoryDetailsDTO) Implements IHistory.GetHistoryDetails
            ' The JSON must describe a HistoryDTO; any other IBaseDTO fails the DirectCast with
            ' InvalidCastException.
            Dim dto = DirectCast(aJsonDTO.Deserialize(Of IBaseDTO)(), HistoryDTO)
            If String.IsNullOrEmpty(dto.DetailsTable) Then
                Return New List(Of HistoryDetailsDTO)
            End If

            ' The details table type is passed on to FillAuditValues for every property row.
            Dim detailsTableType = TypeHelpers.GetTypeByName(Of BaseEntity)(dto.DetailsTable)

            Dim result = GetHistoryDetailsResult(dto)

            Dim aCurrentUserLanguage = Session.UserAppLanguagePref
            ' The user's language preference must be a valid culture name;
            ' CultureNotFoundException is thrown here, outside the per-item Try, and ends the
            ' whole call.
            Dim aCultureInfo = New CultureInfo(aCurrentUserLanguage)

            Dim resultList As New List(Of HistoryDetailsDTO)
            For Each itemResult In result
                Dim item As New HistoryDetailsDTO
                BusinessLayer.EF.Common.CustomMapper.Map(itemResult, item)

                ' Each item has its own Try, so a property whose lookup or value filling throws
                ' still appears, named by its key, and the other rows are unaffected.
                Try
                    Dim resourceManager As System.Resources.ResourceManager = GetResource("AuditProperties")
                    ' GetString returns Nothing for a missing key rather than throwing, so the
                    ' key name is used directly in that case.
                    item.PropertyName = If(resourceManager.GetString(item.PropertyKeyName, aCultureInfo), item.PropertyKeyName)

                    FillAuditValues(item, detailsTableType, resourceManager, aCultureInfo)
                Catch ex As Exception
                    item.PropertyName = item.PropertyKeyName

                    Dim errorMessage = [String].Format("Audit property is not defined in the corresponding resource file!")
                    Log.Warn(errorMessage, ex)
                End Try

                resultList.Add(item)
            Next

            Return resultList
        End Function

        Public Sub AddHistoryToEntity(aEntity As IEntity, aWhatString As String, aWhatDescription As String, aWhyString As String)
            Dim manager = New HistoryManager(Session)
            ' GetHistoryInstance is Shared, while the manager instance is needed only for
            ' SetStandardAuditTrail.
            Dim auditEntity As IStandardAuditEntity = HistoryManager.GetHistoryInstance(aEntity)
            ' The entity must implement IAuditable, or DirectCast throws InvalidCastException.
            Dim auditObject = DirectCast(aEntity, IAuditable)
            auditObject.WHAT = aWhatString
            auditObject.WHAT_DESCRIPTION = aWhatDescription
            ' WHAT and WHAT_DESCRIPTION are set on the entity first so they are present when it is
            ' passed here with the reason.
            manager.SetStandardAuditTrail(auditEntity, aWhyString, auditObject, Nothing, False)

            Dim historyList As New List(Of HistoryObject)
            ' The history row is tied to its entity through the serialized primary key.
            historyList.Add(New HistoryObject With {.EntityKey = ObjectIdsSerializer.Serialize(auditObject.GetPrimaryKey()), .StandardAuditEntity = auditEntity})
            Session.Context.AddHistoryEntities(historyList)
        End Sub
#End Region
    End Class
End Namespace
