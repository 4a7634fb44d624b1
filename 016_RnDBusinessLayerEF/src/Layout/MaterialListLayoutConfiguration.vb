Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the material list: the standard columns of MaterialDTO, in its declaration order.
    ''' </summary>
    Public Class MaterialListLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Belmebex.Model.MaterialDTO)

        ''' <summary>
        ''' The session is passed straight to the base class, and this constructor keeps no state of
        ''' its own, so every setting below comes from the class itself rather than from the session
        ''' it is given.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' This configuration always reports the material list layout type, whatever the session
        ''' holds.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.MaterialList
            End Get
        End Property

        ''' <summary>
        ''' The value is a constant, so no stored layout, user or session changes whether this
        ''' layout is reported as editable.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' This is also a constant True, while the method reanalysis configuration returns False
        ''' here.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' The list is built only on the first read. While mPropertyMetadata stays set,
                ' later reads skip the initializer entirely.
                If mPropertyMetadata Is Nothing Then
                    ' There are eleven entries, each made from a lambda that reads one
                    ' LayoutSource property, and the list keeps the order written here.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.MaterialValue),
                        GetPropertyMetadata(Function() LayoutSource.Description),
                        GetPropertyMetadata(Function() LayoutSource.MaterialDescription),
                        GetPropertyMetadata(Function() LayoutSource.BaseUom),
                        GetPropertyMetadata(Function() LayoutSource.MaterialSource),
                        GetPropertyMetadata(Function() LayoutSource.BaseConvFactor),
                        GetPropertyMetadata(Function() LayoutSource.BaseToUnit),
                        GetPropertyMetadata(Function() LayoutSource.DateImported),
                        GetPropertyMetadata(Function() LayoutSource.BaseQuantity),
                        GetPropertyMetadata(Function() LayoutSource.StatusStyle1),
                        GetPropertyMetadata(Function() LayoutSource.ModifyReason)
                    }
                End If
                ' Every read hands out the same list object, so a caller that changes it changes
                ' what later reads see.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
