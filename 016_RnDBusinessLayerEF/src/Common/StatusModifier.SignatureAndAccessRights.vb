Imports System.Data.Entity
Imports System.DirectoryServices.AccountManagement
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.CustomFunctionTypes
Imports RnD.Localization.Manager
Imports RnD.Model.EF
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Security.Helpers
Imports LorriVio.Logger

Namespace Common
    Partial Public Class StatusModifier
        Inherits BusinessObject
        Implements IStatusModifier

        ''' <summary>
        ''' Returns the signing user, or Nothing when no transition needs an electronic signature.
        ''' Callers must read Nothing as "no signer needed", not as a failure. Every refusal writes
        ''' an audit entry before it throws.
        ''' </summary>
        Private Function VerifyElectronicSignatureWithoutAudit(
                aTransitions As IEnumerable(Of Transition),
                aCredentials As UserCredentialsDTO,
                aEntity As IAuditable,
                aWhy As String) As RndvUs

            ' A single transition that needs a signature is enough to demand one for the whole
            ' change.
            If aTransitions.Any(Function(x) x.RndvLcTr.SIGN_REQUIRED = NullableBool.TRUE) Then
                ' We have already verified before that aCredentials contains the required ES data, in case any transition requires electronic signature. (If any of the transitions required ES, then aCredentials.ContainsES holds.)
                If Not aCredentials.IsUMC Then
                    ' regular user and standalone installation (no SSO) -> check password
                    Using machineContext As New PrincipalContext(ContextType.Machine)
                        If Not machineContext.ValidateCredentials(aCredentials.Username, aCredentials.Password) Then
                            InsertAuditEntry(aEntity, What.StatusChangeNotAllowed, String.Empty)
                            Call String.Format("Invalid credentials for user '{0}'. Status change not allowed!", aCredentials.Username)
                            Throw New BusinessException(String.Format(GetTranslatedException("InvalidCredentials"), aCredentials.Username))
                        End If
                    End Using
                ElseIf aCredentials.Claim Is Nothing OrElse aCredentials.Signature Is Nothing OrElse
                    Not AuthUtils.VerifyToken($"{aCredentials.Claim}.{aCredentials.Signature}", "") Then
                    ' SSO user -> check AD token
                    InsertAuditEntry(aEntity, What.StatusChangeNotAllowed, String.Empty)
                    Throw New BusinessException(GetTranslatedException("InvalidESToken"))
                End If

                Dim vedUser As RndvUs = GetActiveUser(aCredentials.Username)
                If vedUser Is Nothing Then
                    ' User is not in database or is inactive ->  status change not allowed
                    Dim auditWhat As What
                    ' The name match ignores case, so an inactive account is told apart from a
                    ' missing one whatever case was typed. Both cases get the same audit value and
                    ' the same exception.
                    If Session.Context.RndvUs.Any(Function(x As RndvUs) x.USERNAME.ToLower() = aCredentials.Username.ToLower()) Then
                        ' We have got an inactive user from the db -> status change not allowed
                        Call String.Format("Inactive application user '{0}'. Status change not allowed!", aCredentials.Username)
                        auditWhat = What.StatusChangeNotAllowed
                    Else
                        ' There is no user with UserID in the database!
                        Call String.Format("There is no application user '{0}'. Status change not allowed!", aCredentials.Username)
                        auditWhat = What.StatusChangeNotAllowed
                    End If

                    InsertAuditEntry(aEntity, auditWhat, aWhy)
                    Throw New BusinessException(String.Format(GetTranslatedException("InactiveUser"), aCredentials.Username))
                End If

                ' The signer ID is only set when the signer differs from the session user. It is
                ' never cleared here.
                If Not Session.User.Username = vedUser.USERNAME Then
                    ' ES is given by other user -> save the UserID to indicate this difference
                    Session.User.ElectronicSignatureUserID = vedUser.US
                End If

                Return vedUser
            Else
                ' no transition requires ES
                Return Nothing
            End If
        End Function

        Private Sub InsertAuditEntry(aEntity As IAuditable, aWhat As What, aWhy As String)
            ' insert record in case there is no transition for the status change
            Dim oldval As Boolean = Session.Context.Configuration.AutoDetectChangesEnabled
            ' Detection is switched off while the state is set by hand and restored before saving.
            ' Setting the state to Modified marks every property as modified, so the whole row is
            ' written with the new WHAT.
            Session.Context.Configuration.AutoDetectChangesEnabled = False
            aEntity.WHAT = aWhat.GetDescription
            Session.Context.Entry(aEntity).State = EntityState.Modified
            Session.Context.Configuration.AutoDetectChangesEnabled = oldval
            ' This save runs before the callers throw, so each refused attempt is stored even
            ' though the status change itself is refused.
            Session.SaveChanges(aWhy, False, False)
        End Sub

        ''' <summary>
        ''' Check order matters: no FARs refuses, then CREATOR allows with no further check, then
        ''' the dynamic custom function, then user-based, then profile-based rights. With
        ''' aThrowForInvalid False, a refusal returns False instead of throwing.
        ''' </summary>
        Private Function ValidateTransitionFA(
                aTransition As Transition,
                aEntity As IStatusChangingEntity,
                aRndvUs As RndvUs,
                Optional aThrowForInvalid As Boolean = True) As Boolean

            If aTransition.FunctionalAccessRights Is Nothing OrElse Not aTransition.FunctionalAccessRights.Any Then
                ' no FARs defined, transition has no permission -> don't allow status change

                If aThrowForInvalid Then
                    Throw New BusinessException(String.Format(
                        GetTranslatedException("NoPermissionDefined"),
                        aTransition.RndvLcTr.SS_FROM, aTransition.RndvLcTr.SS_TO, aTransition.RndvLcTr.LC, aTransition.RndvLcTr.VERSION))
                Else
                    Return False
                End If
            ElseIf aTransition.FunctionalAccessRights.Any(Function(x) x.LCFA_TP.Equals(-2D)) Then
                ' CREATOR is defined in the FARs..
                ' Since CREATOR FAR is used for optimalization of user based access right, we don't need other checking
                Return True
            ElseIf aTransition.FunctionalAccessRights.Any(Function(x) x.LCFA_TP.Equals(-3D)) AndAlso GetDynamicFunctionalAccessRightResult(aTransition, aEntity) Then
                ' dinamically specified functional access right
                Return True
            ElseIf GetUserBasedAccessRightResult(aTransition, aRndvUs) Then
                ' we only have user based transition access rights
                Return True
            ElseIf GetUserProfileBasedAccessRightResult(aTransition, aRndvUs) Then
                ' we only have userprofile based transition access rights
                Return True
            Else
                If aThrowForInvalid Then
                    Throw New BusinessException(String.Format(GetTranslatedException("NoUserPermissions"),
                                                         aRndvUs.USERNAME, aTransition.RndvLcTr.SS_FROM, aTransition.RndvLcTr.SS_TO, aTransition.RndvLcTr.LC))
                End If

                Return False
            End If
        End Function

        Private Function GetDynamicFunctionalAccessRightResult(aTransition As Transition, aEntity As IStatusChangingEntity) As Boolean
            ' More than one dynamic FAR throws even when aThrowForInvalid is False, because the
            ' custom function to use would be ambiguous.
            If aTransition.FunctionalAccessRights.Count(Function(x) x.LCFA_TP = -3D) > 1 Then
                Throw New BusinessException(String.Format(GetTranslatedException("MultipleFARs"),
                aTransition.RndvLcTr.SS_FROM, aTransition.RndvLcTr.SS_TO, aTransition.RndvLcTr.LC))
            End If
            Dim lifecycleFA As RndvLcFa = aTransition.FunctionalAccessRights.First(Function(x) x.LCFA_TP = -3D)
            Dim customFunction As ICustomFunctionalAccessRightsEvaluator = CustomFunctionResolver.GetCustomFunction(Of ICustomFunctionalAccessRightsEvaluator)(lifecycleFA.CF)

            ' A custom function that cannot be resolved denies the right instead of throwing.
            If customFunction Is Nothing Then
                Return False
            End If

            Return customFunction.Check(CustomizationHelper.GetCustomizationObject(aEntity))
        End Function

        Private Function GetUserBasedAccessRightResult(aTransition As Transition, aRndvUs As RndvUs) As Boolean
            Dim fiaIDs As Decimal?() = (From fa In aTransition.FunctionalAccessRights Where fa.LCFA_TP = UserSpecifier Select fa.LCFA_ID).ToArray()

            ' With no user-specific FARs the database query is skipped.
            If fiaIDs.Length = 0 Then
                Return False
            End If

            Return Session.Context.RndvLcFaUs.Any(
                            Function(x) x.US = aRndvUs.US AndAlso fiaIDs.Contains(x.LCFA_ID))
        End Function

    End Class

End Namespace
