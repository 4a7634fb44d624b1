Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the request creation: the standard columns of RequestHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class RequestCreationLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.RequestHeaderDTO)

        ''' <summary>
        ''' Passes the session straight to the GenericLayoutConfiguration constructor and does
        ''' nothing else; the request columns are only assembled when PropertyMetadata is first
        ''' read.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Binds this configuration to the RequestCreation value of LayoutType; no other layout
        ''' class in this folder returns that value, so it is the one that answers for request
        ''' creation.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.RequestCreation
            End Get
        End Property

        ''' <summary>
        ''' Always True, independent of the session and the columns, the same answer every layout
        ''' class here gives.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' False, as in the other creation layouts for samples, studies and worksheets, while the
        ''' pricebook and list layouts return True.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Supplies the request columns built from RequestHeaderDTO, created once and then cached;
        ''' the initializer order is the order callers get back.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' The list is only built while the field is Nothing; once set, every read hands
                ' back that same List, so entries added or removed by a caller stay visible to
                ' later reads.
                If mPropertyMetadata Is Nothing Then
                    ' Each of the 50 entries names a RequestHeaderDTO property through a lambda,
                    ' so a renamed or removed property fails to compile here instead of silently
                    ' losing its column; the list runs from identity and context, through
                    ' template, document and dates, to creator and handler, sample and
                    ' child-request counts and flags, template type, lifecycle and status.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.CodeMask),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT),
                        GetPropertyMetadata(Function() LayoutSource.RequestContextDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.TemplateVersion),
                        GetPropertyMetadata(Function() LayoutSource.TemplateShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocument),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion),
                        GetPropertyMetadata(Function() LayoutSource.SamplingDate),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.RequestClass),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.DueDate),
                        GetPropertyMetadata(Function() LayoutSource.Date1),
                        GetPropertyMetadata(Function() LayoutSource.Date2),
                        GetPropertyMetadata(Function() LayoutSource.Date3),
                        GetPropertyMetadata(Function() LayoutSource.Date4),
                        GetPropertyMetadata(Function() LayoutSource.Date5),
                        GetPropertyMetadata(Function() LayoutSource.AllowAnySampleType),
                        GetPropertyMetadata(Function() LayoutSource.AllowNewSample),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.ResponsibleForHandlingOfRequest),
                        GetPropertyMetadata(Function() LayoutSource.ResponsibleForHandlingOfRequestUsername),
                        GetPropertyMetadata(Function() LayoutSource.NumberOfSamplesAssigned),
                        GetPropertyMetadata(Function() LayoutSource.NumberOfChildRequests),
                        GetPropertyMetadata(Function() LayoutSource.Priority),
                        GetPropertyMetadata(Function() LayoutSource.LabelFormat),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.HasSample),
                        GetPropertyMetadata(Function() LayoutSource.HasChildRequests),
                        GetPropertyMetadata(Function() LayoutSource.HasPlates),
                        GetPropertyMetadata(Function() LayoutSource.HasSpecifications),
                        GetPropertyMetadata(Function() LayoutSource.ChildRqClass),
                        GetPropertyMetadata(Function() LayoutSource.HasDistinctChildRqClasses),
                        GetPropertyMetadata(Function() LayoutSource.RequestTemplateType),
                        GetPropertyMetadata(Function() LayoutSource.RequestTemplateTypeDescription),
                        GetPropertyMetadata(Function() LayoutSource.RequestTemplateTypeShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.HasAssignableSample),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.HasDocumentsInInfofield)
                    }
                End If
                ' Returns the cached list, either just created above or kept from an earlier read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
