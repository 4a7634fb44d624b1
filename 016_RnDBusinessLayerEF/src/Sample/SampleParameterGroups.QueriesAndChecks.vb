' Parameter groups of a sample: creating them from the sample type's template, reading them as
' header, full or mixed DTOs, and deciding whether a group may be reanalysed. InitAndCreateDetails
' attaches an assignment-frequency context resolver built from the sample entity, initializes the
' template's groups for insert and then sets defaults on the sample. GetHeaders merges saved rows
' with entities added in this session, and for each row it sets the reanalysis flag and loads user
' names. Reanalysis depends on IsParentModifiable, which reads the parent sample's ALLOW_MODIFY.
' GetAll builds on GetHeaders and adds parameters and attributes for each group.
#Region "Imports"

Imports System.ServiceModel
Imports AutoMapper
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity


#End Region

Namespace Sample
    Partial Public Class SampleParameterGroups
        Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
        Implements ISampleParameterGroups

        Friend Sub InitAndCreateDetails(aSampleCode As Decimal?, aSampleTypeInformation As ISampleTypeInformation) Implements ISampleParameterGroups.InitAndCreateDetails
            ' The stub carries the sample id and the template name and version, which
            ' InitializeDetails expands into the groups to insert.
            Dim lTemplateStub = New InitializerStub With {.SampleId = aSampleCode, .Template = aSampleTypeInformation.SampleType, .TemplateVersion = aSampleTypeInformation.SampleTypeVersion}

            Dim lSampleEfEo = Me.Session.Context.RndvSc.FindFast(Me.Session.Context, aSampleCode)
            ' A sample code with no matching sample stops here, before any resolver or detail is
            ' created.
            If lSampleEfEo Is Nothing Then Throw New BusinessException(GetTranslatedException("SampleCodeNotFound"))

            Dim lContextDetails = ContextKeys.GetContextDetails(lSampleEfEo)
            Dim lContextResolver = New CustomAssignmentFrequencyContext(Of SampleSequenceRecord, SampleFullDTO, RnD.Model.ISample)(Session, True)
            ' The resolver maps the sample entity through CustomMapper.Map and uses it as the
            ' source of context values for assignment frequencies.
            lContextResolver.SetMapper(AddressOf CustomMapper.Map).SetContextSourceObject(lSampleEfEo)

            ' The resolver must be set before InitializeDetails so that template groups are
            ' filtered or filled against this sample's context.
            SetContextResolver(lContextResolver.ContextResolver)
            ' The template's groups are initialized to be inserted with their children.
            Dim lDetails = InitializeDetails(lTemplateStub, ModifyFlag.Insert, lContextDetails)
            ' The resolver is disposed once initialization is done, so CreateDetails runs without
            ' it.
            lContextResolver.Dispose()
            CreateDetails(lDetails)

            ' The sample class is cleared after its details are created.
            lSampleEfEo.SC_CLASS = Nothing

            'If the sampling date is still empty, set it to the current time in the client's timezone.
            If lSampleEfEo.SAMPLING_DATE Is Nothing Then lSampleEfEo.SAMPLING_DATE = TimeZone.ClientTimeZoneNow()

            lSampleEfEo.WHAT = What.NotSet.ToString
        End Sub

        ''' <summary>
        ''' The result is an in-memory list wrapped as IQueryable, so further operators on it run in
        ''' memory and not against the database.
        ''' </summary>
        Public Function GetHeaders(aSampleID As Decimal?) As IQueryable(Of ParameterGroupHeaderDTO) Implements ISampleParameterGroups.GetHeaders

            Dim lFullParameterGroupList As List(Of ParameterGroupFullDTO) =
                    Me.Session.Context.RndvScPg _
                        .Where(Function(lScpg) lScpg.SC = aSampleID) _
                        .OrderBy(Function(lScpg) lScpg.PGNODE) _
                        .Select(CustomMapper.RndvScPg_FullDtoCompiled) _
                        .ToList()

            ' Also picks up groups added in this session and not yet saved. They are appended
            ' after the database rows, so they are not in PGNODE order.
            lFullParameterGroupList.AddRange(Me.Session.Context.ChangeTracker.Entries(Of RndvScPg).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SC = aSampleID).Select(Function(x) CustomMapper.RndvScPg_FullDtoCompiled.Invoke(x.Entity)))


            '/ load all user names and check Reanalysis rights
            Dim userNameLoader As New UserNameLoader(Me.Session)
            For Each lFullParameterGroup As ParameterGroupFullDTO In lFullParameterGroupList
                ' IsReanalysisAllowed reads SampleId, ParameterGroup and ParameterGroupNode with
                ' .Value, so a row missing any of them throws here.
                lFullParameterGroup.ReanalysisAllowed = IsReanalysisAllowed(lFullParameterGroup)
                userNameLoader.Load(lFullParameterGroup)
            Next

            Return lFullParameterGroupList.AsQueryable

        End Function

        ''' <summary>
        ''' Returns True only when the group entity exists, its parent sample allows modification,
        ''' and the group has an execution start date.
        ''' </summary>
        Public Function IsReanalysisAllowed(aParameterGroup As ParameterGroupHeaderDTO) As Boolean

            ' FindFast is given the full key: sample, parameter group and node.
            Dim lParameterGroupEo As RndvScPg = Me.Session.Context.RndvScPg.FindFast(Me.Session.Context, aParameterGroup.SampleId.Value, aParameterGroup.ParameterGroup.Value, aParameterGroup.ParameterGroupNode.Value)


            If lParameterGroupEo Is Nothing Then
                Return False
            ElseIf Not IsParentModifiable(lParameterGroupEo) Then
                Return False
            ElseIf aParameterGroup.ExecutionStartDate.HasValue Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The argument must be a RndvScPg, or DirectCast throws.
        ''' </summary>
        Public Function IsParentModifiable(aParameterGroup As IEntityWithLifecycle) As Boolean

            Dim lParameterGroupEo As RndvScPg = DirectCast(aParameterGroup, RndvScPg)

            'find the parent in Context.
            Dim lParentEo As SampleSequenceRecord = Me.Session.Context.RndvSc.Local.FirstOrDefault(Function(x) x.SC = lParameterGroupEo.SC)


            '/ goes to db if not found in context.
            If lParentEo Is Nothing Then
                lParentEo = Me.Session.Context.RndvSc.FirstOrDefault(Function(x) x.SC = lParameterGroupEo.SC)
            End If

            ' Only AllowModify.Yes gives True; No and any other value, such as an unset one, give
            ' False.
            Select Case lParentEo.ALLOW_MODIFY
                Case AllowModify.No
                    Return False
                Case AllowModify.Yes
                    Return True
                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Unlike GetHeaders, this query is deferred and reads only saved rows, so groups added in
        ''' this session are not included.
        ''' </summary>
        Public Function GetMixedDtos(aSampleId As Decimal) As IQueryable(Of MixedParameterGroupDTO) Implements ISampleParameterGroups.GetMixedDtos
            Return Me.Session.Context.RndvScPg _
                .Where(Function(x) x.SC = aSampleId) _
                .OrderBy(Function(x) x.PGNODE) _
                .Select(CustomMapper.RndvScPg_MxPgDto)
        End Function

        '/ aSampleID: sample's code
        '/ Return value: all the parameter groups belongs to aSampleID.
        Friend Function GetAll(aSampleID As Decimal?, Optional aIncludeNestedTypes As Boolean = True) As IQueryable(Of ParameterGroupFullDTO) Implements ISampleParameterGroups.GetAll

            '/ get all parameter groups of the sample specified by the sample Code
            Dim lCpyPGDtoList As List(Of ParameterGroupHeaderDTO) = GetHeaders(aSampleID).ToList()

            ' Each header from GetHeaders is mapped by AutoMapper into a new full DTO, and the
            ' parameters and attributes below are set on these copies.
            Dim lFlatPGDtoList As New List(Of ParameterGroupFullDTO)

            For Each lPGDto As ParameterGroupHeaderDTO In lCpyPGDtoList
                Dim lFullPgDto As ParameterGroupFullDTO = Mapper.Map(Of ParameterGroupHeaderDTO, ParameterGroupFullDTO)(lPGDto)
                lFlatPGDtoList.Add(lFullPgDto)
            Next

            '/ get all attributes and parameters of all parameter groups
            Dim lLoader As New UserNameLoader(Me.Session)
            For Each lFPDto As ParameterGroupFullDTO In lFlatPGDtoList
                With lFPDto
                    ' A group without a complete key cannot be used to look up its parameters or
                    ' attributes, so the error names it by short description.
                    If (.ParameterGroup Is Nothing) OrElse (.SampleId Is Nothing) OrElse (.ParameterGroupNode Is Nothing) Then
                        Throw New BusinessException(String.Format(GetTranslatedException("GetAllSampleParameterGroups"), .ShortDescription))
                    End If

                    lLoader.Load(lFPDto)

                    '/ get parameters
                    If Not aIncludeNestedTypes Then
                        ' With aIncludeNestedTypes False, Parameters is set to an empty list
                        ' rather than left unset.
                        lFPDto.Parameters = New List(Of ParameterFullDTO)
                    Else
                        ' aIncludeNestedTypes is passed on, so parameters also load their own
                        ' nested children.
                        lFPDto.Parameters = Me.SampleParameters.GetAll(.SampleId, .ParameterGroup, .ParameterGroupNode, aIncludeNestedTypes, Nothing)
                    End If
                    ' Access rights are always returned empty by this method.
                    lFPDto.AccessRights = New List(Of AccessRightDTO)
                    '/ get attributes
                    lFPDto.Attributes = Me.Attributes.GetAll(.SampleId, .ParameterGroup, .ParameterGroupNode)

                End With
            Next lFPDto

            ' Groups keep the order GetHeaders produced: saved rows by PGNODE, then groups added
            ' in this session.
            Return lFlatPGDtoList.AsQueryable()
        End Function

    End Class
End Namespace
