Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the enquiry list: the standard columns of EnquiryHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class EnquiryListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.SCC.Model.EnquiryHeaderDTO)

        ''' <summary>
        ''' Passes the session on unchanged; the column list is the only thing this class adds.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Always EnquiryList; no other configuration in this folder returns that member.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.EnquiryList
            End Get
        End Property

        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The list is built lazily: the eight entries are created on the first read and reused on
        ''' every later read while mPropertyMetadata stays set.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                If mPropertyMetadata Is Nothing Then
                    ' LayoutSource here is an EnquiryHeaderDTO from the SCC model namespace.
                    ' Status, StatusStyle1 and StatusDescription are three separate entries, so
                    ' each can be placed independently.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.FrameShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Company),
                        GetPropertyMetadata(Function() LayoutSource.LifecycleVersion),
                        GetPropertyMetadata(Function() LayoutSource.LifeCycle),
                        GetPropertyMetadata(Function() LayoutSource.Status),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.StatusDescription)
                    }
                End If
                ' This returns the shared cached list, so edits made by a caller persist for that
                ' instance.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
