' Answers questions about the properties of BillOfMaterialFullDTO by name, using reflection on the
' type held in a shared field; the lookups see public properties only and match names
' case-sensitively.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Model

Namespace InfoField


    Public Class BomHeaderFieldUtilities
        Private Shared mDTOType As Type = GetType(BillOfMaterialFullDTO)

        Public Shared Function GetProperty(aPropertyName As String) As System.Reflection.PropertyInfo
            Return mDTOType.GetProperty(aPropertyName)
        End Function

        Public Shared Function IsNumericProperty(aPropertyName As String) As Boolean
            ' Matches only when the property's type is exactly Decimal?, so a plain Decimal or
            ' Double property gives False.
            Return mDTOType.GetProperty(aPropertyName, GetType(Nullable(Of Decimal))) IsNot Nothing
        End Function

        Public Shared Function IsNullableBoolProperty(aPropertyName As String) As Boolean
            Return mDTOType.GetProperty(aPropertyName, GetType(Global.RnD.Common.Enums.NullableBool)) IsNot Nothing
        End Function

        Public Shared Function IsValidProperty(aProperty As String) As Boolean
            Return mDTOType.GetProperty(aProperty) IsNot Nothing
        End Function
    End Class
End Namespace
