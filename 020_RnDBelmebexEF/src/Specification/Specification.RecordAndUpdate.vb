' Builds and updates specification version records for the Specification business object, working
' directly on entity sets in Session.Context. GetSpecRecord assembles a new version row from
' initializer parameters and the chosen frame, derives its effective-from date through GetPED,
' then fills lifecycle and status defaults through SetSpecDefaultValues. UpdateSpecification
' checks a user's edited DTO against the previously saved one, enforces functional access rights
' for lifecycle and type changes, writes audit events and maps the DTO onto the stored row. The
' merge helpers carry child-spec links and a copy audit event from an old version to a new one,
' and nothing here calls save.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Audit
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Customizations
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Scripting
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Session
Imports RnD.Common.Utilities
Imports RnD.Customizations.Interfaces.Scripting
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification


    Partial Public Class Specification
        Inherits BusinessObject
        Implements ISpecification

#Region "auxilary"

        ''' <summary>
        ''' Correcting the effective from date, and change the time with a small difference.
        ''' </summary>
        ''' <param name="ped"></param>
        ''' <returns></returns>
        Private Function GetPED(ByVal ped As DateTimeOffset, ByVal specId As Decimal) As DateTimeOffset
            ' Reads only the EFFECTIVE_FROM of the highest SP_VERSION for this spec; Take(1) then
            ' SingleOrDefault gives Nothing when the spec has no versions yet.
            Dim lastEffective = Session.Context.RndvSp.Where(Function(sp) sp.SP = specId).OrderByDescending(Function(x) x.SP_VERSION).Select(Of Nullable(Of DateTimeOffset))(Function(x) x.EFFECTIVE_FROM).Take(1).SingleOrDefault
            ' The gap is measured between calendar dates only, but the shifted result keeps the
            ' full time of day of the last effective date. For example, a requested date of the
            ' 1st and a last effective date of the 10th at 14:00 give a nine-day gap; if
            ' PED_DEFAULT_TIME is at most nine days, the result is the 10th at 14:00 plus
            ' PED_MIN_TIME, otherwise the 1st plus PED_DEFAULT_TIME.
            If lastEffective IsNot Nothing AndAlso
               lastEffective.Value.Date.Subtract(ped.Date) >= PED_DEFAULT_TIME Then
                ped = lastEffective.Value.Add(PED_MIN_TIME)
            Else
                ped = ped.Add(PED_DEFAULT_TIME)
            End If
            Return ped
        End Function

        Private Sub SetSpecDefaultValues(ByVal aSpecification As RndvSp)
            ' Per-object-type settings from the cache supply the default lifecycle and the LOG_HS
            ' flag.
            Dim objectsRecord As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.Specification, Session.Context)
            ' An LC already set by the caller is kept; only a missing one is replaced by the
            ' object type's default.
            If Not aSpecification.LC.HasValue Then aSpecification.LC = objectsRecord.DEF_LC
            aSpecification.LOG_HS = objectsRecord.LOG_HS
            ' Must run after the LC default, because the current lifecycle version is looked up
            ' for whatever LC the record ends up with.
            Dim lifeCycleVersion As Decimal = Session.Cache.GetCurrentLifeCycleVersion(aSpecification.LC, Session.Context)
            aSpecification.LC_VERSION = lifeCycleVersion
            ' New versions start inactive and modifiable, with the fixed initial status SS and ad
            ' hoc approval left as Null.
            aSpecification.ACTIVE = NullableBool.[False]
            aSpecification.SS = 1000000D
            aSpecification.ALLOW_MODIFY = AllowModify.Yes
            aSpecification.HAS_ADHOC_APPROVAL = NullableBool.Null
        End Sub


#End Region

#Region "LOCAL METHODS"

        Private Sub MergeAssignedSpecs(ByVal aOldSpecification As SpecificationFullDTO, ByVal aNewSpecification As SpecificationFullDTO)
            ' Every child link of the old version is duplicated under the new version's ID and
            ' version, keeping the child ID and child version unchanged; an old version without
            ' links adds nothing.
            Dim specSpecList As List(Of RndvSpSp) = Session.Context.RndvSpSp.Where(Function(x) x.SP = aOldSpecification.ID.Value And x.SP_VERSION = aOldSpecification.Version.Value).ToList()
            For Each specSp As RndvSpSp In specSpecList
                Dim newSpecSp As New RndvSpSp()
                newSpecSp.SP = aNewSpecification.ID.Value
                newSpecSp.SP_VERSION = aNewSpecification.Version.Value
                newSpecSp.CHILD_SP = specSp.CHILD_SP
                newSpecSp.CHILD_SP_VERSION = specSp.CHILD_SP_VERSION
                ' Only added to the context; the rows are persisted when the caller saves.
                Session.Context.RndvSpSp.Add(newSpecSp)

            Next
        End Sub

        Private Function GetSpecRecord(ByVal aParams As InitializerStub, ByVal aFrame As RndvFr) As RndvSp
            Dim rec As New RndvSp()
            ' One timestamp in the client's time zone, so CREATED_ON and the base for the
            ' effective-from date agree.
            Dim Now As DateTimeOffset = TimeZone.ClientTimeZoneNow()

            With rec
                .SP = aParams.SpecificationId.Value
                .SP_VERSION = aParams.SpecificationVersion.Value
                .FR = aParams.Template.Value
                .FR_VERSION = aParams.TemplateVersion.Value

                .CREATED_BY = Session.User.UserId
                .CREATED_ON = Now

                ' CONTEXT and ALLOW_ANY_IP are inherited from the selected frame rather than from
                ' the parameters.
                .CONTEXT = aFrame.CONTEXT

                ' set effective from date, remeber if user did not set an ped in specification properties,
                ' initializer will set ped as created on date
                .EFFECTIVE_FROM = GetPED(Now, aParams.SpecificationId.Value)
                ' set allow any ip - the spec's value should be as the frame selected
                .ALLOW_ANY_IP = aFrame.ALLOW_ANY_IP
            End With

            ' LC is never set in the block above, so on this new record SetSpecDefaultValues
            ' always applies the object type's default LC and its current version.
            SetSpecDefaultValues(rec)

            ' The record is returned without being added to the context.
            Return rec
        End Function

        ''' <summary>
        ''' Update spec values after specific check
        ''' </summary>
        ''' <param name="aSpecification">New value of users changes</param>
        ''' <param name="aOldSpecification">Prev saved spec value</param>
        ''' <remarks>Insert necessary events into Audit trail</remarks>
        Private Sub UpdateSpecification(ByVal aNewSpecification As SpecificationFullDTO, ByVal aOldSpecification As SpecificationFullDTO)
            ' check
            If String.IsNullOrEmpty(aNewSpecification.Description) OrElse String.IsNullOrWhiteSpace(aNewSpecification.Description) Then
                ' Whitespace-only descriptions are rejected as well, before any record is read.
                Throw New BusinessException(GetTranslatedException("EmptyDescription"))
            End If
            ' update
            Dim updatedRecord As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aNewSpecification.ID.Value, aNewSpecification.Version.Value)
            ' save audit and cascade for updated records

            ' Life cycle changed
            If aOldSpecification.LifeCycle <> aNewSpecification.LifeCycle Then

                ' LifeCycle is nullable, so the <> above yields Nothing when either side is
                ' Nothing, which If treats as False; setting or clearing a lifecycle therefore
                ' skips this check and its event.
                Dim strFunctionalAccessRightsErrorMessage As String = "NoFARToChangeLifeCycle"
                ' A missing right throws a BusinessException, so nothing below runs and the record
                ' stays unmapped.
                CheckFunctionalAccessRights(FunctionalAccessRights.TOPIC.cmChangeLifeCycle, strFunctionalAccessRightsErrorMessage)

                ' Status and lifecycle version are written onto the DTO ahead of the Map call
                ' below, so they reach the stored row along with the user's edits.
                aNewSpecification.Status = 1000002D
                aNewSpecification.LifeCycleVersion = VersionValidator.GetActiveVersion(Of RndvLc)(aNewSpecification.LifeCycle.Value, -1D)
                ' The event is inserted while the row still holds its old values, because mapping
                ' happens only afterwards.
                InsertEvent(updatedRecord, EventType.BeforeLifeCycleChange)
            End If

            ' Effective-from date changed
            If aOldSpecification.EffectiveFrom <> aNewSpecification.EffectiveFrom Then
                ' Only a differing effective-from date is audited here; other attribute edits add
                ' no event.
                InsertEvent(updatedRecord, EventType.SpecificationAttributeUpdated)
            End If

            If aOldSpecification.SP_Type <> aNewSpecification.SP_Type Then
                Dim strFunctionalAccessRightsErrorMessage As String = "NoFARToChangeSpecType"
                ' A type change is gated by an access right but produces no audit event.
                CheckFunctionalAccessRights(FunctionalAccessRights.TOPIC.spEnableChangeSpecType, strFunctionalAccessRightsErrorMessage)
            End If

            ' When no row is found nothing is mapped, although the checks and events above have
            ' already run.
            If updatedRecord IsNot Nothing Then
                Assembler.Map(aNewSpecification, updatedRecord)
                ' WHAT is set after mapping, so values copied from the DTO cannot override it.
                updatedRecord.WHAT = What.Specification.GetDescription()
            End If

        End Sub

        ''' <summary>
        ''' Check if Functional access right TOPIC exists
        ''' </summary>
        ''' <param name="aTopic"></param>
        ''' <param name="aExceptionMessage"></param>
        ''' <returns></returns>
        Private Function CheckFunctionalAccessRights(ByVal aTopic As FunctionalAccessRights.TOPIC, ByVal aExceptionMessage As String) As Boolean
            Dim authorized As New Authorized(Session)
            ' The check is for the given topic under the spFunctionalAccess feature of the
            ' Specifications application.
            Dim hasSPAdminInFrame As Boolean = authorized.CheckAuthorization(FunctionalAccessRights.APPLIC.Specifications, FunctionalAccessRights.FEATURE.spFunctionalAccess, aTopic)

            ' Failure throws with the translated message for the given key, so the function only
            ' ever returns True and callers rely on its throw.
            If Not (hasSPAdminInFrame) Then
                Throw New BusinessException(GetTranslatedException(aExceptionMessage))
            End If
            Return True
        End Function

        ''' <summary>
        ''' Copy SP access rights (PMO/Local) as is from (to) the existing link ::  New Child 8 Cancelled Parent
        ''' </summary>
        ''' <param name="aOldSpecification"></param>
        ''' <param name="aNewspecification"></param>
        ''' <remarks></remarks>
        Private Sub MergeSpecificationAccessRights(ByVal aOldSpecification As SpecificationFullDTO, ByVal aNewspecification As SpecificationFullDTO)
            Dim frDto As RndvFr = GetValidatedFrame(aNewspecification.FrameShortDescription, aNewspecification.Context)

            'Get the list of SP_access_rights
            Dim listSpac As List(Of RndvSpAc) = Session.Context.RndvSpAc.Where(Function(spac) spac.SP = aOldSpecification.ID.Value AndAlso spac.SP_VERSION = aOldSpecification.Version.Value).ToList

            Dim assignedRecord As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aNewspecification.ID.Value, aNewspecification.Version.Value)
            Dim keyValues() As CustomKeyValuePair(Of String, Object) = {New CustomKeyValuePair(Of String, Object)("SourceSpecId", aOldSpecification.ID), New CustomKeyValuePair(Of String, Object)("SourceSpecVersion", aOldSpecification.Version)}
            ' Records a SpecificationCopied event on the new version, passing the source spec's ID
            ' and version as key-value pairs so the event refers back to the copied-from version.
            InsertEvent(assignedRecord, EventType.SpecificationCopied, keyValues)

        End Sub

#End Region

    End Class

End Namespace
