Imports RnD.Common.Enums

Namespace Attributes
    ''' <summary>
    ''' Marks a class of a customization library as a custom function: the short description it is
    ''' called by and the kinds of object that may reference it. A class may carry several.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class CustomFunctionAttribute
        Inherits Attribute

        Public Sub New(aShortDescription As String, ParamArray aCustomFunctionTypes As CustomFunctionType())
            CustomFunctionShortDescription = aShortDescription
            CustomFunctionType = If(aCustomFunctionTypes, New CustomFunctionType() {})
        End Sub

        Public ReadOnly Property CustomFunctionShortDescription As String
        Public ReadOnly Property CustomFunctionType As IEnumerable(Of CustomFunctionType)
        ''' <summary>
        ''' Id and version of the function's database record, where it is registered by id.
        ''' </summary>
        Public Property CustomFunctionId As Decimal?
        Public Property CustomFunctionVersion As Decimal?
    End Class
End Namespace
