' Reads and saves a user profile's overrides of functional access rights.
' GetFunctionalAccessRights loads every right from RndvFa as DTOs and copies onto each the
' override stored in RndvUpFa for one profile id and version, matched on application, feature and
' topic. Save compares new and old DTO lists, and for each right whose override changed it adds,
' updates or removes the RndvUpFa row, giving each an audit What value and descriptive properties.
' All reads and writes go through the shared Session.Context.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace UserManagement

    Public Class UserProfileFunctionalAccessRights
        Inherits BusinessObject
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Fetch methods"

        ''' <summary>
        ''' Returns every known right, with OverridenFunctionalAccess set only where the profile
        ''' version has a stored override.
        ''' </summary>
        Friend Function GetFunctionalAccessRights(aUserProfileId As Decimal, aUserProfileVersion As Decimal) As IQueryable(Of FunctionalAccessRightDTO)

            ' Materialized to a list so the loop below can set overrides on these same objects in
            ' memory.
            Dim lAllFars = Session.Context.RndvFa.Select(Function(lRndvFa) lRndvFa).Select(RndvFa_Dto).ToList

            Dim lUserProfileFars = Session.Context.RndvUpFa.Where(Function(lRndvUpFa) lRndvUpFa.UP = aUserProfileId AndAlso
            lRndvUpFa.VERSION = aUserProfileVersion).Select(RndvUpFa_Dto)

            ' A profile row with no matching right is ignored, and when several rights match the
            ' triple, only the first gets the override.
            For Each lFar In lUserProfileFars
                Dim lCurrentFar = lAllFars.Where(Function(lRndvFa) lRndvFa.Application = lFar.Application AndAlso lRndvFa.Feature = lFar.Feature AndAlso lRndvFa.Topic = lFar.Topic).FirstOrDefault
                If lCurrentFar IsNot Nothing Then
                    lCurrentFar.OverridenFunctionalAccess = lFar.FunctionalAccess
                End If
            Next

            ' The result wraps the in-memory list, so later query operators run in memory rather
            ' than in the database.
            Return lAllFars.AsQueryable

        End Function
        ''' <summary>
        ''' Looks for a stored override granting access (FA = True) in FAR's application; FAR's
        ''' feature and topic are not part of the filter.
        ''' </summary>
        Friend Function HasSpecificFAR(aUserProfileID As Decimal, aUserProfileVersion As Decimal, FAR As FunctionalAccessRightDTO) As Boolean

            Dim lResult = Session.Context.RndvUpFa.Where(Function(lRndvUpFa) lRndvUpFa.UP = aUserProfileID AndAlso
            lRndvUpFa.VERSION = aUserProfileVersion AndAlso lRndvUpFa.APPLIC = FAR.Application.ToString AndAlso
            lRndvUpFa.FA = NullableBool.True).FirstOrDefault

            Return lResult IsNot Nothing

        End Function

#End Region

#Region "Save methods"

        Friend Sub Save(aNewFars As List(Of FunctionalAccessRightDTO), aOldFars As List(Of FunctionalAccessRightDTO), aParentInstance As UserProfileFullDTO, aIsCopy As Boolean)

            ' For a copy, the old list is rebuilt from the base rights, so each override in
            ' aNewFars that differs from the mapped value counts as a change.
            If aIsCopy Then aOldFars = Session.Context.RndvFa.Select(Function(lFars) lFars).Select(RndvFa_DtoCompiled).ToList

            ' If the whole-list comparison finds no difference, nothing is written at all.
            If CompareObjectsUtils.GetObjectComparer(GetType(FunctionalAccessRightDTO)).Compare(aNewFars, aOldFars).Differences.Any Then

                For Each lNewFar In aNewFars

                    ' Old and new entries are paired by application, feature and topic, not by
                    ' position in the lists.
                    Dim lOldFar = aOldFars.FirstOrDefault(Function(x) x.Application = lNewFar.Application AndAlso
                                                                      x.Feature = lNewFar.Feature AndAlso
                                                                      x.Topic = lNewFar.Topic)

                    If lOldFar.OverridenFunctionalAccess <> lNewFar.OverridenFunctionalAccess Then

                        ' Looks up the stored override by profile id, version, application,
                        ' feature and topic.
                        Dim lDbEntity = Session.Context.RndvUpFa.FindFast(Session.Context, aParentInstance.ID, aParentInstance.Version, lNewFar.Application, lNewFar.Feature, lNewFar.Topic)

                        ' Descriptive values passed to SetAuditWhatDescription along with the What
                        ' value.
                        Dim lAddInf As New Dictionary(Of String, Object)
                        lAddInf.Add(WhatDescriptionProperties.UpDescription.GetDescription(), aParentInstance.Description)
                        lAddInf.Add(WhatDescriptionProperties.FarFeature.GetDescription(), lNewFar.FeatureDescription)
                        lAddInf.Add(WhatDescriptionProperties.FarTopic.GetDescription(), lNewFar.TopicDescription)
                        lAddInf.Add(WhatDescriptionProperties.FarApplication.GetDescription(), lNewFar.Application)

                        ' With no stored row an override row is added; a stored row is audited as
                        ' a modification and then updated, or removed when the override is Undefined.
                        If lDbEntity Is Nothing Then
                            AddFar(lNewFar, aParentInstance, lAddInf)
                        Else
                            lDbEntity.WHAT = What.ModifyUserProfileOverridenFunctionalAccessRightsEntity.ToString()
                            lDbEntity.SetAuditWhatDescription(lDbEntity.WHAT, Session, Nothing, lAddInf)
                            If lNewFar.OverridenFunctionalAccess = NullableBool.Undefined Then
                                Session.Context.RndvUpFa.RemoveFast(Session.Context, lDbEntity)
                            Else
                                lDbEntity.FA = lNewFar.OverridenFunctionalAccess
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Always inserts a new row, even when the override is Undefined. Example: with no stored
        ''' row and a change from True to Undefined, the row gets FA Undefined and a Remove What
        ''' value.
        ''' </summary>
        Private Sub AddFar(aFarDto As FunctionalAccessRightDTO, aUserProfileFullDto As UserProfileFullDTO, aAdditionalProperties As Dictionary(Of String, Object))

            Dim lDbEntity As New RndvUpFa

            lDbEntity.UP = aUserProfileFullDto.ID
            lDbEntity.VERSION = aUserProfileFullDto.Version
            lDbEntity.APPLIC = aFarDto.Application
            lDbEntity.FEATURE = aFarDto.Feature
            lDbEntity.TOPIC = aFarDto.Topic
            lDbEntity.FA = aFarDto.OverridenFunctionalAccess
            lDbEntity.WHAT = If(aFarDto.OverridenFunctionalAccess <> NullableBool.Undefined, What.AddUserProfileOverridenFunctionalAccessRightsEntity.ToString(), What.RemoveUserProfileOverridenFunctionalAccessRightsEntity.ToString())

            lDbEntity.SetAuditWhatDescription(lDbEntity.WHAT, Session, Nothing, aAdditionalProperties)

            Session.Context.RndvUpFa.AddFast(Session.Context, lDbEntity)

        End Sub

    End Class

End Namespace
