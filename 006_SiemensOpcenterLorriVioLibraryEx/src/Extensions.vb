Imports System.Reflection
Imports RnD.Model.BaseTypes
Imports RnD.Config.EF
Imports RnD.Model.EF
Imports RnD.Model
Public Module Extensions
#Region "FieldValue Extensions"

	''' <summary>
	''' Get the value of a private Variable
	''' </summary>
	''' <param name="aTarget">The object to get the variable from</param>
	''' <param name="aFieldName">The name of the field to get</param>
	''' <returns>The value of the field or nothig</returns>
	''' <remarks>Accesses the whole family tree from parent to grandparent until the value is found.</remarks>
	<System.Runtime.CompilerServices.Extension>
	Public Function GetAncestorPrivateFieldValue(Of T)(aTarget As Object, aFieldName As String) As T
		Dim lReturnValue As T = Nothing
		Dim lType As Type = aTarget.GetType()
		' The search starts at the base type, so fields declared on the target's own type are
		' never read. A field that exists but holds Nothing does not end the search; it goes
		' on to the next ancestor.
		While lReturnValue Is Nothing AndAlso lType IsNot GetType(Object)
			lType = lType.BaseType
			' DeclaredOnly limits each step to fields declared on that exact type, which is
			' why the loop walks the chain itself.
			Dim lFi As FieldInfo = lType.GetField(aFieldName, BindingFlags.DeclaredOnly Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
			If lFi IsNot Nothing Then lReturnValue = lFi.GetValue(aTarget)
		End While
		Return lReturnValue
	End Function

	''' <summary>
	''' Get the value of a private Variable
	''' </summary>
	''' <param name="aTarget">The object to get the variable from</param>
	''' <param name="aFieldName">The name of the field to get</param>
	''' <returns>The value of the field or nothig</returns>
	''' <remarks>Accesses only the Parent generation</remarks>
	Public Function GetParentPrivateFieldValue(Of T)(aTarget As Object, aFieldName As String) As T
		Dim lReturnValue As T = Nothing
		' Only the direct base type is searched. A field on the target's own type or on a
		' grandparent returns the default of T.
		Dim lFi As FieldInfo = aTarget.GetType.BaseType.GetField(aFieldName, BindingFlags.DeclaredOnly Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
		If lFi IsNot Nothing Then lReturnValue = lFi.GetValue(aTarget)
		Return lReturnValue
	End Function

	''' <summary>
	''' Utility method to retrieve Private info from an object
	''' </summary>
	''' <param name="aTarget">Object to retrieve data from</param>
	''' <param name="aPropName">Name of the Property to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetPrivatePropertyValue(Of T)(aTarget As Object, aPropName As String) As T
		Dim lReturnValue As T = Nothing
		' Public is included as well, so this also finds public properties, searched on the
		' runtime type of the target.
		Dim lPi As PropertyInfo = aTarget.GetType.GetProperty(aPropName, (BindingFlags.NonPublic Or (BindingFlags.Public Or (BindingFlags.Static Or BindingFlags.Instance))))
		If lPi IsNot Nothing Then lReturnValue = lPi.GetValue(aTarget, Nothing)
		Return lReturnValue
	End Function


#End Region

	Public Function GetInfoFieldValue(Of T As IConvertible)(aTarget As IInfoField) As T
		' A Nothing or empty value gives the default of T, for example 0 for Integer and
		' Nothing for String.
		If String.IsNullOrEmpty(aTarget.InfoFieldValue) Then
			Return Nothing
		Else
			' Convert.ChangeType parses with the current culture. Any conversion failure is
			' swallowed and falls through to the default of T.
			Try
				Return CType(Convert.ChangeType(aTarget.InfoFieldValue, GetType(T)), T)
			Catch ex As Exception

			End Try
		End If
		Return Nothing
	End Function


End Module
