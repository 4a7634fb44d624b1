' Keeps a protocol's cell-parameter-profile rows in the Entity Framework context in step with a
' list of DTOs, and reads those rows back as DTOs. Update compares the new and old lists, and only
' when they differ does Save walk the new list. For each new DTO, Save pairs it with an identical
' old DTO and with the stored entity found by key fields, then adds or updates it. Afterwards it
' removes the stored entities for old DTOs that no new DTO matched. Every staged change is tagged
' in the entity's WHAT field with a What value, and nothing here commits the context.
#Region "Imports"

Imports System.Data.Entity
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Interfaces

Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Common.CustomMapper

#End Region

Namespace Protocol
    ''' <summary>
    ''' Business object whose work all goes through the Session passed to the base class, reading
    ''' and staging changes in Session.Context.
    ''' </summary>
    Public Class ProtocolCellParameterProfiles
        Inherits Base.BusinessObject
        Implements IProtocolProtocolCellParameterProfiles

#Region "Ctor"
        ''' <summary>
        ''' Friend, so only code in this assembly can create it; the session is handed straight to
        ''' the base class.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

        ''' <summary>
        ''' Entry point for saving. Save removes matched entries from
        ''' aOldProtocolCellParameterProfiles, so after a call with differences the caller's old
        ''' list holds only the entries that no new DTO matched.
        ''' </summary>
        Friend Sub Update(
            ByVal aNewProtocolCellParameterProfiles As List(Of ProtocolCellParameterProfileDTO),
            ByVal aOldProtocolCellParameterProfiles As List(Of ProtocolCellParameterProfileDTO),
            ByVal aParentId As Decimal?,
            ByVal aParentVersion As Decimal?)
            Dim lProtocolObjectModelComparer As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer()
            Dim lcomparisonResult As ComparisonResult =
                lProtocolObjectModelComparer.Compare(aNewProtocolCellParameterProfiles, aOldProtocolCellParameterProfiles)
            ' When the comparer finds no difference, the method returns without touching the
            ' context at all.
            If lcomparisonResult.Differences.Any Then
                Save(aNewProtocolCellParameterProfiles, aOldProtocolCellParameterProfiles, aParentId, aParentVersion)
            End If
        End Sub

        ''' <summary>
        ''' Throws BusinessException through GetProtocol when no protocol has this id and version.
        ''' The rows are mapped into a List first, so the returned IQueryable runs further queries
        ''' in memory and not against the database.
        ''' </summary>
        Friend Function GetFullRelations(
            ByVal aProtocolId As Decimal?,
            ByVal aProtocolVersion As Decimal?) As IQueryable(Of ProtocolCellParameterProfileDTO) _
            Implements IProtocolProtocolCellParameterProfiles.GetFullRelations
            Dim lProtocol As RndvPt = GetProtocol(aProtocolId, aProtocolVersion)
            Dim lFullRelations As New List(Of ProtocolCellParameterProfileDTO)
            Dim lProtocolCellParameterProfile As ProtocolCellParameterProfileDTO

            ' Each related entity is copied into its own fresh DTO, so the DTOs returned are not
            ' tied to the tracked entities.
            For Each protocolCellParameterProfile As RndvPtCellPp In lProtocol.RndvPtCellPp
                lProtocolCellParameterProfile = New ProtocolCellParameterProfileDTO
                Map(protocolCellParameterProfile, lProtocolCellParameterProfile)
                lFullRelations.Add(lProtocolCellParameterProfile)
            Next
            Return lFullRelations.AsQueryable
        End Function

        ''' <summary>
        ''' The old list is an ICollection because matched entries are removed from it as the loop
        ''' runs; whatever is left at the end drives the deletions.
        ''' </summary>
        Private Sub Save(
            ByVal aNewProtocolCellParameterProfiles As IEnumerable(Of ProtocolCellParameterProfileDTO),
            ByVal aOldProtocolCellParameterProfiles As ICollection(Of ProtocolCellParameterProfileDTO),
            ByVal aParentId As Decimal?,
            ByVal aParentVersion As Decimal?)

            Dim lOldProtocolCellParameterProfile As ProtocolCellParameterProfileDTO
            Dim lItemFromDb As RndvPtCellPp
            For Each lNewProtocolCellParameterProfile In aNewProtocolCellParameterProfiles
                ' An old DTO matches only if all thirteen fields are equal, including its own
                ' Protocol and Version. A DTO whose Sequence or context keys changed therefore
                ' finds no partner, and the old version is left in the list to be deleted later.
                lOldProtocolCellParameterProfile =
                    aOldProtocolCellParameterProfiles.FirstOrDefault(
                        Function(aX) _
                            (aX.Protocol.Equals(lNewProtocolCellParameterProfile.Protocol)) _
                            AndAlso (aX.Version.Equals(lNewProtocolCellParameterProfile.Version)) _
                            AndAlso (aX.ProtocolRow.Equals(lNewProtocolCellParameterProfile.ProtocolRow)) _
                            AndAlso (aX.ProtocolColumn.Equals(lNewProtocolCellParameterProfile.ProtocolColumn)) _
                            AndAlso (aX.Sequence.Equals(lNewProtocolCellParameterProfile.Sequence)) _
                            AndAlso (aX.ParameterProfile.Equals(lNewProtocolCellParameterProfile.ParameterProfile)) _
                            AndAlso (aX.ParameterProfileVersion.Equals(lNewProtocolCellParameterProfile.ParameterProfileVersion)) _
                            AndAlso (aX.Context.Equals(lNewProtocolCellParameterProfile.Context)) _
                            AndAlso (aX.CONTEXT_KEY1.Equals(lNewProtocolCellParameterProfile.CONTEXT_KEY1)) _
                            AndAlso (aX.CONTEXT_KEY2.Equals(lNewProtocolCellParameterProfile.CONTEXT_KEY2)) _
                            AndAlso (aX.CONTEXT_KEY3.Equals(lNewProtocolCellParameterProfile.CONTEXT_KEY3)) _
                            AndAlso (aX.CONTEXT_KEY4.Equals(lNewProtocolCellParameterProfile.CONTEXT_KEY4)) _
                            AndAlso (aX.CONTEXT_KEY5.Equals(lNewProtocolCellParameterProfile.CONTEXT_KEY5)))
                ' The stored entity is looked up with the parent id and version passed in, not
                ' with the DTO's Protocol and Version, together with the DTO's row, column,
                ' sequence, profile, profile version, context and five context keys.
                lItemFromDb = Session.Context.RndvPtCellPp.FindFast(
                    Session.Context,
                    aParentId, aParentVersion,
                    lNewProtocolCellParameterProfile.ProtocolRow, lNewProtocolCellParameterProfile.ProtocolColumn,
                    lNewProtocolCellParameterProfile.Sequence,
                    lNewProtocolCellParameterProfile.ParameterProfile, lNewProtocolCellParameterProfile.ParameterProfileVersion,
                    lNewProtocolCellParameterProfile.Context, lNewProtocolCellParameterProfile.CONTEXT_KEY1,
                    lNewProtocolCellParameterProfile.CONTEXT_KEY2, lNewProtocolCellParameterProfile.CONTEXT_KEY3,
                    lNewProtocolCellParameterProfile.CONTEXT_KEY4, lNewProtocolCellParameterProfile.CONTEXT_KEY5)
                ' Taking the matched old DTO out of the list keeps the second loop from deleting a
                ' row the new list still holds. FirstOrDefault picks only the first match, so a
                ' duplicate old entry stays in the list.
                If lOldProtocolCellParameterProfile IsNot Nothing Then
                    aOldProtocolCellParameterProfiles.Remove(lOldProtocolCellParameterProfile)
                End If
                ' Whether a row is added or updated depends on lItemFromDb, not on whether an old
                ' DTO matched. An old DTO with no stored row still leads to an add.
                AddOrUpdate(
                    lNewProtocolCellParameterProfile, lOldProtocolCellParameterProfile, lItemFromDb, aParentId,
                    aParentVersion)
            Next

            ' The query is evaluated as the loop runs, doing one lookup per leftover old DTO and
            ' skipping those with no stored row. Example: old A,B and new A,C means A is matched
            ' and removed from the old list, C is added, and B's stored row is removed here.
            For Each lItemToRemove As RndvPtCellPp In
                (From lOldItem In aOldProtocolCellParameterProfiles
                 Select lItemFromDatabase = Session.Context.RndvPtCellPp.FindFast(
                     Session.Context,
                     aParentId, aParentVersion, lOldItem.ProtocolRow,
                     lOldItem.ProtocolColumn, lOldItem.Sequence,
                     lOldItem.ParameterProfile, lOldItem.ParameterProfileVersion,
                     lOldItem.Context, lOldItem.CONTEXT_KEY1,
                     lOldItem.CONTEXT_KEY2, lOldItem.CONTEXT_KEY3,
                     lOldItem.CONTEXT_KEY4, lOldItem.CONTEXT_KEY5)
                 Where lItemFromDatabase IsNot Nothing)
                ' WHAT is set before Remove, so the entity carries the RemoveFromCollection tag
                ' when it is staged for deletion.
                lItemToRemove.WHAT = What.RemoveFromCollection.ToString()
                Session.Context.RndvPtCellPp.Remove(lItemToRemove)
            Next
        End Sub

        ''' <summary>
        ''' Routes on whether the database lookup found an entity: Nothing means insert, otherwise
        ''' compare and update.
        ''' </summary>
        Private Sub AddOrUpdate(
            ByVal aNewProtocolCellParameterProfile As ProtocolCellParameterProfileDTO,
            ByVal aOldProtocolCellParameterProfile As ProtocolCellParameterProfileDTO,
            ByVal aItemFromDb As RndvPtCellPp,
            ByVal aParentId As Decimal?,
            ByVal aParentVersion As Decimal?)

            If aItemFromDb Is Nothing Then
                AddProtocolCellParameterProfile(aNewProtocolCellParameterProfile, aParentId, aParentVersion)
            Else
                UpdateProtocolCellParameterProfile(
                    aNewProtocolCellParameterProfile, aOldProtocolCellParameterProfile, aItemFromDb)
            End If
        End Sub

        Private Sub AddProtocolCellParameterProfile(ByVal aNewProtocolCellParameterProfile As ProtocolCellParameterProfileDTO,
                                                    ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Session.Context.RndvPt.FindFast(Session.Context, aParentId, aParentVersion)
            ' Each .Value here throws InvalidOperationException when the parent id or version, or
            ' the DTO's row, column, sequence, profile or profile version, has no value, so all of
            ' these must be set for an insert.
            Dim lProtocolCellParameterProfileToAdd As RndvPtCellPp = New RndvPtCellPp _
                                                                     With {
                                                                       .PT = aParentId.Value,
                                                                       .VERSION = aParentVersion.Value,
                                                                       .PTROW = aNewProtocolCellParameterProfile.ProtocolRow.Value,
                                                                       .PTCOLUMN = aNewProtocolCellParameterProfile.ProtocolColumn.Value,
                                                                       .SEQ = aNewProtocolCellParameterProfile.Sequence.Value,
                                                                       .PP = aNewProtocolCellParameterProfile.ParameterProfile.Value,
                                                                       .PP_VERSION = aNewProtocolCellParameterProfile.ParameterProfileVersion.Value,
                                                                       .CONTEXT = aNewProtocolCellParameterProfile.Context,
                                                                       .CONTEXT_KEY1 = aNewProtocolCellParameterProfile.CONTEXT_KEY1,
                                                                       .CONTEXT_KEY2 = aNewProtocolCellParameterProfile.CONTEXT_KEY2,
                                                                       .CONTEXT_KEY3 = aNewProtocolCellParameterProfile.CONTEXT_KEY3,
                                                                       .CONTEXT_KEY4 = aNewProtocolCellParameterProfile.CONTEXT_KEY4,
                                                                       .CONTEXT_KEY5 = aNewProtocolCellParameterProfile.CONTEXT_KEY5
                                                                       }
            ' New entities are tagged AddToCollection before being staged through AddFast.
            lProtocolCellParameterProfileToAdd.WHAT = What.AddToCollection.ToString()
            Session.Context.RndvPtCellPp.AddFast(Session.Context, lProtocolCellParameterProfileToAdd)
        End Sub

        Private Sub UpdateProtocolCellParameterProfile(
            ByVal aNewProtocolCellParameterProfile As ProtocolCellParameterProfileDTO,
            ByVal aOldProtocolCellParameterProfile As ProtocolCellParameterProfileDTO,
            ByVal aItemFromDb As RndvPtCellPp)

            ' Uses a comparer built for the DTO type, unlike the list comparer in Update.
            Dim lMainObjectComparator As CompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(ProtocolCellParameterProfileDTO))

            ' The baseline is the caller's old DTO when one matched. Otherwise it is a DTO mapped
            ' from the stored entity, so a new item with no old partner is compared against what
            ' the database holds.
            Dim lOldProtocolCellParameterProfileFromDb As ProtocolCellParameterProfileDTO = New ProtocolCellParameterProfileDTO
            If aOldProtocolCellParameterProfile IsNot Nothing Then
                lOldProtocolCellParameterProfileFromDb = aOldProtocolCellParameterProfile
            Else
                Map(aItemFromDb, lOldProtocolCellParameterProfileFromDb)
            End If

            Dim lLocalChanges As ComparisonResult =
                    lMainObjectComparator.Compare(aNewProtocolCellParameterProfile,
                                                  lOldProtocolCellParameterProfileFromDb)

            ' If the new DTO equals its baseline, no mapping is done, and only the Modified check
            ' at the end can still run.
            If lLocalChanges.Differences.Any() Then

                Dim lProtocolCellParameterProfileToSave As ProtocolCellParameterProfileDTO =
                    New ProtocolCellParameterProfileDTO
                ' The copy starts from the stored values. The differences found are then written
                ' onto it, and its Sequence is compared with the stored SEQ.
                Map(aItemFromDb, lProtocolCellParameterProfileToSave)

                lLocalChanges.SetObjectDifferenceOnly(lProtocolCellParameterProfileToSave)

                ' SEQ is one of the lookup fields, so a new sequence is not written in place: the
                ' stored entity is removed and a replacement is added. Example: stored SEQ 1 and
                ' resulting Sequence 2 takes this branch, while 1 and 1 maps onto the entity.
                ' Sequence.Value throws if the DTO has no sequence.
                If lProtocolCellParameterProfileToSave.Sequence.Value <> aItemFromDb.SEQ Then

                    ' add new
                    Dim lProtocolCellParameterProfileToAdd As RndvPtCellPp = New RndvPtCellPp _
                                                                                With {
                                                                                  .PTROW = aItemFromDb.PTROW,
                                                                                  .PTCOLUMN = aItemFromDb.PTCOLUMN,
                                                                                  .PP = aItemFromDb.PP,
                                                                                  .PP_VERSION = aItemFromDb.PP_VERSION,
                                                                                  .VERSION = aItemFromDb.VERSION,
                                                                                  .PT = aItemFromDb.PT,
                                                                                  .CONTEXT = aItemFromDb.CONTEXT,
                                                                                  .CONTEXT_KEY1 = aItemFromDb.CONTEXT_KEY1,
                                                                                  .CONTEXT_KEY2 = aItemFromDb.CONTEXT_KEY2,
                                                                                  .CONTEXT_KEY3 = aItemFromDb.CONTEXT_KEY3,
                                                                                  .CONTEXT_KEY4 = aItemFromDb.CONTEXT_KEY4,
                                                                                  .CONTEXT_KEY5 = aItemFromDb.CONTEXT_KEY5
                                                                                  }

                    'delete old
                    aItemFromDb.WHAT = What.ChangeKey.ToString()
                    ' The old entity is removed, tagged ChangeKey, before the replacement is
                    ' staged. The replacement first gets the stored key fields, and the mapped DTO
                    ' then supplies the changed values.
                    Session.Context.RndvPtCellPp.RemoveFast(Session.Context, aItemFromDb)

                    'add new
                    Map(lProtocolCellParameterProfileToSave, lProtocolCellParameterProfileToAdd)
                    ' The replacement is tagged UpdateProperties and not AddToCollection, so it is
                    ' marked as a changed row and not as a new one.
                    lProtocolCellParameterProfileToAdd.WHAT = What.UpdateProperties.ToString()
                    Session.Context.RndvPtCellPp.AddFast(Session.Context, lProtocolCellParameterProfileToAdd)
                Else
                    ' With the sequence unchanged, the changes are mapped straight onto the
                    ' tracked entity, which the context can then report as Modified.
                    Map(lProtocolCellParameterProfileToSave, aItemFromDb)
                End If
            End If

            ' The UpdateProperties tag is set only when the context reports the entity as
            ' Modified. An entity with no property changes keeps whatever WHAT it already had.
            If Session.Context.Entry(aItemFromDb).State = EntityState.Modified Then
                aItemFromDb.WHAT = What.UpdateProperties.ToString()
            End If
        End Sub

        ''' <summary>
        ''' Shared lookup that turns a missing protocol into a BusinessException carrying the
        ''' translated "ProtocolNotFound" text, so callers never receive Nothing. A Nothing id or
        ''' version is passed to FindFast unchanged.
        ''' </summary>
        Private Function GetProtocol(ByVal aProtocolId As Decimal?, ByVal aProtocolVersion As Decimal?) As RndvPt
            Dim lProtocol As RndvPt = Session.Context.RndvPt.FindFast(Session.Context, aProtocolId, aProtocolVersion)
            If lProtocol Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("ProtocolNotFound")))
            End If
            Return lProtocol
        End Function

    End Class
End Namespace
