' Holds the status and validation helpers of the partial Specification business object: building a
' material code, deciding whether a specification can return to an editable status, checking edits
' against authorization, and loading headers. CanGetBackToModifiableStatus loads the life cycle's
' transitions once and hands them to the recursive ProcessTransitions. Both methods share the
' _lifeCycleStatusCanReachEditableStatusCache dictionary, keyed by life cycle, version and status.
' Validate runs the PED limit check before the authorization check. If the caller is not
' authorized, the only update it lets through is a changed EffectiveFrom.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Spec
Imports RnD.Belmebex.EF.Context
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.AP
Imports RnD.BusinessLayer.Interfaces.Belmebex.CAD
Imports RnD.BusinessLayer.Interfaces.Belmebex.LifeCycle
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Customizations
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF.ExtensionMethods
Imports System.Linq.Expressions
Imports DBModel = RnD.Model.EF

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessLayer.EF.Base.BusinessObject
        Implements ISpecification


#Region "FIELDS"
#End Region

#Region "CONSTANTS"
#End Region

        ''' <summary>
        ''' Copies the creation request's context keys, frame number, description and life cycle
        ''' into a full DTO, because the code generator works on that shape rather than on the
        ''' creation DTO.
        ''' </summary>
        Private Function GenerateCodeMask(aObject As CreateSpecificationDTO) As String
            Dim lResult As String
            Dim lSpecificationHeaderDTO = (New SpecificationFullDTO With
            {
                .Context = aObject.Context,
                .ContextKey1 = aObject.CONTEXT_KEY1,
                .ContextKey2 = aObject.CONTEXT_KEY2,
                .ContextKey3 = aObject.CONTEXT_KEY3,
                .ContextKey4 = aObject.CONTEXT_KEY4,
                .ContextKey5 = aObject.CONTEXT_KEY5,
                .FrameShortDescription = aObject.FrameNumber,
                .Description = aObject.MaterialDescription,
                .LifeCycle = aObject.LifeCycle
            })
            lSpecificationHeaderDTO.SP_Type = aObject.SpecificationType.Value

            ' The code is generated against the client's current time instead of server time.
            lResult = Me.SpecificationMaterialCodeGenerator.Generate(lSpecificationHeaderDTO, Me.TimeZone.ClientTimeZoneNow)

            Return lResult
        End Function

        ''' <summary>
        ''' Reads the cache first, so only the first check of a given life cycle, version and status
        ''' queries the transition table.
        ''' </summary>
        Private Function CanGetBackToModifiableStatus(aSpec As DBModel.RndvSp) As Boolean
            Dim lResult As Boolean
            Dim lLifeCycleStatusCacheKey As String = $"{aSpec.LC}_{aSpec.LC_VERSION}_{aSpec.SS}"

            If _lifeCycleStatusCanReachEditableStatusCache.ContainsKey(lLifeCycleStatusCacheKey) Then
                lResult = _lifeCycleStatusCanReachEditableStatusCache(lLifeCycleStatusCacheKey)
            Else
                ' All transitions of the life cycle version are loaded into one list, so the
                ' recursive walk filters in memory instead of querying once per status.
                Dim lLifeCycleTransitions = Me.Session.Context.RndvLcTr.Where(Function(x) x.LC = aSpec.LC.Value AndAlso x.VERSION = aSpec.LC_VERSION.Value).ToList
                ' A specification with no status starts the walk from status 0.
                Dim lSpecCurrentStatus = If(aSpec.SS.HasValue, aSpec.SS.Value, 0)
                ' Each entry is a source/target status pair, shared across every level of
                ' recursion so that no edge is followed twice.
                Dim lProcessedTransitions = New List(Of KeyValuePair(Of Decimal, Decimal)) 'SourceStatus/TargetStatus
                lResult = ProcessTransitions(aSpec.LC.Value, aSpec.LC_VERSION.Value, lSpecCurrentStatus, lLifeCycleTransitions, lProcessedTransitions)
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Return true if the life cycle/lifecycle version/status can reach a status that allow modification
        ''' </summary>
        ''' <remarks>This is meant to used recursively and aProcessedTransitions is used as parameter to avoid unecessary processing</remarks>
        Private Function ProcessTransitions(aLc As Decimal, aLcVersion As Decimal, aStatus As Decimal, aTransitions As List(Of DBModel.RndvLcTr), aProcessedTransitions As List(Of KeyValuePair(Of Decimal, Decimal))) As Boolean
            ' Only target statuses are checked for ALLOW_MODIFY; the starting status's own flag is
            ' never tested here.
            Dim lResult As Boolean
            Dim lLifeCycleStatusCacheKey As String = $"{aLc}_{aLcVersion}_{aStatus}"

            If _lifeCycleStatusCanReachEditableStatusCache.ContainsKey(lLifeCycleStatusCacheKey) Then
                lResult = _lifeCycleStatusCanReachEditableStatusCache(lLifeCycleStatusCacheKey)
            Else
                ' For example, with transitions 1→2 and 2→3 where status 3 allows modification,
                ' the call for 1 keeps 1→2. Status 2 is not editable, so it recurses. The call for
                ' 2 finds 2→3 and returns True, and both keys are cached as True.
                Dim lFilteredTransitions = aTransitions.Where(Function(x) x.SS_FROM = aStatus).ToList 'Find status transition for this status ID
                lResult = False
                For Each Item In lFilteredTransitions
                    ' Skipping pairs already walked stops a loop such as 2→3→2 from recursing
                    ' forever.
                    If Not aProcessedTransitions.Any(Function(x) x.Key = Item.SS_FROM AndAlso x.Value = Item.SS_TO) Then
                        aProcessedTransitions.Add(New KeyValuePair(Of Decimal, Decimal)(Item.SS_FROM, Item.SS_TO))
                        If Item.StatusToDef.ALLOW_MODIFY = AllowModify.Yes Then
                            lResult = True
                            Exit For
                        Else
                            ' Stops at the first path that reaches an editable status; the
                            ' remaining transitions are not examined.
                            lResult = lResult Or ProcessTransitions(aLc, aLcVersion, Item.SS_TO, aTransitions, aProcessedTransitions) 'Process next level
                            If lResult Then Exit For
                        End If
                    End If
                Next
                ' A recursive call through a cycle may already have cached this same key with an
                ' incomplete result, and Dictionary.Add throws on a duplicate key, so the indexer
                ' stores this call's result over any earlier entry.
                _lifeCycleStatusCanReachEditableStatusCache(lLifeCycleStatusCacheKey) = lResult
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' PED limits are checked before authorization, so they are enforced even for a caller who
        ''' is allowed full edits.
        ''' </summary>
        Private Sub Validate(aNewSpecification As SpecificationFullDTO, aOldSpecification As SpecificationFullDTO)
            Dim lSpecificationStub As New BusinessLayer.EF.Stubs.SpecificationStub With {
                    .FrameId = aNewSpecification.FrameId,
                    .FrameVersion = aNewSpecification.FrameVersion,
                    .SpecificationId = aNewSpecification.ID.Value,
                    .SpecificationVersion = aNewSpecification.Version.Value,
                    .AllowModify = aNewSpecification.AllowModify,
                    .LifeCycle = aNewSpecification.LifeCycle,
                    .LifeCycleVersion = aNewSpecification.LifeCycleVersion,
                    .Status = aNewSpecification.Status
                }
            ' Loads the stored row, whose EFFECTIVE_FROM is the value that actually gets updated
            ' below.
            Dim lSpecificationDBModel = Me.Session.Context.RndvSp.FindFast(Me.Session.Context, aNewSpecification.ID, aNewSpecification.Version)
            ValidatePEDLimits(aNewSpecification, lSpecificationDBModel)
            Dim lOAuthorization As ObjectAuthorization = Session.Authorizer.GetSpecificationAuthorization(lSpecificationStub)
            'always allow user to modify the effectiveFrom even is spec cannot be edited
            If lOAuthorization.IsAuthorized = False Then
                ' This is a lifted nullable comparison: it is Nothing when either date is missing,
                ' True when both are present and differ, and False when they are equal.
                Dim lHasNewValue As Boolean? = aNewSpecification.EffectiveFrom <> aOldSpecification.EffectiveFrom
                ' If EffectiveFrom is unchanged, an unauthorized caller is always rejected through
                ' the Else branch.
                If lHasNewValue Is Nothing OrElse lHasNewValue Then
                    If aOldSpecification.PreActiveStatus AndAlso lHasNewValue IsNot Nothing Then 'its now allowed to change EffectiveFrom only for specs that on initial status (in template) with a value
                        ' The row is changed only when the new date differs from the stored one. A
                        ' stored Nothing makes this comparison Nothing, which the If treats as
                        ' False, so that case throws as well.
                        If lSpecificationDBModel.EFFECTIVE_FROM <> aNewSpecification.EffectiveFrom Then 'Update only if there is a change
                            lSpecificationDBModel.EFFECTIVE_FROM = aNewSpecification.EffectiveFrom
                        Else
                            'If I'm here, then I have more changes then EffectiveDate and I'm not Specification.fullEdit
                            Throw New BusinessException(lOAuthorization.AuthorizationResultMessage)
                        End If
                    Else
                        'If I'm here, then I have more changes then EffectiveDate and I'm not Specification.fullEdit
                        Throw New BusinessException(lOAuthorization.AuthorizationResultMessage)
                    End If
                Else
                    Throw New BusinessException(lOAuthorization.AuthorizationResultMessage)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rejects a missing row before anything else touches it.
        ''' </summary>
        Private Function GetHeader(aRndvSp As DBModel.RndvSp) As SpecificationHeaderDTO
            Dim lResult As SpecificationHeaderDTO

            If aRndvSp Is Nothing Then Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))

            lResult = New SpecificationHeaderDTO
            ' The mapped DTO replaces the new instance created just above. Context information and
            ' user names are then filled in on top of the mapped values.
            lResult = Assembler.Map(aRndvSp)
            SetContextInformations(lResult)
            Dim lUserNameLoader = New BusinessLayer.EF.Common.UserNameLoader(Me.Session)
            lUserNameLoader.Load(lResult)

            Return lResult
        End Function

        ''' <summary>
        ''' Returns an expression tree rather than a delegate, so a LINQ provider can turn the SP
        ''' match into a query filter. The scanned value is captured in a closure.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of DBModel.RndvSp, Boolean))
            Dim lResult As Expression(Of Func(Of DBModel.RndvSp, Boolean))

            lResult = Function(x) x.SP = aScannedElement

            Return lResult
        End Function

    End Class
End Namespace
