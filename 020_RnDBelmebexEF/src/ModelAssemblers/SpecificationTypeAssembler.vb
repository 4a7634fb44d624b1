' Converts one RndvStype entity into a SpecificationTypeDTO by copying five of its fields, for
' callers within the same assembly.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common
Imports RnD.Model.EF
Namespace ModelAssemblers
Public Class SpecificationTypeAssembler
    'Map from RndvStype to SpecificationTypeDTO
    Friend Function Map(aRndvStype As RndvStype) As SpecificationTypeDTO
        ' STYPE becomes ID and STYPE_VALUE becomes ShortDescription, while the other fields keep
        ' their meaning; passing Nothing for aRndvStype throws a NullReferenceException on the
        ' first property read.
        Dim myrndvStypeDto = (New SpecificationTypeDTO() With
                                    {
                                        .ID = aRndvStype.STYPE,
                                        .ShortDescription = aRndvStype.STYPE_VALUE,
                                        .Description = aRndvStype.DESCRIPTION,
                                        .Active = aRndvStype.ACTIVE,
                                        .RelevantToRegulatoryRollUp = aRndvStype.RELEVANT_TO_REG_ROLLUP
                                    })
        Return myrndvStypeDto
    End Function

End Class
End Namespace
