' Manages standard comments (RndvComment rows keyed by COMMENT_GROUP and SEQ) and comments
' recorded in the audit history of lifecycle entities. Standard comments are read as CommentDTO
' projections, created with the next sequence after the group's highest, and updated or removed
' through the session context. No method here calls SaveChanges. History comments are written by
' temporarily setting the entity's WHAT to the added-comment marker, building a history entity
' through HistoryManager and handing it to the context. They are read back by a raw SQL query on
' the entity's history table filtered on WHAT = 'AddedComment'. Every member works through the one
' session given to the constructor.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Comment
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Model
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.History
Imports RnD.Security
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF


Namespace Comment

    Partial Public Class Comment
        Implements IComment

        ''' <summary>
        ''' Every query and change in this class goes through this session's Context.
        ''' </summary>
        Private ReadOnly mSession As ISession(Of RnDConnection)
        Private mHistoryManager As HistoryManager
        Private ReadOnly mEntityAccessor As EntityAccessor

#Region "IComment implementation"

        ''' <summary>
        ''' The accessor and the history manager are built over the same session, so their reads and
        ''' writes share one context with this class.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            mSession = aSession
            mEntityAccessor = New EntityAccessor(mSession)
            mHistoryManager = New HistoryManager(mSession)
        End Sub

        ''' <summary>
        ''' Returns a deferred query, run only when enumerated. A comment matches when its group
        ''' equals the description of commentGroup or the literal "any", so "any" comments are
        ''' offered for every object type.
        ''' </summary>
        Public Function GetHeader(commentGroup As ObjectType) As IQueryable(Of BusinessLayer.Interfaces.Model.CommentDTO) Implements IComment.GetHeader
            Dim groupDescription As String = commentGroup.GetDescription()
            Dim query = From comm In mSession.Context.RndvComment Where comm.COMMENT_GROUP = groupDescription Or comm.COMMENT_GROUP = "any"

            Return From comm In query
                Select New BusinessLayer.Interfaces.Model.CommentDTO With
                    {
                        .Comment = comm.STD_COMMENT,
                        .CommentGroup = comm.COMMENT_GROUP,
                        .Sequence = comm.SEQ
                    }
        End Function

        ''' <summary>
        ''' SingleOrDefault returns Nothing when no row matches and throws when more than one row
        ''' does. CommentGroup is copied from the argument, not read from the row.
        ''' </summary>
        Public Function GetHeader(commentGroup As String, sequenceNumber As Decimal) As BusinessLayer.Interfaces.Model.CommentDTO Implements IComment.GetHeader
            Dim query = From comm In mSession.Context.RndvComment Where comm.COMMENT_GROUP = commentGroup AndAlso comm.SEQ = sequenceNumber
            Dim result = (From comm In query
                          Select New BusinessLayer.Interfaces.Model.CommentDTO With
                              {
                                  .Comment = comm.STD_COMMENT,
                                  .CommentGroup = commentGroup,
                                  .Sequence = comm.SEQ
                              }).SingleOrDefault()

            Return result
        End Function

        ''' <summary>
        ''' Comments have no extra detail, so the full view is the header query itself.
        ''' </summary>
        Public Function GetFull(commentGroup As ObjectType) As IQueryable(Of BusinessLayer.Interfaces.Model.CommentDTO) Implements IComment.GetFull
            Return GetHeader(commentGroup)
        End Function

        ''' <summary>
        ''' Same lookup as the header overload, with the same Nothing-when-absent result.
        ''' </summary>
        Public Function GetFull(commentGroup As String, sequenceNumber As Decimal) As BusinessLayer.Interfaces.Model.CommentDTO Implements IComment.GetFull
            Return GetHeader(commentGroup, sequenceNumber)
        End Function


        ''' <summary>
        ''' The JSON is read as an IDTOWithLifecycle and then passed to the DTO overload.
        ''' </summary>
        Public Function GetHeaders(aJsonDto As String) As IEnumerable(Of BusinessLayer.Interfaces.Model.HistoryDTO) Implements IComment.GetHeaders
            Dim dto = aJsonDto.Deserialize(Of IDTOWithLifecycle)()
            Return GetHeaders(dto)
        End Function

        ''' <summary>
        ''' Determine whether a lifecycle state change requires a comment
        ''' </summary>
        ''' <param name="ssfrom">ssfrom id from which transition happens</param>
        ''' <param name="lc">lifecycle id</param>
        ''' <returns>true when comment is required otherwise false if not or can't find in the LC_TR table (transition not found)</returns>
        Public Function IsCommentRequiredForReanalysis(ssfrom As Decimal?, lc As Decimal?) As Boolean Implements IComment.IsCommentRequiredForReanalysis
            ' The join keeps only transitions whose SS_TO equals SS_AFTER_REANALYSIS of the
            ' lifecycle with the same LC and VERSION. For example, with ssfrom 5 and a lifecycle
            ' whose reanalysis state is 7, only the 5-to-7 transition is considered.
            Dim aLcTrs = From lctr In mSession.Context.RndvLcTr
                Join lc1 In mSession.Context.RndvLc On New With {Key .LC = lctr.LC, Key .VERSION = lctr.VERSION, Key .SS = lctr.SS_TO} Equals New With {Key .LC = lc1.LC, Key .VERSION = lc1.VERSION, Key .SS = lc1.SS_AFTER_REANALYSIS.Value}
                Where lctr.SS_FROM = ssfrom AndAlso lctr.LC = lc
                Select lctr.COMMENT_REQUIRED

            ' One matching transition flagged True is enough. If no transition matches, the result
            ' is False.
            Return aLcTrs.Any(Function(x) x = NullableBool.True)
        End Function

        ''' <summary>
        ''' The entity's class must carry exactly one HistoryTableAttribute, or Single throws. The
        ''' rows come back newest first because the query orders by LOGDATE descending.
        ''' </summary>
        Public Function GetHeaders(aDTO As IBaseDTO) As IEnumerable(Of BusinessLayer.Interfaces.Model.HistoryDTO) Implements IComment.GetHeaders
            Dim lEntity = aDTO.GetEntity(Of IAuditable)(mSession)
            Dim lHistoryTableType = lEntity.GetType().GetCustomAttributes().OfType(Of HistoryTableAttribute)().Single().TableType
            Dim lPrimaryKeys = lEntity.GetPrimaryKey()
            Dim lQuery As String = GetSelectQuery(lPrimaryKeys, lHistoryTableType.Name, True)
            Dim lData = mSession.Context.Set(lHistoryTableType).SqlQuery(lQuery).AsNoTracking().ToListAsync()

            ' The asynchronous query is waited on synchronously. A failure surfaces through the
            ' task as an AggregateException.
            lData.Wait()

            ' Cast requires the history table type to implement IStandardAuditEntity.
            Dim lEntries = lData.Result.Cast(Of IStandardAuditEntity)()
            Dim lResult As New List(Of BusinessLayer.Interfaces.Model.HistoryDTO)
            For Each item As IStandardAuditEntity In lEntries
                Dim lHistory As New BusinessLayer.Interfaces.Model.HistoryDTO()
                CustomMapper.Map(item, lHistory)

                ' WHO holds a user id. It becomes the username of an active user, or Nothing.
                lHistory.WindowUser = GetWindowsUser(item.WHO)
                lResult.Add(lHistory)
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Builds the SQL text with the first key after WHERE and every other key joined by AND.
        ''' For example, keys SC=12 and SS=3 on table X give "Select * FROM [RndSuite].X WHERE SC =
        ''' '12'  AND SS = '3' AND WHAT = 'AddedComment' ORDER BY LOGDATE DESC". First throws on an
        ''' empty list.
        ''' </summary>
        Private Function GetSelectQuery(aPrimaryKeys As List(Of PrimaryKey), aHistoryTableName As String, aOrderByDateDesc As Boolean) As String
            Dim lBuilder As New StringBuilder()
            lBuilder.AppendFormat("Select * FROM [RndSuite].{0} WHERE ", aHistoryTableName)
            Dim lFirst As PrimaryKey = aPrimaryKeys.First()
            lBuilder.AppendFormat("{0} = {1} ", lFirst.Name, FormatValue(lFirst.Value))
            ' The first key is removed from the list passed in, so the caller's list is one entry
            ' shorter after this call.
            aPrimaryKeys.Remove(lFirst)
            For Each key As PrimaryKey In aPrimaryKeys
                lBuilder.AppendFormat(" AND {0} = {1}", key.Name, FormatValue(key.Value))
            Next
            lBuilder.AppendFormat(" AND WHAT = 'AddedComment'")
            If aOrderByDateDesc Then
                lBuilder.Append(" ORDER BY LOGDATE DESC")
            End If

            Return lBuilder.ToString()
        End Function

        <SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")>
        Private Function GetWindowsUser(aUserId As Decimal) As String
            ' Users already loaded into the context are searched first, which avoids a database
            ' query. Inactive or unknown ids yield Nothing.
            Dim lUser = mSession.Context.RndvUs.Local.SingleOrDefault(Function(x) x.US = aUserId AndAlso x.ACTIVE = NullableBool.True)
            If lUser Is Nothing Then
                lUser = mSession.Context.RndvUs.SingleOrDefault(Function(x) x.US = aUserId AndAlso x.ACTIVE = NullableBool.True)
            End If
            If lUser IsNot Nothing Then
                Return lUser.USERNAME
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' The value must implement IConvertible. Invariant culture keeps decimals as "1.5"
        ''' whatever the thread culture is. Single quotes are doubled, so O'Neil becomes 'O''Neil'.
        ''' Empty or whitespace-only text becomes ''.
        ''' </summary>
        Private Function FormatValue(aValue As Object) As String
            Dim value As String = DirectCast(aValue, IConvertible).ToString(CultureInfo.InvariantCulture)
            If Not String.IsNullOrEmpty(value.Trim()) Then
                Return "'" & value.Replace("'", "''") & "'"
            End If
            Return "''"
        End Function

        ''' <summary>
        ''' A blank or whitespace comment is ignored for the whole batch. Otherwise each serialized
        ''' DTO goes through the non-forced path, so LAST_COMMENT rules decide whether history is
        ''' written.
        ''' </summary>
        Public Sub AddHistoryComment(aData As List(Of String), aComment As String) Implements IComment.AddHistoryComment
            If Not String.IsNullOrWhiteSpace(aComment) Then
                For Each lDtoSerialized As String In aData
                    Dim lEntity = lDtoSerialized.Deserialize(Of IDTOWithLifecycle)().GetEntity(Of IEntity)(mSession)
                    AddHistoryComment(lEntity, aComment)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Forced, so a history entry is always written for the DTO's entity.
        ''' </summary>
        Public Sub AddHistoryComment(aDto As IDTOWithLifecycle, aComment As String)
            Dim lEntity = aDto.GetEntity(Of IEntity)(mSession)
            AddHistoryComment(lEntity, aComment, True)
        End Sub

        ''' <summary>
        ''' The entity must support LAST_COMMENT, or a BusinessException names the DTO type.
        ''' </summary>
        Public Function Add(aDTO As IDTOWithLifecycle, aComment As String) As BusinessLayer.Interfaces.Model.HistoryDTO Implements IComment.Add
            Dim lEntity = TryCast(mEntityAccessor.GetEntity(aDTO), IEntityWithLastComment)
            If lEntity Is Nothing Then
                Throw New BusinessException($"Can't find the Entity of {aDTO.GetType().Name}.")
            End If

            Dim lAuditableEntity = DirectCast(lEntity, IAuditable)
            If lAuditableEntity Is Nothing Then
                Throw New BusinessException($"The Entity {ObjectContext.GetObjectType(lEntity.GetType())} is not auditable.")
            End If

            ' Forced, so the comment always reaches the history table as well as LAST_COMMENT.
            AddHistoryComment(lAuditableEntity, aComment, True)

            Dim lResultDto = New BusinessLayer.Interfaces.Model.HistoryDTO
            ' The returned DTO is mapped from a separate history instance, filled the same way as
            ' the one added to the context.
            Dim lEntry As IStandardAuditEntity = HistoryManager.GetHistoryInstance(lEntity)
            mHistoryManager.SetStandardAuditTrail(lEntry, aComment, CType(lEntity, IAuditable), String.Empty, False)
            CustomMapper.Map(lEntry, lResultDto)

            Return lResultDto
        End Function

        ''' <summary>
        ''' A new, unsaved comment of the group aKey, numbered after the group's highest sequence.
        ''' </summary>
        Public Function Create(key As String) As BusinessLayer.Interfaces.Model.CommentDTO Implements IComment.Create
            ' The sequence is read from the database at call time. The DTO is not added to the
            ' context.
            Return New BusinessLayer.Interfaces.Model.CommentDTO With {.CommentGroup = key, .Sequence = GetNextSequence(key)}
        End Function

        ''' <summary>
        ''' Adds the comment; one without a sequence is numbered after the group's highest.
        ''' </summary>
        Public Sub Create(fullRequest As BusinessLayer.Interfaces.Model.CommentDTO) Implements IComment.Create
            ' A supplied Sequence is kept as is. A missing one is computed, so a group holding 1,
            ' 2 and 5 gets 6.
            Dim lComment As New RndvComment With {
                .COMMENT_GROUP = fullRequest.CommentGroup,
                .SEQ = If(fullRequest.Sequence, GetNextSequence(fullRequest.CommentGroup)),
                .STD_COMMENT = fullRequest.Comment}
            mSession.Context.RndvComment.Add(lComment)
        End Sub

        ''' <summary>
        ''' Changes the text of the comment with the DTO's group and sequence.
        ''' </summary>
        Public Sub Update(fullRequest As BusinessLayer.Interfaces.Model.CommentDTO) Implements IComment.Update
            ' GetComment throws a BusinessException if no comment has this group and sequence.
            GetComment(fullRequest.CommentGroup, fullRequest.Sequence).STD_COMMENT = fullRequest.Comment
        End Sub

        ''' <summary>
        ''' Removes the comment whose primary key (COMMENT_GROUP, SEQ) aKey holds, serialized as
        ''' ObjectIdsSerializer writes it.
        ''' </summary>
        Public Sub Delete(key As String) Implements IComment.Delete
            ' The keys must hold exactly one COMMENT_GROUP entry and one SEQ entry, or Single
            ' throws. SEQ is converted with invariant culture.
            Dim lKeys = ObjectIdsSerializer.Deserialize(key)
            Dim lGroup = CStr(lKeys.Single(Function(x) x.Name = NameOf(RndvComment.COMMENT_GROUP)).Value)
            Dim lSequence = Convert.ToDecimal(lKeys.Single(Function(x) x.Name = NameOf(RndvComment.SEQ)).Value, CultureInfo.InvariantCulture)
            mSession.Context.RndvComment.Remove(GetComment(lGroup, lSequence))
        End Sub

        Private Function GetNextSequence(aGroup As String) As Decimal
            ' Casting to Decimal? makes Max return Nothing on an empty group instead of throwing.
            ' An empty group then gets 1, and a highest SEQ of 4 gets 5.
            Dim lMax = mSession.Context.RndvComment.Where(Function(x) x.COMMENT_GROUP = aGroup).Select(Function(x) CType(x.SEQ, Decimal?)).Max()
            Return If(lMax, 0D) + 1D
        End Function

        Private Function GetComment(aGroup As String, aSequence As Decimal?) As RndvComment
            ' The result is Nothing when no row matches, which is turned into a BusinessException
            ' naming group;sequence.
            Dim lComment = mSession.Context.RndvComment.SingleOrDefault(Function(x) x.COMMENT_GROUP = aGroup AndAlso x.SEQ = aSequence)
            If lComment Is Nothing Then
                Throw New BusinessException($"The comment {aGroup};{aSequence} does not exist.")
            End If
            Return lComment
        End Function

#End Region

        ''' <summary>
        ''' Add a comment to history table. In regular case LAST_COMMENT field is also populated in entity.
        ''' </summary>
        ''' <param name="aForce">When false LAST_COMMENT is considered</param>
        Public Sub AddHistoryComment(aEntity As IEntity, aComment As String, Optional aForce As Boolean = False) Implements IComment.AddHistoryComment
            ' The entity must implement IAuditable, or the DirectCast throws. LAST_COMMENT support
            ' is optional.
            Dim lEntityWithComment = TryCast(aEntity, IEntityWithLastComment)
            Dim lEntityAuditable = DirectCast(aEntity, IAuditable)
            ' The LAST_COMMENT-only path is taken only when the call is not forced, the entity has
            ' LAST_COMMENT, and the stored text differs. For example, with no force, LAST_COMMENT
            ' "a" and comment "b", only the field changes. Forced calls, entities without
            ' LAST_COMMENT and repeated text write a history entry.
            Dim onlyUpdateLastComment As Boolean = Not aForce AndAlso lEntityWithComment IsNot Nothing AndAlso Not lEntityWithComment.LAST_COMMENT = aComment

            Dim lOriginalWhat As String = lEntityAuditable.WHAT
            ' WHAT is set before the history entry is built, so the entry is marked as an added
            ' comment and GetHeaders' WHAT filter finds it.
            lEntityAuditable.WHAT = What.AddedComment.GetDescription()
            If onlyUpdateLastComment Then
                lEntityWithComment.LAST_COMMENT = aComment
            Else
                Dim aHistoryManager As New HistoryManager(mSession)

                Dim lHistoryEntity = HistoryManager.GetHistoryInstance(aEntity)
                Dim historyObjects = New List(Of HistoryObject)

                If lEntityWithComment IsNot Nothing Then
                    lEntityWithComment.LAST_COMMENT = aComment
                End If

                aHistoryManager.SetStandardAuditTrail(lHistoryEntity, aComment, lEntityAuditable, Nothing, False)
                ' The history entry is keyed by the entity's serialized primary key.
                historyObjects.Add(New HistoryObject With {.EntityKey = ObjectIdsSerializer.Serialize(lEntityAuditable.GetPrimaryKey()), .StandardAuditEntity = lHistoryEntity})
                mSession.Context.AddHistoryEntities(historyObjects)
            End If
            ' WHAT is restored only when it had a non-empty value. Otherwise it stays set to the
            ' added-comment marker.
            If Not String.IsNullOrEmpty(lOriginalWhat) Then
                lEntityAuditable.WHAT = lOriginalWhat
            End If
        End Sub

    End Class


End Namespace
