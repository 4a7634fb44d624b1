Imports RnD.BusinessLayer.Interfaces.InfoFieldDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel
Imports RnD.Common.Enums

Namespace Contracts
    ''' <summary>
    ''' Public MustInherit, so it is never instantiated. Each member binds one IInfoFieldDefinition
    ''' member through its Implements clause.
    ''' </summary>
    Public MustInherit Class InfoFieldDefinitionContracts
        Implements IInfoFieldDefinition

        ''' <summary>
        ''' Retrieves the entire header information for a given id and version
        ''' </summary>
        ''' <param name="aInfoFieldId">The GC_INFO_FIELD for which the header needs to be retrieved</param>
        ''' <param name="aInfoFieldVersion">The GV_INFO_FIELD for which the header needs to be retrieved</param>
        ''' <returns>The GC_INFO_FIELD header based on its identifier/version</returns>
        <OperationContract()>
        Function GetHeaders(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As InfoFieldDTO Implements Interfaces.InfoFieldDefinition.IInfoFieldDefinition.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Retrieves the header information for a given id and version
        ''' </summary>
        ''' <param name="aInfoFieldId">The GC_INFO_FIELD for which the header needs to be retrieved</param>
        ''' <param name="aInfoFieldVersion">The GV_INFO_FIELD for which the header needs to be retrieved</param>
        ''' <returns>The GC_INFO_FIELD based on its identifiers</returns>
        <OperationContract()>
        Public Function GetHeader(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As InfoFieldDTO Implements IInfoFieldDefinition.GetHeader
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Retrieves the complete information for a given id and version
        ''' </summary>
        ''' <param name="aInfoFieldId">The GC_INFO_FIELD for which the methoddefinition needs to be retrieved</param>
        ''' <param name="aInfoFieldVersion">The GV_INFO_FIELD for which the methoddefinition needs to be retrieved</param>
        ''' <returns>The Full GC_INFO_FIELD based on its identifiers</returns>
        <OperationContract()>
        Public Function GetFull(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal) As InfoFieldFullDTO Implements IInfoFieldDefinition.GetFull
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Updates the complete information of a given id and version
        ''' </summary>
        ''' <param name="aNewInfoField">The complete methoddefinition which needs to be updated</param>
        <OperationContract()>
        Public Sub UpdateInfoField(
                ByVal aNewInfoField As InfoFieldFullDTO, ByVal aOldInfoField As InfoFieldFullDTO) Implements IInfoFieldDefinition.UpdateInfoField
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Retrieves a list of information field values based on a given information field identifier based 
        ''' on a given information field identifier version.
        ''' </summary>
        ''' <param name="aInfoFieldId"> The information field identifier for which the value list is required</param>
        ''' <param name="aInfoFieldVersion"> The information field version for which the value list is required</param>
        ''' <param name="aLookUpPtr">The lookup pointer to enhance value list</param>
        ''' <returns> List of unique information field values.</returns>
        <OperationContract()>
        Public Function GetInfoFieldValueList(ByVal aInfoFieldId As Decimal, ByVal aInfoFieldVersion As Decimal, ByVal aLookUpPtr As LookUpPtrIE) As IList(Of ValueListBaseDTO) Implements IInfoFieldDefinition.GetInfoFieldValueList
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Creates a new info field for the indicated display type.
        ''' </summary>
        <OperationContract()>
        Public Function CreateInfoField(Optional aType As DisplayType = DisplayType.SingleText) As InfoFieldFullDTO Implements IInfoFieldDefinition.CreateInfoField
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Creates a new version of an info field definition. 
        ''' The new version is a copy of the most recent versions of the info field, with the exception that it starts in version state 
        ''' and the version is increased.
        ''' <param name="aInfoFieldId">Will retrieve the most recent VERSION if the INFO_FIELD_ID is specified and the VERSION not.</param>
        ''' <param name="aInfoFieldVersion">Can not be supplied without the CODE.</param>
        ''' <returns>The new version</returns>
        ''' </summary>
        <OperationContract()>
        Public Function CreateNewVersion(ByVal aInfoFieldId As Decimal?, ByVal aInfoFieldVersion As Decimal?) As InfoFieldFullDTO Implements IInfoFieldDefinition.CreateNewVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Gets an editable version of an info field.
        ''' <example>
        ''' If the most recent versions of the info field is not in version state then a new version is created starting in version state with the identifying version number increased by one.
        ''' </example>
        ''' </summary>
        ''' <param name="aId">Will retrieve the most recent VERSION if the CODE is specified and the VERSION not.</param>
        <OperationContract()>
        Public Function GetEditableVersion(ByVal aId As Decimal?) As InfoFieldFullDTO Implements IInfoFieldDefinition.GetEditableVersion
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
        ''' <summary>
        ''' Gets the layout id of the requested InfoField
        ''' </summary>
        ''' <param name="aId">The code of the requested InfoField</param>
        ''' <param name="aVersion">The version of the requested InfoField</param>
        ''' <returns>A layoutid if one found. INVALID_ID if the info field is not linked to a layout</returns>
        <OperationContract()>
        Public Function GetLayoutId(aId As Decimal, aVersion As Decimal) As Decimal Implements IInfoFieldDefinition.GetLayoutId
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
