' Answers reflection questions about the public properties of BillOfMaterialItem by name: whether
' a property exists, its PropertyInfo, and whether its declared type is Decimal or Decimal?,
' Boolean, or NullableBool. Every member uses the one Type cached in the shared field, and
' Type.GetProperty matches names case-sensitively and returns Nothing when no property matches.
Imports System.Reflection
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.Model

Namespace InfoField
    Public Class BomCellUtilities
        Private Shared mDTOType As Type = GetType(BillOfMaterialItem)
        <Log>
        Public Shared Function GetProperty(aPropertyName As String) As PropertyInfo
            Return mDTOType.GetProperty(aPropertyName)
        End Function
        <Log>
        Public Shared Function IsNumericProperty(aPropertyName As String) As Boolean
            ' GetProperty with a return type needs an exact type match, so a Decimal? property
            ' fails this first test and is caught by the second lookup.
            If mDTOType.GetProperty(aPropertyName, GetType(Decimal)) IsNot Nothing Then
                Return True
            Else
                Return mDTOType.GetProperty(aPropertyName, GetType(Decimal?)) IsNot Nothing
            End If
        End Function
        <Log>
        Public Shared Function IsNullableBoolProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(Global.RnD.Common.Enums.NullableBool)) IsNot Nothing
        End Function
        <Log>
        Public Shared Function IsBoolProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(Boolean)) IsNot Nothing
        End Function
        <Log>
        Public Shared Function IsValidProperty(aProperty As String) As Boolean
            Return mDTOType.GetProperty(aProperty) IsNot Nothing
        End Function

    End Class
End Namespace
