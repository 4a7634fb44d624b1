Imports RnD.Common.Interfaces
Imports RnD.Model

Namespace API
    ''' <summary>
    ''' TDestination occurs only in the return type, so it cannot be inferred and must be given
    ''' explicitly, as GetInstance(Of X)(dto). The three GetInstance overloads are told apart by
    ''' their parameters. An ICustomizationObject maps to an IBaseDTO type. An IBaseDTO maps to a
    ''' standard customization object type. An IBaseDTO together with a parent object maps to a type
    ''' with a parent. GetCustomizationObject is the non-generic form of the DTO-to-object
    ''' direction.
    ''' </summary>
    Public Interface IBusinessLayerAPI

        ''' <summary>
        ''' Gets an instance of the customization object type corresponding to the given DTO type
        ''' </summary>
        ''' <typeparam name="TDestination">The type of the customization object</typeparam>
        ''' <param name="aDTO">The DTO</param>
        ''' <returns>Returns an instance of the given customization object type, mapped to the given DTO</returns>
        Function GetInstance(Of TDestination As {IBaseDTO})(aDTO As ICustomizationObject) As TDestination

        ''' <summary>
        ''' Gets the customization object corresponding to the given DTO
        ''' </summary>
        ''' <param name="aDTO">The DTO</param>
        ''' <returns>Returns the customization object mapped to the given DTO</returns>
        Function GetCustomizationObject(aDTO As IBaseDTO) As ICustomizationObject

        ''' <summary>
        ''' Gets an instance of the customization object type corresponding to the given DTO type
        ''' </summary>
        ''' <typeparam name="TDestination">The type of the customization object</typeparam>
        ''' <param name="aDTO">The DTO</param>
        ''' <returns>Returns an instance of the given customization object type, mapped to the given DTO</returns>
        Function GetInstance(Of TDestination As {IStandardCustomizationObject})(aDTO As IBaseDTO) As TDestination

        ''' <summary>
        ''' Gets an instance of the entity with a parent type corresponding to the base model type and converts it to DTO
        ''' </summary>
        ''' <typeparam name="TDestination">The type of the model</typeparam>
        ''' <param name="aDTO">The DTO</param>
        ''' <param name="aParentType"></param>
        ''' <returns>Returns an instance of the given DTO type, mapped to the given entity</returns>
        Function GetInstance(Of TDestination As {ICustomizationObjectWithParent})(aDTO As IBaseDTO, aParentType As ICustomizationObject) As TDestination

        ''' <summary>
        ''' Gets an instance of the infocard parent type corresponding to the given DTO type
        ''' </summary>
        ''' <param name="aInfoCardFullDto">The DTO</param>
        ''' <param name="lCustomizationObject"></param>
        ''' <returns>Returns an instance of the given customization object type, mapped to the given DTO</returns>
        Function GetInfoCardInstance(aInfoCardFullDto As IBaseDTO, lCustomizationObject As ICustomizationObject) As IInfoCard

        ''' <summary>
        ''' Gets an instance of the infofield parent type corresponding to the given DTO type
        ''' </summary>
        ''' <param name="aInfoField">The type of the customization object</param>
        ''' <param name="lCustomizationObject"></param>
        ''' <returns>Returns an instance of the given customization object type, mapped to the given DTO</returns>
        Function GetInfoFieldInstance(aInfoField As IBaseDTO, lCustomizationObject As ICustomizationObject) As IInfoField

    End Interface
End Namespace
