Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Messaging.Exceptions
Imports RnD.Common.Validation
Imports RnD.Common.Validation.ParameterExtensions
Imports YAXLib

Namespace Model
''' <summary>
''' DTO used for serialization/deserialization over OData/REST regarding Work Order Instance.
''' </summary>
''' <remarks>Includes definition for Samples and Info Cards.</remarks>
Public Class WorksheetFullDTO
    Inherits WorksheetHeaderDTO
    Implements IHasInfocardsAndAttributes, IEnumeratorEvaluator
    ''' <summary>
    ''' Kept out of XML output and custom export, so it lives only inside the process that sets it.
    ''' </summary>
    <YAXDontSerialize()>
    <PreventCustomExport>
    Public Property TransactionId As Long

#Region "IHasAttributes Members"

    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasInfocardsAndAttributes.Attributes
#End Region

    ''' <summary>
    ''' Collection of static fields' assigned values for specific WorkSheet instance.
    ''' </summary>
    <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))>
    Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

    ''' <summary>
    ''' Collection of users and user groups to which certain permission is regulated for certain WorkSheet instance.
    ''' </summary>
    <YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
    <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
    <PreventCustomExport>
    Public Property AccessRights As List(Of AccessRightDTO)

#Region "IHasSamples Members"

    ''' <summary>
    ''' Collection of Samples compounding specific WorkSheet.
    ''' </summary>
    ''' <remarks>Replications of Sample in Projects, however these Samples aren't automatically created while there is a new WorkSheet instance.</remarks>
    <YAXCollection(YAXLib.YAXCollectionSerializationTypes.Recursive, EachElementName:="Sample")>
    <YAXDeserializeInto(GetType(List(Of SampleFullDTO)))>
    Public Property Samples As IEnumerable(Of SampleFullDTO)

#End Region

#Region "IHasInfoCards Members"

    Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements IHasInfocardsAndAttributes.InfoCards

#End Region
    ''' <summary>
    ''' Turns each deferred collection into a concrete List before sending, so it is enumerated once
    ''' and not re-run on every pass. Null collections stay null. AccessRights is already a List and
    ''' needs no step.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Attributes IsNot Nothing Then
            Attributes = Attributes.ToList()
        End If

        If InfoFields IsNot Nothing Then
            InfoFields = InfoFields.ToList()
        End If

        If Samples IsNot Nothing Then
            ' The list is built before the loop so nested evaluation runs on the same instances
            ' that get sent. Looping over a deferred sequence could yield fresh objects and lose
            ' the work.
            Samples = Samples.ToList()

            For Each sampleDTO In Samples
                sampleDTO.EvaluateNestedTypes()
            Next
        End If

        If InfoCards IsNot Nothing Then
            InfoCards = InfoCards.ToList()

            For Each infoCardDTO In InfoCards
                infoCardDTO.EvaluateNestedTypes()
            Next
        End If
    End Sub

End Class
End Namespace
