Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the workflow list: the standard columns of WorkflowHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class WorkflowListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.WorkflowHeaderDTO)

        ''' <summary>
        ''' Only forwards the session to the GenericLayoutConfiguration constructor; the workflow
        ''' columns are built on the first read of PropertyMetadata.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Binds this configuration to the WorkflowList value of LayoutType, a value no other
        ''' layout class in this folder returns.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.WorkflowList
            End Get
        End Property

        ''' <summary>
        ''' True independent of session or columns, like every layout class here.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' True, as in the other list layouts and the pricebook.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Supplies the workflow columns from WorkflowHeaderDTO, created once and cached, in the
        ''' initializer order.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Builds only while the field is Nothing; later reads return that same List, so a
                ' caller that changes it changes what later reads see.
                If mPropertyMetadata Is Nothing Then
                    ' Each entry names a WorkflowHeaderDTO property through a lambda, so a renamed
                    ' or removed property fails to compile here; the creation column is CreatedOn
                    ' rather than the CreationDate used by the other layouts, and the workflow
                    ' template with its version and short description sits between the execution
                    ' dates and the lifecycle and status columns.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreatedOn),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.WorkflowTemplate),
                        GetPropertyMetadata(Function() LayoutSource.WorkflowTemplateVersion),
                        GetPropertyMetadata(Function() LayoutSource.WorkflowTemplateShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion)
                    }
                End If
                ' Returns the cached list, built just above on the first read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
