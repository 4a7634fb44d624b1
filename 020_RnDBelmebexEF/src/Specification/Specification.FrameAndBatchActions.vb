' Provides the specification business object's structural and batch actions: detaching an assigned
' child specification, moving a specification onto another frame, queuing frame refreshes and new
' versions for lists of specifications, loading a full specification view, and bulk deletion.
' Single-item actions work directly on the entity context, and the child removal also records
' history and an event. The batch refresh and new-version actions do not do the work inline; they
' enqueue one event per specification through the session's event tree, each in its own
' transaction. Bulk deletion delegates to DeleteSpecification once per item.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Exceptions
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.ServiceLocator
Imports AutoMapper

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessObject
        Implements ISpecification

        Public Sub RemoveAssignedSpec(
            parentId As Decimal,
            parentVersion As Decimal,
            childIdToRemove As Decimal,
            childVersionToRemove As Decimal,
            childDescription As String
            ) Implements ISpecification.RemoveAssignedSpec
            Dim parentSp = Session.Context.RndvSp.FindFast(Session.Context, parentId, parentVersion)
            Dim parentSpRaw As New SpecificationStub With {.SpecificationId = parentId, .SpecificationVersion = parentVersion}
            ' Authorization is checked against a stub built only from the keys, so it runs even
            ' when the lookup above returned Nothing.
            Dim authz = Session.Authorizer.GetSpecificationAuthorization(parentSpRaw)
            If (Not authz.IsAuthorized) Then
                Throw New BusinessException(authz.AuthorizationResultMessage)
            End If
            ' Lists every child version assigned to this parent for the given child ID, so the
            ' code can decide which link row to remove.
            Dim allVersions = Session.Context.RndvSpSp.Where(Function(x) x.SP = parentId AndAlso x.SP_VERSION = parentVersion AndAlso x.CHILD_SP = childIdToRemove).Select(Function(x) x.CHILD_SP_VERSION).ToList()
            Dim childSp As RndvSpSp
            ' If the requested child version is not assigned, the row with version -1 is used
            ' instead; for example, assigned versions {3,4} with a request for 5 removes the -1
            ' row.
            If (allVersions.Contains(childVersionToRemove)) Then
                childSp = Session.Context.RndvSpSp.FindFast(Session.Context, parentId, parentVersion, childIdToRemove, childVersionToRemove)
            Else
                childSp = Session.Context.RndvSpSp.FindFast(Session.Context, parentId, parentVersion, childIdToRemove, -1)
            End If
            ' The link row is removed even when the parent lookup failed; only the history and
            ' event below depend on the parent being found.
            Session.Context.RndvSpSp.RemoveFast(Session.Context, childSp)

            If parentSp IsNot Nothing Then
                parentSp.ChildSpecs.Remove(childSp)
                Dim historyWhat As RnD.Common.Enums.What = What.AssignSpecification
                ' The returned description is a format template, and the child description is
                ' substituted into it on the next line.
                Dim message As String = HistoryManagerObject.GetWhatDescription(parentSp, historyWhat.ToString(), Nothing, Nothing)
                HistoryObject.AddHistoryToEntity(parentSp, historyWhat.GetDescription(), String.Format(message, childDescription), historyWhat.ToString())
                InsertEvent(parentSp, EventType.SpecificationRemovedFromSpecification, New CustomKeyValuePair(Of String, Object)("SP", childIdToRemove))
            End If
        End Sub

        Public Sub ChangeFrame(
            aSpecId As Decimal,
            aSpecVersion As Decimal,
            aFrameId As Decimal,
            aFrameVersion As Decimal,
            aFrameContextId As Decimal
            ) Implements ISpecification.ChangeFrame

            ' Holds the frame and context keys in one object so the query lambda below can capture
            ' them.
            Dim keys = New With {.FrameId = aFrameId, .ContextId = aFrameContextId}

            Dim sp As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aSpecId, aSpecVersion)
            ' Takes the first active frame row for this frame and context; the result is Nothing
            ' when no such row exists.
            Dim fr As RndvFr = Session.Context.RndvFr.FirstOrDefault(Function(x) x.FR = keys.FrameId AndAlso x.CONTEXT = keys.ContextId AndAlso x.ACTIVE = NullableBool.True)

            FrameChange.ChangeSpecificationStructure(sp, fr)

        End Sub

        Public Sub MultipleFrameRefresh(aSpecifications As List(Of SpecificationKeysDTO)) Implements ISpecification.MultipleFrameRefresh
            For Each specification As SpecificationKeysDTO In aSpecifications
                Dim sp As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, specification.ID, specification.Version)
                ' Sets the specification's modify mode to frame before the refresh event is queued
                ' for it.
                sp.ALLOW_MODIFY = AllowModify.Frame
                Session.EventTree.InsertEventInNewTransaction(Session, EventFactory.Create(sp, EventType.SpecificationFrameRefresh, String.Empty))
            Next
        End Sub

        Public Function MultipleCreateNewVersion(aSpecifications As List(Of SpecificationKeysDTO)) As MultipleCreateNewVersionResult Implements ISpecification.MultipleCreateNewVersion
            Dim failedSpec As New List(Of String)
            ' Keeps only the highest version per specification ID; for example, input (7,1),
            ' (7,3), (7,2) leaves 7→3, so each specification gets at most one new-version event.
            Dim distinctSpecIds As New Dictionary(Of Decimal?, Decimal?)
            For Each keys As SpecificationKeysDTO In aSpecifications
                If distinctSpecIds.ContainsKey(keys.ID) Then
                    If keys.Version > distinctSpecIds(keys.ID) Then
                        distinctSpecIds(keys.ID) = keys.Version
                    End If
                Else
                    distinctSpecIds(keys.ID) = keys.Version
                End If
            Next

            For Each item In distinctSpecIds
                Dim specId As Decimal? = item.Key
                Dim specVersion As Decimal? = item.Value
                Dim sp As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, specId, specVersion)
                Dim service As ISpecification = ServiceLocator.Instance().GetBelmebexFactory(Session).Specification
                ' The check takes only the specification ID, not the version chosen above.
                If service.IsCreateNewVersionAllowed(sp.SP) Then
                    Session.EventTree.InsertEventInNewTransaction(Session, EventFactory.Create(sp, EventType.SpecificationCreateNewVersion, String.Empty))
                Else
                    ' Refused specifications are reported by description, not by key, and no event
                    ' is queued for them.
                    failedSpec.Add(sp.DESCRIPTION)
                End If
            Next

            Return New MultipleCreateNewVersionResult With {.FailedSpecifications = failedSpec}
        End Function

        ''' <summary>
        ''' Returns Nothing when the header maps to Nothing; otherwise it adds access rights,
        ''' attributes and info cards loaded with the same ID and version.
        ''' </summary>
        Friend Function GetSpecificationAndAttributes(aSpecificationId As Decimal, aVersion As Decimal) As SpecificationFullDTO Implements ISpecification.GetSpecificationAndAttributes
            Dim header As SpecificationHeaderDTO = GetHeader(aSpecificationId, aVersion)
            Dim headerFull As SpecificationFullDTO = Mapper.Map(Of SpecificationHeaderDTO, SpecificationFullDTO)(header)
            If Not headerFull Is Nothing Then
                headerFull.AccessRights = AccessRights.GetHeaders(aSpecificationId, aVersion).ToList()
                headerFull.Attributes = Attributes.GetHeaders(aSpecificationId, aVersion)
                headerFull.InfoCards = GetSpecificationInfoCardsLazy(aSpecificationId, aVersion)
            End If
            Return headerFull
        End Function

        Public Function DeleteSpecifications(ByVal aSpecifications As List(Of SpecificationKeysDTO)) As List(Of DeleteSpecificationResult) Implements ISpecification.DeleteSpecifications
            ' The GMP license rejects the whole batch before any specification is deleted.
            If Session.Licenses.RnDSuiteGMP Then
                Throw New BusinessException(GetTranslatedException("CanNotDelete-GMPAvailable"))
            End If

            Dim deleteResults As New List(Of DeleteSpecificationResult)
            For Each specification In aSpecifications
                ' Results are collected in input order, one per entry, with no filtering of
                ' duplicate keys.
                Dim deleteResult As DeleteSpecificationResult = DeleteSpecification(specification.ID, specification.Version)
                deleteResults.Add(deleteResult)
            Next
            Return deleteResults
        End Function

    End Class
End Namespace
