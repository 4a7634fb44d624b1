Imports System
Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Util
Imports YAXLib

Namespace Model
    ''' <summary>
    ''' Full DTO (heavyweight). Contains InfoCard instances (<see cref="InfoCardFullDTO"/>) and InfoFields (previously "Custom Data"). Also includes other related entities.
    ''' </summary>
    <HasUpshotModel("Validation.Request")>
    <YAXSerializeAs("Request")>
    Public Class RequestFullDTO
        Inherits RequestHeaderDTO
        Implements Interfaces.IHasInfocardsAndAttributes,
                   IEnumeratorEvaluator

        Public Sub New()
            ' A new instance reports no children until this is set.
            Me.HasAnyChildren = False
        End Sub
        Public Property InfoCards As IEnumerable(Of InfoCardFullDTO) Implements Interfaces.IHasInfoCards.InfoCards
        'Note that this info field dto has zero children. No attrs (not needed), not recipe iis (not needed), not others (infocards are needed, but with also full info fields. In info card we have only ids). 
        <YAXDeserializeInto(GetType(List(Of InfoFieldDTO)))> _
        <RnD.Common.Attributes.PreventCustomExport> _
        Public Property InfoFields As IEnumerable(Of InfoFieldDTO)

        Public Property Attributes As IEnumerable(Of AttributeDTO) Implements Interfaces.IHasAttributes.Attributes
        ''' <summary>
        ''' YAXDeserializeInto names a concrete List because an interface-typed property cannot be
        ''' instantiated on read.
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="LocationType")>
        <YAXDeserializeInto(GetType(List(Of LocationTypeDTO)))>
        Public Property LocationTypes As IEnumerable(Of LocationTypeDTO)

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
        <YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
        <RnD.Common.Attributes.PreventCustomExport> _
        Public Property AccessRights As List(Of AccessRightDTO)

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Sample")>
        <YAXDeserializeInto(GetType(List(Of SampleFullDTO)))>
        Public Property Samples As IEnumerable(Of SampleFullDTO)

        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Specification")>
        <YAXDeserializeInto(GetType(List(Of AssignedSpecificationDTO)))>
        Public Property Specifications As IEnumerable(Of AssignedSpecificationDTO)

        ''' <summary>
        ''' Child request collection. Returns only full request instances (own properties only). Note that grandchildren are not listed at all ==> nessted containers are always kept empty
        ''' </summary>
        <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="Request")>
        <YAXSerializeAs("Requests")>
        <YAXDeserializeInto(GetType(List(Of RequestFullDTO)))>
        Public Property ChildRequests As ICollection(Of RequestFullDTO)
        ''' <summary>
        ''' Kept out of the XML, like TransactionId and HasAnyChildren.
        ''' </summary>
        <YAXDontSerialize()>
        Public Property FormulaWorkbench As FormulaWorkbenchDTO
        <YAXDontSerialize()>
        <PreventCustomExport>
        Public Property TransactionId As Long

        ''' <summary>
        ''' Materializes deferred sequences into lists so later reads, including XML serialization,
        ''' enumerate stored items and don't run a query again. A Nothing collection stays Nothing.
        ''' </summary>
        Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
            If Attributes IsNot Nothing Then Attributes = Attributes.ToList()
            If InfoFields IsNot Nothing Then InfoFields = InfoFields.ToList()
            If Samples IsNot Nothing Then
                ' ToList runs before the loop so the nested calls act on the instances kept in the
                ' list. On a lazy sequence they could act on objects that a later enumeration
                ' creates again.
                Samples = Samples.ToList()
                For Each r In Samples
                    r.EvaluateNestedTypes()
                Next
            End If
            If InfoCards IsNot Nothing Then
                InfoCards = InfoCards.ToList()
                For Each r In InfoCards
                    r.EvaluateNestedTypes()
                Next
            End If
            If ChildRequests IsNot Nothing
                ChildRequests = ChildRequests.ToList()
                ' Recurses into each child, so every level of nested requests is materialized. The
                ' depth follows the data.
                For Each r In ChildRequests
                    r.EvaluateNestedTypes()
                Next
            End If
            ' AssignableRequestTypes is inherited and only flattened here, with no nested pass.
            If AssignableRequestTypes IsNot Nothing Then AssignableRequestTypes = AssignableRequestTypes.ToList()
        End Sub
        <YAXDontSerialize()>
        Public Property HasAnyChildren As Boolean

    End Class

End Namespace
