Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' Single equipment is keyed by an Id and Version pair, both Decimal. Update methods take the
    ''' new and the old full DTO together, so callers must keep the loaded copy until they save.
    ''' </summary>
    Public Interface IEquipment

        ''' <summary>
        ''' Loads from DB full instance of specified equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Id of equipment to get</param>
        ''' <param name="aVersion">Version of equipment to get</param>
        Function GetFull(ByVal aEquipmentId As Decimal, ByVal aVersion As Decimal) As EquipmentFullDTO

        ''' <summary>
        ''' Loads from DB header only of specified equipment
        ''' </summary>
        ''' <param name="aEquipmentId">Id of equipment to get</param>
        ''' <param name="aEquipmentVersion">Version of equipment to get</param>
        Function GetHeader(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As EquipmentHeaderDTO

        ''' <summary>
        ''' Returns all Currency
        ''' </summary>
        Function GetCurrency() As List(Of CurrencyDTO)

        ''' <summary>
        ''' Returns all Category
        ''' </summary>
        Function GetCategory() As List(Of CategoryDTO)

        ''' <summary>
        ''' Returns list of equipments(headers) linked to Method
        ''' </summary>
        ''' <param name="aMethod">Method for which linked equipments will be returned</param>
        ''' <returns>list of equipments(headers) linked to Method</returns>
        Function GetEquipments(aMethod As MethodHeaderDTO) As IEnumerable(Of EquipmentHeaderDTO)

        ''' <summary>
        ''' Returns list of equipments(headers) linked to method cell
        ''' </summary>
        ''' <param name="aMethodCell">method cell for which linked equipments will be returned</param>
        ''' <returns>list of equipments(headers) linked to method cell</returns>
        Function GetEquipments(aMethodCell As MethodCellHeaderDTO) As IEnumerable(Of EquipmentHeaderDTO)

        ''' <summary>
        ''' Returns the constants for the given equipment types.
        ''' </summary>
        ''' <param name="aEquipmentTypes">The equipment types for which the constants should be returned.</param>
        ''' <returns>List of constants.</returns>
        Function GetEquipmentConstants(aEquipmentTypes As List(Of EquipmentTypeLinkDTO)) As List(Of String)

        ''' <summary>
        ''' Creates new draft equipment
        ''' </summary>
        Function CreateEquipment() As EquipmentFullDTO

        ''' <summary>
        ''' Updates existing Equipment
        ''' </summary>
        ''' <param name="aNewEquipment">New Equipment object</param>
        ''' <param name="aOldEquipment">Old Equipment object</param>
        Sub UpdateEquipment(ByVal aNewEquipment As EquipmentFullDTO, ByVal aOldEquipment As EquipmentFullDTO)

        ''' <summary>
        ''' Returns children equipments full dtos
        ''' </summary>
        Function GetChildEquipmentHeaders(ByVal aEquipmentId As Nullable(Of Decimal), ByVal aEquipmentVersion As Nullable(Of Decimal)) As IQueryable(Of EquipmentFullDTO)

        ''' <summary>
        ''' Checks the Warning Level condition and updates the Warning Level field.
        ''' </summary>
        ''' <param name="aEquipment">The Equipment DTO.</param>
        Sub ReevaluateEquipmentWarningLevel(ByVal aEquipment As EquipmentFullDTO)

    End Interface
End Namespace
