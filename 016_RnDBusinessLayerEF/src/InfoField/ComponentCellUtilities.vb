' Gives the same name-based reflection checks for the properties of ComponentFullDTO, using one
' shared Type for every lookup. Here numeric means declared exactly as Decimal?, so a property
' typed as plain Decimal reports False, unlike in BomCellUtilities. Unknown names yield Nothing or
' False rather than an error.
Imports System.Reflection
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums

Namespace InfoField
    Public Class ComponentCellUtilities
        Private Shared mDTOType As Type = GetType(ComponentFullDTO)
        <Log>
        Public Shared Function GetProperty(aPropertyName As String) As PropertyInfo
            Return mDTOType.GetProperty(aPropertyName)
        End Function
        <Log>
        Public Shared Function IsNumericProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(Decimal?)) IsNot Nothing
        End Function
        <Log>
        Public Shared Function IsNullableBoolProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(NullableBool)) IsNot Nothing
        End Function
        <Log>
        Public Shared Function IsValidProperty(aProperty As String) As Boolean
            Return mDTOType.GetProperty(aProperty) IsNot Nothing
        End Function

    End Class
End Namespace
