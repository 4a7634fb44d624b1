' Reanalyses and saves parameter results, copies a group's parameters from one sample to another,
' guards document assignment and removal with an authorization check, and runs a custom
' value-validation function. CopyParameters clears each copy's values and dates, inserts it with a
' copy event, and gathers the attributes, methods and specs copied for the same key into the
' returned DTOs. CustomValidate blocks session saves while the custom function runs, then reads
' the entity's change set to report which values the function rewrote.
Imports System.Data.Entity
Imports System.Transactions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Validation
Imports RnD.SubstitutionSyntax

Namespace Sample
Partial Public Class SampleParameters
    Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
    Implements ISampleParameters

    ''' <summary>Reanalyses the parameter when it has already been executed and saves the result.</summary>
    ''' <param name="aParameterToSave">Parameter which will have the result assigned.</param>
    ''' <remarks>Manually entered parameters cannot be reevaluated.</remarks>
    Public Sub SaveParameterResult(aParameterToSave As ParameterStub)
        ' A manually entered parameter is rejected before anything is read or saved.
        If aParameterToSave.ManuallyEntered = NullableBool.True Then
            Throw New BusinessException(BusinessError.ManuallyEntered)
        End If

        ' The end date is read here, before it is overwritten below, so only a parameter that
        ' already had an end date is reanalysed.
        Dim lExecutionEndDate As DateTimeOffset? = aParameterToSave.ExecutionEndDate

        If lExecutionEndDate IsNot Nothing Then
            ' get parameter definition for reevaluation
            Dim lParameterDefinition = New ParameterFullDTO
            CustomMapper.Map(aParameterToSave, lParameterDefinition)

            Dim lParameterForReanalysis As ParameterFullDTO

            Try
                ' populate results to parameter definition
                lParameterForReanalysis = ReanalyseParameter(lParameterDefinition)
            Catch lBusEx As BusinessException
                ' Only a BusinessException is replaced, by a translated message naming the
                ' parameter's short description; any other exception passes through as it is.
                Throw New BusinessException(String.Format(GetTranslatedException("ParameterReanalysisFailed"), lParameterDefinition.ShortDescription))
            End Try

            ' Only the Reanalysis value is taken from the reanalysed DTO; every other field of the
            ' stub is saved as the caller supplied it.
            aParameterToSave.Reanalysis = lParameterForReanalysis.Reanalysis
        End If

        ' The end date is restamped on every call, whether or not reanalysis ran, and the update
        ' is then logged as a value-entry event.
        aParameterToSave.ExecutionEndDate = TimeZone.ClientTimeZoneNow()
        UpdateParameter(aParameterToSave, EventType.ParameterValueEntry)
    End Sub

    Friend Function CopyParameters(aParameterGroup As Decimal, aParameterGroupNode As Decimal, aSourceSampleId As Decimal, aDestinationSampleId As Decimal) As IEnumerable(Of ParameterFullDTO)
        Dim lResult = New List(Of ParameterFullDTO)()
        ' AsNoTracking leaves these entities detached, so changing their key and adding them
        ' inserts new rows instead of modifying the source sample's rows.
        Dim lParametersToCopy = Session.Context.RndvScPa.AsNoTracking.Where(Function(lSampleParameter) lSampleParameter.SC = aSourceSampleId AndAlso lSampleParameter.PG = aParameterGroup AndAlso lSampleParameter.PGNODE = aParameterGroupNode).ToList()
        For Each lParameterToCopy In lParametersToCopy
            ' Attributes are copied before SC is changed on the next line, because the filter must
            ' still match the source sample's key.
            Dim lAttributes = Attributes.CopyAttributes(Of RndvScPaAu)(Session.Context.RndvScPaAu, Function(x) x.SC = aSourceSampleId AndAlso x.PG = lParameterToCopy.PG AndAlso x.PGNODE = lParameterToCopy.PGNODE AndAlso x.PA = lParameterToCopy.PA AndAlso x.PANODE = lParameterToCopy.PANODE, aDestinationSampleId)
            lParameterToCopy.SC = aDestinationSampleId
            ' The copy starts without results: both values and both execution dates are cleared,
            ' the assign date is set to now and the status is set to a fixed value.
            lParameterToCopy.VALUE_F = Nothing
            lParameterToCopy.VALUE_S = Nothing
            lParameterToCopy.EXEC_END_DATE = Nothing
            lParameterToCopy.EXEC_START_DATE = Nothing
            lParameterToCopy.ASSIGN_DATE = TimeZone.ClientTimeZoneNow()
            lParameterToCopy.SS = 1000000D
            ' The active life cycle version is resolved once per life cycle and then served from
            ' the session cache; LC.Value throws if the source row has no life cycle.
            lParameterToCopy.LC_VERSION = Session.Cache.LifeCycleVersionCache.GetOrAdd(lParameterToCopy.LC.Value, Function(x) VersionValidator.GetActiveVersion(Of RndvLc)(x, -1D))
            lParameterToCopy.WHAT = EnumExtensions.GetDescription(What.CopyOfParameter)
            Session.Context.RndvScPa.AddFast(Session.Context, lParameterToCopy)

            ' Only groups already loaded into the local context are linked; Local does not query
            ' the database, and only the destination sample's group with this PG and node matches.
            Dim lParameterGroup = Session.Context.RndvScPg.Local.SingleOrDefault(Function(lParameterGroupToCheck) lParameterGroupToCheck.SC = aDestinationSampleId AndAlso lParameterGroupToCheck.PG = aParameterGroup AndAlso lParameterGroupToCheck.PGNODE = aParameterGroupNode)
            If lParameterGroup IsNot Nothing Then
                lParameterToCopy.RndvScPg = lParameterGroup
            End If
            ' The copy event records the procedure version and an empty target status.
            InsertEvent(lParameterToCopy, EventType.CopyParameter, New CustomKeyValuePair(Of String, Object)("PR_VERSION", lParameterToCopy.PR_VERSION), New CustomKeyValuePair(Of String, Object)("SS_TO", Nothing))
            Dim lParameterDTO = New ParameterFullDTO()
            CustomMapper.Map(lParameterToCopy, lParameterDTO)
            ' Methods and specs are copied for this parameter's key, from the source sample to the
            ' destination sample, in the same way as its attributes.
            lParameterDTO.Methods = Methods.CopyMethods(aParameterGroup, aParameterGroupNode, lParameterToCopy.PA, lParameterToCopy.PANODE, aSourceSampleId, aDestinationSampleId)
            lParameterDTO.Specs = SampleParameterSpecs.CopySpecs(aParameterGroup, aParameterGroupNode, lParameterToCopy.PA, lParameterToCopy.PANODE, aSourceSampleId, aDestinationSampleId)
            lParameterDTO.Attributes = lAttributes
            lResult.Add(lParameterDTO)
        Next
        ' An empty list is returned when the source sample has no parameters in this group and
        ' node.
        Return lResult
    End Function

    Friend Function AssignDocument(aParameterDocument As ParameterDocumentDTO) As ParameterDocumentDTO Implements ISampleParameters.AssignDocument
        Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aParameterDocument.SampleId, aParameterDocument.ParameterGroup, aParameterDocument.ParameterGroupNode, aParameterDocument.Parameter, aParameterDocument.ParameterNode)
        Dim lParameterStub As ParameterStub = New ParameterStub()
        CustomMapper.Map(lParameter, lParameterStub)
        ' Authorization is checked on a stub mapped from the stored row, so the caller's DTO
        ' cannot change the result of the check.
        Dim lParameterAuthorization = GetAuthorization(lParameterStub, False)

        If Not lParameterAuthorization.IsAuthorized Then
            Throw New BusinessException(lParameterAuthorization.AuthorizationResultMessage)
        End If
        ' Documents is called only after authorization passes; a denied request throws with the
        ' authorization message.
        Return Documents.AddAndAssignDocument(aParameterDocument)
    End Function

    Friend Sub RemoveDocument(aParameterDocument As ParameterDocumentDTO) Implements ISampleParameters.RemoveDocument
        Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aParameterDocument.SampleId, aParameterDocument.ParameterGroup, aParameterDocument.ParameterGroupNode, aParameterDocument.Parameter, aParameterDocument.ParameterNode)
        Dim lParameterStub As ParameterStub = New ParameterStub()
        CustomMapper.Map(lParameter, lParameterStub)
        Dim lParameterAuthorization = GetAuthorization(lParameterStub, False)

        If Not lParameterAuthorization.IsAuthorized Then
            Throw New BusinessException(lParameterAuthorization.AuthorizationResultMessage)
        End If
        ' Removal uses the same authorization gate as assignment.
        Documents.RemoveDocument(aParameterDocument)
    End Sub

    Friend Function CustomValidate(aParameterDTO As ParameterFullDTO) As ParameterValidationResultDTO Implements ISampleParameters.CustomValidate
        If aParameterDTO Is Nothing Then
            Throw New BusinessException(GetTranslatedException("NoParameterInstance"))
        End If

        Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aParameterDTO.SampleId, aParameterDTO.ParameterGroup, aParameterDTO.ParameterGroupNode, aParameterDTO.Parameter, aParameterDTO.ParameterNode)

        If lParameter Is Nothing Then
            ' The parameter must already exist in the database before it can be validated.
            Throw New BusinessException(String.Format(GetTranslatedException("ParameterDatabase"), aParameterDTO.ShortDescription))
        End If

        Dim sValidateParameterFnc = CustomFunctionResolver.GetCustomFunction(Of ICustomParameterValueValidation)("ValidateParameter")

        Dim lParameterEntity = TryCast(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aParameterDTO), Global.RnD.Model.IParameter)
        lParameterEntity.DataLayerSyncronizationEnabled = False 'crash in validations inside custom fnc that try to make a save or update

        Dim lResult = New ParameterValidationResultDTO

        ' Without the custom function the caller gets an empty result, with HasChanged left at its
        ' default.
        If sValidateParameterFnc Is Nothing Then
            Log.Warn($"Custom function of type '{GetType(ICustomParameterValueValidation).Name}' with identifier 'ValidateParameter' not found!")
            Return lResult
        End If

        Dim lValidationResult As ParameterValidationResult = Nothing
        Dim lParameterClone As IHasChangeTracking = Nothing

        ' Saves stay blocked while custom code runs, and the Finally block lifts the block again
        ' even when the function throws.
        Session.SaveChangesDisabled = True

        Try
            ' Change tracking is switched on before the call so that the ChangeSet records which
            ' properties the custom function writes.
            lParameterClone = CType(lParameterEntity, IHasChangeTracking)
            lParameterClone.ChangeTrackingEnabled = True
            Using New CustomCodeStopwatchScope(Session, sValidateParameterFnc)
                lValidationResult = sValidateParameterFnc.ValidateParameterValue(lParameterEntity)
            End Using

        Catch ex As Exception
            Dim lErrorMessage = $"Custom function invocation 'ValidateParameter' of type '{GetType(ICustomParameterValueValidation).Name}' failed!"
            Log.Error(lErrorMessage, ex)
            ' Every failure is logged with its full exception, then raised to the caller as a
            ' translated BusinessException that names the function and its type.
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), "ValidateParameter", GetType(ICustomParameterValueValidation).Name))
        Finally
            Session.SaveChangesDisabled = False
        End Try

        ' If the function returns Nothing, the result stays empty and no changed values are
        ' reported.
        If lValidationResult IsNot Nothing Then
            lResult.HasChanged = False
            ' HasChanged is set when either value appears in the change set. For example, if the
            ' function sets only ValueF, then NumericValue is filled, StringValue is left unset
            ' and HasChanged is True.
            If lParameterClone.ChangeSet.ContainsKey("ValueS") Then
                lResult.StringValue = lParameterEntity.ValueS
                lResult.HasChanged = True
            End If
            If lParameterClone.ChangeSet.ContainsKey("ValueF") Then
                lResult.NumericValue = lParameterEntity.ValueF
                lResult.HasChanged = True
            End If
            lResult.Message = lValidationResult.Message
            lResult.MessageType = lValidationResult.MessageType
            lResult.ValidationSpecs = lValidationResult.ValidationSpecs
            lResult.OverruleClientValidation = lValidationResult.OverruleClientValidation

            ' A null or empty stored alarm order is reported as "abc".
            lResult.AlarmOrder = If(String.IsNullOrEmpty(lParameter.ALARM_ORDER), "abc", lParameter.ALARM_ORDER)
        End If

        Return lResult
    End Function
End Class
End Namespace
