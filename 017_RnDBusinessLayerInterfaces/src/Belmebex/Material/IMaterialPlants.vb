Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace Belmebex.Material
''' <summary>
''' Defines the methods used for performing data operations for plants related to material
''' </summary>
Public Interface IMaterialPlants

    ''' <summary>
    ''' Updates material plants
    ''' </summary>
    ''' <param name="aNewPlants"></param>
    ''' <param name="aOldPlants"></param>
    ''' <param name="aMaterial"></param>
    ''' <param name="aParentObject"></param>
    Sub Update(aNewPlants As List(Of LocationHeaderDTO),
              aOldPlants As List(Of LocationHeaderDTO),
              aMaterial As MaterialDTO,
              Optional aParentObject As IEntity = Nothing)

    ''' <summary>
    ''' Add plant
    ''' </summary>
    ''' <param name="aMaterialLocationFullDTO"></param>
    ''' <param name="aMaterial"></param>
    ''' <returns></returns>
    Function AddPlant(aMaterialLocationFullDTO As MaterialLocationFullDTO,
                      aMaterial As MaterialDTO) As LocationHeaderDTO

    ''' <summary>
    ''' Remove plant
    ''' </summary>
    ''' <param name="aMaterialLocationFullDTO"></param>
    ''' <param name="aMaterial"></param>
    Sub RemovePlant(aMaterialLocationFullDTO As MaterialLocationFullDTO,
                    aMaterial As MaterialDTO)

    ''' <summary>
    ''' Update plant
    ''' </summary>
    ''' <param name="aMaterialLocationFullDTO"></param>
    ''' <param name="aMaterial"></param>
    Sub UpdatePlant(aMaterialLocationFullDTO As MaterialLocationFullDTO,
                    aMaterial As MaterialDTO)


End Interface
End Namespace
