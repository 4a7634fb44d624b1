Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps price records (RndvPc) and price types (RndvPcTypes) to the pricebook DTOs. The
    ''' projections run inside Entity Framework queries; keep them to column assignments. The
    ''' priceable object's descriptions and the attributes are filled by the caller.
    ''' </summary>
    Public Class PriceAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' DISCOUNT_RELATIVE "1" marks a discount given as a fraction of the price; any other value
        ''' an absolute amount.
        ''' </summary>
        Friend Shared ReadOnly RndvPc_HeaderDto As Expression(Of Func(Of RndvPc, PriceHeaderDTO)) =
            Function(aSource As RndvPc) New PriceHeaderDTO With {
                .ID = aSource.PC,
                .PriceableObjectId = aSource.OBJ_UNIQUE_ID,
                .PriceableObjectType = aSource.OBJECT_TYPE,
                .Price = aSource.PRICE,
                .Discount = aSource.DISCOUNT,
                .IsDiscountRelative = aSource.DISCOUNT_RELATIVE = "1",
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .PriceType = aSource.PRICE_TYPE,
                .PriceBehaviour = aSource.RndvPcTypes.BEHAVIOUR,
                .PriceTypeDescription = aSource.RndvPcTypes.DESCRIPTION,
                .Context = aSource.CONTEXT,
                .CONTEXT_KEY1 = aSource.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aSource.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aSource.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aSource.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            }

        ''' <summary>
        ''' The same columns as RndvPc_HeaderDto, into a full DTO.
        ''' </summary>
        Friend Shared ReadOnly RndvPc_FullDto As Expression(Of Func(Of RndvPc, PriceFullDTO)) =
            Function(aSource As RndvPc) New PriceFullDTO With {
                .ID = aSource.PC,
                .PriceableObjectId = aSource.OBJ_UNIQUE_ID,
                .PriceableObjectType = aSource.OBJECT_TYPE,
                .Price = aSource.PRICE,
                .Discount = aSource.DISCOUNT,
                .IsDiscountRelative = aSource.DISCOUNT_RELATIVE = "1",
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .PriceType = aSource.PRICE_TYPE,
                .PriceBehaviour = aSource.RndvPcTypes.BEHAVIOUR,
                .PriceTypeDescription = aSource.RndvPcTypes.DESCRIPTION,
                .Context = aSource.CONTEXT,
                .CONTEXT_KEY1 = aSource.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aSource.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aSource.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aSource.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            }

        Friend Shared ReadOnly RndvPcTypes_TypeDto As Expression(Of Func(Of RndvPcTypes, PriceTypeDTO)) =
            Function(aSource As RndvPcTypes) New PriceTypeDTO With {
                .ID = aSource.ID,
                .Behaviour = aSource.BEHAVIOUR,
                .Description = aSource.DESCRIPTION
            }

#End Region

#Region " Explicit mapping "

        ''' <summary>
        ''' In memory the price type row must be loadable (it is read through the navigation
        ''' property); its behaviour and description stay unset when it is Nothing.
        ''' </summary>
        Friend Function Map(ByVal aSource As RndvPc) As PriceFullDTO
            Return New PriceFullDTO With {
                .ID = aSource.PC,
                .PriceableObjectId = aSource.OBJ_UNIQUE_ID,
                .PriceableObjectType = aSource.OBJECT_TYPE,
                .Price = aSource.PRICE,
                .Discount = aSource.DISCOUNT,
                .IsDiscountRelative = aSource.DISCOUNT_RELATIVE = "1",
                .EffectiveFrom = aSource.EFFECTIVE_FROM,
                .EffectiveTill = aSource.EFFECTIVE_TILL,
                .PriceType = aSource.PRICE_TYPE,
                .PriceBehaviour = If(aSource.RndvPcTypes Is Nothing, Nothing, aSource.RndvPcTypes.BEHAVIOUR),
                .PriceTypeDescription = If(aSource.RndvPcTypes Is Nothing, Nothing, aSource.RndvPcTypes.DESCRIPTION),
                .Context = aSource.CONTEXT,
                .CONTEXT_KEY1 = aSource.CONTEXT_KEY1,
                .CONTEXT_KEY2 = aSource.CONTEXT_KEY2,
                .CONTEXT_KEY3 = aSource.CONTEXT_KEY3,
                .CONTEXT_KEY4 = aSource.CONTEXT_KEY4,
                .CONTEXT_KEY5 = aSource.CONTEXT_KEY5
            }
        End Function

#End Region

    End Class
End Namespace
