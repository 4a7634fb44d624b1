Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the study creation: the standard columns of StudyHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class StudyCreationLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.StudyHeaderDTO)

        ''' <summary>
        ''' Only hands the session to the GenericLayoutConfiguration constructor; the study columns
        ''' wait until PropertyMetadata is first read.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Binds this configuration to the StudyCreation value of LayoutType; no other layout class
        ''' in this folder returns it.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.StudyCreation
            End Get
        End Property

        ''' <summary>
        ''' True without depending on session or columns, like every layout class here.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' False, as in the request, sample and worksheet creation layouts.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Supplies the study columns from StudyHeaderDTO, created once and cached, in the order of
        ''' the initializer below.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' The list is only created while the field is Nothing; every later read returns
                ' that same List, so changes a caller makes to it persist.
                If mPropertyMetadata Is Nothing Then
                    ' Each entry names a StudyHeaderDTO property through a lambda, so renaming or
                    ' removing one is a compile error here; the list runs from the protocol and
                    ' its version, through document, responsible person, creation and execution
                    ' dates, time zero and sample count, to class, lifecycle and status.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Protocol),
                        GetPropertyMetadata(Function() LayoutSource.ProtocolShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ProtocolVersion),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocument),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion),
                        GetPropertyMetadata(Function() LayoutSource.Responsible),
                        GetPropertyMetadata(Function() LayoutSource.LabelFormat),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.TimeZero),
                        GetPropertyMetadata(Function() LayoutSource.CurrentNumberOfSamples),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.StudyClass),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription)
                    }
                End If
                ' Returns the cached list, built above on the first read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
