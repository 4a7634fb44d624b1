' Maintains the links between a method definition, keyed by id and version, and its competences.
' GetHeaders reads the link rows for one method version, maps each linked competence into a DTO
' and returns them sorted by description. Update checks edit rights and compares the new list with
' the old one. Only when they differ does it run Save, which adds or updates a link for each new
' item and then removes links for old items that were not matched. Each written link has its WHAT
' field set to LINK, UPDATELINK or DELETELINK, and removals also record audit descriptions.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Patterns.Diagnostics

Namespace MethodDefinition
    Public Class MethodDefinitionCompetences
        Inherits BusinessObject
        Implements IMethodDefinitionCompetences

        ''' <summary>
        ''' Every query and write in this class goes through the context of the session passed here.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Get Methods"

        <Log>
        Friend Function GetHeaders(ByVal aMethodDefinitionId As Decimal, ByVal aMethodDefinitionVersion As Decimal) As IEnumerable(Of CompetenceFullDTO)
            Dim lCompetencesDTO As List(Of CompetenceFullDTO) = New List(Of CompetenceFullDTO)()
            ' Runs one query for the link rows, then one competence lookup per link, matched on
            ' the competence key CM.
            For Each lMetComp In Session.Context.RndvMtCm.Where(Function(lMtCm) lMtCm.MT = aMethodDefinitionId AndAlso lMtCm.VERSION = aMethodDefinitionVersion).ToList()
                Dim lCompetenceDTO As New CompetenceFullDTO()
                CustomMapper.Map(Session.Context.RndvCm.Where(Function(lCm) lCm.CM = lMetComp.CM).FirstOrDefault(), lCompetenceDTO)

                lCompetencesDTO.Add(lCompetenceDTO)
            Next lMetComp
            ' Sorting happens in memory after mapping, so competences described "Beta" and "Alpha"
            ' come back as "Alpha", "Beta".
            lCompetencesDTO = lCompetencesDTO.OrderBy(Function(x) x.Description).ToList()

            ' The result wraps an in-memory list, so any further query operators run in memory
            ' rather than against the database.
            Return lCompetencesDTO.AsQueryable()
        End Function

        ''' <summary>
        ''' Explicit interface implementation that delegates to the Friend method, so callers in
        ''' this assembly and callers through the interface get the same result.
        ''' </summary>
        Private Function IMethodDefinitionCompetences_GetHeaders(ByVal aMethodDefinitionId As Decimal, ByVal aMethodDefinitionVersion As Decimal) As IEnumerable(Of CompetenceFullDTO) Implements IMethodDefinitionCompetences.GetHeaders
            Return GetHeaders(aMethodDefinitionId, aMethodDefinitionVersion)
        End Function
#End Region

#Region "Update Method"

        <Log>
        Friend Sub Update(ByVal aNewCompetences As List(Of CompetenceFullDTO), ByVal aOldCompetences As List(Of CompetenceFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            Dim lAuth = New Authorized(Session)
            ' If the check returns False, nothing is saved and this method raises no error.
            If lAuth.CheckAuthorization(FunctionalAccessRights.APPLIC.Configuration, FunctionalAccessRights.FEATURE.Edit, FunctionalAccessRights.TOPIC.Mt) Then
                Dim lLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer()
                Dim lComparisonResult As ComparisonResult = lLogic.Compare(aNewCompetences, aOldCompetences)

                ' Save runs only when the configured comparer finds at least one difference
                ' between the two lists.
                If lComparisonResult.Differences.Any() Then
                    Save(aNewCompetences, aOldCompetences, aParentId, aParentVersion)
                End If
            End If
        End Sub

        <Log>
        Private Sub Save(ByVal aNewCompetences As List(Of CompetenceFullDTO), ByVal aOldCompetences As List(Of CompetenceFullDTO), ByVal aParentId? As Decimal, ByVal aParentVersion? As Decimal)
            For Each lItem As CompetenceFullDTO In aNewCompetences
                ' Matched items are taken out of the caller's old list, so afterwards it holds
                ' only the removed competences. For example, with old {1,2,3} and new {2,4}, 2 is
                ' matched, 4 has no old item, and {1,3} are left for Remove.
                Dim lOldItem As CompetenceFullDTO = aOldCompetences.FirstOrDefault(Function(x) x.ID = lItem.ID)
                If lOldItem IsNot Nothing Then
                    aOldCompetences.Remove(lOldItem)
                End If

                ' Looks for an existing link row for this parent id, version and competence id.
                ' Nothing means the link must be created.
                Dim lItemFormDb As RndvMtCm = Session.Context.RndvMtCm.Where(Function(lMtCm) lMtCm.MT = aParentId AndAlso lMtCm.VERSION = aParentVersion AndAlso lMtCm.CM = lItem.ID).FirstOrDefault()
                AddOrUpdate(lItem, lOldItem, lItemFormDb, aParentId, aParentVersion)
            Next

            If aOldCompetences.Any() Then
                Remove(aOldCompetences, aParentId, aParentVersion)
            End If
        End Sub
#End Region

#Region "Common Add / Update Method"

        <Log>
        Private Sub AddOrUpdate(ByVal aNewCompetence As CompetenceFullDTO, ByVal aOldCompetence As CompetenceFullDTO, ByVal aItemFormDb As RndvMtCm, ByVal aParentId? As Decimal, ByVal aParentVersion? As Decimal)
            ' The stored row decides whether to add or update, not whether an old DTO was found.
            If aItemFormDb Is Nothing Then
                AddMethodDefinitionCompetence(aNewCompetence, aParentId, aParentVersion)
            Else
                UpdateMethodDefinitionCompetence(aNewCompetence, aOldCompetence, aItemFormDb, aParentId, aParentVersion)
            End If
        End Sub

#End Region

#Region "Add"

        <Log>
        Private Sub AddMethodDefinitionCompetence(ByVal aNewCompetence As CompetenceFullDTO, ByVal aParentId? As Decimal, ByVal aParentVersion? As Decimal)
            ' Convert.ToDecimal turns a nullable with no value into 0, so a missing parent id or
            ' version is stored as 0.
            Dim lNewDbItem = New RndvMtCm() With
                {
                    .MT = Convert.ToDecimal(aParentId, CultureInfo.InvariantCulture),
                    .VERSION = Convert.ToDecimal(aParentVersion, CultureInfo.InvariantCulture),
                    .CM = Convert.ToDecimal(aNewCompetence.ID, CultureInfo.InvariantCulture)
                    }

            ' Sets both navigation properties as well as the key fields, so the new link row
            ' carries its loaded parent and child entities.
            Dim lParent As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aParentId, aParentVersion)
            Dim lChild As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aNewCompetence.ID)

            lNewDbItem.RndvMt = lParent
            lNewDbItem.RndvCm = lChild

            ' WHAT records the kind of change for this row.
            lNewDbItem.WHAT = What.LINK.ToString()
            Session.Context.RndvMtCm.AddFast(Session.Context, lNewDbItem)
        End Sub
#End Region

#Region "Update"

        <Log>
        Private Sub UpdateMethodDefinitionCompetence(ByVal aNewCompetence As CompetenceFullDTO, ByVal aOldCompetence As CompetenceFullDTO, ByVal aItemFormDb As RndvMtCm, ByVal aParentId? As Decimal, ByVal aParentVersion? As Decimal)
            ' The comparer is configured for CompetenceFullDTO, so which differences count depends
            ' on that configuration.
            Dim lLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(CompetenceFullDTO))
            Dim lOldItemDTO = New CompetenceFullDTO()
            ' When the caller supplied no old item, the stored row mapped to a DTO serves as the
            ' baseline for comparison.
            If aOldCompetence IsNot Nothing Then
                lOldItemDTO = aOldCompetence
            Else
                CustomMapper.Map(aItemFormDb, lOldItemDTO)
            End If

            Dim lComparisonResult As ComparisonResult = lLogic.Compare(aNewCompetence, lOldItemDTO)

            ' An unchanged competence leaves the stored row untouched, including its WHAT value.
            If lComparisonResult.Differences.Any() Then
                Dim lItemDTOFromDb = New CompetenceFullDTO()
                CustomMapper.Map(aItemFormDb, lItemDTOFromDb)

                Dim lParent As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aParentId, aParentVersion)
                Dim lChild As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, aNewCompetence.ID)

                aItemFormDb.RndvMt = lParent
                aItemFormDb.RndvCm = lChild

                aItemFormDb.WHAT = What.UPDATELINK.ToString()
                ' Copies the entity's own values into its tracked entry, so the updated navigation
                ' properties and WHAT are applied to it.
                Session.Context.Entry(aItemFormDb).CurrentValues.SetValues(aItemFormDb)
            End If
        End Sub

#End Region

#Region "Remove"

        <Log>
        Private Sub Remove(ByVal aOldCompetences As List(Of CompetenceFullDTO), ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
            For Each lItem As CompetenceFullDTO In aOldCompetences
                ' Each removed competence is looked up by the same three-part key that Save uses.
                Dim lMtCmDb As RndvMtCm = Session.Context.RndvMtCm.Where(Function(lMtCm) lMtCm.MT = aParentId AndAlso lMtCm.VERSION = aParentVersion AndAlso lMtCm.CM = lItem.ID).FirstOrDefault()
                Dim lParent As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aParentId, aParentVersion)
                Dim lChild As RndvCm = Session.Context.RndvCm.FindFast(Session.Context, lItem.ID)

                lMtCmDb.RndvMt = lParent
                lMtCmDb.RndvCm = lChild

                lMtCmDb.WHAT = What.DELETELINK.ToString()
                ' The audit description is built before the row is removed, while its method and
                ' competence can still be looked up. The method version comes from the loaded
                ' parent.
                lMtCmDb.SetAuditWhatDescription(lMtCmDb.WHAT, Session, Nothing, GetDescription(lMtCmDb.MT, lMtCmDb.RndvMt.VERSION, lMtCmDb.CM))

                ' The link row is removed only after its WHAT and audit description have been set.
                Session.Context.RndvMtCm.RemoveFast(Session.Context, lMtCmDb)
            Next
        End Sub

#End Region

#Region "Get Description"
        <Log>
        Private Function GetDescription(aMt As Decimal, aMtVersion As Decimal, aCm As Decimal) As Dictionary(Of String, Object)
            Dim lDescription = New Dictionary(Of String, Object)

            ' Returns the short descriptions of the method version and of the competence, under
            ' the keys MT_SHORT_DESC and CM_SHORT_DESC.
            lDescription.Add("MT_SHORT_DESC", Session.Context.RndvMt.FindFast(Session.Context, aMt, aMtVersion).SHORT_DESC)
            lDescription.Add("CM_SHORT_DESC", Session.Context.RndvCm.FindFast(Session.Context, aCm).SHORT_DESC)
            Return lDescription
        End Function
#End Region

    End Class
End Namespace
