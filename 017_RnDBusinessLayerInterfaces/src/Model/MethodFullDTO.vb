' Holds a full method record that YAXLib writes as a "Method" XML element, adding attributes,
' method cells, lookup values and access rights to the base header data. EvaluateNestedTypes turns
' deferred sequences into lists so their contents are fixed.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model
<YAXLib.YAXSerializeAs("Method")>
Public Class MethodFullDTO
    Inherits MethodHeaderDTO
    Implements IHasAttributes, IEnumeratorEvaluator

    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
    ''' <summary>
    ''' The property is declared as IEnumerable, but deserialization fills it with a List, and each
    ''' item becomes a "MethodCell" element.
    ''' </summary>
    <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="MethodCell")>
    <YAXDeserializeInto(GetType(List(Of MethodCellHeaderDTO)))>
    Public Property MethodCells As IEnumerable(Of MethodCellHeaderDTO)

    <YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="LookUp")>
    <YAXDeserializeInto(GetType(List(Of LookUpDTO)))>
    Public Property LookUpValues As ValueList(Of LookUpDTO)

	<YAXCollection(YAXCollectionSerializationTypes.Recursive, EachElementName:="AccessRight")>
	<YAXDeserializeInto(GetType(List(Of AccessRightDTO)))>
	<PreventCustomExport>
	Public Property AccessRights As IEnumerable(Of AccessRightDTO)

	''' <summary>
	''' YAXLib skips these flags, so after deserialization they keep their default value of False.
	''' </summary>
	<YaxDontSerialize>
    Public Property CompetenceCertified As Boolean
    <YaxDontSerialize>
    Public Property TrainingMode As Boolean

    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        ' ToList runs any lazy query once and stores a snapshot of its items, while a null
        ' property stays null.
        If Attributes IsNot Nothing Then Attributes = Attributes.ToList()
        If MethodCells IsNot Nothing Then MethodCells = MethodCells.ToList()
        If AccessRights IsNot Nothing Then AccessRights = AccessRights.ToList()
    End Sub
    <YaxDontSerialize>
    Public Property HasSOP As Boolean
End Class

Public Class WorklistMethodDTO
    Inherits MethodFullDTO

    ''' <summary>
    ''' Starts as True for each new instance, and it has no YaxDontSerialize marker.
    ''' </summary>
    Public Property ShouldSaveChanges As Boolean = True

End Class

End Namespace
