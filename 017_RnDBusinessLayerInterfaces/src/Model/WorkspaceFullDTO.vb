Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' DTO used for serialization/deserialization over odata/REST/SOAP.
''' </summary>
''' <remarks> 
''' <ul>
''' <li>WorkspaceHeader: Workspace Attributes from Workspace domain object and DoubleDictionary.</li>
''' <li>WorkspaceFull: Inclusion of Workspace Object DTOs.</li>
''' </ul> 
''' </remarks>
Public Class WorkspaceFullDTO
    Inherits WorkspaceHeaderDTO
    Implements IEnumeratorEvaluator

    Public Property Attributes As IEnumerable(Of AttributeDTO)

    Public Property AccessRights As List(Of AccessRightDTO)

    Public Property Objects As IEnumerable(Of WorkspaceObjectDTO)

    ''' <summary>
    ''' Makes Attributes and Objects concrete lists so each is enumerated once before sending.
    ''' AccessRights is already a List, and null members stay null.
    ''' </summary>
    Public Sub EvaluateNestedTypes() Implements IEnumeratorEvaluator.EvaluateNestedTypes
        If Attributes IsNot Nothing Then
            Attributes = Attributes.ToList()
        End If

        If Objects IsNot Nothing Then
            Objects = Objects.ToList()
        End If
    End Sub
End Class
End Namespace
