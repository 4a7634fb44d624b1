Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers

    ''' <summary>
    ''' Maps the rows the implosion procedure writes (RndvBomImplosion) to implosion items. The
    ''' location descriptions are left to the callers.
    ''' </summary>
    Public Class BillOfMaterialImplosionAssembler

        ''' <summary>
        ''' IS_RECURSIVE holds "1" for a recursive row, as the procedure's string flags do.
        ''' </summary>
        Friend Shared ReadOnly RndvBomImplosion_Dto As Expression(Of Func(Of RndvBomImplosion, BillOfMaterialImplosionItemDTO)) =
            Function(aSource As RndvBomImplosion) New BillOfMaterialImplosionItemDTO With {
                .Sequence = aSource.SEQ,
                .SP = aSource.SP,
                .MaterialValue = aSource.SP_VALUE,
                .SP_Version = aSource.SP_VERSION,
                .Location = aSource.LO,
                .ChildSP = aSource.CHILD_SP,
                .ChildMaterialValue = aSource.CHILD_SP_VALUE,
                .ChildSpVersion = aSource.CHILD_VERSION,
                .ChildLocation = aSource.CHILD_LO,
                .Level = aSource.IMPLOSION_LEVEL,
                .Alternative = aSource.ALTERNATIVE,
                .BomUsage = aSource.BOM_USAGE,
                .ItemNumber = aSource.ITEM_NUMBER,
                .IsRecursive = aSource.IS_RECURSIVE = "1"
            }

    End Class

End Namespace
