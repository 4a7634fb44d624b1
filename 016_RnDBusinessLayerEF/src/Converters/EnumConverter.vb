' Turns text into values of a given type by calling a public static function on EdmFunctions. The
' function is found by reflection, matched on its return type, and cached per target type. The
' generic overload goes through the Type-based overload and casts the result.
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Converters
Imports RnD.Common.Exceptions

Namespace Converters
	Public Class EnumConverter
        Implements IEnumConverter

		''' <summary>
		''' Cache of converter methods, keyed by the target type's assembly-qualified name.
		''' </summary>
		Private mConverterRepository As Dictionary(Of String, System.Reflection.MethodInfo)
		Private mConvertContainerType As Type

		Public Sub New()
			mConverterRepository = New Dictionary(Of String, System.Reflection.MethodInfo)()
			mConvertContainerType = GetType(Global.RnD.Model.EF.Enums.EdmFunctions)
		End Sub

        Public Function ConvertStringTo(aConvertToType As System.Type, aTextualValue As String) As Object Implements IEnumConverter.ConvertStringTo
            ' Invokes the found method as static with the text as its only argument, so that
            ' method must take exactly one string parameter.
            Return GetConverter(aConvertToType).Invoke(Nothing, {aTextualValue})
        End Function

        Public Function ConvertStringTo(Of T)(aTextualValue As String) As T Implements IEnumConverter.ConvertStringTo
            Return CType(ConvertStringTo(GetType(T), aTextualValue), T)
        End Function

		''' <summary>
		''' Only successful lookups are cached. A type with no converter throws again on every call.
		''' </summary>
		Private Function GetConverter(aType As Type) As System.Reflection.MethodInfo
			If mConverterRepository.ContainsKey(aType.AssemblyQualifiedName) Then
				Return mConverterRepository(aType.AssemblyQualifiedName)
			End If

			Dim convMethod = GetConverterMethodInfo(aType)
			mConverterRepository.Add(aType.AssemblyQualifiedName, convMethod)
            Return convMethod
		End Function

		Private Function GetConverterMethodInfo(aType As Type) As System.Reflection.MethodInfo
			' Takes the first public static method whose return type is exactly the requested
			' type. If several match, which one wins follows the order GetMethods returns.
			Dim method = mConvertContainerType.GetMethods(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public).FirstOrDefault(Function(x) x.ReturnType Is aType)

			If method Is Nothing Then
				Throw New BusinessException(String.Format("The converter function for the type {0} cannot be found", aType.AssemblyQualifiedName))
			Else
				Return method
			End If
		End Function
	End Class
End Namespace
