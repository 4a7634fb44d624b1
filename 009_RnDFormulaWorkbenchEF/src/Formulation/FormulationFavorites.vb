' Keeps the favorites stored for one request in step with what the caller edited, working only
' through the session's EF context; no method here commits the context. Reads load the request and
' map its favorite rows to DTOs. UpdateFormulationFavorites writes only when the new and old lists
' differ, then Save reconciles them against the request's rows: a changed item is added or
' updated, and an old item missing from the new list is deleted. CopyFavorites and
' CopyDefaultFavoritesToFormulationFavorites reuse those paths, taking favorites from another
' request or from the defaults for the request's RT and RT_VERSION.
#If Not ROUNDTRIP_DISABLED And Not ROUNDTRIP_EF_ENABLED Then
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Formulation
    Public Class FormulationFavorites
        Inherits FWBBusinessObject

        Implements IFormulationFavorites

        Protected Overrides Property ObjectTypeAbbreviation As String

        Public Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
            ' Fills the abstract abbreviation from the enum description, since the base class
            ' declares it but does not set it.
            ObjectTypeAbbreviation = ObjectType.FormulationFavorite.GetDescription
        End Sub

        Public Function GetFormulationFavorites(aRequestId As Decimal) As IEnumerable(Of FormulationFavoriteDTO) Implements IFormulationFavorites.GetFormulationFavorites
            ' FindFast loads the request row, and its RndvFmFavorite navigation is mapped with the
            ' compiled mapper; ToList materializes the result so callers get a finished list.
            Return Session.Context.RndvRq.FindFast(Session.Context, aRequestId).RndvFmFavorite.Select(CustomMapper.RndvFmFavorite_FullDtoCompiled).ToList
        End Function

        Public Sub UpdateFormulationFavorites(aRequestId As Decimal, aNewFormulationFavorites As IEnumerable(Of FormulationFavoriteDTO), aOldFormulationFavorites As IEnumerable(Of FormulationFavoriteDTO)) Implements IFormulationFavorites.UpdateFormulationFavorites
            ' Null inputs stay null here and are only turned into empty lists inside Save; the
            ' ToList copies mean Save's removals never touch the caller's sequences.
            Dim lNewFormulationFavorites = aNewFormulationFavorites?.ToList()
            Dim lOldFormulationFavorites = aOldFormulationFavorites?.ToList()
            Dim lComparer = CompareObjectsUtils.GetObjectComparer()
            Dim lResult = lComparer.Compare(lNewFormulationFavorites, lOldFormulationFavorites)
            If lResult.Differences.Any() Then
                Save(lNewFormulationFavorites, lOldFormulationFavorites, aRequestId)
            End If
        End Sub

        ''' <summary>
        ''' Draws the next value from the RndvFmFavorite sequence, so a client can give a new
        ''' favorite its ID before saving.
        ''' </summary>
        Public Function GetNewFormulationFavoriteID() As Decimal Implements IFormulationFavorites.GetNewFormulationFavoriteID
            Return SequenceGenerator.GetSequence(Of RndvFmFavorite)()
        End Function

        Public Function CopyFavorites(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As IEnumerable(Of FormulationFavoriteDTO) Implements IFormulationFavorites.CopyFavorites
            Dim lSourceFavorites = GetFormulationFavorites(aSourceRequestId)?.ToList()
            ' Passing Nothing as the old list makes Save treat every source favorite as new; each
            ' one is added unless the destination request already has a row whose UNIQUE_ID equals
            ' that favorite's ID, in which case that row is updated.
            UpdateFormulationFavorites(aDestinationRequestId, lSourceFavorites, Nothing)
            Return lSourceFavorites
        End Function

        Public Sub CopyDefaultFavoritesToFormulationFavorites(aRequestId As Decimal) Implements IFormulationFavorites.CopyDefaultFavoritesToFormulationFavorites
            Dim lParentRequest = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)
            Dim lRT = lParentRequest.RT
            Dim lRTVersion = lParentRequest.RT_VERSION
            Dim lFormulationFavorites = (From lfav In Session.Context.RndvFtFavorite
                                         Where lfav.RT = lRT.Value _
                                         AndAlso lfav.RT_VERSION = lRTVersion.Value).Select(CustomMapper.RndvFtFavorite_FullDtoCompiled)
            For Each lFavorite As FormulationFavoriteDTO In lFormulationFavorites
                ' The DTO's LogHistory is set to the default, and AddFormulationFavoriteItem also
                ' sets LOG_HS on the new row.
                lFavorite.LogHistory = DefaultLogHs
                AddFormulationFavoriteItem(lFavorite, aRequestId)
            Next
        End Sub

        Private Sub Save(aNewFormulationFavorites As List(Of FormulationFavoriteDTO), aOldFormulationFavorites As List(Of FormulationFavoriteDTO), aNewRequestId As Decimal)

            Dim lComparer = CompareObjectsUtils.GetObjectComparer()

            ' Only the target request's rows are loaded, so the UNIQUE_ID lookups below can never
            ' match a favorite that belongs to another request.
            Dim lFormulationFavoritesFromDb = (From lFav In Session.Context.RndvFmFavorite
                                               Where lFav.RQ = aNewRequestId).ToList()
            ' Null lists become empty, so both loops below run safely; a null new list therefore
            ' deletes every old item that still has a row.
            aNewFormulationFavorites = If(aNewFormulationFavorites, New List(Of FormulationFavoriteDTO))
            aOldFormulationFavorites = If(aOldFormulationFavorites, New List(Of FormulationFavoriteDTO))
            For Each lNewItem In aNewFormulationFavorites
                Dim lOldItem As FormulationFavoriteDTO =
                        aOldFormulationFavorites.Where(Function(lFavorite) lFavorite.ID = lNewItem.ID).FirstOrDefault()


                Dim lItemFromDb As RndvFmFavorite = lFormulationFavoritesFromDb.FirstOrDefault(Function(aFav) aFav.UNIQUE_ID = lNewItem.ID.Value)

                If lOldItem IsNot Nothing Then
                    ' Each matched old item is taken out, so after this loop the old list holds
                    ' only favorites the user removed, which the second loop deletes.
                    aOldFormulationFavorites.Remove(lOldItem)
                End If

                ' A brand-new item is compared with Nothing, which always differs, so it reaches
                ' AddOrUpdate; an unchanged item is skipped.
                Dim lResult = lComparer.Compare(lNewItem, lOldItem)
                If lResult.Differences.Any Then
                    AddOrUpdate(lNewItem, lOldItem, lItemFromDb, aNewRequestId)
                End If
            Next

            ' A removed favorite is deleted only if it still has a row for this request; otherwise
            ' it is ignored.
            For Each lOldItem In aOldFormulationFavorites
                Dim lItemFromDB As RndvFmFavorite = lFormulationFavoritesFromDb.FirstOrDefault(Function(aFav) aFav.UNIQUE_ID = lOldItem.ID.Value)
                If lItemFromDB IsNot Nothing Then
                    Session.Context.RndvFmFavorite.Remove(lItemFromDB)
                End If
            Next
        End Sub

        Private Sub AddOrUpdate(aNewFavoriteItem As FormulationFavoriteDTO, aOldFavoriteItem As FormulationFavoriteDTO, aItemFromDb As RndvFmFavorite, aRQ As Decimal)
            ' Add versus update is decided by whether the row exists in the database, not by
            ' whether an old DTO was found.
            If aItemFromDb Is Nothing Then
                AddFormulationFavoriteItem(aNewFavoriteItem, aRQ)
            Else
                UpdateFormulationFavoriteItem(aNewFavoriteItem, aOldFavoriteItem, aItemFromDb)
            End If
        End Sub

        Private Sub AddFormulationFavoriteItem(aNewFormulationFavorite As FormulationFavoriteDTO, aRQ As Decimal)
            Dim lFormulationFavorite As New RndvFmFavorite
            lFormulationFavorite = CustomMapper.Map(aNewFormulationFavorite, lFormulationFavorite)
            ' RQ and LOG_HS are assigned after mapping, so the target request and the default
            ' history flag win over anything the DTO carried.
            lFormulationFavorite.RQ = aRQ
            lFormulationFavorite.LOG_HS = DefaultLogHs
            Session.Context.RndvFmFavorite.AddFast(Session.Context, lFormulationFavorite)
        End Sub

        Private Sub UpdateFormulationFavoriteItem(aNewFavoriteItem As FormulationFavoriteDTO, aOldFavoriteItem As FormulationFavoriteDTO, aItemFromDb As RndvFmFavorite)
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(FormulationFavoriteDTO))
            Dim lCompObjResult = lComparer.Compare(aNewFavoriteItem, aOldFavoriteItem)
            ' Guards again with a type-specific comparer, so an identical pair leaves the row
            ' untouched.
            If lCompObjResult.Differences.Any() Then
                ' LOG_HS is saved and restored around Map so the row keeps its own history flag
                ' instead of taking the DTO's.
                Dim lCurrentHistorical As NullableBool = aItemFromDb.LOG_HS
                CustomMapper.Map(aNewFavoriteItem, aItemFromDb)
                aItemFromDb.LOG_HS = lCurrentHistorical
            End If
        End Sub
    End Class
End Namespace
#End If
