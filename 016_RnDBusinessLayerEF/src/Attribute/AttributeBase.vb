Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities

Namespace Attribute
    ''' <summary>
    ''' The saving half of AttributeBase: new attributes are added, changed ones updated and
    ''' dropped ones removed, each row stamped with the WHAT code and audit values its subclass
    ''' gives, as the info profile links of a type are saved.
    ''' </summary>
    Partial Public MustInherit Class AttributeBase(Of TAttributeEntityType As {Class, IAuditable, IHasLocalizableValue, IHasAttributeEntity(Of RndvAu), New}, TEntity As RnD.Common.IEntity)

        Protected Friend MustOverride Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Protected Friend MustOverride Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Protected Friend MustOverride Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

        ''' <summary>
        ''' The AUSEQ a new attribute of the parent takes.
        ''' </summary>
        Protected MustOverride Function GetSequenceNumber(aParentInstance As TEntity) As Decimal

        ''' <summary>
        ''' A new attribute matches an old one by ID and Sequence; each match leaves the old list,
        ''' and the old attributes left over are removed.
        ''' </summary>
        Private Sub Save(ByVal aNewAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO), ByVal aOldAttributes As List(Of BusinessLayer.Interfaces.Model.AttributeDTO), ByVal aParentInstance As TEntity)
            Dim lOldAttributes = If(aOldAttributes, New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)).ToList()
            For Each lNewAttribute In aNewAttributes
                Dim lOldAttribute = lOldAttributes.FirstOrDefault(Function(x) Equals(x.ID, lNewAttribute.ID) AndAlso Equals(x.Sequence, lNewAttribute.Sequence))
                If lOldAttribute IsNot Nothing Then
                    lOldAttributes.Remove(lOldAttribute)
                End If
                Dim lItemFromDb = If(lNewAttribute.Sequence.HasValue, GetAttributeEntity(aParentInstance, lNewAttribute), Nothing)
                AddOrUpdate(lNewAttribute, lOldAttribute, lItemFromDb, aParentInstance)
            Next
            For Each lOldAttribute In lOldAttributes
                Dim lItemFromDb = GetAttributeEntity(aParentInstance, lOldAttribute)
                If lItemFromDb IsNot Nothing Then
                    RemoveAttribute(lOldAttribute, lItemFromDb)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The new row takes the parent's keys and, without a Sequence, the next AUSEQ.
        ''' </summary>
        Protected Function AddAttribute(ByVal aNewAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aOperationalEntity As TEntity) As Boolean
            Dim lAttributeEntity As New TAttributeEntityType
            CustomMapper.Map(aNewAttributeDTO, lAttributeEntity)
            MapEntityKeys(lAttributeEntity, aOperationalEntity)
            If Not aNewAttributeDTO.Sequence.HasValue Then
                CType(CObj(lAttributeEntity), IAttributeEntity).AUSEQ = GetSequenceNumber(aOperationalEntity)
            End If
            Stamp(lAttributeEntity, GetAddedState(lAttributeEntity), aNewAttributeDTO)
            AttributeDbSet.Add(lAttributeEntity)
            Return True
        End Function

        ''' <summary>
        ''' False when the attribute did not change.
        ''' </summary>
        Private Function UpdateAttribute(ByVal aNewAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aOldAttributeDto As BusinessLayer.Interfaces.Model.AttributeDTO, ByVal aItemFromDb As TAttributeEntityType, ByVal aOperationalEntity As TEntity) As Boolean
            If aOldAttributeDto IsNot Nothing AndAlso Not CompareObjectsUtils.GetObjectComparer().Compare(aNewAttributeDTO, aOldAttributeDto).Differences.Any() Then
                Return False
            End If
            CustomMapper.Map(aNewAttributeDTO, aItemFromDb)
            Stamp(aItemFromDb, GetUpdatedState(aItemFromDb), aNewAttributeDTO)
            Return True
        End Function

        Private Sub Stamp(ByVal aAttributeEntity As TAttributeEntityType, ByVal aDetails As AttributeAuditDetails, ByVal aAttributeDTO As BusinessLayer.Interfaces.Model.AttributeDTO)
            aAttributeEntity.WHAT = aDetails.What
            Dim lValues = If(aDetails.Values, New Dictionary(Of String, Object))
            If Not lValues.ContainsKey("AU_SHORT_DESC") Then lValues.Add("AU_SHORT_DESC", aAttributeDTO.ShortDescription)
            aAttributeEntity.SetAuditWhatDescription(aAttributeEntity.WHAT, Session, Nothing, lValues)
        End Sub

        ''' <summary>
        ''' Throws when an attribute whose definition requires a comment gets a value other than the non-blank one
        ''' stored, without a comment (as the info fields' CheckCommentRequired). T is the attribute rows' entity;
        ''' a row is read, untracked, by its key: the parent id, then the helper's PathIds.
        ''' </summary>
        Friend Sub CheckCommentRequired(Of T As {Class, IAttributeEntity})(aAttributes As List(Of AttributeHelper), aParentId As Decimal?)
            If aAttributes Is Nothing OrElse Not aAttributes.Any OrElse Not aParentId.HasValue Then Return
            For Each lAttribute In aAttributes.Where(Function(x) String.IsNullOrWhiteSpace(x.Comment))
                Dim lDefinition = Session.Context.RndvAu.FindFast(Session.Context, lAttribute.AttributeId, lAttribute.AttributeVersion)
                If lDefinition Is Nothing OrElse lDefinition.COMMENT_REQUIRED <> Global.RnD.Common.Enums.NullableBool.True Then Continue For
                Dim lKeys As New List(Of Object) From {aParentId.Value}
                lKeys.AddRange(lAttribute.PathIds.Cast(Of Object))
                Dim lStored = Session.Context.Set(Of T)().FindAsNoTracking(Session, lKeys.ToArray)
                If lStored IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(lStored.VALUE) AndAlso lStored.VALUE <> lAttribute.Value Then
                    Throw New Global.RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("AttributeComment"), lDefinition.SHORT_DESC))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies the attribute rows aPredicate selects to the parent aDestinationId (same attributes, sequences
        ''' and values) as new rows of the context, and gives them as DTOs.
        ''' </summary>
        Friend Function CopyAttributes(Of T As {Class, IAttributeEntity})(aDbSet As DbSet(Of T), aPredicate As Linq.Expressions.Expression(Of Func(Of T, Boolean)), aDestinationId As Decimal) As List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
            Dim lResult As New List(Of BusinessLayer.Interfaces.Model.AttributeDTO)
            For Each lAttribute In aDbSet.AsNoTracking.Where(aPredicate).ToList
                lAttribute.ROOT_PARENT_ID = aDestinationId
                aDbSet.AddFast(Session.Context, lAttribute)
                lResult.Add(GetAssociatedAttributeEntity(Session.Context.RndvAu.FindFast(Session.Context, lAttribute.AU, lAttribute.AU_VERSION), lAttribute))
            Next
            Return lResult
        End Function

    End Class
End Namespace
