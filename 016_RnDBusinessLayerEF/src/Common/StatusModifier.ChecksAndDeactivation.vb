' Private helpers for status changes: checking user-profile access rights, required comments and
' sign-offs, reading a status's active and rejected flags, filling effective dates only when they
' are unset, deactivating an entity's currently active version, and picking an event description
' for a cancellation. DeactivateOldEntity finds the active version through VersionValidator, loads
' that version through Session.Context, and hands it to DeactivateConfigurationObject. That method
' asks Lifecycle for a deactivating status and then calls ModifyStatus. Every database lookup here
' goes through the shared Session.Context.
Imports PostSharp.Patterns.Threading
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.BusinessLayer.Interfaces.Interfaces
Imports RnD.Common.AspectOriented.PostSharp
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.Common.Attributes.I18n
Imports RnD.Common.Attributes.BusinessObjects
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

#Region "StatusModifier"
Namespace Common
    Partial Public Class StatusModifier
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements IStatusModifier

#Region "private methods"
        ''' <summary>
        ''' Returns True when the user is assigned to at least one user profile that holds one of
        ''' the transition's user-profile access rights.
        ''' </summary>
        Private Function GetUserProfileBasedAccessRightResult(aTransition As Transition, aRndvUs As RndvUs) As Boolean
            ' Only rights whose LCFA_TP equals UserProfileSpecifier are kept. An empty array makes
            ' Contains false for every row, so the result is False.
            Dim lFunctionalAccessRights() As Decimal? = (From x In aTransition.FunctionalAccessRights Where x.LCFA_TP = UserProfileSpecifier Select x.LCFA_ID).ToArray

            ' The join matches both the profile and its version, so a right granted to one profile
            ' version does not reach users assigned to another version. Any stops at the first
            ' matching row.
            Return (From xRndvLcFaUp In Session.Context.RndvLcFaUp
                    Join xRndvUpUs In Session.Context.RndvUpUs On New With {xRndvLcFaUp.UP, .Version = xRndvLcFaUp.UP_VERSION} Equals New With {xRndvUpUs.UP, xRndvUpUs.VERSION}
                    Where lFunctionalAccessRights.Contains(xRndvLcFaUp.LCFA_ID) AndAlso xRndvUpUs.US = aRndvUs.US).Any
        End Function

        ''' <summary>
        ''' Verify attribute CommentRequired
        ''' </summary>
        <ValidateStatusTransitionCommentRequired>
        Private Sub VerifyRequiredComment(aTransitions As List(Of Transition), aComment As String)
            ' An empty list never throws, and a comment of only whitespace counts as missing.
            If aTransitions.Any(Function(x) x.RndvLcTr.COMMENT_REQUIRED = NullableBool.True) AndAlso String.IsNullOrWhiteSpace(aComment) Then
                ' Throw exception if comment is not entered and required
                Throw New BusinessException(GetTranslatedException("CommentRequired"))
            End If
        End Sub

        ''' <summary>
        ''' Verify attribute SignOffRequired
        ''' </summary>
        ''' <returns>Tru if SignOff is required by at least one transition</returns>
        Private Function VerifySignOffRequired(aTransitions As List(Of Transition)) As Boolean
            ' An empty list yields False.
            Return aTransitions.Any(Function(x) x.RndvLcTr.SIGNOFF_REQUIRED = NullableBool.True)
        End Function

        ''' <summary>
        ''' aStatus must have a value, since .Value on an empty Nullable throws
        ''' InvalidOperationException. Any ACTIVE flag other than NullableBool.True gives False.
        ''' </summary>
        Private Function VerifyIsActiveState(aStatus As Nullable(Of Decimal)) As Boolean
            Return Session.Context.RndvSs.FindFast(Session.Context, aStatus.Value).ACTIVE = NullableBool.True
        End Function

        ''' <summary>
        ''' Same lookup as VerifyIsActiveState, reading the REJECTED flag instead.
        ''' </summary>
        Private Function VerifyIsRejectState(aStatus As Nullable(Of Decimal)) As Boolean
            Return Session.Context.RndvSs.FindFast(Session.Context, aStatus.Value).REJECTED = NullableBool.True
        End Function

        ''' <summary>
        ''' A date that is already set is kept, so repeated transitions do not move the start date.
        ''' </summary>
        Private Sub SetEffectiveFromDate(aEntity As RnD.Common.Interfaces.IEntityWithEffectiveDates, aDate As DateTimeOffset)
            If Not aEntity.EFFECTIVE_FROM.HasValue Then
                aEntity.EFFECTIVE_FROM = aDate
            End If
        End Sub

        ''' <summary>
        ''' As with the start date, an existing EFFECTIVE_TILL is never overwritten.
        ''' </summary>
        Private Sub SetEffectiveTillDate(aEntity As RnD.Common.Interfaces.IEntityWithEffectiveDates, aDate As DateTimeOffset)
            If Not aEntity.EFFECTIVE_TILL.HasValue Then
                aEntity.EFFECTIVE_TILL = aDate
            End If
        End Sub
        ''' <summary>
        ''' Deactivate
        ''' </summary>
        ''' <param name="aBypassElectronicSignatureAndComment">Bypass signature and comment check</param>
        ''' <returns>deactivated entity</returns>
        ''' <exception cref="BusinessException"></exception>
        Private Function DeactivateOldEntity(aEntity As RnD.Common.Interfaces.IStatusChangingConfigurationEntity,
                                             aBypassElectronicSignatureAndComment As Boolean,
                                             aCredentials As RnD.BusinessLayer.Interfaces.Model.UserCredentialsDTO,
                                             aComment As String) As RnD.Common.Interfaces.IStatusChangingConfigurationEntity
            Dim lVersion As ObjectVersion
            ' Stays Nothing unless an active version is found, in which case nothing is
            ' deactivated.
            Dim lOldConfObject As RnD.Common.Interfaces.IStatusChangingConfigurationEntity = Nothing

            ' Versions of RndvPp and RndvFr are looked up by their context fields as well as their
            ' key. All other types are looked up by their numeric ID alone.
            If TypeOf (aEntity) Is RndvPp Then
                With CType(aEntity, RndvPp)
                    ' The active version is identified by PP, CONTEXT and the five context keys.
                    lVersion = VersionValidator.TryGetActiveVersion(Of RndvPp)(.PP, Decimal.MinusOne, .CONTEXT, .CONTEXT_KEY1, .CONTEXT_KEY2, .CONTEXT_KEY3, .CONTEXT_KEY4, .CONTEXT_KEY5)
                    ' The version object must exist and report IsActive before the old object is
                    ' loaded.
                    If lVersion IsNot Nothing AndAlso lVersion.IsActive Then
                        ' ObjectContext.GetObjectType maps an Entity Framework proxy type to its
                        ' real entity type, so the load is keyed by the mapped entity type.
                        lOldConfObject = Session.Context.GetConfigurationObject(Of RnD.Common.Interfaces.IStatusChangingConfigurationEntity)(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType), DirectCast(aEntity, RnD.Common.Interfaces.IConfEntityWithNumericId).ID, lVersion.Version, .CONTEXT, .CONTEXT_KEY1, .CONTEXT_KEY2, .CONTEXT_KEY3, .CONTEXT_KEY4, .CONTEXT_KEY5)
                    End If
                End With
            ElseIf TypeOf (aEntity) Is RndvFr Then
                With CType(aEntity, RndvFr)
                    ' For RndvFr, only FR and CONTEXT identify the version.
                    lVersion = VersionValidator.TryGetActiveVersion(Of RndvFr)(.FR, Decimal.MinusOne, .CONTEXT)
                    If lVersion IsNot Nothing AndAlso lVersion.IsActive Then
                        lOldConfObject = Session.Context.GetConfigurationObject(Of RnD.Common.Interfaces.IStatusChangingConfigurationEntity)(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType), DirectCast(aEntity, RnD.Common.Interfaces.IConfEntityWithNumericId).ID, lVersion.Version, .CONTEXT)
                    End If
                End With
            Else
                ' This overload takes the runtime type and the entity's ID instead of a type
                ' parameter.
                lVersion = VersionValidator.TryGetActiveVersion(aEntity.GetType, DirectCast(aEntity, RnD.Common.Interfaces.IConfEntityWithNumericId).ID, Decimal.MinusOne)
                If lVersion IsNot Nothing AndAlso lVersion.IsActive Then
                    lOldConfObject = Session.Context.GetConfigurationObject(Of RnD.Common.Interfaces.IStatusChangingConfigurationEntity)(System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aEntity.GetType), DirectCast(aEntity, RnD.Common.Interfaces.IConfEntityWithNumericId).ID, lVersion.Version)
                End If
            End If
            ' This call is made even when no active version was found.
            ' DeactivateConfigurationObject does nothing for Nothing.
            DeactivateConfigurationObject(lOldConfObject, aBypassElectronicSignatureAndComment, aCredentials, aComment)

            ' The caller gets Nothing when there was no active version to deactivate.
            Return lOldConfObject
        End Function

        ''' <summary>
        ''' Deactivate
        ''' </summary>
        ''' <param name="aBypassElectronicSignatureAndComment">Bypass signature and comment check</param>
        ''' <exception cref="BusinessException"></exception>
        Private Sub DeactivateConfigurationObject(aObject As RnD.Common.Interfaces.IStatusChangingConfigurationEntity,
                                                  aBypassElectronicSignatureAndComment As Boolean,
                                                  aCredentials As RnD.BusinessLayer.Interfaces.Model.UserCredentialsDTO,
                                                  aComment As String)
            ' A Nothing argument is a no-op.
            If aObject IsNot Nothing Then
                Dim lStatus As Nullable(Of Decimal) = Lifecycle.GetDeactivatingStatusForConfigurationObject(aObject)
                If Not lStatus.HasValue Then
                    ' Without a deactivating status the change cannot proceed. The message is
                    ' formatted with the object's LC and SS values.
                    Throw New BusinessException(String.Format(GetTranslatedException("NoManualTransition"), aObject.LC, aObject.SS))
                End If

                ' The bypass flag, credentials and comment are passed to ModifyStatus unchanged.
                Me.ModifyStatus(lStatus.Value, aObject, False, aBypassElectronicSignatureAndComment, True, aCredentials, aComment, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' IsAssignableFrom also matches derived types, and the first matching branch wins. For
        ''' example, a subclass of RequestRecord gets the RequirementsCanceled description.
        ''' </summary>
        Private Function GetCancelingWhat(aType As Type) As String
            If GetType(RequestRecord).IsAssignableFrom(aType) Then
                Return EventType.RequirementsCanceled.GetDescription()
            ElseIf GetType(SampleSequenceRecord).IsAssignableFrom(aType) Then
                Return EventType.ScoringCanceled.GetDescription()
            ElseIf GetType(RndvScPg).IsAssignableFrom(aType) Then
                Return EventType.ScoringTextCanceled.GetDescription()
            ElseIf GetType(RndvScPa).IsAssignableFrom(aType) Then
                Return EventType.PhotoCanceled.GetDescription()
            ElseIf GetType(RndvScMe).IsAssignableFrom(aType) Then
                Return EventType.ScoringMeasureCanceled.GetDescription()
            Else
                ' Any type not matched above gets the generic configuration-element cancellation
                ' description.
                Return EventType.CanceledConfigurationElementActivation.GetDescription()
            End If
        End Function

#End Region
    End Class
End Namespace
#End Region
