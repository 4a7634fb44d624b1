' Maps price records to FormulationPriceDTO objects in two ways: a shared expression that can be
' used as a query projection or compiled into a delegate that is cached on first use, and an
' instance Map method that copies fields directly.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    Public MustInherit Class FormulationPriceAssembler

        ''' <summary>
        ''' Being an expression tree, this can be passed to a LINQ query as a projection; it also
        ''' reads the price type description through RndvPcTypes.
        ''' </summary>
        Public Shared RndvPc_FormulationPriceDto As Expression(Of Func(Of RndvPc, FormulationPriceDTO)) =
            Function(aSource) New FormulationPriceDTO With {
                .ID = aSource.PC,
                .Price = aSource.PRICE,
                .Discount = aSource.DISCOUNT,
                .PriceType = aSource.PRICE_TYPE,
                .PriceTypeDescription = aSource.RndvPcTypes.DESCRIPTION
            }

        Private Shared mRndvPc_FormulationPriceDtoCompiled As Func(Of RndvPc, FormulationPriceDTO) = Nothing

        ''' <summary>
        ''' Unlike the expression, this leaves PriceTypeDescription unset.
        ''' </summary>
        Public Function Map(aRndvPc As RndvPc) As FormulationPriceDTO
            Return New FormulationPriceDTO With {
                .ID = aRndvPc.PC,
                .Price = aRndvPc.PRICE,
                .Discount = aRndvPc.DISCOUNT,
                .PriceType = aRndvPc.PRICE_TYPE
            }
        End Function

        Public Shared ReadOnly Property RndvPc_FormulationPriceDtoCompiled As Func(Of RndvPc, FormulationPriceDTO)
            Get
                ' Compiles on first read, then reuses the stored delegate.
                If mRndvPc_FormulationPriceDtoCompiled Is Nothing Then
                    mRndvPc_FormulationPriceDtoCompiled = RndvPc_FormulationPriceDto.Compile()
                End If
                Return mRndvPc_FormulationPriceDtoCompiled
            End Get
        End Property

    End Class

End Namespace
