' Builds a readable description of a SyncObjectDTO's identity for messages, adding only the fields
' that matter for its type.
Imports RnD.Common
Imports RnD.Common.Enums

Public Module SyncObjectDTOExtensions

    <System.Runtime.CompilerServices.Extension()> Public Function GetIdentityInformation(ByVal aSyncObjectDTO As BusinessLayer.Interfaces.Model.SyncObjectDTO) As String

        Dim lParameters As String = String.Empty

        ' A Version of 0 leaves the version out of the text.
        If aSyncObjectDTO.Version <> 0 Then
            lParameters = String.Format("Object of type ""{0}"" with short description ""{1}"" and version ""{2}""", aSyncObjectDTO.Type, aSyncObjectDTO.ShortDescription, aSyncObjectDTO.Version.ToString("."))
        Else
            ' For a Component with short description X and version 0 this yields: Object of type
            ' "Component" with short description "X"; the enum renders by name.
            lParameters = String.Format("Object of type ""{0}"" with short description ""{1}""", aSyncObjectDTO.Type, aSyncObjectDTO.ShortDescription)
        End If

        ' Context and keys are appended only for parameter profiles whose Context is above 0.
        If aSyncObjectDTO.Type = Enums.ObjectType.ParameterProfile AndAlso aSyncObjectDTO.Context > 0 Then
            lParameters = lParameters & String.Format(", PpContext ""{0}"", PpKey1 ""{1}"", PpKey2 ""{2}"", PpKey3 ""{3}"", PpKey4 ""{4}"" and PpKey5 ""{5}""", aSyncObjectDTO.Context, aSyncObjectDTO.ContextKey1, aSyncObjectDTO.ContextKey2, aSyncObjectDTO.ContextKey3, aSyncObjectDTO.ContextKey4, aSyncObjectDTO.ContextKey5)
        End If

        If aSyncObjectDTO.Type = Enums.ObjectType.Task Then
            lParameters = lParameters & String.Format(", TaskType ""{0}""", aSyncObjectDTO.TaskType)
        ElseIf aSyncObjectDTO.Type = Enums.ObjectType.Layout Then
            ' Layouts show the GetDescription text of LayoutType rather than the value itself.
            lParameters = lParameters & String.Format(", LayoutType ""{0}""", aSyncObjectDTO.LayoutType.GetDescription())
        End If

        Return lParameters
    End Function
End Module
