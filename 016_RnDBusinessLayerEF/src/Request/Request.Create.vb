Imports System.Transactions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.AssignmentFrequency
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp.Aspects

Namespace Request

    Partial Friend Class Request
        Inherits BusinessObject
        Implements IRequest

        ''' <summary>
        '''     (static method) Creates a request from a RequestTemplate
        ''' </summary>
        ''' <param name="aRequestTemplate">
        '''     BE CAREFUL BUT STILL THINK ABOUT SENDING THE RIGHT TEMPLATE
        ''' </param>
        ''' <param name="aRequestTemplateVersion"></param>
        ''' <param name="aReferenceDate">The function of the date given here is twofold:
        ''' <list type="bullet">
        '''     <item>The lastScheduled field on RequestTemplateRecord is updated for the given version.</item>
        '''     <item><b>If checkFrequency is true</b>, the frequency function is evaluated
        '''     for the <paramref name="aRequestTemplate" /> and
        '''     <paramref name="aNumberOfRequests" /> is overridden with the number of "periods" 
        '''     since last run date of  <b>initialRequestDate</b> </item>
        ''' </list>
        ''' </param>
        ''' <param name="aNumberOfRequests">  </param>
        ''' <param name="aContext">When the requestTemplate has children, each child RequestTemplate is 
        '''     started IN THE SAME CONTEXT as passed by this parameter. If all children have the same context
        '''     as the parent the parent must take care of copying the context before handing it as parameter.</param>
        ''' <returns></returns>
        ''' <remarks>
        '''    Note that all transactions are REQUIRED_NEW so the overall result won't be affected by an
        '''    error on one of these.
        ''' </remarks>
        <TransactionAttribute(TransactionScopeOption.RequiresNew)>
        Friend Function PlanRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?,
                                    aReferenceDate As DateTimeOffset, aNumberOfRequests As Decimal,
                                    Optional aContext As List(Of ContextKeyDTO) = Nothing) _
            As List(Of RequestFullDTO) Implements IRequest.PlanRequest

            Dim _retval = New List(Of RequestFullDTO)
            ' The count is Decimal, so the loop runs while i <= aNumberOfRequests. A count of zero
            ' or less returns an empty list, and a fractional count rounds down: 2.5 gives two
            ' requests (i = 1, 2).
            For i = 1 To aNumberOfRequests
                ' The template is looked up again on every pass. When it is Nothing the pass is
                ' skipped silently, whereas CreateRequestInternal throws in that case.
                Dim _template = GetValidatedRequestTemplate(aRequestTemplate, aRequestTemplateVersion)

                If _template IsNot Nothing Then
                    Log.InfoFormat("Creating request with requestId: {0}", aRequestTemplate)

                    ' Each pass draws a fresh sequence value, so every planned request gets its
                    ' own id. A template without CONTEXT is stored with context 0, and the version
                    ' is the argument exactly as passed.
                    Dim _rq = New InitializerStub With
                    {
                     .RequestId = SequenceGenerator.GetSequence(Of RequestRecord),
                     .Template = aRequestTemplate,
                     .TemplateVersion = aRequestTemplateVersion,
                     .Context = If(_template.CONTEXT, 0),
                     .ReferenceDate = aReferenceDate
                    }

                    Dim _ebl = New List(Of ExtendedParameter)
                    ' This flag marks the request as planned. The same list is handed on to the
                    ' child requests, so they carry the flag as well.
                    _ebl.Add(New ExtendedParameter With {.ParameterType = "PlanRequest", .ParameterValue = "True"})

                    Dim _rCreated = CreateRequestInternal(_rq, _ebl, RqCreateSc.Undefined, aContext)

                    If _rCreated IsNot Nothing Then

                        ' The last scheduled date is written only after a request was actually
                        ' created. It uses the template and version recorded on the created
                        ' request, not the arguments, and .Value throws if either is empty.
                        RequestTemplate.UpdateLastScheduled(_rCreated.TemplateId.Value,
                                                            _rCreated.TemplateVersion.Value, aReferenceDate)
                        _retval.Add(_rCreated)

                        If _template.ChildRequestTemplates.Any Then
                            ' Children are created after the parent is recorded and added to the
                            ' result, so they are never in the returned list.
                            CreateChildRequest(aContext, _template, _ebl, _rCreated)
                        End If
                    End If
                End If
            Next
            Return _retval
        End Function

        Private Sub CreateChildRequest(aContext As List(Of ContextKeyDTO), aRndvRt As RequestTemplateRecord,
                                       aExtendedParameters As List(Of ExtendedParameter),
                                       aRequestCreated As RequestFullDTO)


            ' This is required to create the request in all the necessary Originators
            Dim cafc = New CustomAssignmentFrequencyContext(Of RequestFullDTO, RequestFullDTO, Global.RnD.Model.IRequest)(
                    Me.Session, True)
            ' The mapper and the source object must be set before ContextResolver is read, because
            ' children take their context from a deep copy of the parent request.
            Try
                cafc.SetMapper(AddressOf DeepCopy.Copy) _
                    .SetContextSourceObject(aRequestCreated)

                ' The value this overload returns is not used here.
                CreateChildRequest(aRequestCreated, aRndvRt, aExtendedParameters, cafc.ContextResolver, aContext)
            Finally
                cafc.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' The creation of a Request automatically triggers to scheduling of child requests<br/>
        ''' The children will be exactly the same as the parent in terms of context<br/>
        ''' Only active scheduled template will be created. For instance CurrentlyValid(now)<br/>
        ''' For the REQUIRED, OPTIONAL and REQUIRED SINCE and UNTIL conditions, a pending request will be created<br/>
        ''' </summary>
        ''' <param name="aRequestTemplate"></param>
        ''' <param name="aRequestTemplateVersion"></param>
        ''' <param name="aPreference"></param>
        ''' <param name="aRequestShortDescription"></param>
        ''' <param name="aRequestDescription"></param>
        ''' <param name="aRequestFullDTO">
        ''' If Non-Nothing This parameter indicates that the request transection passes through outside the contex of this BO
        ''' Hence the transection will not be commited in this method instead the calling methos will handle 
        ''' </param>
        ''' <param name="aContext">Key Value pair with pp properties and values of new request(probably the owner)</param>
        ''' <param name="aContextList">When context is Nothing, this parameter contains the shape of the particular request 
        ''' car search<br/> F.E. "ServiceType:= ABCD;CarGroup:=Big;" when searching for a request with context = RA000 it cannot 
        ''' be copied from the InitReq since this represents RA001, not RA000. The copy here can be from any earlier request or RA000
        ''' </param>
        ''' 
        <TransactionAttribute(TransactionScopeOption.RequiresNew)>
        Friend Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aPreference As RqCreateSc, aRequestShortDescription As String,
                                      aRequestDescription As String, Optional aRequestFullDTO As RequestFullDTO = Nothing,
                                      Optional aContext As Dictionary(Of String, String) = Nothing,
                                      Optional aContextList As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO _
            Implements IRequest.CreateRequest
            Return CreateRequestInternal(aRequestTemplate, aRequestTemplateVersion, aPreference, aRequestShortDescription, aRequestDescription,
                                aRequestFullDTO, aContext, aContextList)
        End Function

        <TransactionAttribute(TransactionScopeOption.RequiresNew)>
        Friend Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aPreference As RqCreateSc,
                                      Optional aRequestFullDTO As RequestFullDTO = Nothing,
                                      Optional aContext As Dictionary(Of String, String) = Nothing,
                                      Optional aContextList As List(Of ContextKeyDTO) = Nothing, Optional aRequestShortDescription As String = "") As RequestFullDTO _
            Implements IRequest.CreateRequest

            ' This overload always passes an empty description, and the short description defaults
            ' to an empty string.
            Return CreateRequestInternal(aRequestTemplate, aRequestTemplateVersion, aPreference, aRequestShortDescription, String.Empty,
                                aRequestFullDTO, aContext, aContextList)
        End Function

        Friend Function CreateRequestInternal(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?, aPreference As RqCreateSc, aRequestShortDescription As String,
                                              aRequestDescription As String, Optional aRequestFullDTO As RequestFullDTO = Nothing,
                                              Optional aContext As Dictionary(Of String, String) = Nothing,
                                              Optional aContextList As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO
            Dim _template = GetValidatedRequestTemplate(aRequestTemplate, aRequestTemplateVersion)
            ' Unlike in PlanRequest, a missing template is an error here.
            If _template Is Nothing Then Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))
            ' The version is taken from the validated template record, not from the argument.
            Dim _requestGenerator As New InitializerStub With {.RequestId = SequenceGenerator.GetSequence(Of RequestRecord), .ShortDescription = aRequestShortDescription, .Description = aRequestDescription, .Template = aRequestTemplate, .TemplateVersion = _template.VERSION, .Context = If(_template.CONTEXT, 0)}
            Dim _contextList As List(Of ContextKeyDTO)
            ' An explicit list wins over the dictionary, which is resolved against the template
            ' context. With neither, the list is empty, so _contextList is never Nothing.
            If aContextList IsNot Nothing Then
                _contextList = aContextList
            ElseIf aContext IsNot Nothing Then
                _contextList = ContextKeys.GetContextDetails(aContext, _template.CONTEXT)
            Else
                _contextList = New List(Of ContextKeyDTO)
            End If
            Dim _extendedBLs As New List(Of ExtendedParameter)
            Dim _request As RequestFullDTO
            ' A supplied DTO is used as the parent as it is: no new request is created and only
            ' the children are added.
            If aRequestFullDTO IsNot Nothing Then
                _request = aRequestFullDTO
            Else
                _request = CreateRequestInternal(_requestGenerator, _extendedBLs, aPreference, _contextList)
            End If
            ' When there are children, the caller gets the result of CreateChildRequest rather
            ' than _request itself.
            If _template.ChildRequestTemplates.Any Then

                ' This is required to create the request in all the necessary Originators
                Dim cafc = New CustomAssignmentFrequencyContext(Of RequestFullDTO, RequestFullDTO, Global.RnD.Model.IRequest)(
                        Me.Session, True)
                Try
                    cafc.SetMapper(AddressOf DeepCopy.Copy) _
                        .SetContextSourceObject(_request)

                    ' The caller's preference is passed on to the children here, but not in the
                    ' task-filter path.
                    Dim _result = CreateChildRequest(_request, _template, _extendedBLs, cafc.ContextResolver, _contextList,
                                                     aPreference)
                    Return _result
                Finally
                    cafc.Dispose()
                End Try
            Else
                Return _request
            End If
        End Function

        ''' <summary>
        ''' Create Request With Parameters
        ''' </summary>
        ''' <param name="aRequestTemplate"></param>
        ''' <param name="aRequestTemplateVersion"></param>
        ''' <param name="aTaskFilterDtos"></param>
        ''' <param name="aRequestFullDTO"></param>
        ''' <returns></returns>
        <TransactionAttribute(TransactionScopeOption.RequiresNew)>
        Friend Function CreateRequest(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?,
                                      aTaskFilterDtos As List(Of TaskFilterDTO), Optional aRequestFullDTO As RequestFullDTO = Nothing,
                                      Optional aPpContext As List(Of ContextKeyDTO) = Nothing) As RequestFullDTO _
            Implements IRequest.CreateRequest

            Dim _template = GetValidatedRequestTemplate(aRequestTemplate, aRequestTemplateVersion)
            If _template Is Nothing Then Throw New BusinessException(GetTranslatedException("RequestTemplateNotFound"))

            ' No Context is set on this generator, unlike in the other creation paths.
            Dim _requestGenerator As New InitializerStub With _
                {.RequestId = SequenceGenerator.GetSequence(Of RequestRecord), .Template = aRequestTemplate _
                 , .TemplateVersion = _template.VERSION}

            Dim _contextList As List(Of ContextKeyDTO)
            ' Without an explicit list, the context is derived from the task filters, the template
            ' context and the template record.
            If aPpContext Is Nothing Then
                _contextList = ContextKeys.GetContextDetails(aTaskFilterDtos, _template.CONTEXT,
                                                             Session.Context.RndvRt.FindFast(Session.Context, aRequestTemplate,
                                                                                             aRequestTemplateVersion))
            Else
                _contextList = aPpContext
            End If
            Dim _extendedBLs As New List(Of ExtendedParameter)


            Dim _request As RequestFullDTO

            If aRequestFullDTO IsNot Nothing Then
                _request = aRequestFullDTO
            Else
                ' The preference is always Unspecified on this path.
                _request = CreateRequestInternal(_requestGenerator, _extendedBLs, RqCreateSc.Undefined, _contextList)
            End If

            If _template.ChildRequestTemplates.Any Then
                ' This is required to create the request in all the necessary Originators
                Dim cafc = New CustomAssignmentFrequencyContext(Of RequestFullDTO, RequestFullDTO, Global.RnD.Model.IRequest)(
                        Me.Session, True)
                Try
                    cafc.SetMapper(AddressOf DeepCopy.Copy) _
                        .SetContextSourceObject(_request)

                    Return CreateChildRequest(_request, _template, _extendedBLs, cafc.ContextResolver, _contextList)
                Finally
                    cafc.Dispose()
                End Try
            Else
                Return _request
            End If

        End Function

    End Class

End Namespace
