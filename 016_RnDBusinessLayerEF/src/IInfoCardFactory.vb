''' <summary>
''' Builds an entity from a full info-card DTO.
''' </summary>
Public Interface IInfoCardFactory
    Function CreateInfoCardEntity(ByVal InfoCardDTO As RnD.BusinessLayer.Interfaces.Model.InfoCardFullDTO) As RnD.Common.IEntity
End Interface
