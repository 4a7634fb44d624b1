' Describes a price record for a priceable object. It holds the object's identity and plant, the
' price and discount found by lookup, a validity period, the price type and behaviour, five
' context keys with their descriptions, detail rows and attributes. The context keys are kept in
' private fields and exposed through the IHasContextKeys members without extra logic. Modification
' permission and a status style are not stored but computed from the validity dates against the
' current clock, so the same instance can report different values as time passes. ObjectType
' always reports Price.
#Region "Imports"

Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

#End Region

Namespace Model

    <Serializable>
    Public Class PriceHeaderDTO
        Inherits HasComputedAllowModify
        Implements IHasId, IHasContextKeys, IHasAttributes

        ''' <summary>
        ''' Backing fields for CONTEXT_KEY1 to CONTEXT_KEY5, which read and write them unchanged.
        ''' </summary>
        Private _ContextKey1 As String
        Private _ContextKey2 As String
        Private _ContextKey3 As String
        Private _ContextKey4 As String
        Private _ContextKey5 As String

        Public Property ID As Decimal? Implements IHasId.ID


        <MaxRangeDecimal(12)>
        Public Property PriceableObjectId As Decimal?

        Public Property PriceableObjectType As String
        Public Property PriceableObjectDescription As String
        Public Property PlantContext As String

        Public Property PlantLO As Decimal
        Public Property PriceableObjectShortDescription As String
        ''' <summary>
        ''' Property that holds the resulting price from the lookup
        ''' </summary>
        Public Property Price As Decimal?
        ''' <summary>
        ''' Property that holds the discount from the lookup
        ''' </summary>
        ''' <returns>A Decimal expressing a discount. If absolute> 1 is expected. When relative, a 1 is expected.</returns>
        Public Property Discount As Decimal?

        ''' <summary>
        ''' Property that holds the discount from the lookup
        ''' </summary>
        ''' <returns>A String expressing a discount.</returns>
        Public Property DiscountString As String

        ''' <summary>
        ''' Property contains the resulting price from the lookup after discounting
        ''' </summary>
        ''' <returns>A Decimal</returns>
        Public Property DiscountedPrice As Decimal?

        ''' <summary>
        ''' Property specifying if the Discount has to be interpreted to be relative or absolute.
        ''' </summary>
        ''' <returns>True or False</returns>
        Public Property IsDiscountRelative As Boolean

        Public Property EffectiveFrom As DateTimeOffset?
        Public Property EffectiveTill As DateTimeOffset?

        ''' <summary>
        ''' A plain stored flag, set independently of the computed AllowModify below.
        ''' </summary>
        Public Property IsEffectiveTillEditable As Boolean

        ''' <summary>
        ''' Property to set the filter for the pricing screen
        ''' </summary>
        Public Property PriceType As Decimal

        Public Property PriceBehaviour As PriceBehaviour

        Public Property PriceTypeDescription As String

        Public Property Context As Decimal?

        Public Property CONTEXT_KEY1 As String Implements IHasContextKeys.CONTEXT_KEY1
            Get
                Return _ContextKey1
            End Get
            Set(value As String)
                _ContextKey1 = value
            End Set
        End Property

        Public Property CONTEXT_KEY2 As String Implements IHasContextKeys.CONTEXT_KEY2
            Get
                Return _ContextKey2
            End Get
            Set(value As String)
                _ContextKey2 = value
            End Set
        End Property

        Public Property CONTEXT_KEY3 As String Implements IHasContextKeys.CONTEXT_KEY3
            Get
                Return _ContextKey3
            End Get
            Set(value As String)
                _ContextKey3 = value
            End Set
        End Property

        Public Property CONTEXT_KEY4 As String Implements IHasContextKeys.CONTEXT_KEY4
            Get
                Return _ContextKey4
            End Get
            Set(value As String)
                _ContextKey4 = value
            End Set
        End Property

        Public Property CONTEXT_KEY5 As String Implements IHasContextKeys.CONTEXT_KEY5
            Get
                Return _ContextKey5
            End Get
            Set(value As String)
                _ContextKey5 = value
            End Set
        End Property

        Public Property ContextKey1Description As String
        Public Property ContextKey2Description As String
        Public Property ContextKey3Description As String
        Public Property ContextKey4Description As String
        Public Property ContextKey5Description As String

        Public Property PriceContextDescription As String

        ''' <summary>
        ''' Shadows hides the base member, so code that holds the object as a HasComputedAllowModify
        ''' reference sees the base class value, not this date rule.
        ''' </summary>
        Public Shadows ReadOnly Property AllowModify As AllowModify
            Get
                ' The HasValue test comes first, so an unset start date allows modification. For
                ' example, a price starting tomorrow is modifiable, while one that started
                ' yesterday gives ModifyNotAllowed.
                If Not EffectiveFrom.HasValue OrElse EffectiveFrom > DateTimeOffset.Now Then Return Global.RnD.Common.Enums.AllowModify.ModifyAllowed
                Return Global.RnD.Common.Enums.AllowModify.ModifyNotAllowed
            End Get
        End Property

        Public ReadOnly Property Format As String = "F.4"

        ''' <summary>
        ''' Picks a style string from where the current time falls relative to EffectiveFrom and
        ''' EffectiveTill. The checks run in order: not yet started, then started and not past the
        ''' end, then ended, then a fallback.
        ''' </summary>
        Public ReadOnly Property StatusStyle1 As String
            Get
                ' Comparing with an unset nullable date gives Nothing, which If treats as False,
                ' so any check that involves a missing date is skipped.
                If DateTimeOffset.Now < EffectiveFrom Then Return "COLOR=#00AA00"
                If EffectiveFrom <= DateTimeOffset.Now Then
                    If DateTimeOffset.Now <= EffectiveTill Then Return "COLOR=#0000AA"
                End If
                ' A price that has started but has no EffectiveTill fails both this check and the
                ' one above, so it falls through to the last style.
                If EffectiveTill < DateTimeOffset.Now Then Return "COLOR=#7F7F7F"
                Return "COLOR=#000000"
            End Get
        End Property

        ''' <summary>
        ''' The getter always returns Price and the setter discards its value, so assigning or
        ''' deserializing a different type has no effect.
        ''' </summary>
        Public Overloads Property ObjectType As ObjectType
            Get
                Return Global.RnD.Common.Enums.ObjectType.Price
            End Get
            Set(value As ObjectType)

            End Set
        End Property

        Public Property PriceableObjectTypeDescription As String

        Public Property PriceDetails As List(Of PriceDetailDTO)
        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes

    End Class

End Namespace
