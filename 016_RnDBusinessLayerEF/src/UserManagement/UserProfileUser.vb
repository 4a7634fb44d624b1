' Keeps the link rows (RndvUpUs) between user profiles and users, each keyed by profile ID,
' profile version and user ID and carrying a SEQ ordering number. Save reconciles one profile's
' user list, and UpdateUserProfilesOfUser reconciles one user's profile list. Both compare a new
' list against an old list, add missing links through AddUser, and remove the links left over in
' the old list after stamping an audit code and description on them. AddUser takes its SEQ from
' ComputeNewSequence when none is given. All changes are made in Session.Context, and nothing here
' saves them.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Enums

Namespace UserManagement
    Partial Friend Class UserProfileUser
        Inherits BusinessObject

        Private mUserProfileFunctionalAccessRights As UserProfileFunctionalAccessRights
        ''' <summary>
        ''' Created on first access and then reused, sharing this object's Session.
        ''' </summary>
        Private ReadOnly Property UserProfileFunctionalAccessRights As UserProfileFunctionalAccessRights
            Get
                If mUserProfileFunctionalAccessRights Is Nothing Then
                    mUserProfileFunctionalAccessRights = New UserProfileFunctionalAccessRights(Session)
                End If
                Return mUserProfileFunctionalAccessRights
            End Get
        End Property

        Private mSpecMgtFAR As FunctionalAccessRightDTO
        ''' <summary>
        ''' Built once and cached, with Application set to the name of the Specification application
        ''' enum value.
        ''' </summary>
        Private ReadOnly Property BelmebexFAR As FunctionalAccessRightDTO
            Get
                If mSpecMgtFAR Is Nothing Then
                    mSpecMgtFAR = New FunctionalAccessRightDTO()
                    mSpecMgtFAR.Application = FunctionalAccessRights.APPLIC.Specification.ToString()
                End If
                Return mSpecMgtFAR
            End Get
        End Property

        Friend Sub New(
            ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' aOldUsers is changed in place: every entry matched by a new user is removed, so after
        ''' the first loop it holds only the users dropped from the profile.
        ''' </summary>
        Friend Sub Save(aNewUsers As List(Of UserFullDTO), aOldUsers As List(Of UserFullDTO), aParentInstance As UserProfileFullDTO)

            For Each lNewUser In aNewUsers
                Dim lOldUser = aOldUsers.FirstOrDefault(Function(x) x.ID = lNewUser.ID)
                ' The stored link row is looked up by profile ID, profile version and user ID,
                ' whether or not the user was in the old list.
                Dim lItemFromDb = Session.Context.RndvUpUs.FindFast(Session.Context, aParentInstance.ID, aParentInstance.Version, lNewUser.ID)
                If lOldUser IsNot Nothing Then
                    aOldUsers.Remove(lOldUser)
                End If
                If lItemFromDb Is Nothing Then
                    AddUser(lNewUser, aParentInstance)
                Else
                    ' UpdateUser reads Sequence.Value, so a new user whose link already exists
                    ' must carry a Sequence, or an InvalidOperationException is thrown.
                    UpdateUser(lNewUser, lItemFromDb)
                End If

            Next
            ' Old users whose link row is no longer found are skipped by the Where.
            For Each lItemFromDatabase In aOldUsers.[Select](Function(lOldUser) Session.Context.RndvUpUs.FindFast(Session.Context, aParentInstance.ID, aParentInstance.Version, lOldUser.ID)).Where(Function(aX) aX IsNot Nothing)
                Dim parentObj = Session.Context.RndvUp.FindFast(Session.Context, lItemFromDatabase.UP, lItemFromDatabase.VERSION)
                Dim lParenUs = Session.Context.RndvUs.FindFast(Session.Context, lItemFromDatabase.US)
                Dim lExtraInfo = New Dictionary(Of String, Object)
                lExtraInfo.Add("USERNAME", lParenUs.USERNAME)
                lExtraInfo.Add("UP_SHORT_DESC", parentObj.DESCRIPTION)
                ' The AU75 code and its description are set before the removal, with the user name
                ' and profile description supplied for the text.
                lItemFromDatabase.WHAT = What.AU75.GetDescription()
                lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lExtraInfo)
                ' The remaining SEQ values are not renumbered here; kept users get their SEQ from
                ' the new list through UpdateUser.
                Session.Context.RndvUpUs.RemoveFast(Session.Context, lItemFromDatabase)
            Next
        End Sub

        ''' <summary>
        ''' Joins on both UP and VERSION and returns the query unexecuted, ordered by description.
        ''' </summary>
        Friend Function GetUserProfiles(ByVal aUserId As Decimal) As IQueryable(Of UserProfileHeaderDTO)
            Dim lResult = (From lRndvUpUs In Me.Session.Context.RndvUpUs
                          Join lRndvUp In Me.Session.Context.RndvUp
                          On lRndvUp.UP Equals lRndvUpUs.UP And lRndvUp.VERSION Equals lRndvUpUs.VERSION
                          Where lRndvUpUs.US = aUserId
                          Select New UserProfileHeaderDTO With {.ID = lRndvUp.UP, .Version = lRndvUp.VERSION, .Description = lRndvUp.DESCRIPTION}).OrderBy(Function(aX) aX.Description)

            Return lResult
        End Function


        ''' <summary>
        ''' Profiles match only when both ID and Version are equal. A matched profile is removed
        ''' from aOldUserProfiles and its link is left unchanged.
        ''' </summary>
        Friend Sub UpdateUserProfilesOfUser(aNewUserProfiles As List(Of UserProfileHeaderDTO), aOldUserProfiles As List(Of UserProfileHeaderDTO), aParentUser As UserFullDTO)

            For Each lNewUserProfile In aNewUserProfiles
                Dim lOldUserProfile = aOldUserProfiles.FirstOrDefault(Function(aX) aX.ID = lNewUserProfile.ID AndAlso aX.Version = lNewUserProfile.Version)
                If lOldUserProfile Is Nothing Then
                    'Add New UserProfile
                    AddUser(aParentUser, lNewUserProfile)
                Else
                    aOldUserProfiles.Remove(lOldUserProfile)
                End If
            Next
            For Each lItemFromDatabase In aOldUserProfiles.[Select](Function(lOldUserProfile) Session.Context.RndvUpUs.FindFast(Session.Context, lOldUserProfile.ID, lOldUserProfile.Version, aParentUser.ID)).Where(Function(aX) aX IsNot Nothing)

                ' Update Audit Trail Fields
                Dim parentObj = Session.Context.RndvUp.FindFast(Session.Context, lItemFromDatabase.UP, lItemFromDatabase.VERSION)
                Dim lExtraInfo = New Dictionary(Of String, Object)
                lExtraInfo.Add("USERNAME", aParentUser.UserName)
                lExtraInfo.Add("UP_SHORT_DESC", parentObj.DESCRIPTION)
                lItemFromDatabase.WHAT = What.AU75.GetDescription()
                lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lExtraInfo)
                Session.Context.RndvUpUs.RemoveFast(Session.Context, lItemFromDatabase)
                ' Closes the gap left by the removed row. For example, with SEQ 1, 2, 3, 4 and SEQ
                ' 2 removed, 3 becomes 2 and 4 becomes 3.
                RecalculateSequences(lItemFromDatabase.UP, lItemFromDatabase.VERSION, lItemFromDatabase.SEQ)
            Next

        End Sub

        ''' <summary>
        ''' Throws BusinessException, naming the user and the profile, if the link already exists,
        ''' so a duplicate row is never added.
        ''' </summary>
        Friend Sub AddUser(aUser As UserHeaderDTO, aUserProfile As UserProfileHeaderDTO)
            'Checks that the User is NOT already in the Profile
            If Session.Context.RndvUpUs.FindFast(Session.Context, aUserProfile.ID, aUserProfile.Version, aUser.ID) IsNot Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("UserAssigned"), aUser.UserName, aUserProfile.Description))
            End If

            Dim lExtraInfo = New Dictionary(Of String, Object)
            lExtraInfo.Add("USERNAME", aUser.UserName)
            lExtraInfo.Add("UP_SHORT_DESC", aUserProfile.Description)

            'Create a new item
            Dim lItemToAdd = New RndvUpUs
            lItemToAdd.UP = aUserProfile.ID
            lItemToAdd.VERSION = aUserProfile.Version
            lItemToAdd.US = aUser.ID
            ' A missing or zero Sequence gets the next free number. For example, with a stored
            ' maximum of 3 and an unsaved row at 4, SEQ becomes 5.
            lItemToAdd.SEQ = If(Not aUser.Sequence.HasValue OrElse aUser.Sequence = 0, ComputeNewSequence(aUserProfile), aUser.Sequence.Value)

            ' AU74 is the audit code stamped on added links, while AU75 is stamped on removed
            ' ones.
            lItemToAdd.WHAT = What.AU74.GetDescription()
            lItemToAdd.SetAuditWhatDescription(lItemToAdd.WHAT, Session, Nothing, lExtraInfo)
            Session.Context.RndvUpUs.AddFast(Session.Context, lItemToAdd)

        End Sub

        Private Sub UpdateUser(aUser As UserFullDTO, aItemFromDb As RndvUpUs)
            aItemFromDb.SEQ = aUser.Sequence.Value
        End Sub

        ''' <summary>
        ''' Looks for the highest SEQ stored, or added to the context and not yet saved, for this
        ''' profile ID and version.
        ''' </summary>
        Private Function ComputeNewSequence(aUserProfile As UserProfileHeaderDTO) As Decimal
            ' Only reaches rows already stored, so the highest stored SEQ is taken first.
            Dim lExistingItem = (From lUpUs In Me.Session.Context.RndvUpUs
                                Where lUpUs.UP = aUserProfile.ID AndAlso lUpUs.VERSION = aUserProfile.Version).OrderByDescending(Function(aX) aX.SEQ).FirstOrDefault
            Dim lMaxSeq As Decimal = 0
            If lExistingItem IsNot Nothing Then
                lMaxSeq = lExistingItem.SEQ
            End If
            ' Local also covers rows added in this session but not yet saved, so repeated AddUser
            ' calls before a save get distinct numbers. With no rows at all, the result is 1.
            For Each lAdded In Me.Session.Context.RndvUpUs.Local.Where(Function(aX) aX.UP = aUserProfile.ID AndAlso aX.VERSION = aUserProfile.Version)
                If lAdded.SEQ > lMaxSeq Then
                    lMaxSeq = lAdded.SEQ
                End If
            Next
            Return lMaxSeq + 1
        End Function

        ''' <summary>
        ''' Moves every link of the profile version whose SEQ is above the removed one down by one.
        ''' </summary>
        Private Sub RecalculateSequences(aUserProfileId As Decimal, aUserProfileVersion As Decimal, aRemovedSequence As Decimal)

            Dim lQuery = (From lUpUs In Me.Session.Context.RndvUpUs
                                Where lUpUs.UP = aUserProfileId AndAlso lUpUs.VERSION = aUserProfileVersion AndAlso lUpUs.SEQ > aRemovedSequence)
            For Each lItem In lQuery
                ' Changes the tracked entities only; the change is persisted when the context is
                ' saved.
                lItem.SEQ = lItem.SEQ - 1
            Next
        End Sub

    End Class

End Namespace
