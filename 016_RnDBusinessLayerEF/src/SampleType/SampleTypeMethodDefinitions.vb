' Works out which method definitions can be used with a parameter definition, with a sample's
' parameter or with a sample type, and returns them as header, full or mixed DTOs built from the
' session's context. Most entry points first resolve a parameter definition, usually through
' GetParameterDefinition and VersionValidator, then read its RndvPrMt links and map the linked
' RndvMt rows. If the parameter sets ALLOW_ANY_MT, or the ID is one of the special values tested
' in the code, the links are bypassed and every active RndvMt is returned instead.
' GetSampleTypeMethodDefinition follows a longer chain from sample type to property pages to
' parameters to methods, keeping only active versions at each step.
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SampleType
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp

Namespace SampleType
    ''' <summary>
    ''' Every lookup reads through the inherited Session.Context, and the Friend constructor means
    ''' only code in the same assembly can create instances.
    ''' </summary>
    Public Class SampleTypeMethodDefinitions
        Inherits Base.BusinessObject
        Implements ISampleTypeMethodDefinitions

        ''' <summary>
        ''' Shared by all instances and used only by GetMixedMethodDTOs, to log links whose method
        ''' definition cannot be resolved.
        ''' </summary>
        Private Shared mLogger As LorriVio.Logger.ILog

        ''' <summary>
        ''' Runs once before the type is first used, so mLogger is set before any instance method
        ''' can log.
        ''' </summary>
        Shared Sub New()
            mLogger = LorriVio.Logger.LogManager.GetLogger(GetType(SampleTypeMethodDefinitions))
        End Sub

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Retrieves a list of method definition headers based on the specified parameter.
        ''' If the parameter is not provided or is equal to a specific value, retrieves all possible method definitions.
        ''' Otherwise, retrieves all method definitions associated with the specified parameter.
        ''' </summary>
        ''' <param name="aParameterDefinitionId">The optional parameter definition ID.</param>
        ''' <param name="aParameterDefinitionVersion">The parameter definition version.</param>
        ''' <returns>An enumerable collection of MethodDefinitionHeaderDTO objects.</returns>
        Friend Function GetHeaders(aParameterDefinitionId As Decimal?, aParameterDefinitionVersion As Decimal) As IEnumerable(Of MethodDefinitionHeaderDTO) Implements ISampleTypeMethodDefinitions.GetHeaders

            ' A missing ID, or the value -1, -2 or -6, skips the parameter lookup altogether. The
            ' version argument is then ignored, and every active method definition is returned,
            ' ordered by ShortDescription.
            If Not aParameterDefinitionId.HasValue OrElse aParameterDefinitionId = -1 OrElse aParameterDefinitionId = -2 OrElse aParameterDefinitionId = -6 Then
                Return GetAllPossibleMethodDefinitions()
            End If

            Dim lResult As New List(Of MethodDefinitionHeaderDTO)

            ' Resolves the active version of the parameter definition and throws BusinessException
            ' if no row exists, so the loop below always has a parameter.
            Dim lUvpr As RndvPr = GetParameterDefinition(aParameterDefinitionId, aParameterDefinitionVersion)

            For Each lUvprMt In lUvpr.RndvPrMt
                ' Matches on MT only, not on the link's version, so every active version row with
                ' that ID is added. The query runs once per link when ToList is called, and the
                ' combined result is neither ordered nor de-duplicated.
                Dim lUvmt = From mt In Session.Context.RndvMt Where mt.MT = lUvprMt.MT AndAlso mt.ACTIVE = NullableBool.True
                                                        Select New MethodDefinitionHeaderDTO With {
                                                            .Description = mt.DESCRIPTION,
                                                            .ShortDescription = mt.SHORT_DESC,
                                                            .Active = mt.ACTIVE,
                                                            .ObjectId = mt.MT,
                                                            .ObjectVersion = mt.VERSION
                                                        }
                lResult.AddRange(lUvmt.ToList)
            Next

            Return lResult

        End Function

        ''' <summary>
        ''' Unlike GetHeaders, a missing ID is passed on to GetParameterDefinition, whose .Value
        ''' call throws InvalidOperationException.
        ''' </summary>
        Public Function GetAll(aParameterDefinitionId As Decimal?, aParameterDefinitionVersion As Decimal?) As IEnumerable(Of MethodDefinitionFullDTO) Implements ISampleTypeMethodDefinitions.GetAll

            Dim lResult As New List(Of MethodDefinitionFullDTO)

            Dim lUvpr As RndvPr = GetParameterDefinition(aParameterDefinitionId, aParameterDefinitionVersion)

            ' A parameter that allows any method returns all active definitions sorted by
            ' ShortDescription, while the linked branch below sorts by Description.
            If lUvpr.ALLOW_ANY_MT = NullableBool.True Then
                Return GetAllPossibleMethodDefinitions()
            End If

            For Each lUvprMt As RndvPrMt In lUvpr.RndvPrMt
                ' A link that resolves to no method definition aborts the whole call with
                ' InconsistencyException, instead of being skipped as in GetMixedMethodDTOs.
                Dim lUvmt As RndvMt = New BusinessLayer.EF.Navigable.NavigableRndvPrMt(Session, lUvprMt, False).RndvMt

                If lUvmt Is Nothing Then
                    Throw New InconsistencyException(GetTranslatedException("MethodDefIDNotFound"))
                End If

                Dim lDto As New MethodDefinitionHeaderDTO()
                ' Maps first into a header DTO with the custom mapper, then AutoMapper copies that
                ' header into a full DTO, so the full DTO's values come from the header mapping.
                Common.CustomMapper.Map(lUvmt, lDto)
                lResult.Add(AutoMapper.Mapper.Map(Of MethodDefinitionHeaderDTO, MethodDefinitionFullDTO)(lDto))
            Next

            Return lResult.OrderBy(Function(x) x.Description)

        End Function

        ''' <summary>
        ''' Finds the sample's parameter by its five-part key; the parameter definition ID and
        ''' version are then taken from that row's PA and PR_VERSION.
        ''' </summary>
        Friend Function GetAssignableMethodDefinitions(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal) As IEnumerable(Of MixedMethodDTO) Implements ISampleTypeMethodDefinitions.GetAssignableMethodDefinitions
            Dim lUvscpa As RndvScPa = Session.Context.RndvScPa.FindFast(Session.Context, aSampleId, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
            If lUvscpa Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ParameterNotFound"))
            End If

            Dim lUvpr As RndvPr
            Dim lResult As IEnumerable(Of MixedMethodDTO)

            ' A PA of -6 returns all active method definitions as mixed DTOs without reading any
            ' parameter definition.
            If lUvscpa.PA = -6 Then
                Return GetAllPossibleMixedMethodDefinitions()
            Else
                ' Passing True keeps the stored version when no active version is found;
                ' PR_VERSION must have a value, or .Value throws.
                lUvpr = GetParameterDefinition(lUvscpa.PA, lUvscpa.PR_VERSION.Value, True)
                lResult = GetMixedMethodDTOs(lUvpr)
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Looks up exactly the version given, with no active-version resolution, so a stored
        ''' version is used whenever the row exists.
        ''' </summary>
        Public Function GetAssignableMethodDefinitions(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal) As IEnumerable(Of MixedMethodDTO) Implements ISampleTypeMethodDefinitions.GetAssignableMethodDefinitions
            Dim lResult As IEnumerable(Of MixedMethodDTO)

            If aParameterDefinitionId = -6 Then
                lResult = GetAllPossibleMixedMethodDefinitions()
            Else
                Dim lUvpr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, aParameterDefinitionVersion)
                If lUvpr Is Nothing Then
                    Throw New BusinessException(GetTranslatedException("ParameterDefIDNotFound"))
                End If
                lResult = GetMixedMethodDTOs(lUvpr)
            End If

            Return lResult
        End Function

        ''' <summary>
        ''' Used by both GetAssignableMethodDefinitions overloads to turn a parameter definition's
        ''' method links into mixed DTOs sorted by Description.
        ''' </summary>
        Private Function GetMixedMethodDTOs(lUvpr As RndvPr) As IEnumerable(Of MixedMethodDTO)

            If lUvpr.ALLOW_ANY_MT = NullableBool.True Then
                Return GetAllPossibleMixedMethodDefinitions()
            End If

            Dim lResult As New List(Of MixedMethodDTO)

            For Each lUvprMt As RndvPrMt In lUvpr.RndvPrMt
                Dim lUvmt As RndvMt = Nothing
                ' A positive MT_VERSION uses the link's own navigation property; a zero or
                ' negative one goes through the navigable wrapper with True.
                If lUvprMt.MT_VERSION > 0 Then
                    lUvmt = lUvprMt.RndvMt
                Else
                    lUvmt = New BusinessLayer.EF.Navigable.NavigableRndvPrMt(Session, lUvprMt, True).RndvMt
                End If

                ' An unresolved link is logged and skipped, so the result can hold fewer entries
                ' than the parameter has links.
                If lUvmt Is Nothing Then
                    mLogger.Error($"Method definition with ID '{lUvprMt.MT}' and version '{lUvprMt.MT_VERSION}' was not found!")
                Else
                    Dim lDto As New MixedMethodDTO()
                    Common.CustomMapper.Map(lUvmt, lDto)
                    ' Sequence comes from the link, so callers can restore link order; the
                    ' all-methods path leaves Sequence at its default.
                    lDto.Sequence = lUvprMt.SEQ

                    lDto.StatusAllowModify = AllowModify.Yes

                    lResult.Add(lDto)
                End If
            Next

            Return lResult.OrderBy(Function(x) x.Description)

        End Function

        ''' <summary>
        ''' The projection and the ShortDescription ordering are composed on the context's RndvMt
        ''' query, so nothing runs until the caller enumerates the result.
        ''' </summary>
        Private Function GetAllPossibleMethodDefinitions() As IEnumerable(Of MethodDefinitionFullDTO)
            Return (From lUvmt In Session.Context.RndvMt
                                               Where lUvmt.ACTIVE = NullableBool.True
                                               Select New MethodDefinitionFullDTO With {
                                                   .Description = lUvmt.DESCRIPTION,
                                                   .ShortDescription = lUvmt.SHORT_DESC,
                                                   .Active = lUvmt.ACTIVE,
                                                   .ObjectId = lUvmt.MT,
                                                   .ObjectVersion = lUvmt.VERSION
                                               }).OrderBy(Function(x) x.ShortDescription)
        End Function

        ''' <summary>
        ''' Ordered by DESCRIPTION before projection; every entry is marked AllowModify.Yes, and
        ''' Sequence is left unset.
        ''' </summary>
        Private Function GetAllPossibleMixedMethodDefinitions() As IEnumerable(Of MixedMethodDTO)
            Return (From lUvmt In Session.Context.RndvMt
                    Where lUvmt.ACTIVE = NullableBool.True
                    Order By lUvmt.DESCRIPTION
                    Select New MixedMethodDTO With {
                        .Description = lUvmt.DESCRIPTION,
                        .MethodDefinition = lUvmt.MT,
                        .ShortDescription = lUvmt.SHORT_DESC,
                        .MethodDefinitionVersion = lUvmt.VERSION,
                        .StatusAllowModify = AllowModify.Yes
                    })
        End Function

        ''' <summary>
        ''' Both arguments must have values. When aIncludeInactiveVersions is True and no active
        ''' version exists, the given version is passed to FindFast.
        ''' </summary>
        Private Function GetParameterDefinition(aParameterDefinitionId As Decimal?, aParameterDefinitionVersion As Decimal?, Optional aIncludeInactiveVersions As Boolean = False) As RndvPr
            ' Starts from the caller's version so the TryGet branch has a fallback when no active
            ' version is returned.
            Dim lParPrDefVersion As Decimal? = aParameterDefinitionVersion

            If aIncludeInactiveVersions Then
                Dim lParPrActiveDefinition = VersionValidator.TryGetActiveVersion(Of RndvPr)(aParameterDefinitionId.Value, aParameterDefinitionVersion.Value)
                If Not lParPrActiveDefinition Is Nothing Then
                    lParPrDefVersion = lParPrActiveDefinition.Version
                End If
            Else
                ' Without the flag, the caller's version is replaced by whatever GetActiveVersion
                ' returns.
                lParPrDefVersion = VersionValidator.GetActiveVersion(Of RndvPr)(aParameterDefinitionId.Value, aParameterDefinitionVersion.Value)
            End If

            Dim lUvpr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aParameterDefinitionId, lParPrDefVersion)

            ' Both branches end here, so a version that resolves to no row always becomes a
            ' BusinessException.
            If lUvpr Is Nothing Then
                Throw New BusinessException(GetTranslatedException("ParameterDefIDNotFound"))
            End If

            Return lUvpr
        End Function

        ''' <summary>
        ''' Retrieves the method definitions assigned to the Sample Type definition validated 
        ''' </summary>
        ''' <param name="aSampleTypeId"></param>
        ''' <param name="aSampleTypeVersion"></param>
        ''' <returns></returns>
        Public Function GetSampleTypeMethodDefinition(aSampleTypeId As System.Decimal, aSampleTypeVersion As System.Decimal) As System.Collections.Generic.IEnumerable(Of MethodDefinitionHeaderDTO) Implements ISampleTypeMethodDefinitions.GetSampleTypeMethodDefinition
            ' List to store the assigned parameter property pages
            Dim lAssignedSamplePropPages As New List(Of RndvPp)()
            Dim lAssignedSamplePropPageParameters As New List(Of RndvPr)()
            Dim lAssignedSamplePropPageParameterMethods As New List(Of RndvMt)()
            Dim lResult As New List(Of MethodDefinitionHeaderDTO)()

            ' Get the active version of the provided sample type ID
            Dim lSampleTypeVersion As System.Decimal = VersionValidator.GetActiveVersion(Of SampleTypeRecord)(aSampleTypeId, aSampleTypeVersion)

            ' Retrieve the assigned parameter property pages for the given sample type
            Dim lSampleTypeUvstpp As List(Of RndvStPp) = Session.Context.RndvSt.FindFast(Session.Context, aSampleTypeId, lSampleTypeVersion).RndvStPp.Distinct.ToList()

            ' Each property page link is resolved together with its context keys. Links with no
            ' active page version are dropped, and so are pages whose resolved row is not active.
            For Each Uvstpp In lSampleTypeUvstpp
                Dim lPpVersion = VersionValidator.TryGetActiveVersion(Of RndvPp)(Uvstpp.PP, Uvstpp.PP_VERSION, Uvstpp.CONTEXT, Uvstpp.CONTEXT_KEY1, Uvstpp.CONTEXT_KEY2, Uvstpp.CONTEXT_KEY3, Uvstpp.CONTEXT_KEY4, Uvstpp.CONTEXT_KEY5)
                If Not lPpVersion Is Nothing Then
                    Dim lUvpp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, Uvstpp.PP, lPpVersion.Version, Uvstpp.CONTEXT, Uvstpp.CONTEXT_KEY1, Uvstpp.CONTEXT_KEY2, Uvstpp.CONTEXT_KEY3, Uvstpp.CONTEXT_KEY4, Uvstpp.CONTEXT_KEY5)

                    ' Add the active assigned property pages to the list
                    If lUvpp.ACTIVE = NullableBool.True Then
                        lAssignedSamplePropPages.Add(lUvpp)
                    End If
                End If
            Next

            ' Retrieve the assigned parameter method definitions for the active assigned parameters property pages
            For Each lAssignedSamplePropPage In lAssignedSamplePropPages
                ' Pages are walked in the order they were kept, so parameter order follows page
                ' order. A parameter found on two pages is added twice, because Distinct only
                ' applies within one page.
                Dim UvstppUvpr As List(Of RndvPpPr) = lAssignedSamplePropPage.RndvPpPr.Distinct.ToList()

                For Each uvstppupr In UvstppUvpr
                    Dim lPrVersion = VersionValidator.TryGetActiveVersion(Of RndvPr)(uvstppupr.PR, uvstppupr.PR_VERSION)

                    If Not lPrVersion Is Nothing Then
                        Dim lUvpr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, uvstppupr.PR, lPrVersion.Version)
                        ' Only active parameters are kept
                        If lUvpr.ACTIVE = NullableBool.True Then
                            lAssignedSamplePropPageParameters.Add(lUvpr)
                        End If
                    End If
                Next
            Next

            For Each lAssignedSamplePropPageParameter In lAssignedSamplePropPageParameters
                Dim lUvpruvmt As List(Of RndvPrMt) = lAssignedSamplePropPageParameter.RndvPrMt.Distinct.ToList()

                For Each uvpruvmt In lUvpruvmt
                    ' A link with no active method version is ignored, so only methods that
                    ' currently have an active version can appear in the result.
                    Dim lMtVersion = VersionValidator.TryGetActiveVersion(Of RndvMt)(uvpruvmt.MT, uvpruvmt.MT_VERSION)

                    ' Check if the mt is active, otherwise we are ignoring it
                    If Not lMtVersion Is Nothing Then
                        Dim activeMt As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, uvpruvmt.MT, lMtVersion.Version)
                        If lAssignedSamplePropPageParameter.ACTIVE = NullableBool.True Then

                            ' De-duplicates by MT ID only. If two parameters both link method 5
                            ' with different versions, the version met first is kept and the
                            ' second is skipped, and parameters listed twice above add nothing
                            ' extra.
                            If Not lAssignedSamplePropPageParameterMethods.Any(Function(activeMts) activeMts.MT = activeMt.MT) Then
                                lAssignedSamplePropPageParameterMethods.Add(activeMt)
                            End If
                        End If
                    End If
                Next
            Next


            ' No sort is applied, so the result keeps the order in which methods were first met:
            ' by page, then parameter, then link.
            For Each design In lAssignedSamplePropPageParameterMethods
                Dim header As New MethodDefinitionHeaderDTO
                ' Map the values from the method definition to the HeaderDTO
                Common.CustomMapper.Map(design, header)
                lResult.Add(header)
            Next

            Return lResult
        End Function

    End Class
End Namespace
