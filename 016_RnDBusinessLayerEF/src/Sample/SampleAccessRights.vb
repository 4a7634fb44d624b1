' Sample access rights are read and updated here. Reads combine the rows already saved for a
' sample with rows added to the context but not yet saved, and map them to DTOs. An update first
' passes the new and old DTO lists through CheckAndSetNestedProperty. When it reports a change,
' the sample record is loaded and the base SetAccessRights applies the difference.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Sample

Public Class SampleAccessRights
    Inherits AccessRight.AccessRights
    Implements ISampleAccessRights

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders(aSampleId As Decimal?) As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.AccessRightDTO) Implements ISampleAccessRights.GetHeaders
        Dim lResult = Me.Session.Context.RndvScAc.Where(Function(lAr) lAr.SC = aSampleId).ToList
        ' A query on the set only reaches the database, so rows added in this session but not yet
        ' saved are taken from the change tracker. Without this step they would be missing from
        ' the result.
        lResult.AddRange(Me.Session.Context.ChangeTracker.Entries(Of RndvScAc).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SC = aSampleId).Select(Function(s) s.Entity))
        Return MapEntitites(lResult)
    End Function

    Friend Sub UpdateAccessRights(aNewSample As SampleFullDTO, aOldSample As SampleFullDTO) Implements ISampleAccessRights.UpdateAccessRights
        If Me.CheckAndSetNestedProperty(aNewSample.AccessRights, aOldSample.AccessRights) Then
            ' Update runs only when at least one side has a list, so a pair of null lists changes
            ' nothing.
            If aNewSample.AccessRights IsNot Nothing OrElse aOldSample.AccessRights IsNot Nothing Then
                Update(aNewSample.AccessRights, aOldSample.AccessRights, aNewSample.ID)
            End If
        End If
    End Sub

    Private Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aSampleId As Decimal?)
        Dim lPhysicalMaterial As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Me.Session.Context, aSampleId)
        ' A sample id that matches no record stops the update with a business exception before any
        ' access right is written.
        If lPhysicalMaterial Is Nothing Then
            Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("SampleAccessRights"))
        End If
        SetAccessRights(aNewAccessRightDtos, aOldAccessRightDtos, lPhysicalMaterial)
    End Sub
End Class


End Namespace
