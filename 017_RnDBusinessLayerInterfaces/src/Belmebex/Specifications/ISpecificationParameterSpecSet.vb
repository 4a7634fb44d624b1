' Declares how parameter spec set grids tied to info fields are created, read and updated.
' Creation works on EF entities, while reading and updating work on grid DTOs.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace Belmebex.Specifications
Public Interface ISpecificationParameterSpecSet

    Sub CreateInfoFieldParameterSpecSet(ByVal aInfoPofileInfoField As RndvIpIe, ByVal aInfoField As RndvSpIi)

    Function GetAll(ByVal aParameterSpecSetKeys As PPSGGridFullDTO,
                    Optional ByVal aSpecificaton As Decimal? = Nothing,
                    Optional aSpecificationVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO)

    ''' <summary>
    ''' Takes the new and old grid states plus the owning info field DTO, and reports its outcome as
    ''' a Boolean.
    ''' </summary>
    Function Update(ByVal aNewParameterSpecSetGrid As PPSGGridFullDTO,
                    ByVal aOldParameterSpecSetGrid As PPSGGridFullDTO,
                    ByVal aParent As InfoFieldDTO) As Boolean

End Interface

End Namespace
