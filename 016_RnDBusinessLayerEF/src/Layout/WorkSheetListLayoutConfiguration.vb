Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the worksheet list: the standard columns of WorksheetHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class WorkSheetListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.WorksheetHeaderDTO)

        ''' <summary>
        ''' Forwards the session to the GenericLayoutConfiguration constructor and adds no setup;
        ''' the columns are built when PropertyMetadata is first read.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Binds this configuration to the WorkSheetList value of LayoutType;
        ''' WorkSheetCreationLayoutConfiguration uses the same WorksheetHeaderDTO but returns
        ''' WorkSheetCreation, which keeps the two apart.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.WorkSheetList
            End Get
        End Property

        ''' <summary>
        ''' Always True, as in every layout class here.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' True, and this together with LayoutType is the only difference from
        ''' WorkSheetCreationLayoutConfiguration, which returns False for the same DTO and columns.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Supplies the worksheet list columns from WorksheetHeaderDTO, built once and cached; the
        ''' entries match WorkSheetCreationLayoutConfiguration one for one and in the same order, so
        ''' a change to one list must be repeated in the other to keep them equal.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' The list is built only while the field is Nothing; every later read gets the
                ' same List instance back.
                If mPropertyMetadata Is Nothing Then
                    ' Each entry names a WorksheetHeaderDTO property through a lambda, so renaming
                    ' or removing one is a compile error here; the order runs from code,
                    ' description and template, through dates and row and slot counts, to
                    ' lifecycle, status and the final comment column.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.CodeMask),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.TemplateShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.TemplateVersion),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.CreatedBy),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionStartDate),
                        GetPropertyMetadata(Function() LayoutSource.ExecutionEndDate),
                        GetPropertyMetadata(Function() LayoutSource.DueDate),
                        GetPropertyMetadata(Function() LayoutSource.Priority),
                        GetPropertyMetadata(Function() LayoutSource.Date1),
                        GetPropertyMetadata(Function() LayoutSource.Date2),
                        GetPropertyMetadata(Function() LayoutSource.Date3),
                        GetPropertyMetadata(Function() LayoutSource.Date4),
                        GetPropertyMetadata(Function() LayoutSource.Date5),
                        GetPropertyMetadata(Function() LayoutSource.Responsible),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.SampleCounter),
                        GetPropertyMetadata(Function() LayoutSource.MinRows),
                        GetPropertyMetadata(Function() LayoutSource.MaxRows),
                        GetPropertyMetadata(Function() LayoutSource.FreeSlots),
                        GetPropertyMetadata(Function() LayoutSource.ValidationCF),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocument),
                        GetPropertyMetadata(Function() LayoutSource.DescriptionDocumentVersion),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.WorksheetClass),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason),
                        GetPropertyMetadata(Function() LayoutSource.HasAtLeastOneFixedPosElement),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription),
                        GetPropertyMetadata(Function() LayoutSource.HasDocumentsInInfofield),
                        GetPropertyMetadata(Function() LayoutSource.Comment)
                    }
                End If
                ' Returns the cached list, whether it was just built or kept from an earlier read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
