Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Layout of the pricebook: the standard columns of PriceHeaderDTO, in its declaration order.
    ''' </summary>
    Public Class PricebookLayoutConfiguration
        Inherits GenericLayoutConfiguration(Of Global.RnD.BusinessLayer.Interfaces.Model.PriceHeaderDTO)

        ''' <summary>
        ''' Takes the session typed on RnDConnection and only hands it on to the
        ''' GenericLayoutConfiguration constructor; this class adds no setup of its own, and its
        ''' column list is not built until PropertyMetadata is first read.
        ''' </summary>
        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Ties this configuration to the Pricebook value of LayoutType; each of the other layout
        ''' classes in this folder returns a different value, so this is the only one of them
        ''' answering for the pricebook.
        ''' </summary>
        Public Overrides ReadOnly Property LayoutType As Global.RnD.Common.Enums.LayoutType
            Get
                Return Global.RnD.Common.Enums.LayoutType.Pricebook
            End Get
        End Property

        ''' <summary>
        ''' A constant True that depends neither on the session nor on the columns; every layout
        ''' class in this folder returns the same.
        ''' </summary>
        Public Overrides ReadOnly Property Editable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' True here, as in the list layouts, while the creation layouts for requests, samples,
        ''' studies and worksheets return False.
        ''' </summary>
        Public Overrides ReadOnly Property HasDefaultSort As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Builds the pricebook columns lazily and caches them, so the order of the initializer
        ''' below is the order of the returned list.
        ''' </summary>
        Protected Overrides ReadOnly Property PropertyMetadata As List(Of PropertyMetadataDTO)
            Get
                ' Nothing means the list has not been built yet; after the first read every later
                ' read returns that same List instance, so a caller that changes the returned list
                ' changes what later reads see.
                If mPropertyMetadata Is Nothing Then
                    ' Each entry names a PriceHeaderDTO property through a lambda, so renaming or
                    ' removing one of those properties is a compile error here rather than a lost
                    ' column; the 28 entries run from the priceable object and plant, through
                    ' price and discount, the effective period and price type, to the context, its
                    ' five keys and their descriptions.
                    mPropertyMetadata = New List(Of PropertyMetadataDTO) From {
                        GetPropertyMetadata(Function() LayoutSource.PriceableObjectType),
                        GetPropertyMetadata(Function() LayoutSource.PriceableObjectDescription),
                        GetPropertyMetadata(Function() LayoutSource.PlantContext),
                        GetPropertyMetadata(Function() LayoutSource.PlantLO),
                        GetPropertyMetadata(Function() LayoutSource.PriceableObjectShortDescription),
                        GetPropertyMetadata(Function() LayoutSource.Price),
                        GetPropertyMetadata(Function() LayoutSource.Discount),
                        GetPropertyMetadata(Function() LayoutSource.DiscountString),
                        GetPropertyMetadata(Function() LayoutSource.DiscountedPrice),
                        GetPropertyMetadata(Function() LayoutSource.IsDiscountRelative),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveFrom),
                        GetPropertyMetadata(Function() LayoutSource.EffectiveTill),
                        GetPropertyMetadata(Function() LayoutSource.IsEffectiveTillEditable),
                        GetPropertyMetadata(Function() LayoutSource.PriceType),
                        GetPropertyMetadata(Function() LayoutSource.PriceTypeDescription),
                        GetPropertyMetadata(Function() LayoutSource.Context),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT_KEY1),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT_KEY2),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT_KEY3),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT_KEY4),
                        GetPropertyMetadata(Function() LayoutSource.CONTEXT_KEY5),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey1Description),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey2Description),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey3Description),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey4Description),
                        GetPropertyMetadata(Function() LayoutSource.ContextKey5Description),
                        GetPropertyMetadata(Function() LayoutSource.PriceContextDescription),
                        GetPropertyMetadata(Function() LayoutSource.PriceableObjectTypeDescription)
                    }
                End If
                ' Returns the cached list, whether it was built just above or on an earlier read.
                Return mPropertyMetadata
            End Get
        End Property

    End Class
End Namespace
