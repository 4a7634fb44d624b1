' Attribute usable on properties only. It declares no members.
Imports System

Namespace Validation.Attributes
	<AttributeUsage(AttributeTargets.Property)>
	Public Class CustomValidationAttribute
		Inherits Attribute
	End Class
End Namespace
