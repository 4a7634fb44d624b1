' Resolves properties of ParameterPPSGSpecificationDTO by name through one shared Type. Numeric
' properties are those typed Double?, and the text form of a value is looked up in a sibling
' property whose name carries a "String" prefix.
Imports System.Reflection
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Model

Namespace InfoField
    Public Class PPSGCellUtilities
        Private Shared mDTOType As Type = GetType(ParameterPPSGSpecificationDTO)
        <Log>
        Public Shared Function GetStringProperty(aPropertyName As String) As PropertyInfo
            ' The prefix is prepended to the given name, so "Width" resolves to a property named
            ' "StringWidth". The result is Nothing if no such sibling exists.
            Return mDTOType.GetProperty("String" & aPropertyName)
        End Function
        <Log>
        Public Shared Function GetNumericProperty(aPropertyName As String) As PropertyInfo
            Return mDTOType.GetProperty(aPropertyName)
        End Function
        <Log>
        Public Shared Function IsNumericProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(Double?)) IsNot Nothing
        End Function
        <Log>
        Public Shared Function IsValidProperty(aProperty As String) As Boolean
            Return mDTOType.GetProperty(aProperty) IsNot Nothing
        End Function

    End Class
End Namespace
