Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the document list: the standard columns of DocumentHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class DocumentListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.DocumentHeaderDTO)

        ''' <summary>
        ''' Hands the session to the base constructor; the class keeps no fields of its own.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Fixed DocumentList key, the same for every instance.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.DocumentList
            End Get
        End Property

        ''' <summary>
        ''' Constant True, with no check against the session or the documents shown.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Constant True, independent of the session.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Built once per instance on first read and cached in the inherited mPropertyMetadata; a
        ''' field that is already set is returned without rebuilding.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' 19 entries in line order, EffectiveFrom first and StatusDescription last.
                    ' Each lambda names a DocumentHeaderDTO property through LayoutSource and is
                    ' compile-checked, so removing a property from the DTO stops the build here.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill),
                        GetPropertyMetadata(Function() LayoutSource.Name),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.CreationDate),
                        GetPropertyMetadata(Function() LayoutSource.CreatedByUsername),
                        GetPropertyMetadata(Function() LayoutSource.LastModified),
                        GetPropertyMetadata(Function() LayoutSource.ToolTip),
                        GetPropertyMetadata(Function() LayoutSource.Url),
                        GetPropertyMetadata(Function() LayoutSource.LastCheckoutUrl),
                        GetPropertyMetadata(Function() LayoutSource.CheckedOut),
                        GetPropertyMetadata(Function() LayoutSource.LastComment),
                        GetPropertyMetadata(Function() LayoutSource.Comment),
                        GetPropertyMetadata(Function() LayoutSource.DocumentClass),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycleDescription),
                        GetPropertyMetadata(Function() LayoutSource.ShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.DataHash),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription)
                    }
                End If
                ' Returns the cached list itself rather than a copy, so caller edits persist
                ' across reads.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
